using ZalviVo;
using MimeTec;
using DomotixTools;
using MimeLor;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;

namespace MimeLorSourceKtv
{
	public class KtvSource : cls_tv_source
	{
		private string ktv_path;

		private string ktv_ini_path;

		private string ktv_channel_folder;

		private string zoomout_ini_path;

		private IntPtr ktv_window_handle;

		private IntPtr domotix_handle;

		[AccessedThroughProperty("tim")]
		private System.Windows.Forms.Timer _tim;

		private cls_pref pref;

		private bool ktv_is_open;

		private bool ktv_is_mute;

		[AccessedThroughProperty("ctrl")]
		private uc_source_control _ctrl;

		private int coef;

		private Thread t;

		private System.Windows.Forms.Timer tim
		{
			get
			{
				return this._tim;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				this._tim = value;
			}
		}

		private uc_source_control ctrl
		{
			get
			{
				return this._ctrl;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// Handlers are moved from the old control to the new one, so events from a
				// replaced control no longer trigger adjustments.
				if (this._ctrl != null)
				{
					this._ctrl.VisibleChanged -= this.ctrl_VisibleChanged;
					this._ctrl.ParentChanged -= this.ctrl_ParentChanged;
					this._ctrl.Resize -= this.ctrl_Resize;
					this._ctrl.Move -= this.ctrl_Move;
				}
				this._ctrl = value;
				if (this._ctrl != null)
				{
					this._ctrl.VisibleChanged += this.ctrl_VisibleChanged;
					this._ctrl.ParentChanged += this.ctrl_ParentChanged;
					this._ctrl.Resize += this.ctrl_Resize;
					this._ctrl.Move += this.ctrl_Move;
				}
			}
		}

		protected override col_tv_channel get_inner_list()
		{
			string channelFile = null;
			string candidate;
			cls_tv_channel channel = null;
			col_tv_channel channels = new col_tv_channel();
			// Channel files are searched first under the S_WDM plug-in folder, then under S_Bt8x8;
			// the first ".set" file whose content starts with "[Channel" is used.
			this.ktv_channel_folder = string.Concat(this.pref.get_param("ktv_directory"), "Plugins\\S_WDM\\");
			if (Directory.Exists(this.ktv_channel_folder))
			{
				string[] files = Directory.GetFiles(this.ktv_channel_folder);
				for (int i = 0; i < files.Length; i = checked(i + 1))
				{
					candidate = files[i];
					if (candidate.EndsWith(".set") && this.file_is_ktv_channels(candidate))
					{
						channelFile = candidate;
						break;
					}
				}
			}
			// With VB string comparison a null string equals "", so this is true when the first
			// folder gave no match.
			if (Operators.CompareString(channelFile, "", false) == 0)
			{
				this.ktv_channel_folder = string.Concat(this.pref.get_param("ktv_directory"), "Plugins\\S_Bt8x8\\");
				if (Directory.Exists(this.ktv_channel_folder))
				{
					string[] files = Directory.GetFiles(this.ktv_channel_folder);
					for (int j = 0; j < files.Length; j = checked(j + 1))
					{
						candidate = files[j];
						if (candidate.EndsWith(".set") && this.file_is_ktv_channels(candidate))
						{
							channelFile = candidate;
							break;
						}
					}
				}
			}
			// When neither folder yields a file, an empty list is returned rather than an error.
			if (Operators.CompareString(channelFile, "", false) == 0)
			{
				cls_log.log(cls_log.enum_log_criticity.error, "Impossible de localiser le fichier des chaines");
				return channels;
			}
			cls_log.log(cls_log.enum_log_criticity.info, "Fichiers des chaines pour KTV: " + channelFile);
			StreamReader streamReader = new StreamReader(channelFile);
			// Each line is tested against all three patterns before the null check, so the loop
			// stops only after the final null read.
			while (true)
			{
				string line = streamReader.ReadLine();
				// A header such as "[Channel 12]" gives position 12 and code "12"; later "name="
				// and "active=1" lines apply to this channel.
				if (LikeOperator.LikeString(line, "?Channel *?", CompareMethod.Binary))
				{
					channel = new cls_tv_channel();
					channel.position = Conversions.ToInteger(line.Replace("[Channel ", "").Replace("]", ""));
					channel.code = channel.position.ToString();
				}
				// A channel is added when its "active=1" line is read, so only a name line that
				// comes before it is in place at that moment; position 0 is never added.
				if (LikeOperator.LikeString(line, "active=1", CompareMethod.Binary) && channel.position > 0)
				{
					channels.add(channel);
				}
				if (LikeOperator.LikeString(line, "name=*", CompareMethod.Binary) & !Information.IsNothing(channel))
				{
					channel.name = line.Replace("name=", "");
				}
				if (Information.IsNothing(line))
				{
					break;
				}
			}
			streamReader.Close();
			cls_log.log(cls_log.enum_log_criticity.info, Conversions.ToString(channels.Count) + " Chaines trouvées dans le fichier " + channelFile);
			return channels;
		}

