/*
 * Wraps the SpeechLib voice as a host module that speaks text and lets the user pick a voice and
 * speed. declare_properties builds the displayed properties and fills them from the stored prefs;
 * declare_methods then publishes the callable methods, including those of speak_dialog, so it
 * expects declare_properties to have run first. speak hands its text to a background thread that
 * runs t_speak, which builds the voice object once and caches it in oVoice. stop, select_voice and
 * select_speed clear that cache, so the next t_speak rebuilds the voice from the current
 * voice_index, volume and speed prefs, all stored as strings.
 */
using ZalviVo;
using ZalviVo.DomotixMethods;
using ZalviVo.DomotixModules;
using ZalviVo.DomotixProperties;
using DomotixTools;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Threading;

namespace DomotixTextToSpeach
{
    // ------------------------------------------------------------------------
    // Module de parole
    // ------------------------------------------------------------------------
    public class text_to_speach : cls_module
    {
        /// <summary>
        /// t and text are overwritten on every speak call, and each started thread reads text when
        /// t_speak runs.
        /// </summary>
        Thread t;
        string text;
        SpeechLib.SpVoice oVoice;

        // Déclaration des propriétés
        private cls_property_string voice;
        private cls_property_string speed;
        private cls_property_boolean _speak_dialog;
        /// <summary>
        /// When this property object is replaced, the setter moves the change handler from the old
        /// instance to the new one, so a new property never misses the handler and an old one never
        /// keeps it.
        /// </summary>
        private cls_property_boolean speak_dialog
        {
            get
            {
                return _speak_dialog;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_speak_dialog != null)
                {
                    _speak_dialog.evt_value_has_changed -= enable_evt_value_has_changed;
                }

                _speak_dialog = value;
                if (_speak_dialog != null)
                {
                    _speak_dialog.evt_value_has_changed += enable_evt_value_has_changed;
                }
            }
        }

        // Constructeur de la classe
        public text_to_speach(string e_module_directory, string e_pref_directory) : base("text_to_speach", e_module_directory, e_pref_directory)
        {
        }

        // Déclaration des méthodes de l'objet
        public override void declare_methods(ref col_methods e_methods)
        {
            cls_method.dlg_method method = new cls_method.dlg_method(speak);
            e_methods.add("speak", ref method, "parler :)", "texte");
            method = new cls_method.dlg_method(stop);
            e_methods.add("stop", ref method, "Arreter de parler :)", "Aucun");
            method = new cls_method.dlg_method(select_speed);
            e_methods.add("select_speed", ref method, "Sélection de la vitesse", "");
            method = new cls_method.dlg_method(select_voice);
            e_methods.add("select_voice", ref method, "Sélection de la voix", "");

            // Reads speak_dialog, which is only assigned in declare_properties.
            speak_dialog.declare_methods(ref e_methods);
        }

        // Méthode pour parler
        public void speak(object e_param, object e_param2)
        {
            // A null parameter starts no thread. Any other value is spoken as its ToString text.
            if (e_param is object)
            {
                text = e_param.ToString();
                t = new Thread(t_speak);
                // As a background thread it does not keep the process alive on exit.
                t.IsBackground = true;
                t.Priority = ThreadPriority.AboveNormal;
                t.Start();
            }
        }

        // Méthode pour arrêter de parler
        public void stop(object e_param, object e_param2)
        {
            if (oVoice is object)
            {
                try
                {
                    // Purging halts output and releases any blocked speak call, and dropping the
                    // reference forces t_speak to rebuild the voice with current preferences on the next call.
                    oVoice.Speak("", SpeechLib.SpeechVoiceSpeakFlags.SVSFPurgeBeforeSpeak | SpeechLib.SpeechVoiceSpeakFlags.SVSFlagsAsync);
                    // This runs only when a voice has already been built, because before the first
                    // t_speak there is nothing to purge.
                    oVoice = null;
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    ProjectData.ClearProjectError();
                }
            }
        }

