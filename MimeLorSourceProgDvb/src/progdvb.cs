/*
 * Runs an external ProgDVB program as a TV source and embeds its window inside a
 * uc_source_control. The channel list is read from ProgDVB's Channels\Channels.dat through
 * DvbTable. ProgDVB is launched on demand, found by its window title and reparented into the
 * control. The control's resize, move and visibility events keep that window sized to it. Channels
 * are changed by running the executable again with /CH:. Recording and navigation are driven by
 * keystrokes. progdvb_window_handle and progdvb_is_open tie these steps together: stop closes the
 * window and clears the flag, so the next channel or record request launches ProgDVB again.
 */
using Microsoft.VisualBasic;
using MimeLor;
using DomotixTools;
using ZalviVo;
using MimeTec;
using Dvb;
using System;
using System.Threading;
using System.Windows.Forms;
using System.IO;
using System.Runtime.CompilerServices;

namespace MimeLorSourceProgDvb
{
    public class progdvb :  cls_tv_source
    {

        /// <summary>
        /// Full path of the executable. The constructor and configure both set it: ProgDvbNet.exe
        /// when that file exists in the configured directory, otherwise ProgDvb.exe.
        /// </summary>
        private string progdvb_path;
        /// <summary>
        /// Handle of the window titled "ProgDVB", found after launch and used for reparenting,
        /// resizing, keystrokes, hooking and closing.
        /// </summary>
        private IntPtr progdvb_window_handle;
        /// <summary>
        /// Handle of the window titled "Domotix", looked up once in the constructor; focus is
        /// handed back to it after launching and after every keystroke.
        /// </summary>
        private IntPtr domotix_handle;
        private System.Windows.Forms.Timer _tim;

        private System.Windows.Forms.Timer tim
        {
            get { return _tim; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set { _tim = value; }
        }

        private cls_pref pref;
        /// <summary>
        /// Set to true at the end of a successful start_ProgDVB and reset to false by stop_ProgDVB.
        /// </summary>
        private bool progdvb_is_open;
        private uc_source_control _ctrl;

        /// <summary>
        /// The setter moves the four event subscriptions from the old control to the new one, so
        /// only the current control triggers ajust_ProgDVB.
        /// </summary>
        private uc_source_control ctrl
        {
            get { return _ctrl; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_ctrl != null)
                {
                    _ctrl.Resize -= new EventHandler(ctrl_Resize);
                    _ctrl.Move -= new EventHandler(ctrl_Move);
                    _ctrl.VisibleChanged -= new EventHandler(ctrl_VisibleChanged);
                    _ctrl.ParentChanged -= new EventHandler(ctrl_ParentChanged);
                }
                _ctrl = value;
                if (_ctrl != null)
                {
                    _ctrl.Resize += new EventHandler(ctrl_Resize);
                    _ctrl.Move += new EventHandler(ctrl_Move);
                    _ctrl.VisibleChanged += new EventHandler(ctrl_VisibleChanged);
                    _ctrl.ParentChanged += new EventHandler(ctrl_ParentChanged);
                }
            }
        }
        /// <summary>
        /// Offset added to the control's width and height; it starts at -1 and flips sign on each
        /// ajust_ProgDVB call, so consecutive calls never apply the same size.
        /// </summary>
        private int coef;
        private Thread t;

        /// <summary>
        /// Returns an empty list, after logging an error, if Channels.dat is missing or
        /// DvbTable.Load fails. The path is built by plain concatenation, so progdvb_directory must
        /// end with a backslash, as the default does.
        /// </summary>
        protected override col_tv_channel get_inner_list()
        {
            col_tv_channel channels = new col_tv_channel();


            string channels_dat_path = pref.get_param("progdvb_directory") + @"Channels\Channels.dat";

            if (!File.Exists(channels_dat_path))
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de trouver le fichier des chaines de ProgDvb" );
                return channels;
            }


            DvbTable DVBTable;

            DVBTable = new DvbTable();
            if (!DVBTable.Load(channels_dat_path))
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible d'extraire la liste des chaines de ProgDvb");
                return channels;
            }