		private bool file_is_ktv_channels(string e_path)
		{
			StreamReader streamReader = new StreamReader(e_path);
			string content = streamReader.ReadToEnd();
			bool result;
			if (content.Trim(' ').StartsWith("[Channel"))
			{
				result = true;
			}
			else
			{
				result = false;
			}
			streamReader.Close();
			return result;
		}

		public KtvSource(string e_working_path, string e_record_directory)
			: base("K!TV", e_working_path, e_record_directory)
		{
			this.ktv_is_open = false;
			this.ktv_is_mute = false;
			// Starts at -1 so the first adjustment shrinks the embedded window by one pixel; see
			// ajust_ktv.
			this.coef = -1;
			this.ctrl = new uc_source_control();
			this.pref = new cls_pref(this.working_path + "\\ktv.xml");
			this.pref.add_parameter("ktv_directory", "C:\\Program Files\\K!TV\\", cls_pref.enum_parameter_type.directory, "Dossier KTV", "Dossier d'installation de KTV", true, "", "Tous");
			this.read_ktv_files();
			string className = null;
			// The centre's own window is looked up by title so focus can be handed back after
			// keystrokes are sent to K!TV.
			string windowName = "Domotix";
			this.domotix_handle = cls_api.FindWindow(ref className, ref windowName);
		}

		public override void show_channel(string channel_code)
		{
			if (!this.ktv_is_open)
			{
				cls_binder.dialog_manager.show_wait(cls_translation.get_translation("tv", "opening_ktv", new string[0]));
				this.start_ktv();
				cls_binder.dialog_manager.close_wait();
			}
			this.unmute_ktv();
			this.send_key_to_ktv(channel_code);
		}

		public override void stop()
		{
			this.stop_ktv();
		}