        // Méthode pour sélectionner la voix
        public void select_voice(object e_param, object e_param2)
        {
            // This local voice only lists the installed voices and shadows the cached field, which
            // is cleared later through this.oVoice.
            var oVoice = new SpeechLib.SpVoiceClass();
            var installedVoices = oVoice.GetVoices("", "");

            var listeVoix = new ArrayList();
            var loopTo = installedVoices.Count - 1;

            for (int i = 0; i <= loopTo; i++)
            {
                // Each voice is listed by its description, so the chosen list position is the same
                // index that t_speak passes to GetVoices().Item.
                listeVoix.Add(installedVoices.Item(i).GetDescription(0));
            }

            int resultat = cls_binder.dialog_manager.show_choice("Sélectionnez la voix", listeVoix);

            // A negative result leaves the prefs and the cached voice unchanged.
            if (resultat >= 0)
            {
                pref.set_param("voice_index", Conversions.ToString(resultat));
                pref.save();
                this.oVoice = null;

                // The name is read back through the saved pref, so the displayed value matches
                // what t_speak will use.
                voice.value = Conversions.ToString(GetVoiceName(Conversions.ToInteger(pref.get_param("voice_index"))));
            }
        }

        // Méthode pour sélectionner la vitesse
        public void select_speed(object e_param, object e_param2)
        {
            var collection = new ArrayList();
            collection.Add("Très lent");
            collection.Add("Lent");
            collection.Add("Normal");
            collection.Add("Rapide");
            collection.Add("Très rapide");

            int resultat = cls_binder.dialog_manager.show_choice("Sélectionner la vitesse", collection);

            if (resultat >= 0)
            {
                // The five labels map to rates -3, -1, 0, 1 and 3. For example, choosing "Rapide"
                // (index 3) stores "1". load_pref applies the reverse mapping at startup.
                switch (resultat)
                {
                    case 0:
                        {
                            pref.set_param("speed", Conversions.ToString(-3));
                            break;
                        }

                    case 1:
                        {
                            pref.set_param("speed", Conversions.ToString(-1));
                            break;
                        }

                    case 2:
                        {
                            pref.set_param("speed", Conversions.ToString(0));
                            break;
                        }

                    case 3:
                        {
                            pref.set_param("speed", Conversions.ToString(1));
                            break;
                        }

                    case 4:
                        {
                            pref.set_param("speed", Conversions.ToString(3));
                            break;
                        }
                }

                pref.save();
                oVoice = null;

                // The property shows the label and not the numeric rate. For example, index 0
                // shows "Très lent".
                speed.value = Conversions.ToString(collection[resultat]);
            }
        }

        // Déclaration des propriétés de l'objet
        public override void declare_properties(ref col_properties e_properties)
        {
            voice = new cls_property_string("voice", module_name);
            e_properties.add(ref voice);

            speak_dialog = new cls_property_boolean("speak_dialog", module_name);
            // A property cannot be passed by ref, so a local goes to add. Writing it back through
            // the setter re-hooks the handler if add handed back a different instance.
            var speakDialogProperty = speak_dialog;
            e_properties.add(ref speakDialogProperty);
            speak_dialog = speakDialogProperty;

            speed = new cls_property_string("speed", module_name);
            e_properties.add(ref speed);

            // Must run after all three properties exist, because load_pref writes to each of them.
            load_pref();
        }

        // Méthode peut permettant de créer les objets du module
        public override void create_objects()
        {
            // These are the defaults. The speed default of -1 matches the "Lent" label in
            // load_pref, and volume is only ever read in t_speak.
            pref.add_parameter("voice_index", "0", cls_pref.enum_parameter_type.integer, "Index de la voix à utiliser", "", true, "", "Tous");
            pref.add_parameter("speak_dialog", "True", cls_pref.enum_parameter_type.boolean, "Activer la voix ?", "", true, "", "Tous");
            pref.add_parameter("speed", "-1", cls_pref.enum_parameter_type.integer, "Vitesse d'élocution (-10 à 10)", "", true, "", "Tous");
            pref.add_parameter("volume", "100", cls_pref.enum_parameter_type.integer, "Volume d'élocution (0 à 100)", "", true, "", "Tous");

            pref.save();
        }

