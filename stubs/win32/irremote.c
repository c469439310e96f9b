/* Stand-in for the Hauppauge irremote.dll, built into libirremote.so: no IR receiver is
   attached, so opening it fails and no key is ever read, as on a PC without the card. */
int IR_Open(void *hwnd, int msg, int verbose, int port) { return 0; }
int IR_Close(void *hwnd, int msg) { return 0; }
int IR_GetSystemKeyCode(int *repeat, int *remote, int *key) { return 0; }