		public override bool configure()
		{
			ArrayList choices = new ArrayList();
			choices.Add(cls_translation.get_translation("tv", "set_ktv_path", new string[0]));
			int choice = cls_binder.dialog_manager.show_choice(cls_translation.get_translation("tv", "ktv_options", new string[0]), choices);
			if (choice == 0 && cls_binder.dialog_manager.show_yes_no(cls_translation.get_translation("tv", "change_ktv_directory", new string[] { this.pref.get_param("ktv_directory") })))
			{
				string directory = cls_binder.dialog_manager.show_directory_selector(cls_translation.get_translation("tv", "ktv_directory", new string[0]));
				if (Operators.CompareString(directory, "", false) != 0)
				{
					this.pref.set_param("ktv_directory", directory);
					this.pref.save();
					// Reloads paths and rewrites the ini files for the new directory; true only
					// when a directory was actually chosen.
					this.read_ktv_files();
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Points ZoomOut's PathAviFile at records_directory and copies every other line unchanged;
		/// each line is rewritten with CRLF endings.
		/// </summary>
		private void update_zoomout_ini_file()
		{
			if (File.Exists(this.zoomout_ini_path))
			{
				StreamReader streamReader = new StreamReader(this.zoomout_ini_path);
				string content = null;
				string line;
				do
				{
					line = streamReader.ReadLine();
					if (Information.IsNothing(line))
					{
						break;
					}
					if (line.StartsWith("PathAviFile="))
					{
						content = content + "PathAviFile=" + cls_tv_source.records_directory + "\r\n";
					}
					else
					{
						content = content + line + "\r\n";
					}
				}
				while (!Information.IsNothing(line));
				streamReader.Close();
				StreamWriter streamWriter = new StreamWriter(this.zoomout_ini_path);
				streamWriter.Write(content);
				streamWriter.Close();
			}
			else
			{
				cls_binder.dialog_manager.show_info(cls_translation.get_translation("tv", "unable_to_edit_zoomout_preferences", new string[0]));
			}
		}

		public override void start_record(cls_record e_record)
		{
			base.start_record(e_record);
			if (!this.ktv_is_open)
			{
				this.start_ktv();
			}
			this.show_channel(e_record.channel_code);
			// Same unhook, focus and rehook pattern as send_key_to_ktv; "^ " sends Ctrl+Space to
			// K!TV.
			cls_keyboard_remote.unhook_external_application(this.ktv_window_handle);
			cls_api.SetForegroundWindow(this.ktv_window_handle);
			SendKeys.Send("^ ");
			cls_keyboard_remote.hook_external_application(this.ktv_window_handle);
		}

		public override void stop_record()
		{
			cls_keyboard_remote.unhook_external_application(this.ktv_window_handle);
			cls_api.SetForegroundWindow(this.ktv_window_handle);
			// "^~" sends Ctrl+Enter to K!TV.
			SendKeys.Send("^~");
			cls_keyboard_remote.hook_external_application(this.ktv_window_handle);
			cls_binder.dialog_manager.show_wait(cls_translation.get_translation("tv", "ending_record", new string[0]));
			DateTime now = DateAndTime.Now;
			// Waits five seconds while still processing window messages, so the UI stays
			// responsive while the recording is finalised.
			while (DateAndTime.DateDiff(DateInterval.Second, now, DateAndTime.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < 5L)
			{
				Application.DoEvents();
			}
			// ZoomOut writes to this fixed name in records_directory, the folder set in
			// ZoomOut.ini by update_zoomout_ini_file.
			string recordFile = cls_tv_source.records_directory + "ZoomOut.avi";
			if (File.Exists(recordFile))
			{
				try
				{
					// A failed move is only logged; base.stop_record still runs and the wait
					// dialog is still closed.
					File.Move(recordFile, this.current_record.path);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					cls_log.log(cls_log.enum_log_criticity.error, "impossible de renommer le fichier d'enregistrement pour KTV: " + ex.Message);
					ProjectData.ClearProjectError();
				}
			}
			base.stop_record();
			cls_binder.dialog_manager.close_wait();
		}

		private void start_ktv()
		{
			if (!File.Exists(this.ktv_path))
			{
				cls_log.log(cls_log.enum_log_criticity.error, "Impossible de lancer KTV a cet emplacement: " + this.ktv_path);
				cls_binder.dialog_manager.show_info(cls_translation.get_translation("tv", "ktv_path_is_incorrect", new string[0]));
			}
			else
			{
				// The window is opened at 9999,9999, then reparented and moved into the control
				// below.
				string pathName = "\"" + this.ktv_path + "\" -mtv -mnb -x=9999 -y=9999";
				Interaction.Shell(pathName, AppWinStyle.NormalFocus, false, -1);
				// The window must exist before FindWindow can return its handle; this fixed pause
				// gives the process time to create it.
				Thread.Sleep(1000);
				string className = null;
				string windowName = "K!TV";
				this.ktv_window_handle = cls_api.FindWindow(ref className, ref windowName);
				// Reparenting into the control embeds K!TV, so ajust_ktv moves it relative to the
				// control at 0,0.
				cls_api.SetParent(this.ktv_window_handle, this.ctrl.Handle);
				cls_keyboard_remote.hook_external_application(this.ktv_window_handle);
				this.ktv_is_open = true;
				// A second pause before resizing, after which focus goes back to the centre.
				Thread.Sleep(2000);
				this.ajust_ktv();
				cls_api.SetForegroundWindow(this.domotix_handle);
			}
		}

		private void stop_ktv()
		{
			try
			{
				// Message 16 is WM_CLOSE, asking K!TV to close its window.
				cls_api.SendMessage(this.ktv_window_handle, 16, 0, 0);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				cls_log.log(cls_log.enum_log_criticity.error, "Impossible de fermer ktv: " + ex.Message);
				ProjectData.ClearProjectError();
			}
			try
			{
				cls_keyboard_remote.unhook_external_application(this.ktv_window_handle);
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				cls_log.log(cls_log.enum_log_criticity.error, "Impossible de unhooker ktv: " + ex.Message);
				ProjectData.ClearProjectError();
			}
			// Cleared even when closing or unhooking failed, so the next show_channel launches
			// K!TV again.
			this.ktv_is_open = false;
		}

		public override uc_source_control get_control()
		{
			return this.ctrl;
		}

		/// <summary>
		/// Sizes the embedded window to the control, plus or minus one pixel; coef flips sign on
		/// each call, so two calls in a row never pass the same size. Example: an 800x600 control
		/// gives 799x599, then 800x600, then 799x599.
		/// </summary>
		private void ajust_ktv()
		{
			if (!Information.IsNothing(this.ctrl))
			{
				// Nothing is done until the control sits on a form.
				if (Information.IsNothing(this.ctrl.ParentForm))
				{
					return;
				}
				checked
				{
					int height = this.ctrl.Height + this.coef;
					int width = this.ctrl.Width + this.coef;
					cls_api.MoveWindow(this.ktv_window_handle, 0, 0, width, height, true);
					this.coef = 0 - this.coef;
				}
			}
		}

		private void ctrl_Resize(object sender, EventArgs e)
		{
			this.ajust_ktv();
		}

		private void ctrl_ParentChanged(object sender, EventArgs e)
		{
			if (!Information.IsNothing(this.ctrl.ParentForm))
			{
				// Form moves also trigger an adjustment, in addition to the control's own Move.
				this.ctrl.ParentForm.Move += this.ctrl_Move;
				this.ajust_ktv();
			}
		}

		private void ctrl_Move(object sender, EventArgs e)
		{
			this.ajust_ktv();
		}

		private void ctrl_VisibleChanged(object sender, EventArgs e)
		{
			if (this.ctrl.Visible)
			{
				// The adjustment runs on a new thread after a 200 ms delay, so the visibility
				// change finishes first.
				Thread thread = new Thread(this.launch_thread);
				thread.Start();
			}
		}

		private void launch_thread()
		{
			Thread.Sleep(200);
			this.ajust_ktv();
		}

		/// <summary>
		/// WM_APPCOMMAND (0x319) with APPCOMMAND_VOLUME_MUTE (8) toggles the sound of K!TV's
		/// window; ktv_is_mute keeps which way it stands.
		/// </summary>
		public void mute_ktv()
		{
			if (!this.ktv_is_mute)
			{
				cls_api.SendMessage(this.ktv_window_handle, 0x319, 0, 8 << 16);
				this.ktv_is_mute = true;
			}
		}

		public void unmute_ktv()
		{
			if (this.ktv_is_mute)
			{
				cls_api.SendMessage(this.ktv_window_handle, 0x319, 0, 8 << 16);
				this.ktv_is_mute = false;
			}
		}

		private void read_ktv_files()
		{
			// The directory preference is used as a prefix, so it must end with a backslash, as
			// the default does.
			this.ktv_path = this.pref.get_param("ktv_directory") + "K!TV.exe";
			this.ktv_ini_path = this.pref.get_param("ktv_directory") + "K!TV.ini";
			this.zoomout_ini_path = this.pref.get_param("ktv_directory") + "Plugins\\ZoomOut\\ZoomOut.ini";
			if (!File.Exists(this.ktv_path))
			{
				cls_log.log(cls_log.enum_log_criticity.error, "Erreur: impossible de trouver le logiciel KTV à cet emplacement: " + this.ktv_path);
			}
			else
			{
				if (File.Exists(this.ktv_ini_path))
				{
					StreamReader streamReader = new StreamReader(this.ktv_ini_path);
					string content = streamReader.ReadToEnd();
					// Turns off topmost mode and the splash screen in K!TV.ini before launch,
					// leaving other settings as they were.
					content = content.Replace("TOP_MOST=True", "TOP_MOST=False");
					content = content.Replace("SPLASH_BOX=True", "SPLASH_BOX=False");
					streamReader.Close();
					StreamWriter streamWriter = new StreamWriter(this.ktv_ini_path);
					streamWriter.Write(content);
					streamWriter.Close();
				}
				else
				{
					cls_log.log(cls_log.enum_log_criticity.error, "Erreur: impossible d'éditer le fichier de préférence KTV. Fichier introuvable");
				}
				this.update_zoomout_ini_file();
			}
		}

		private void send_key_to_ktv(string e_key)
		{
			// The remote hook is removed and keyboard events are turned off while keys are sent,
			// so the synthetic keystrokes are not caught by the centre itself; the previous
			// setting is restored afterwards.
			cls_keyboard_remote.unhook_external_application(this.ktv_window_handle);
			bool enable_keyboard_event = cls_keyboard_remote.enable_keyboard_event;
			cls_keyboard_remote.enable_keyboard_event = false;
			this.ctrl.BringToFront();
			cls_api.SetForegroundWindow(this.ktv_window_handle);
			// Short pauses let K!TV take focus before the keys and process them before focus goes
			// back.
			Thread.Sleep(100);
			SendKeys.SendWait(e_key);
			Thread.Sleep(300);
			cls_keyboard_remote.enable_keyboard_event = enable_keyboard_event;
			cls_keyboard_remote.hook_external_application(this.ktv_window_handle);
			cls_api.SetForegroundWindow(this.domotix_handle);
		}

		public override bool source_manage_navigation()
		{
			return false;
		}
	}
}
