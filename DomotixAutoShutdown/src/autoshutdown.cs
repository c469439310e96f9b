/*
 * Runs a one-minute timer that counts down to a scheduled date and then quits the application,
 * shuts down, sleeps the computer or just shows a message, warning during the last five minutes.
 * The same tick can also shut down after a set idle time and raise a start_screensaver event once
 * per idle period. declare_properties creates the shared properties and then restores them from
 * preferences, whose defaults come from create_objects. Four of the settings are written back to
 * preferences through change handlers that the property setters attach. tim_Tick runs on a
 * System.Threading.Timer thread-pool callback, not on the thread that calls the declared methods.
 */
using System;
using System.Collections;
using System.Threading;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using ZalviVo;
using ZalviVo.DomotixModules;
using ZalviVo.DomotixProperties;
using ZalviVo.DomotixMethods;
using ZalviVo.DomotixEvent;

namespace DomotixAutoShutdown
{
	public class autoshutdown : cls_module
	{
		private cls_property_boolean is_enabled;
		private cls_property_date shutdown_date;
		private cls_property_integer remaining_minutes;
		private cls_property_string action_to_perform;
		/// <summary>
		/// Index into get_actions(): 0 shuts down, 1 sleeps, 2 quits, 3 only notifies. It stays 0
		/// when no action was ever saved, so the default scheduled action is shutdown.
		/// </summary>
		private int action_to_perform_id;
		private Timer tim;

		private cls_property_boolean prop_enable_auto_shutdown;
		/// <summary>
		/// The setter moves the change handler from the old property to the new one, so each
		/// instance stays subscribed at most once and a replaced property no longer writes
		/// preferences. The three properties below follow the same pattern.
		/// </summary>
		private cls_property_boolean enable_auto_shutdown
		{
			get
			{
				return prop_enable_auto_shutdown;
			}
			set
			{
				if (prop_enable_auto_shutdown != null)
				{
					prop_enable_auto_shutdown.evt_value_has_changed -= enable_auto_shutdown_evt_value_has_changed;
				}
				prop_enable_auto_shutdown = value;
				if (prop_enable_auto_shutdown != null)
				{
					prop_enable_auto_shutdown.evt_value_has_changed += enable_auto_shutdown_evt_value_has_changed;
				}
			}
		}

		private cls_property_integer prop_auto_shutdown_delay;
		private cls_property_integer auto_shutdown_delay
		{
			get
			{
				return prop_auto_shutdown_delay;
			}
			set
			{
				if (prop_auto_shutdown_delay != null)
				{
					prop_auto_shutdown_delay.evt_value_has_changed -= auto_shutdown_delay_evt_value_has_changed;
				}
				prop_auto_shutdown_delay = value;
				if (prop_auto_shutdown_delay != null)
				{
					prop_auto_shutdown_delay.evt_value_has_changed += auto_shutdown_delay_evt_value_has_changed;
				}
			}
		}

		private cls_property_boolean prop_enable_screensaver;
		private cls_property_boolean enable_screensaver
		{
			get
			{
				return prop_enable_screensaver;
			}
			set
			{
				if (prop_enable_screensaver != null)
				{
					prop_enable_screensaver.evt_value_has_changed -= enable_screensaver_evt_value_has_changed;
				}
				prop_enable_screensaver = value;
				if (prop_enable_screensaver != null)
				{
					prop_enable_screensaver.evt_value_has_changed += enable_screensaver_evt_value_has_changed;
				}
			}
		}

		private cls_property_integer prop_screensaver_delay;
		private cls_property_integer screensaver_delay
		{
			get
			{
				return prop_screensaver_delay;
			}
			set
			{
				if (prop_screensaver_delay != null)
				{
					prop_screensaver_delay.evt_value_has_changed -= screensaver_delay_evt_value_has_changed;
				}
				prop_screensaver_delay = value;
				if (prop_screensaver_delay != null)
				{
					prop_screensaver_delay.evt_value_has_changed += screensaver_delay_evt_value_has_changed;
				}
			}
		}

		/// <summary>
		/// The last_function_time value seen when the screensaver was last started; tim_Tick skips
		/// the idle check while that value is unchanged.
		/// </summary>
		private string last_screensave_idle_time;

		public autoshutdown(string e_module_directory, string e_pref_directory)
			: base("autoshutdown", e_module_directory, e_pref_directory)
		{
			TimerCallback tcb = new TimerCallback(tim_Tick);

			// Due time 0 and a period of 1000 * 60 = 60000 ms, so tim_Tick fires at once and then
			// every minute until Dispose.
			tim = new Timer(tcb, null, 0, 1000 * 60);
		}

