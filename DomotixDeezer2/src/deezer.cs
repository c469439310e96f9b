/*
 * Player module that plays songs from the local song database through the embedded web control.
 * Searches fill list_search, and chosen ids are copied into playlist. playlist is saved to
 * playlist.xml in the preferences directory after each change and reloaded at startup. Playing
 * writes a page for the song id and opens it in ctrl, whose song-end event moves to the next
 * entry. current_pos is the shared index into playlist used by play, next and previous.
 * declare_properties must run before declare_methods, which uses list_search and playlist.
 * create_objects must run before any search or play, since it creates obj_lib and loads
 * html_model.
 */
using System;
using ZalviVo.DomotixModules;
using ZalviVo.DomotixMethods;
using ZalviVo.DomotixProperties;
using DomotixTools;
using ZalviVo;
using PeldaVan;
using ZalviVo.DomotixDatasets;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace DomotixDeezer2
{
    using System.Windows.Forms;

    public class deezer : cls_module_player
    {

        private cls_deezer_lib obj_lib;

        private cls_property_list list_search;
        private cls_property_control deezer_ctrl;
        private ctrl_deezer _ctrl;
        private string html_model;
        private string html_path;
        private cls_property_list playlist;
        private ds_playlist ds;
        private string xml_path;
        /// <summary>
        /// Index into playlist of the song being played; play reads the now-playing fields from
        /// this row.
        /// </summary>
        private int current_pos;

        /// <summary>
        /// Background thread for the current cover lookup, replaced at each play.
        /// </summary>
        private System.Threading.Thread t_picture;

        private ctrl_deezer ctrl
        {
            get
            {
                return _ctrl;
            }

            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set
            {
                // The song-end handler is moved from the old control to the new one, so assigning
                // ctrl never leaves a replaced control subscribed.
                if ((_ctrl != null))
                {
                    _ctrl.evt_song_ended -= ctrl_evt_song_ended;
                }
                _ctrl = value;
                if ((_ctrl != null))
                {
                    _ctrl.evt_song_ended += ctrl_evt_song_ended;
                }
            }
        }

        public deezer(string e_module_directory, string e_pref_directory)
            : base("deezer", e_module_directory, e_pref_directory)
        {
            current_pos = 0;
        }

        /// <summary>
        /// Each command is a delegate registered under its name with a French description and a
        /// parameter hint. The two lists then add their own commands, and the base class adds its
        /// own.
        /// </summary>
        public override void declare_methods(ref col_methods e_methods)
        {
            cls_method.dlg_method o_method;

            o_method = new cls_method.dlg_method(search);
            e_methods.add("search", ref o_method, "Rechercher une chanson", "aucun");
            o_method = new cls_method.dlg_method(add_to_playlist);
            e_methods.add("add_to_playlist", ref o_method, "Ajouter un elt a la playlist", "Id de la chanson");
            o_method = new cls_method.dlg_method(clear_playlist);
            e_methods.add("clear_playlist", ref o_method, "Vider la playlist", "Aucun");
            o_method = new cls_method.dlg_method(play_from_playlist);
            e_methods.add("play_from_playlist", ref o_method, "Jouer un elt de la playlist", "Position de l'élément");
            o_method = new cls_method.dlg_method(add_all_to_playlist);
            e_methods.add("add_all_to_playlist", ref o_method, "Ajouter tous les titres de la recherche a la playlist", "Aucun");

            list_search.declare_methods(ref e_methods);
            playlist.declare_methods(ref e_methods);

            base.declare_methods(ref e_methods);
        }

        public void search(object e_param, object e_param2)
        {
            col_song o_songs;
            // An empty or null entry returns before the wait dialog is shown.
            string t_search = cls_binder.dialog_manager.show_keyboard("Rechercher une chanson", "");

            if (string.IsNullOrEmpty(t_search))
            {
                return;
            }

            cls_binder.dialog_manager.show_wait("Recherche en cours...");
            o_songs = obj_lib.search(t_search);
            // Results replace the previous list, and update_your_target is called once, after all
            // items are added.
            list_search.clear();
            foreach (cls_song o_song in o_songs)
            {
                cls_listview_data o_data = new cls_listview_data();
                o_data.add_info("list_item_artist", o_song.artist);
                o_data.add_info("list_item_title", o_song.title);
                o_data.add_info("list_item_album", o_song.album);
                o_data.add_info("list_item_id", o_song.id);
                list_search.add_item(ref o_data, true);
            }
            list_search.update_your_target();
            cls_binder.dialog_manager.close_wait();
        }

        public override void declare_properties(ref col_properties e_properties)
        {
            list_search = new cls_property_list("list_search", module_name);
            e_properties.add(ref  list_search);
            // The control goes by ref to cls_property_control, which may hand back another
            // instance. Assigning it through ctrl again keeps the song-end handler on whichever
            // control is kept.
            ctrl = new ctrl_deezer();
            Control o_ctrl = ctrl;
            deezer_ctrl = new cls_property_control("deezer_ctrl", module_name, ref o_ctrl);
            ctrl = (ctrl_deezer)o_ctrl;
            e_properties.add(ref deezer_ctrl);

            playlist = new cls_property_list("playlist", module_name);
            e_properties.add(ref  playlist);

            base.declare_properties(ref e_properties);

            ds = new ds_playlist();
            // pref_directory is joined with no separator, so it must end with one.
            xml_path = pref_directory + "playlist.xml";
            if (System.IO.File.Exists(xml_path))
            {
                ds.ReadXml(xml_path);
                load_playlist();
            }
            else
            {
                // When there is no saved playlist, the empty dataset is written so the file exists
                // for later loads.
                ds.WriteXml(xml_path);
            }
        }

        public override void create_objects()
        {
            obj_lib = new cls_deezer_lib(module_directory);
            // module_directory must also end with a separator here, while cls_deezer_lib adds its
            // own backslash.
            string t_path = module_directory + "model_deezer.html";
            if (System.IO.File.Exists(t_path))
            {
                System.IO.StreamReader s_model = new System.IO.StreamReader(t_path);
                html_model = s_model.ReadToEnd();
                s_model.Close();
            }
            else
            {
                // Without the model file, html_model stays null, and play needs it to build the
                // page.
                cls_log.log(cls_log.enum_log_criticity.error, "Le modele html pour deezer n'est pas disponible à cet emplacement: " + t_path);
            }

            html_path = module_directory + "deezer.html";
        }

        public void play_from_playlist(object e_param, object e_param2)
        {
            // A non-numeric or out-of-range position is ignored: with 3 entries, only 0 to 2 are
            // played. current_pos is set before play, which reads the titles from that row.
            if (Information.IsNumeric(e_param) == false)
            {
                return;
            }
            int i_pos = Conversions.ToInteger(e_param);
            if (i_pos < 0 | i_pos >= playlist.count.value)
            {
                return;
            }
            current_pos = i_pos;
            play(playlist.value[current_pos].get_info("list_item_id"), null);

        }

        /// <summary>
        /// Plays the song whose id is e_param, the one at current_pos in the playlist: the player
        /// page (model_deezer.html, its {id} replaced) is written to deezer.html and opened in the
        /// control, which then watches for the song's end, and the song is shown as now playing
        /// with its cover looked for. Without an id, the song at current_pos is played.
        /// </summary>
        public override void play(object e_param, object e_param2)
        {
            if (Information.IsNumeric(e_param) == false)
            {
                // A non-numeric id, such as null, replays the entry at current_pos; with an empty
                // playlist nothing happens.
                play_from_playlist(current_pos, null);
                return;
            }
            base.play(e_param, e_param2);
            System.IO.File.WriteAllText(html_path, html_model.Replace("{id}", e_param.ToString()));
            object o_url = html_path;
            ctrl.Navigate2(o_url);
            ctrl.enable_progress();
            // The titles come from playlist[current_pos], not from e_param, so a caller passing
            // its own id must first set current_pos to that row.
            cls_listview_data o_data = playlist.value[current_pos];
            current_title.value = Conversions.ToString(o_data.get_info("list_item_title"));
            current_author.value = Conversions.ToString(o_data.get_info("list_item_artist"));
            current_album.value = Conversions.ToString(o_data.get_info("list_item_album"));
            is_pause.value = false;
            is_stop.value = false;
            is_playing.value = true;
            launch_picture_thread();
        }

        public override void next(object e_param, object e_param2)
        {

            // Wraps to 0 after the last entry: with 3 entries, position 2 goes to 0. An empty
            // playlist gives 0, which play_from_playlist rejects.
            if (current_pos < playlist.value.Count - 1)
            {
                current_pos = current_pos + 1;
            }
            else
            {
                current_pos = 0;
            }

            play_from_playlist(current_pos, null);
        }

        public override void pause(object e_param, object e_param2)
        {
            // Simulates a click at (25,25) inside the control when not stopped; is_pause is not
            // changed here.
            if (is_stop.value == false)
            {
                System.Drawing.Point o_p = new System.Drawing.Point(25, 25);
                ctrl.click_at(o_p);
            }
        }

        public override void previous(object e_param, object e_param2)
        {
            if (current_pos > 0)
            {
                current_pos = current_pos - 1;
            }
            else
            {
                // Wraps from 0 to the last entry. On an empty playlist this gives -1, which
                // play_from_playlist rejects.
                current_pos = playlist.value.Count - 1;
            }
            play_from_playlist(current_pos, null);
        }

        public override void stop(object e_param, object e_param2)
        {
            // The timer stops first, so no song-end event fires while the page is left. The blank
            // page is loaded only when something was playing.
            ctrl.disable_progress();
            if (is_playing.value == true)
            {
                object o_url = ctrl_web.no_page_url;
                ctrl.Navigate2(o_url);
            }
            is_pause.value = false;
            is_playing.value = false;
            is_stop.value = true;

        }

        public void add_all_to_playlist(object e_param, object e_param2)
        {
            // Each result goes through add_to_playlist, so each one is read again from the
            // database and the playlist file is rewritten once per song.
            foreach (cls_listview_data o_info in this.list_search.value)
            {
                add_to_playlist(o_info.get_info("list_item_id"), null);
            }
        }

        public void add_to_playlist(object e_param, object e_param2)
        {
            if (Information.IsNumeric(e_param) == false)
            {
                return;
            }
            int i_id = Conversions.ToInteger(e_param);
            cls_listview_data o_data;
            // An id missing from the database gives an empty song with id 0, which is still added.
            cls_song o_song = obj_lib.get_info(i_id);
            o_data = new cls_listview_data();
            o_data.add_info("list_item_album", o_song.album);
            o_data.add_info("list_item_artist", o_song.artist);
            o_data.add_info("list_item_title", o_song.title);
            o_data.add_info("list_item_id", o_song.id);
            playlist.add_item(ref o_data, true);
            save_playlist();
        }

        public void clear_playlist(object e_param, object e_param2)
        {
            // Clears both the shown list and the saved file.
            playlist.clear();
            playlist.update_your_target();
            save_playlist();
        }

        private void load_playlist()
        {
            playlist.clear();
            try
            {
                // Rows read before a failure stay in the playlist; the error is only logged.
                foreach (ds_playlist.tbl_playlistRow o_row in ds.tbl_playlist)
                {
                    cls_listview_data o_data = new cls_listview_data();
                    o_data.add_info("list_item_title", o_row.title);
                    o_data.add_info("list_item_artist", o_row.artist);
                    o_data.add_info("list_item_album", o_row.album);
                    o_data.add_info("list_item_id", o_row.id);
                    playlist.add_item(ref o_data, true);
                }
            }
            catch (Exception ex)
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de charger la playlist deezer: " + ex.Message);
            }
        }

        private void save_playlist()
        {
            try
            {
                // The whole table is rebuilt from playlist in order and written out, so on success
                // the file matches the list.
                ds.tbl_playlist.Rows.Clear();
                foreach (cls_listview_data o_data in playlist.value)
                {
                    ds_playlist.tbl_playlistRow o_data_row;
                    o_data_row = (ds_playlist.tbl_playlistRow)ds.tbl_playlist.NewRow();
                    o_data_row.artist = Conversions.ToString(o_data.get_info("list_item_artist"));
                    o_data_row.album = Conversions.ToString(o_data.get_info("list_item_album"));
                    o_data_row.title = Conversions.ToString(o_data.get_info("list_item_title"));
                    o_data_row.id = Conversions.ToLong(o_data.get_info("list_item_id"));
                    ds.tbl_playlist.Rows.Add(o_data_row);
                }
                ds.WriteXml(xml_path);
            }
            catch (Exception ex)
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Impossible de sauvegarder la playlist deezer: " + ex.Message);
            }
        }

        private void ctrl_evt_song_ended()
        {
            // Only advances while playing, so a song-end event after stop is ignored.
            if (is_playing.value == true)
            {
                next(null, null);
            }
        }

        private void launch_picture_thread()
        {
            // The cover is cleared, and any earlier lookup is aborted before a new one starts. The
            // thread is a background thread, so it does not keep the process alive.
            current_cover.value = null;
            if (Information.IsNothing(t_picture) == false)
            {
                t_picture.Abort();
                t_picture = null;
            }

            t_picture = new System.Threading.Thread(get_song_picture);
            t_picture.Name = "thread_rechecher_image_chanson";
            t_picture.IsBackground = true;
            t_picture.Start();
        }

        private void get_song_picture()
        {
            try
            {
                // Reads the now-playing fields when the thread runs, after play has set them.
                current_cover.value = cls_cover.get_cover(current_author.value, current_album.value, current_title.value);
            }
            catch (Exception ex)
            {
                cls_log.log(cls_log.enum_log_criticity.error, "Erreur lors de la recherche de l'image pour la chanson: " + ex.Message);
            }
        }

        public override void Dispose()
        {
            // The database is closed before stop. An error from either is ignored, and if finish
            // throws, stop is skipped.
            try
            {
                obj_lib.finish();
                stop(null, null);
            }
            catch (Exception ex)
            {
            }
        }

        public override bool enable_sleep()
        {
            // Always returns false, whatever the player state.
            return false;

        }
    }
}