        // Méthode pour thread de parole
        public void t_speak()
        {
            // The voice object is built once and reused; voice, volume and speed prefs are read
            // only here, so changes to them take effect once stop or a new choice clears oVoice.
            SpeechLib.SpVoice currentVoice = oVoice;
            if (currentVoice is null)
            {
                currentVoice = new SpeechLib.SpVoiceClass();

                // Only the upper bound is checked. For example, voice_index 5 with 3 voices
                // installed falls back to the first voice, Item(0).
                if (Conversions.ToInteger(pref.get_param("voice_index")) < currentVoice.GetVoices("", "").Count)
                {
                    currentVoice.Voice = currentVoice.GetVoices("", "").Item(Conversions.ToInteger(pref.get_param("voice_index")));
                }
                else
                {
                    currentVoice.Voice = currentVoice.GetVoices("", "").Item(0);
                }

                currentVoice.Volume = Conversions.ToInteger(pref.get_param("volume"));
                currentVoice.Priority = SpeechLib.SpeechVoicePriority.SVPAlert;
                currentVoice.Rate = Conversions.ToInteger(pref.get_param("speed"));
                // The voice is cached only after it is fully set up, so a later call reuses these
                // settings.
                oVoice = currentVoice;
            }
            // This is a synchronous call, so it blocks this background thread until speech ends or
            // stop purges it.
            currentVoice.Speak(text, SpeechLib.SpeechVoiceSpeakFlags.SVSFPurgeBeforeSpeak);
        }

        // Méthode pour charger les paramètres
        private void load_pref()
        {
            // Matches the exact "True" string that enable_evt_value_has_changed writes. Any other
            // stored text reads as false.
            speak_dialog.value = pref.get_param("speak_dialog") == "True";

            var speedValue = pref.get_param("speed");

            // Only the five rates that select_speed produces have a label. Any other stored speed,
            // such as a hand-edited 5, leaves speed.value unchanged.
            if (speedValue == Conversions.ToString(-3))
            {
                speed.value = "Très lent";
            }
            else if (speedValue == Conversions.ToString(-1))
            {
                speed.value = "Lent";
            }
            else if (speedValue == Conversions.ToString(0))
            {
                speed.value = "Normal";
            }
            else if (speedValue == Conversions.ToString(1))
            {
                speed.value = "Rapide";
            }
            else if (speedValue == Conversions.ToString(3))
            {
                speed.value = "Très rapide";
            }

            voice.value = Conversions.ToString(GetVoiceName(Conversions.ToInteger(pref.get_param("voice_index"))));
        }

        // Méthode pour enregistrer les paramètres (stub vide)
        private void save_pref()
        {
        }

        // Méthode pour récupérer le nom de la voix 
        private object GetVoiceName(int voiceIndex)
        {
            // If listing voices or reading the description throws, the exception is swallowed and
            // the empty string is returned.
            string retour = "";

            try
            {
                var oVoice = new SpeechLib.SpVoiceClass();
                var installedVoices = oVoice.GetVoices("", "");
                retour = installedVoices.Item(voiceIndex).GetDescription(0);
                oVoice = null;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }

            return retour;
        }

        // Méthode lors du changement de la Pref activer
        private void enable_evt_value_has_changed()
        {
            // Persists the new flag as "True" or "False" and saves at once, so load_pref restores
            // it on the next start.
            pref.set_param("speak_dialog", Conversions.ToString(Interaction.IIf(speak_dialog.value, "True", "False")));
            pref.save();
        }
    }
}