		public override void declare_methods(ref col_methods e_methods)
		{
			cls_method.dlg_method method;

			method = new cls_method.dlg_method(this.set_remaining_minutes);
			e_methods.add("set_remaining_minutes", ref method, "Définir le nombre de minute avant extinction", "aucun");
			method = new cls_method.dlg_method(this.set_action_to_perform);
			e_methods.add("set_action_to_perform", ref method, "Définir l'action à réaliser", "aucun");
			method = new cls_method.dlg_method(this.toggle_enable);
			e_methods.add("toggle_enable", ref method, "Activer ou désactiver la planification", "aucun");
			method = new cls_method.dlg_method(this.toggle_enable_autoshutdown);
			e_methods.add("toggle_enable_autoshutdown", ref method, "Activer ou désactiver l'extinction automatique", "aucun");
			method = new cls_method.dlg_method(this.specify_auto_shutdown_delay);
			e_methods.add("specify_auto_shutdown_delay", ref method, "Définir le nombre de minute d'inactivité avant extinction auto", "aucun");
			method = new cls_method.dlg_method(this.specify_screensaver_delay);
			e_methods.add("specify_screensaver_delay", ref method, "Définir le délai pour l'économiseur d'écran", "Aucun");

			// enable_screensaver must already be assigned by declare_properties, otherwise this
			// call throws a NullReferenceException.
			enable_screensaver.declare_methods(ref e_methods);
		}

		public void set_remaining_minutes(object e_param, object e_param2)
		{
			int value;

			// The dialog allows 5 to 240 minutes in steps of 5. Only a positive result is applied;
			// for example 30 sets shutdown_date to now plus 30 minutes and remaining_minutes to
			// 30.
			value = cls_binder.dialog_manager.show_numeric("Nombre de minute avant extinction automatique", 5, 240, remaining_minutes.value, "min", 5);
			if (value > 0)
			{
				shutdown_date.value = DateTime.Now.AddMinutes(value);
				remaining_minutes.value = value;
			}
		}

		/// <summary>
		/// The position of each entry is the id saved in preferences and switched on in tim_Tick,
		/// so reordering the list changes what stored ids mean.
		/// </summary>
		private static ArrayList get_actions()
		{
			ArrayList list = new ArrayList();

			list.Add("Eteindre l'ordinateur");
			list.Add("Mettre en veille l'ordinateur");
			list.Add("Quitter Domotix");
			list.Add("Simplement me prévenir");
			return list;
		}

		public void set_action_to_perform(object e_param, object e_param2)
		{
			ArrayList list = get_actions();

			int n = cls_binder.dialog_manager.show_choice("Action à réaliser", list);

			// A negative index means no choice was made. The chosen id is saved, so the action and
			// the text shown stay the same after a restart.
			if (n >= 0)
			{
				this.action_to_perform_id = n;
				this.action_to_perform.value = list[n].ToString();
				pref.set_param("action_to_perform", n.ToString());
				pref.save();
			}
		}

		public void toggle_enable(object e_param, object e_param2)
		{
			bool result = cls_binder.dialog_manager.show_yes_no("Souhaitez vous activer la planification ?");

			// Enabling with no countdown asks for one first. If that dialog is cancelled, the plan
			// stays disabled.
			if (result && this.remaining_minutes.value == 0)
			{
				set_remaining_minutes(null, null);
				result = this.remaining_minutes.value > 0;
			}

			this.is_enabled.value = result;
		}

		public void toggle_enable_autoshutdown(object e_param, object e_param2)
		{
			bool result = cls_binder.dialog_manager.show_yes_no("Souhaitez vous activer l'extinction automatique ?");

			// The evt_value_has_changed handler attached through the property setter is what
			// writes this value to preferences.
			enable_auto_shutdown.value = result;
		}

		public void specify_auto_shutdown_delay(object e_param, object e_param2)
		{
			int value;

			value = cls_binder.dialog_manager.show_numeric("Nombre de minute avant extinction automatique", 5, 240, auto_shutdown_delay.value, "min", 5);

			if (value > 0)
			{
				auto_shutdown_delay.value = value;
			}
		}

		public void specify_screensaver_delay(object e_param, object e_param2)
		{
			int value;

			value = cls_binder.dialog_manager.show_numeric("Nombre de minute avant Economiseur", 5, 240, screensaver_delay.value, "min", 5);

			if (value > 0)
			{
				screensaver_delay.value = value;
			}
		}

