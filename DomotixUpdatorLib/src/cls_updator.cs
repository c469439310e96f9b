/*
 * Builds and compares file manifests to update an installed application from a web server.
 * create_manifest walks the install folder and records each file's relative path with its last
 * write time as XML. check_for_updates downloads the server manifest into TEMP and runs
 * compare_manifest, which writes the files to fetch to files_to_update.xml beside the executable.
 * launch_update must then run on the same instance, because it relies on the files_to_update field
 * that compare_manifest fills; it copies the updater and that list into TEMP and starts the copied
 * updater. apply_update stops running Domotix processes, backs up the install, replaces each
 * listed file by download, reports progress through events and restarts Domotix.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Data;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using DomotixTools;
using System.Windows.Forms;

namespace DomotixUpdatorLib
{
    public class cls_updator
    {
        #region declarations

        /// <summary>
        /// Raised by apply_update after each listed file with the share of rows processed so far,
        /// from 0 to 100.
        /// </summary>
        public delegate void evt_update_progressEventHandler(int e_purcent);
        private event evt_update_progressEventHandler evt_update_progressEvent;
        public event evt_update_progressEventHandler evt_update_progress
        {
            // Add and remove are synchronized so concurrent subscribers do not lose each other's
            // combined delegate; raising code reads the private field and checks it for null
            // first.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { evt_update_progressEvent = (evt_update_progressEventHandler)System.Delegate.Combine(evt_update_progressEvent, value); }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { evt_update_progressEvent = (evt_update_progressEventHandler)System.Delegate.Remove(evt_update_progressEvent, value); }
        }

        /// <summary>
        /// Carries the French progress and error messages that this class reports instead of
        /// throwing.
        /// </summary>
        public delegate void evt_logEventHandler(string e_msg);

        private event evt_logEventHandler evt_logEvent;
        public event evt_logEventHandler evt_log
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                evt_logEvent = (evt_logEventHandler)System.Delegate.Combine(evt_logEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                evt_logEvent = (evt_logEventHandler)System.Delegate.Remove(evt_logEvent, value);
            }
        }

        public delegate void evt_infoEventHandler(string e_msg);
        private event evt_infoEventHandler evt_infoEvent;
        public event evt_infoEventHandler evt_info
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                evt_infoEvent = (evt_infoEventHandler)System.Delegate.Combine(evt_infoEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                evt_infoEvent = (evt_infoEventHandler)System.Delegate.Remove(evt_infoEvent, value);
            }
        }



        /// <summary>
        /// Base URL; a file's download URL is this plus its relative path with forward slashes.
        /// </summary>
        protected string update_url;
        protected string manifest_server_url;
        /// <summary>
        /// Filled by compare_manifest with every server file that is new or whose key differs from
        /// the client's; launch_update does nothing while it is null or empty.
        /// </summary>
        protected col_update_file files_to_update;

        
         /// <summary>
         /// Rows of local target path and URL still to download, produced by compare_manifest and
         /// saved as files_to_update.xml.
         /// </summary>
         private ds_update ds_files_to_update;

        private string exclude_dir;
        
        /// <summary>
        /// A file is skipped by create_manifest when its extension occurs anywhere in this
        /// comma-separated string.
        /// </summary>
        private string exclude_extensions;
        /// <summary>
        /// Manifest dataset shared by all recursive create_manifest calls; it exists only between
        /// the level 0 start and the level 0 write.
        /// </summary>
        private DataSet ds;
        #endregion

        public cls_updator()
        {
            this.exclude_dir = "\\skin";
            this.exclude_extensions = "gif,jpg,jpeg,img,old,bmp,pdb";
            update_url = "http://update-server.example/update";
            // Derived from update_url, so the server manifest sits at the root of the update URL.
            manifest_server_url = this.update_url + "/manifest.xml";
            
        }
        #region création du manifest

 
        /// <summary>
        /// Recursive: e_level 0 is the outer call that resets state and writes the XML, and deeper
        /// levels only add rows to the shared ds; callers should pass 0 or omit it.
        /// </summary>
        public void create_manifest(string e_current_directory, string e_root_directory, string e_manifest_path, int e_level = 0)
        {
            string l_directory, l_file = "", l_ext = "";
            
            ds_manifest.tbl_manifestRow l_draw;
        
            // Only the outer call resets the dataset and deletes any old manifest, so rows from
            // subfolders accumulate in one table.
            if (e_level == 0)
            {
                ds = new ds_manifest();
                if (System.IO.File.Exists(e_manifest_path))
                {
                    System.IO.File.Delete(e_manifest_path);
                }
            }
            foreach (string l_item in System.IO.Directory.GetFiles(e_current_directory))
            {
                l_file = l_item;
                // The extension is the text after the last dot, e.g. "C:\App\lib\x.dll" gives
                // "dll".
                if (l_file.IndexOf(".") > -1)
                {
                    l_ext = l_file.Substring(l_file.LastIndexOf(".") + 1);
                }

                if (l_ext != "" && exclude_extensions.IndexOf(l_ext) == -1)
                {
                    l_draw = (ds_manifest.tbl_manifestRow)ds.Tables[0].NewRow();
                    // Removing the root makes paths relative with a leading backslash, e.g.
                    // "C:\App\lib\x.dll" under root "C:\App" gives "\lib\x.dll", which
                    // compare_manifest later joins to StartupPath and update_url.
                    l_draw.man_file_path = l_file.Replace(e_root_directory, "");
                    // The key is the last write time rendered as a string; compare_manifest treats
                    // any difference in this text as a changed file.
                    l_draw.man_key = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(System.IO.File.GetLastWriteTime(l_file));
                    ds.Tables[0].Rows.Add(l_draw);
                }

            }
            foreach (string l_item in System.IO.Directory.GetDirectories(e_current_directory))
            {
                l_directory = l_item;
                // Folders ending in \skin or \pref, and everything under them, are left out of the
                // manifest.
                if (!l_directory.EndsWith("\\skin") & !l_directory.EndsWith("\\pref"))
                {
                    create_manifest(l_directory, e_root_directory, e_manifest_path, e_level + 1);
                }

            }

            // The write happens only after the whole tree is walked; clearing ds afterwards lets
            // the next outer call start fresh.
            if (e_level == 0)
            {
               
                ds.WriteXml(e_manifest_path);
                ds = null;
            }
        }

        #endregion

        #region verification update
        /// <summary>
        /// e_param is not read. Returns false when the server manifest cannot be downloaded,
        /// otherwise whether compare_manifest queued at least one download.
        /// </summary>
        public bool check_for_updates(object e_param)
        {
            string l_local_manifest = System.Windows.Forms.Application.StartupPath + "\\manifest.xml";
            
            // With no local manifest, one is built from the current install so there is something
            // to compare against.
            if (!System.IO.File.Exists(l_local_manifest))
            {
                create_manifest(System.Windows.Forms.Application.StartupPath,System.Windows.Forms.Application.StartupPath , l_local_manifest,0);
            }
            string l_server_manifest = System.Environment.GetEnvironmentVariable("TEMP") + "\\manifest_serveur.xml";

            if (cls_http.download_file(manifest_server_url, l_server_manifest) == false)
            {
            
                return false;
            }
            
            
            compare_manifest(l_local_manifest, l_server_manifest);
            
            // Counts rows queued for download, not entries in files_to_update, so changed files
            // that are not queued do not count; the client manifest row is added only when other
            // rows exist, so it never makes this true alone.
            return ds_files_to_update.tbl_update.Rows.Count>0;

        }

        /// <summary>
        /// Needs compare_manifest to have run on this instance first.
        /// </summary>
        public void launch_update(object e_param)
        {
            if ((this.files_to_update == null) || (this.files_to_update.Count == 0))
            {
                return;
            }
            string l_tmp_dir = System.Environment.GetEnvironmentVariable("TEMP") + "\\domotix_update";
            // The temp folder is emptied first so files from an earlier run do not mix with this
            // copy.
            if (System.IO.Directory.Exists(l_tmp_dir))
            {
                System.IO.Directory.Delete(l_tmp_dir, true);

            }
            System.IO.Directory.CreateDirectory(l_tmp_dir + "\\");
            
            // A copy failure is logged and the updater is launched anyway.
            try
            {
                System.IO.File.Copy(System.Windows.Forms.Application.StartupPath + "\\DomotixUpdator.exe", l_tmp_dir + "\\DomotixUpdator.exe");
                System.IO.File.Copy(System.Windows.Forms.Application.StartupPath + "\\DomotixUpdatorLib.dll", l_tmp_dir + "\\DomotixUpdatorLib.dll");
                System.IO.File.Copy(System.Windows.Forms.Application.StartupPath + "\\DomotixTools.dll", l_tmp_dir + "\\DomotixTools.dll");
                // files_to_update.xml is copied beside the updater because apply_update reads the
                // list from its own StartupPath.
                System.IO.File.Copy(System.Windows.Forms.Application.StartupPath + "\\files_to_update.xml", l_tmp_dir + "\\files_to_update.xml");
            }
            catch (Exception e)
            {
                if (evt_logEvent != null)
                {
                    evt_logEvent("erreur lors de la copie des fichiers pour lancer la maj: " + e.Message);
                }
            }
            // The current executable path is quoted so a path with spaces reaches the updater as
            // one argument; the call does not wait for the updater to exit.
            Interaction.Shell(l_tmp_dir + "\\DomotixUpdator.exe" + " " + "\"" + System.Windows.Forms.Application.ExecutablePath + "\"", AppWinStyle.NormalFocus, false, -1);
            

        }

        /// <summary>
        /// Returns the local l_files_to_update, which is never assigned, so callers get null; the
        /// results live in the files_to_update field, ds_files_to_update and the XML file.
        /// </summary>
        public col_update_file compare_manifest(string e_manifest_client, string e_manifest_server)
        {

            files_to_update = new col_update_file();
            col_update_file l_files_to_update=null;
            bool l_failure= false;
            
            
            ds_manifest ds_server, ds_client;

            ds_server = new ds_manifest();
            ds_client = new ds_manifest();
            ds_server.ReadXml(e_manifest_server);
            ds_client.ReadXml(e_manifest_client);

           
            cls_update_file l_file;

            foreach (ds_manifest.tbl_manifestRow l_row_server in ds_server.tbl_manifest.Rows)
            {
                
                // Single quotes are doubled to escape them in the DataTable filter, e.g.
                // "\it's.txt" becomes 'it''s.txt'; only the first matching client row is compared.
                ds_manifest.tbl_manifestRow[] l_client_row = (ds_manifest.tbl_manifestRow[])ds_client.tbl_manifest.Select("man_file_path = '" + (l_row_server.man_file_path ?? "").Replace("'", "''") + "'");
                if (l_client_row.Length > 0)
                {
                    if (l_client_row[0].man_key != l_row_server.man_key)
                    {

                        l_file = new cls_update_file();
                        l_file.path = l_row_server.man_file_path;
                        l_file.action = cls_update_file.enum_action.update;
                        this.files_to_update.add(l_file);
                    }
                }
                else
                {
                    
                    // Server files missing from the client manifest are marked for creation; files
                    // present only on the client are never listed.
                    l_file = new cls_update_file();
                    l_file.path = l_row_server.man_file_path;
                    l_file.action = cls_update_file.enum_action.creation;
                    this.files_to_update.add(l_file);
                }
                
            }

            ds_files_to_update = new ds_update();

            string l_ext="";
            foreach (cls_update_file l_update_file in files_to_update)
            {
                if (l_update_file.path.IndexOf(".") > -1)
                {
                    l_ext = l_update_file.path.Substring(l_update_file.path.LastIndexOf(".")+1);
                }

                // l_failure here means the file is queued for download: every dll or exe, and any
                // other file only when it is new; changed files of other types are listed but not
                // downloaded.
                switch(l_ext)
                {
                    case "dll" :
                    case "exe" :
                       l_failure = true;
                        break;
                    default:
                        switch (l_update_file.action)
                            {

                                case cls_update_file.enum_action.creation:
                                    l_failure = true;
                                    break;
                                default:
                                    l_failure = false;
                                    break;

                            }
                        break;
                }

                if (l_failure)
                {

                    string l_path = System.Windows.Forms.Application.StartupPath + l_update_file.path;

                    // The joined path is resolved first, so a relative path that climbs out with
                    // ".." is logged and skipped instead of queued.
                    if (!is_inside_directory(l_path, System.Windows.Forms.Application.StartupPath))
                    {
                        if (evt_logEvent != null)
                        {
                            evt_logEvent("Chemin ignoré hors du répertoire de l'application: " + l_update_file.path);
                        }
                        continue;
                    }

                    // Backslashes become slashes and doubled slashes collapse, e.g. "\lib\x.dll"
                    // gives update_url + "/lib/x.dll".
                    string l_url = this.update_url + l_update_file.path.Replace("\\", "/").Replace("//", "/");
                    
                    ds_update.tbl_updateRow l_row = (ds_update.tbl_updateRow)ds_files_to_update.tbl_update.NewRow();
                    l_row.path = l_path;
                    l_row.url = l_url;
                    ds_files_to_update.tbl_update.Rows.Add(l_row);
                }
                
            }

            // When anything is queued, the server manifest is also downloaded over the local one
            // so that the next check compares against the updated state.
            if (ds_files_to_update.tbl_update.Rows.Count > 0)
            {
                ds_update.tbl_updateRow l_row = (ds_update.tbl_updateRow)ds_files_to_update.tbl_update.NewRow();
                l_row.path = e_manifest_client;
                l_row.url = manifest_server_url;
                ds_files_to_update.tbl_update.Rows.Add(l_row);
            }

            string to_update = System.Windows.Forms.Application.StartupPath + "\\files_to_update.xml";


            // Written even when empty, replacing any previous list.
            ds_files_to_update.WriteXml(to_update);
         

            return l_files_to_update;
        }

        
        /// <summary>
        /// The base gets exactly one trailing backslash so a sibling like "C:\AppOld\x" does not
        /// match base "C:\App"; a path that cannot be resolved counts as outside.
        /// </summary>
        private static bool is_inside_directory(string e_path, string e_base)
        {
            try
            {
                string l_base = Path.GetFullPath(e_base).TrimEnd('\\', '/') + "\\";
                return Path.GetFullPath(e_path).StartsWith(l_base, StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Creates each missing level in turn, e.g. "C:\a\b" checks "C:\", "C:\a\" and "C:\a\b\";
        /// folders that already exist are left alone.
        /// </summary>
        private static void create_arborescence(string e_path)
        {

            string l_tmp_path = null;
            string l_path = e_path;

            foreach (string l_rep in l_path.Split('\\'))
            {
                l_tmp_path += l_rep + "\\";
                if (!System.IO.Directory.Exists(l_tmp_path))
                {

                    System.IO.Directory.CreateDirectory(l_tmp_path);
                }
            }

        }

        
        /// <summary>
        /// Copies the whole install folder to TEMP\domotix_backup; a failure is only logged, so the
        /// update goes on without a backup.
        /// </summary>
        private void backup_domotix(string e_domotix_path)
        {
            string l_backup_dir = System.Environment.GetEnvironmentVariable("TEMP") + "\\domotix_backup";
            try
            {
                cls_files.CopyDirectory(e_domotix_path, l_backup_dir);
            }
            catch (Exception e)
            {
                if (evt_logEvent != null)
                {
                    evt_logEvent("Impossible de faire une copie de sauvegarde de domotix de " + e_domotix_path + " vers " + l_backup_dir + "\r\n" + e.Message);
                }
            }
        }
        #endregion

        #region application

        
        /// <summary>
        /// e_domotix_path is the full path of the Domotix executable; its folder is backed up and
        /// the executable is restarted at the end if it still exists.
        /// </summary>
        public void apply_update(string e_domotix_path)
        {


            System.Diagnostics.Process[] l_processes;

            // The outer loop repeats until no process named Domotix remains, so it blocks for as
            // long as one keeps running or restarting; a failure to close one is logged and the
            // loop retries.
            while ((l_processes = System.Diagnostics.Process.GetProcessesByName("Domotix")).Length > 0)
            {

                foreach (Process l_process in l_processes)
                {
                    try
                    {
                        l_process.CloseMainWindow();
                        l_process.Kill();
                    }
                    catch (Exception e)
                    {
                        if (evt_logEvent != null)
                        {



                            evt_logEvent("Impossible de killer le process domotix : " + e.Message);
                        }
                    }

                }
            }
            
            System.Windows.Forms.Application.DoEvents();
            cls_init_tools.init_tools();

            // Everything before the last backslash, e.g. "C:\Domotix\Domotix.exe" gives
            // "C:\Domotix".
            string l_domotix_directory = e_domotix_path.Substring(0,e_domotix_path.LastIndexOf("\\"));

            backup_domotix(l_domotix_directory);

            ds_update l_files_to_update = new ds_update();

            string l_xml_file_update = System.Windows.Forms.Application.StartupPath + "\\files_to_update.xml";
            // Without the list nothing is changed, though the processes were already stopped and
            // the backup already taken.
            if (!System.IO.File.Exists(l_xml_file_update))
            {
                if (evt_logEvent != null)
                {
                    evt_logEvent("##Erreur: Impossible de localiser le fichier de mise à jour ici: " + l_xml_file_update + "\r\nLa mise à jour est abandonnée");
                }
                return;
            }



            l_files_to_update.ReadXml(l_xml_file_update);

            int l_downloaded = 0;
            // Each row is handled on its own: save the old file, delete it, make sure its folder
            // exists, download, and restore on failure.
            foreach(ds_update.tbl_updateRow l_row in l_files_to_update.tbl_update.Rows)
            {
                string l_old = l_row.path + ".old";
                bool l_saved = false;

                try
                {
                    if (System.IO.File.Exists(l_row.path))
                    {
                        // The .old copy is the rollback source; l_saved is set only after it
                        // succeeds, so no restore is tried from a copy that was never made.
                        System.IO.File.Copy(l_row.path, l_old, true);
                        l_saved = true;
                        System.IO.File.Delete(l_row.path);
                        if (evt_logEvent != null)
                        {
                            evt_logEvent("Suppression de " + l_row.path);
                        }
                    }
                    else {
                        if (evt_logEvent != null)
                        {
                            evt_logEvent("Pas besoin de supprimer " + l_row.path);
                        }
                    }
                }
                catch (Exception e)
                {
                    if (this.evt_logEvent != null)
                    {
                        this.evt_logEvent("Impossible de supprimer " + l_row.path + ": " + e.Message);
                    }
                }

                

                // The folder is the path up to its last backslash, recreated in case the file is
                // new in a folder that does not exist yet.
                string l_directory = l_row.path.Substring(0, l_row.path.LastIndexOf("\\"));

                try
                {
                    create_arborescence(l_directory);
                }
                catch (Exception)
                {
                    if (this.evt_logEvent != null)
                    {
                        this.evt_logEvent("Impossible de recréer l'arborescence " + l_directory);
                    }
                }

                if (!cls_http.download_file(l_row.url, l_row.path))
                {
                    if (evt_logEvent != null)
                    {
                        evt_logEvent("Impossible de télécharger le fichier" + l_row.url + "\r\nvers\r\n" + l_row.path);
                    }
                    // On a failed download the previous version comes back from .old; a file that
                    // did not exist before stays missing.
                    if (l_saved)
                    {
                        try
                        {
                            System.IO.File.Copy(l_old, l_row.path, true);
                        }
                        catch (Exception e)
                        {
                            if (evt_logEvent != null)
                            {
                                evt_logEvent("Impossible de restaurer " + l_row.path + ": " + e.Message);
                            }
                        }
                    }
                }
                else
                {
                    if (evt_logEvent != null)
                    {
                        evt_logEvent("Téléchargement de " + l_row.path);
                    }
                }
                // Counted whether or not the download worked, so progress reaches 100; e.g. with 3
                // rows it reports 33, 67 and 100.
                l_downloaded += 1;
                if (this.evt_update_progressEvent != null)
                {
                    this.evt_update_progressEvent((int)Math.Round((double)l_downloaded/(double)l_files_to_update.tbl_update.Rows.Count*(double)100));
                }
            }

            // A missing executable is logged and Domotix is not restarted.
            if (!System.IO.File.Exists(e_domotix_path))
            {
                if (evt_logEvent != null)
                {
                    evt_logEvent("Impossible de localiser Domotix pour le redémarrer.\r\n" + e_domotix_path);
                }
                return;
            }
            if (evt_logEvent != null)
            {
                evt_logEvent("Relance Domotix");
            }
            Interaction.Shell(e_domotix_path, AppWinStyle.NormalFocus, false, -1);
            
          
        }

        #endregion
    }
}
