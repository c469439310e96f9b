#!/bin/sh
# The printer: a private CUPS print server (Debian's cupsd, cups-filters) with one printer,
# "domotix", whose device is a file instead of paper. Usage: start_cups.sh <folder>. The program
# and the tests reach it through CUPS_SERVER=<folder>/cups.sock; each print job is written, as the
# printer receives it (PJL header and PDF), to <folder>/out/print.pdf.
D=$(realpath -m "$1")
running() { lpstat -h "$D/cups.sock" -r 2>/dev/null | grep -q "is running"; }
if running; then exit 0; fi
mkdir -p "$D/spool" "$D/cache" "$D/state" "$D/out" && chmod 777 "$D/out"
cat > "$D/cupsd.conf" <<EOF
Listen $D/cups.sock
LogLevel warn
WebInterface No
<Location />
  Order allow,deny
  Allow all
</Location>
<Policy default>
  <Limit All>
    Order deny,allow
  </Limit>
</Policy>
EOF
cat > "$D/cups-files.conf" <<EOF
ServerRoot $D
RequestRoot $D/spool
CacheDir $D/cache
StateDir $D/state
TempDir $D/spool
ErrorLog $D/error_log
AccessLog $D/access_log
PageLog $D/page_log
FileDevice Yes
ServerBin /usr/lib/cups
DataDir /usr/share/cups
EOF
if [ "$(id -u)" = 0 ]; then printf 'User nobody\nGroup nogroup\n' >> "$D/cups-files.conf"; fi
/usr/sbin/cupsd -c "$D/cupsd.conf" -s "$D/cups-files.conf"
for i in 1 2 3 4 5 6 7 8 9 10; do running && break; sleep 0.5; done
lpadmin -h "$D/cups.sock" -p domotix -E -v "file://$D/out/print.pdf" -P /usr/share/ppd/cupsfilters/Generic-PDF_Printer-PDF.ppd 2>/dev/null
lpadmin -h "$D/cups.sock" -d domotix