		public override void declare_properties(ref col_properties e_properties)
		{
			cls_property prop;
			cls_property_boolean bool_prop;
			cls_property_integer int_prop;

			is_enabled = new cls_property_boolean("is_enabled", this.module_name);
			prop = is_enabled;
			e_properties.add(ref prop);

			shutdown_date = new cls_property_date("shutdown_date", this.module_name);
			prop = shutdown_date;
			e_properties.add(ref prop);

			remaining_minutes = new cls_property_integer("remaining_minutes", this.module_name);
			prop = remaining_minutes;
			e_properties.add(ref prop);

			action_to_perform = new cls_property_string("action_to_perform", this.module_name);
			this.action_to_perform.value = "Non défini";
			prop = action_to_perform;
			e_properties.add(ref prop);

			// Each property is passed to add by ref and then assigned back through the setter, so
			// if add hands back another instance, the field and its change handler follow that
			// instance.
			enable_auto_shutdown = new cls_property_boolean("enable_auto_shutdown", this.module_name);
			bool_prop = enable_auto_shutdown;
			e_properties.add(ref bool_prop);
			this.enable_auto_shutdown = bool_prop;

			auto_shutdown_delay = new cls_property_integer("auto_shutdown_delay", this.module_name);
			int_prop = auto_shutdown_delay;
			e_properties.add(ref int_prop);
			this.auto_shutdown_delay = int_prop;

			enable_screensaver = new cls_property_boolean("enable_screensaver", this.module_name);
			bool_prop = enable_screensaver;
			e_properties.add(ref bool_prop);
			this.enable_screensaver = bool_prop;

			screensaver_delay = new cls_property_integer("screensaver_delay", this.module_name);
			int_prop = screensaver_delay;
			e_properties.add(ref int_prop);
			this.screensaver_delay = int_prop;

			// Must run after every property above exists, because load_pref assigns values to all
			// of them.
			load_pref();
		}

		private void load_pref()
		{
			// Binary comparison: only the exact text "True", as the change handlers write it,
			// enables the feature.
			enable_auto_shutdown.value = Operators.CompareString(pref.get_param("enable_auto_shutdown"), "True", false) == 0;
			// Conversions.ToInteger throws if the stored text is not numeric.
			auto_shutdown_delay.value = Conversions.ToInteger(pref.get_param("auto_shutdown_delay"));
			enable_screensaver.value = Operators.CompareString(pref.get_param("enable_screensaver"), "True", false) == 0;
			screensaver_delay.value = Conversions.ToInteger(pref.get_param("screensaver_delay"));
			// An empty value means no action was ever chosen, so the "Non défini" text and id 0
			// are kept.
			if (pref.get_param("action_to_perform") != "")
			{
				action_to_perform_id = Conversions.ToInteger(pref.get_param("action_to_perform"));
				// A stored id outside 0 to 3 makes the list index throw.
				action_to_perform.value = get_actions()[action_to_perform_id].ToString();
			}
		}

		public override void create_objects()
		{
			base.create_objects();

			pref.add_parameter("enable_auto_shutdown", "False", DomotixTools.cls_pref.enum_parameter_type.boolean, "Activer la fermeture automatique sur inactivite", "", false, "", "Tous");
			pref.add_parameter("auto_shutdown_delay", "120", DomotixTools.cls_pref.enum_parameter_type.integer, "Delai d'inactivite avant fermeture", "", false, "", "Tous");
			pref.add_parameter("enable_screensaver", "False", DomotixTools.cls_pref.enum_parameter_type.boolean, "Activer l'economiseur d'écran", "", false, "", "Tous");
			// The empty default is the case load_pref treats as no saved action.
			pref.add_parameter("action_to_perform", "", DomotixTools.cls_pref.enum_parameter_type.integer, "Action planifiee", "", false, "", "Tous");
			pref.add_parameter("screensaver_delay", "5", DomotixTools.cls_pref.enum_parameter_type.integer, "Delai d'inactivite avant d'afficher l'economiseur d'ecran", "", false, "", "Tous");

			pref.save();
		}