            // The ProgDVB channel number becomes both the code, as a string, and the position;
            // show_channel later passes that code to /CH:.
            foreach (System.Collections.DictionaryEntry c in DVBTable.Table )
            {
                Dvb.DvbChannel dvbChannel = (Dvb.DvbChannel)c.Value;
                
                cls_tv_channel tv_channel = new cls_tv_channel();

                tv_channel.name = dvbChannel.Name;
                tv_channel.code = dvbChannel.Num.ToString() ;

                tv_channel.position = dvbChannel.Num;
                channels.add(tv_channel);
            }


            return channels;
        }

        /// <summary>
        /// Registers the three preferences, looks up the Domotix window and picks the executable
        /// path; it does not launch ProgDVB.
        /// </summary>
        public progdvb(string e_working_path, string e_record_directory)
            : base("ProgDVB", e_working_path, e_record_directory)
        {
            progdvb_is_open = false;
            coef = -1;
            ctrl = new uc_source_control();
            pref = new cls_pref(working_path + @"\ProgDVB.xml");
            pref.add_parameter("progdvb_directory", @"C:\Program Files\ProgDVB\", cls_pref.enum_parameter_type.directory, "Dossier ProgDVB", "Dossier d'installation de ProgDVB", true, "", "Tous");
            pref.add_parameter("sh_start_record", "", cls_pref.enum_parameter_type.shortcut, "Raccourci démarer enr", "Raccourci démarer enr", true, "", "Tous");
            pref.add_parameter("sh_stop_record", "", cls_pref.enum_parameter_type.shortcut, "Raccourci fin enr", "Raccourci fin enr", true, "", "Tous");

            string class_name = null;
            string window_name = "Domotix";
            domotix_handle = cls_api.FindWindow(ref class_name, ref window_name);

            // Uses the directory value returned by pref after the parameters are registered, the
            // same check that configure repeats after a directory change.
            if (File.Exists(pref.get_param("progdvb_directory") + @"ProgDvbNet.exe"))
                progdvb_path = pref.get_param("progdvb_directory") + @"ProgDvbNet.exe";
            else
                progdvb_path = pref.get_param("progdvb_directory") + @"ProgDvb.exe";

            cls_log.log(cls_log.enum_log_criticity.info, "Chemin de progdvb: " + progdvb_path);

        }
        /// <summary>
        /// Launches ProgDVB if needed, and returns silently if it is still not open, for example
        /// when the executable is missing.
        /// </summary>
        public override void show_channel(string channel_code)
        {
            if (!progdvb_is_open)
                start_ProgDVB();
            if (!progdvb_is_open)
                return;

            // The path is quoted because it can contain spaces, as the default under Program Files
            // does; with Wait true and timeout -1, Shell blocks until this hidden process exits.
            string command_line = "\"" + progdvb_path + "\" /CH:" + channel_code;
            Interaction.Shell(command_line, AppWinStyle.Hide, true, -1);
        }

        public override void stop()
        {
            stop_ProgDVB();
        }


        /// <summary>
        /// Returns true only when the user confirms and picks a non-empty directory; the path is
        /// then saved and progdvb_path recomputed. Every other outcome returns false.
        /// </summary>
        public override bool configure()
        {
            System.Collections.ArrayList list = new System.Collections.ArrayList();
            list.Add(cls_translation.get_translation("tv", "set_progdvb_path"));

            list.Add("About");



            int choice = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("tv", "progdvb_options"), list);

            // 0 is the directory option and 1 is the credits message; any other value falls
            // through to return false.
            switch (choice)
            {
                case 0:
                
                    if(cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation("tv", "change_progdvb_directory", pref.get_param("progdvb_directory"))))
                    {
                        string dir;
                        dir = cls_binder.dialog_manager.show_directory_selector(cls_translation.get_translation("tv", "progdvb_directory"));

                        if (!string.IsNullOrEmpty(dir))
                        {
                            pref.set_param("progdvb_directory", dir);
                            pref.save();
                            if (File.Exists(pref.get_param("progdvb_directory")+ @"ProgDvbNet.exe"))
                                progdvb_path = pref.get_param("progdvb_directory")+ @"ProgDvbNet.exe";
                            else
                                progdvb_path = pref.get_param("progdvb_directory") + @"ProgDvb.exe";

                            return true;
                        }
                    }
                break;

                case 1:
                    cls_binder.dialog_manager.show_info("Thanks to Corvanel for his code to extract ProgDvb channel list !");
                break;


            }
            return false;
        }

        public override void start_record(cls_record e_record)
        {
            base.start_record(e_record);

            if (!progdvb_is_open)
                start_ProgDVB();

            // Tunes to the record's channel before the start shortcut is sent, so the shortcut
            // acts on that channel.
            show_channel(e_record.channel_code);
            send_key_to_ProgDVB(pref.get_param("sh_start_record"));
            base.start_record(e_record);
        }

        public override void stop_record()
        {
            // Sends the stop shortcut from the preferences; like the start one, it goes through
            // SendKeys syntax.
            send_key_to_ProgDVB(pref.get_param("sh_stop_record"));
            base.stop_record();

        }

        private void start_ProgDVB()
        {
            // On a missing executable this logs and informs the user, leaving progdvb_is_open
            // false so show_channel returns early.
            if (!File.Exists(progdvb_path))
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de lancer ProgDVB a cet emplacement: " + progdvb_path);
                cls_binder.dialog_manager.show_info(cls_translation.get_translation("tv", "ProgDVB_path_is_incorrect"));
                return;
            }


            string ini_file_path = pref.get_param("progdvb_directory") + "ProgDVB.ini";

            // Starts ProgDVB without focus and without waiting; the one-second sleep gives its
            // window time to appear before FindWindow searches by title.
            Interaction.Shell(progdvb_path, AppWinStyle.NormalNoFocus, false, -1);

            System.Threading.Thread.Sleep(1000);
            string class_name = null;
            string window_name = "ProgDVB";
            progdvb_window_handle = cls_api.FindWindow(ref class_name, ref window_name);
            cls_api.hide_window_bar(progdvb_window_handle);
            // After SetParent the ProgDVB window is a child of the control, so the 0,0 coordinates
            // in ajust_ProgDVB are relative to the control's client area.
            cls_api.SetParent(this.progdvb_window_handle, this.ctrl.Handle);
            cls_keyboard_remote.hook_external_application(progdvb_window_handle);


            progdvb_is_open = true;

            // A further two seconds pass before the first resize and before the "w" key is sent;
            // focus then returns to Domotix.
            System.Threading.Thread.Sleep(2000);
            this.ajust_ProgDVB();

            send_key_to_ProgDVB("w");

            cls_api.SetForegroundWindow(domotix_handle);

        }

        private void stop_ProgDVB()
        {
            try
            {
                // 0x10 is WM_CLOSE. Each step sits in its own try, so unhooking still runs if
                // closing throws, and the flag is cleared in every case.
                cls_api.SendMessage(this.progdvb_window_handle, 0x10, 0, 0);
            }
            catch (Exception e)
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de fermer ProgDVB: " + e.Message);
            }
            try
            {
                cls_keyboard_remote.unhook_external_application(progdvb_window_handle);
            }
            catch (Exception e)
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de unhooker ProgDVB: " + e.Message);
            }

            progdvb_is_open = false;
        }

        public override uc_source_control get_control()
        {
            return ctrl;
        }

        /// <summary>
        /// cest le changement de taille du uc dui initie 
        /// </summary>
        private void ajust_ProgDVB()
        {
            // Does nothing until the control exists and sits on a form. Otherwise it moves the
            // ProgDVB window to 0,0 and sizes it from the control plus coef.
            if (!(Information.IsNothing(ctrl)))
            {
                if (Information.IsNothing(ctrl.ParentForm))
                    return;



                // Example: for a 640x480 control and coef -1, this call gives 639x479 and coef
                // becomes 1; the next call gives 641x481 and coef returns to -1.
                int height = ctrl.Height + coef;
                int width = ctrl.Width + coef;

                cls_api.MoveWindow(this.progdvb_window_handle, 0, 0, width, height, true);
                coef = 0 - coef;
            }

        }


        private void ctrl_Resize(object sender, EventArgs e)
        {
            ajust_ProgDVB();
        }

        /// <summary>
        /// Also subscribes ctrl_Move to the parent form's Move event, so moving the form re-runs
        /// ajust_ProgDVB.
        /// </summary>
        private void ctrl_ParentChanged(object sender, EventArgs e)
        {
            if (!(Information.IsNothing(ctrl.ParentForm)))
            {
                ctrl.ParentForm.Move += new EventHandler(ctrl_Move);
                ajust_ProgDVB();
            }
        }

        private void ctrl_Move(object sender, EventArgs e)
        {
            ajust_ProgDVB();
        }

        private void ctrl_VisibleChanged(object sender, EventArgs e)
        {


            // Resizes on a new thread, held in this local variable rather than the field t, only
            // when the control becomes visible.
            if (ctrl.Visible)
            {
                Thread t = new Thread(new ThreadStart(launch_thread));
                t.Start();

            }
        }

        /// <summary>
        /// Waits 200 ms on the worker thread before resizing.
        /// </summary>
        private void launch_thread()
        {
            Thread.Sleep(200);
            ajust_ProgDVB();
        }

        /// <summary>
        /// Unhooks the remote and turns keyboard events off while the keys are sent, then restores
        /// the saved flag value and hooks again. ProgDVB is brought to the foreground 100 ms before
        /// SendWait, and there is a 300 ms pause after it, so each call blocks for at least 400 ms.
        /// e_key uses SendKeys syntax: braces for special keys such as {DOWN}, plain characters as
        /// themselves.
        /// </summary>
        private void send_key_to_ProgDVB(string e_key)
        {
            cls_keyboard_remote.unhook_external_application(progdvb_window_handle);
            bool keyboard_event_is_enabled = cls_keyboard_remote.enable_keyboard_event;

            cls_keyboard_remote.enable_keyboard_event = false;
            this.ctrl.BringToFront();
            cls_api.SetForegroundWindow(this.progdvb_window_handle);

            Thread.Sleep(100);
            SendKeys.SendWait(e_key);

            Thread.Sleep(300);

            cls_keyboard_remote.enable_keyboard_event = keyboard_event_is_enabled;
            cls_keyboard_remote.hook_external_application(progdvb_window_handle);

            cls_api.SetForegroundWindow(domotix_handle);
        }

        /// <summary>
        /// Rewrites the ini file to hide the toolbar, status bar, navigator bar and channel list
        /// panel and to show the video panel. It returns false if the file is missing or any read
        /// or write throws. Only exact "Key=value" texts are replaced; other entries stay
        /// unchanged. The reader is closed before the writer reopens the same file.
        /// </summary>
        private bool update_progdvb_ini_file(string e_file_path)
        {
            if (!File.Exists(e_file_path))
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de trouver le fichier ini de progdvb a cet emplacement: "+e_file_path);
                return false;
            }
            else
            {
                try
                {
                    StreamReader sr = new StreamReader(e_file_path);
                    string file_content = sr.ReadToEnd();
                    file_content = file_content.Replace("ShowToolBar=1", "ShowToolBar=0");
                    file_content = file_content.Replace("ShowStatusBar=1", "ShowStatusBar=0");
                    file_content = file_content.Replace("ShowNavigatorBar=1", "ShowNavigatorBar=0");
                    file_content = file_content.Replace("ShowChannelListPanel=1", "ShowChannelListPanel=0");
                    file_content = file_content.Replace("ShowVideoPanel=0", "ShowVideoPanel=1");
                    sr.Close();
                    
                    StreamWriter sw = new StreamWriter(e_file_path);
                    sw.Write(file_content);
                    sw.Close();
                }
                catch (Exception e)
                {
                    cls_log.log(cls_log.enum_log_criticity.error, "Impossible de trouver le fichier ini de progdvb: " + e.Message);
                    return false;
                }

            }
            return true;

        }

        /// <summary>
        /// Reports that this source handles navigation itself; each navigate_* method below
        /// forwards one key to ProgDVB.
        /// </summary>
        public override bool source_manage_navigation()
        {
            return true;
        }

        public override void navigate_down()
        {
            send_key_to_ProgDVB("{DOWN}");
        }

        public override void navigate_left()
        {
            send_key_to_ProgDVB("{LEFT}");
        }

        public override void navigate_ok()
        {
            send_key_to_ProgDVB("{ENTER}");
        }

        public override void navigate_option()
        {
            // The option action is mapped to the "l" key.
            send_key_to_ProgDVB("l");
        }


        public override void navigate_right()
        {
            send_key_to_ProgDVB("{RIGHT}");
        }

        public override void navigate_up()
        {
            send_key_to_ProgDVB("{UP}");
        }

    }
}
