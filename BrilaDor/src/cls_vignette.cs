/*
 * Stores and retrieves 110x80 JPEG thumbnails of image files in a Jet (Access) table keyed by file
 * path. The constructor opens one connection that every method reuses, and the methods share the
 * cmd field, so calls must not overlap. get_thumb reads a stored thumbnail and, when none exists,
 * builds one with create_thumb and reads it back.
 */
using System;
using System.Data.OleDb;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;

namespace BrilaDor
{
	public class cls_vignette
	{
		private string db_path;
		private OleDbConnection cn;
		private OleDbCommand cmd;
		
		public cls_vignette(string e_directory)
		{
			// e_directory is joined directly, so it must end with a path separator.
			db_path = e_directory + "picture_thumb.mdb";
			try
			{
				cn = new OleDbConnection("Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:Database Locking Mode=1;Data Source=\"" + db_path + "\";Mode=Share Deny None;Jet OLEDB:Engine Type=5;Provider=\"Microsoft.Jet.OLEDB.4.0\";Jet OLEDB:System database=;Jet OLEDB:SFP=False;persist security info=False;Extended Properties=;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;User ID=Admin;Jet OLEDB:Global Bulk Transactions=1");
				cn.Open();
				cmd = new OleDbCommand();
				cmd.Connection = cn;
				cmd.CommandType = System.Data.CommandType.Text;
			}
			catch (Exception ex)
			{
				ZalviVo.cls_binder.dialog_manager.show_info("Erreur: Impossible de connecter à la base photos :" + ex.Message);
			}
		}

		// return false on error
		public bool create_thumb(string e_img_path)
		{
			byte[] img_bytes;



			// This open is outside the try, so a missing file throws instead of returning false.
			FileStream fs = new FileStream(e_img_path, FileMode.Open, FileAccess.Read);

			Image img;
			try
			{
				img = Image.FromStream(fs, true);
			}
			catch (Exception)
			{
				fs.Close();
				return false;
			}
			// The output is always exactly 110x80 whatever the source proportions, so a 400x400
			// image is stretched to 110x80.
			Image thumb = img.GetThumbnailImage(110, 80, null, IntPtr.Zero);
			// The image is disposed before the stream is closed because Image.FromStream needs its
			// stream for the image's lifetime.
			img.Dispose();
			fs.Close();
			
			// Deleting first means repeated calls for one path leave a single row.
			cmd.CommandText = "delete from tbl_thumb where pict_path = ?";
			cmd.Parameters.Clear();
			cmd.Parameters.AddWithValue("pict_path", e_img_path);
			cmd.ExecuteNonQuery();

            cmd = new OleDbCommand("insert into tbl_thumb (pict_path,  pict_thumb) values (?, ?)");
			cmd.Connection = cn;

			
			MemoryStream ms = new MemoryStream();
			thumb.Save(ms, ImageFormat.Jpeg); 
			img_bytes = ms.ToArray(); 

			cmd.Parameters.Clear();
			cmd.Parameters.AddWithValue("pict_path", e_img_path);
			thumb.Dispose();
			// The size is set to the JPEG's byte length so the whole array is written.
			cmd.Parameters.Add(new OleDbParameter("pict_thumb", OleDbType.VarBinary, img_bytes.Length, System.Data.ParameterDirection.Input, false, 0, 0, null, System.Data.DataRowVersion.Current, img_bytes));
			try
			{
				cmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				ZalviVo.cls_binder.dialog_manager.show_info("Erreur lors de l'enregistrement des vignettes " + ex.Message);
				return false;      //false = error
			}

			return true;
		}
		
		public System.Drawing.Image get_thumb(string e_img_path)
		{
			cmd = new OleDbCommand("select * from tbl_thumb where pict_path = ?");
			cmd.Connection = cn;
			cmd.Parameters.AddWithValue("pict_path", e_img_path);
			OleDbDataReader dtr;
			dtr = cmd.ExecuteReader();
			dtr.Read();
			// HasRows decides rather than Read's result; if several rows match, the first is used.
			if (!dtr.HasRows)
			{//file not exist yet
				dtr.Close();
				// The recursive call reads back the row just inserted.
				if (create_thumb(e_img_path))
					return get_thumb(e_img_path);
				else
					return null;
			}
			else
			{
				// The stream stays open because the returned image reads from it.
				System.IO.MemoryStream ms = new System.IO.MemoryStream((byte[])dtr["pict_thumb"]);
				dtr.Close();
				return Bitmap.FromStream(ms);
			}
		}
		

		public void delete_thumb(string e_img_path)
		{
			cmd = new OleDbCommand("delete from tbl_thumb where pict_path = ?");
			cmd.Connection = cn;
			cmd.Parameters.AddWithValue("pict_path", e_img_path);
			cmd.ExecuteNonQuery();
		}

		public void empty_db()
		{
			cmd = new OleDbCommand("delete from tbl_thumb");
			cmd.Connection = cn;
			cmd.ExecuteNonQuery();
		}
		

		public bool exist_thumbs_for_directory(string e_dir)
		{
			cmd = new OleDbCommand("select count(*) from tbl_thumb where pict_path like ?");
			
			cmd.Connection = cn;
			// OleDb binds ? by position, so the name is ignored; the % wildcards match any path
			// containing e_dir anywhere, subfolders included.
			cmd.Parameters.AddWithValue("pict_path", "%" + e_dir + "%");
			try
			{
            	int iResult = Convert.ToInt32(cmd.ExecuteScalar());
            	if (iResult > 0)
                	return true;
            	else
                	return false;
			}
			catch (Exception)
			{
				// A failed query counts as no thumbnails.
				return false;
			}
		}
		
	}
}