		private void tim_Tick(object state)
		{
			// Before shutdown_date the remaining whole minutes come from DateDiff; once the date
			// is reached or passed the count is 0.
			if (DateTime.Compare(DateTime.Now, this.shutdown_date.value) < 0)
			{
				remaining_minutes.value = (int)DateAndTime.DateDiff(DateInterval.Minute, DateTime.Now, this.shutdown_date.value);
			}
			else
			{
				remaining_minutes.value = 0;
			}

			// A zero count acts only when the plan is enabled, and is_enabled is cleared first, so
			// the action runs once rather than on every following tick.
			if (remaining_minutes.value == 0)
			{
				if (this.is_enabled.value)
				{
					is_enabled.value = false;
					remaining_minutes.value = 0;
					switch (action_to_perform_id)
					{
						case 0:
							// The application is told to quit before the computer is told to shut
							// down.
							cls_binder.execute("navigator.quit_domotix", "", null);
							cls_binder.execute("domotix_computer.shutdown_computer", "", null);
							break;
						case 1:
							cls_binder.execute("domotix_computer.sleep_computer", "", null);
							break;
						case 2:
							cls_binder.execute("navigator.quit_domotix", "", null);
							break;
						case 3:
							cls_binder.dialog_manager.show_info("Vous avez demandé à être prévenu. C'est chose faite :)");
							break;
					}
				}
			}
			else
			{
				// With 1 to 5 minutes left and an action other than the notification, an alert
				// repeats on each tick, so up to five warnings can appear.
				if (this.action_to_perform_id < 3 && this.remaining_minutes.value <= 5)
				{
					string message = "";
					switch (action_to_perform_id)
					{
						case 0:
							message = "Extinction automatique du PC dans " + this.remaining_minutes.value.ToString() + " min";
							break;
						case 1:
							message = "Mise en veille du PC dans " + this.remaining_minutes.value.ToString() + " min";
							break;
						case 2:
							message = "Fermeture de Domotix dans " + this.remaining_minutes.value.ToString() + " min";
							break;
					}
					cls_binder.dialog_manager.show_alert(null, message, 5);
				}
			}

			// Check auto_shutdown
			if (this.enable_auto_shutdown.value)
			{
				try
				{
					cls_property_string last_activity;
					double idle_minutes;
					long ms;

					// last_function_time holds an Environment.TickCount reading in milliseconds,
					// so the difference divided by 60000 is the idle time in minutes; for example
					// 7,260,000 ms gives 121 minutes, which exceeds the default delay of 120.
					last_activity = (cls_property_string)cls_binder.get_property("navigator", "last_function_time");
					ms = Environment.TickCount - Conversions.ToLong(last_activity.value);

					idle_minutes = ms / (1000d * 60);

					// The test is strictly greater, so exactly the delay does not trigger the
					// shutdown.
					if (idle_minutes > this.auto_shutdown_delay.value)
					{
						cls_binder.execute("navigator.quit_domotix", "", null);
						cls_binder.execute("domotix_computer.shutdown_computer", "", null);
					}
				}
				catch (Exception ex)
				{
					cls_log.log(cls_log.enum_log_criticity.error, "Erreur dans le timer d'auto extinction: " + ex.Message);
				}
			}

			// Check auto-screensave
			if (this.enable_screensaver.value)
			{
				cls_property_string last_activity = (cls_property_string)cls_binder.get_property("navigator", "last_function_time");

				// A changed activity value means there was new activity since the screensaver last
				// started, so the idle time is checked again.
				if (Operators.CompareString(last_activity.value, last_screensave_idle_time, false) != 0)
				{
					// The screensaver also needs enable_sleep on the current_playing module to be
					// true.
					bool sleep_enabled = ((cls_property_boolean)cls_binder.get_property("current_playing", "enable_sleep")).value;

					if (sleep_enabled)
					{
						long ms;
						double idle_minutes;

						ms = Environment.TickCount - Conversions.ToLong(last_activity.value);

						idle_minutes = ms / (1000d * 60);

						if (idle_minutes > this.screensaver_delay.value)
						{
							raise_event("start_screensaver", "");
							// The navigator idle time is reset, and the value that triggered this
							// start is recorded so the event is not raised again until activity
							// changes it.
							cls_binder.execute("navigator.reset_idletime", "", "");
							last_screensave_idle_time = last_activity.value;
						}
					}
				}
			}
		}

		public override void Dispose()
		{
			// The timer is disposed before the base module so no further tick runs against a
			// disposed module; nulling it makes a second Dispose skip this step.
			if (this.tim != null)
			{
				tim.Dispose();
				tim = null;
			}

			base.Dispose();
		}

		/// <summary>
		/// Each change handler writes one preference and saves at once, so a change survives a
		/// restart without any other save.
		/// </summary>
		private void auto_shutdown_delay_evt_value_has_changed()
		{
			this.pref.set_param("auto_shutdown_delay", auto_shutdown_delay.value.ToString());
			this.pref.save();
		}

		private void enable_auto_shutdown_evt_value_has_changed()
		{
			// Writes "True" or "False", the exact text load_pref compares against.
			this.pref.set_param("enable_auto_shutdown", enable_auto_shutdown.value ? "True" : "False");
			this.pref.save();
		}

		private void enable_screensaver_evt_value_has_changed()
		{
			this.pref.set_param("enable_screensaver", enable_screensaver.value ? "True" : "False");
			this.pref.save();
		}

		private void screensaver_delay_evt_value_has_changed()
		{
			this.pref.set_param("screensaver_delay", screensaver_delay.value.ToString());
			this.pref.save();
		}

		public override void declare_events(ref col_event e_events)
		{
			base.declare_events(ref e_events);
			// Declares the event that tim_Tick raises when the screensaver idle delay is exceeded.
			e_events.add(this.module_name, "start_screensaver", "Debut de l'écran de veille");
		}
	}
}
