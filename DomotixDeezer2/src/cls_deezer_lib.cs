/*
 * Reads songs from a local Access database in the given directory, unpacking it from a zip there
 * first when only the zip exists. The constructor opens one OLE DB connection that is kept for the
 * object's life. search and get_info share that connection and the dr reader field, and each
 * closes the reader before returning. finish closes the connection, after which neither query can
 * run.
 */
using System.Data.OleDb;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;


namespace DomotixDeezer2
{
    public class cls_deezer_lib
    {

        private string db_path;
        private OleDbConnection cn;
        private OleDbDataReader dr;

        public cls_deezer_lib(string e_directory)
        {
            // e_directory is passed without a trailing separator; the backslash is added here.
            db_path = e_directory + "\\deezer.mdb";
            //'le zip est il présent?
            if (System.IO.File.Exists(db_path) == false)
            {
                string t_zip_path = e_directory + "\\deezer.zip";
                if (System.IO.File.Exists(t_zip_path))
                {
                    //'décompacter
                    ZalviVo.cls_binder.dialog_manager.show_wait("Décompactage de la BD Deezer en cours...");
                    DomotixTools.cls_zip.unzip(t_zip_path, e_directory);
                    ZalviVo.cls_binder.dialog_manager.close_wait();
                }
            }
            try
            {
                // If opening fails, the user is only told, and cn is left unopened, so later
                // queries fail when they run.
                cn = new OleDbConnection("Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:Database Locking Mode=1;"
                    + "Data Source=\"" + db_path + "\";"
                    + "Mode=Share Deny None;"
                    + "Jet OLEDB:Engine Type=5;"
                    + "Provider=\"Microsoft.Jet.OLEDB.4.0\";"
                    + "Jet OLEDB:System database=;"
                    + "Jet OLEDB:SFP=False;"
                    + "persist security info=False;"
                    + "Extended Properties=;"
                    + "Jet OLEDB:Compact Without Replica Repair=False;"
                    + "Jet OLEDB:Encrypt Database=False;"
                    + "Jet OLEDB:Create System Database=False;"
                    + "Jet OLEDB:Don't Copy Locale on Compact=False;"
                    + "User ID=Admin;"
                    + "Jet OLEDB:Global Bulk Transactions=1");
                cn.Open();
            }
            catch (Exception ex)
            {
                ZalviVo.cls_binder.dialog_manager.show_info("Impossible de se connecter à la bd de deezer");
            }
        }
        public void finish()
        {
            cn.Close();
            cn = null;
        }

        public col_song search(string e_txt)
        {
            OleDbCommand cmd;
            col_song o_songs = new col_song();
            // The same %text% pattern is bound to both placeholders. OLE DB matches ? by position,
            // so the names given are not used and the order must follow the SQL.
            e_txt = "%" + e_txt + "%";
            cmd = new OleDbCommand();
            cmd.Connection = cn;
            cmd.CommandText = "select * from tbl_song where title like ? OR artist like ?";
            cmd.Parameters.AddWithValue("@title", e_txt);
            cmd.Parameters.AddWithValue("@artist", e_txt);
            // For example, "love" matches any song whose title or artist contains it. An empty
            // string gives "%%" and lists every song.
            dr = cmd.ExecuteReader();
            while (dr.Read() == true)
            {
                cls_song o_song = new cls_song();
                o_song.artist = dr["artist"].ToString();
                o_song.title = dr["title"].ToString();
                o_song.album = dr["album"].ToString();
                // id is read as text and parsed back to an int.
                o_song.id = Conversions.ToInteger(dr["id"].ToString());
                o_songs.add(o_song);
            }
            dr.Close();
            return o_songs;
        }

        public cls_song get_info(int e_id)
        {
            OleDbCommand cmd = null;
            cls_song o_song = new cls_song();
            cmd = new OleDbCommand();
            cmd.Connection = cn;
            cmd.CommandText = "select * from tbl_song where id = " + e_id;
            dr = cmd.ExecuteReader();
            // When no row has this id, an empty cls_song comes back, with id 0 and null strings.
            if (dr.Read() == true)
            {
                o_song.artist = dr["artist"].ToString();
                o_song.title = dr["title"].ToString();
                o_song.album = dr["album"].ToString();
                o_song.id = Conversions.ToInteger(dr["id"].ToString());
            }
            dr.Close();
            return o_song;
        }
    }
}
