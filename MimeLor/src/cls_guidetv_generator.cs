/*
 * Downloads a zipped XMLTV guide, unzips it into a given directory and loads its channels and
 * programmes into the Access database tv_prog.mdb in that same directory through OleDb.
 * create_database runs the steps in order and reports each stage or failure as text through the
 * static generation_progress property. xml_to_access empties both tables and then walks the root
 * element's children once. Each channel it inserts is recorded in a Hashtable from XMLTV id to
 * name, and later programme nodes use that table to find their channel's name. date_from_string
 * turns the XMLTV start and stop timestamps into DateTime values.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZalviVo;
using DomotixTools;
using System.Data.OleDb;
using System.Drawing.Imaging;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace MimeLor
{
    public class cls_guidetv_generator
    {
        /// <summary>
        /// Public and set in the constructor, so callers may change it before create_database,
        /// which reads it only when it downloads.
        /// </summary>
        public string xml_file_url;
        /// <summary>
        /// Jet 4.0 provider string; its Data Source is filled with db_path in create_database,
        /// which must run before the connection is opened.
        /// </summary>
        private string conn_string;
        private OleDbConnection conn;
        /// <summary>
        /// directory is used as a plain prefix for file names, so e_directory must end with a path
        /// separator: "C:\tv\" gives "C:\tv\tv_prog.mdb".
        /// </summary>
        private string db_path;
        private string directory;

        /// <summary>
        /// Static, so every instance writes the same stage text, and other code can read it while a
        /// generation runs.
        /// </summary>
        public static ZalviVo.DomotixProperties.cls_property_string generation_progress = new ZalviVo.DomotixProperties.cls_property_string("generation_progress", "tv");

        /// <summary>
        /// Only stores paths and settings; nothing is opened, downloaded or checked here.
        /// </summary>
        public cls_guidetv_generator(string e_directory)
        {
            xml_file_url = "http://epg-files.example/upload/EPG/XMLTV/complet.zip";
            conn_string = "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:Database Locking Mode=1;Data Source=XXXX;Mode=Share Deny None;Jet OLEDB:Engine Type=5;Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:System database=;Jet OLEDB:SFP=False;persist security info=False;Extended Properties=;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Don't Copy Locale on Compact=False;User ID=Admin;Jet OLEDB:Global Bulk Transactions=1";
            conn = new OleDbConnection();
            db_path = e_directory + "tv_prog.mdb";
            directory = e_directory;
        }

        /// <summary>
        /// Returns false at the first step that fails and leaves that step's error text in
        /// generation_progress; the temporary files are deleted only on full success.
        /// </summary>
        public bool create_database()
        {
            // Replace changes the field itself, so a second call finds nothing to replace and
            // keeps the same database path.
            conn_string = conn_string.Replace("XXXX", db_path);
            conn.ConnectionString = conn_string;

            generation_progress.value = "Téléchargement";

            string file_path = directory + "xmltv.zip";
            if (!cls_http.download_file(xml_file_url, file_path))
            {
                generation_progress.value = "Erreur lors du téléchargement du fichier";
                return false;
            }

            // The archive is expected to yield complet.xml, which xml_to_access loads by that
            // exact name and which is deleted below.
            if (!cls_zip.unzip(file_path, directory))
            {
                generation_progress.value = "Erreur lors du dezip du fichier";
                return false;
            }

            generation_progress.value = "Chargement des données";
            if (!xml_to_access())
            {
                generation_progress.value = "Erreur lors du chargement des données";
                return false;
            }

            //delete the temp files
            System.IO.File.Delete(directory + "xmltv.zip");
            System.IO.File.Delete(directory + "complet.xml");

            // An empty status marks that the run finished.
            generation_progress.value = "";
            return true;
        }

        /// <summary>
        /// Rebuilds tbl_channel and tbl_program from complet.xml with one reused command object,
        /// and returns false only when the XML cannot be loaded. A row that fails to insert is
        /// reported and skipped, and the loop goes on.
        /// </summary>
        private bool xml_to_access()
        {
            int count_nodes = 0;
            // Shared by channel logos and programme images; it is read only after an image has
            // been saved in the same node.
            byte[] binary = null;
            string final_title = null;

            OleDbCommand insert_command = new OleDbCommand();
            insert_command.Connection = conn;

            // Opened before the try so the finally block closes it on every return, including the
            // early false when loading fails.
            conn.Open();
            try
            {

            // Maps the XMLTV channel id to the channel name; programme rows store that name, not
            // the id.
            Hashtable ids_list = new Hashtable();

            // Both tables are emptied before the XML is loaded, so a load failure leaves them
            // empty.
            insert_command.CommandText = "delete from tbl_program";
            insert_command.ExecuteNonQuery();

            insert_command.CommandText = "delete from tbl_channel";
            insert_command.ExecuteNonQuery();

            XmlDocument doc = new XmlDocument();
            // With no resolver, loading does not fetch external resources such as DTDs.
            doc.XmlResolver = null;
            try
            {
                doc.Load(directory + "complet.xml");
            }
            catch (Exception)
            {
                return false;
            }

            // Only direct children of the root are visited; names other than channel and programme
            // are ignored but still counted for progress.
            foreach (XmlNode node_tv in doc.DocumentElement.ChildNodes)
            {
                string node_name = node_tv.Name.ToLower();
                if (node_name == "channel")
                {
                    // The channel name is the text of the channel node's first child.
                    string chan_name = node_tv.ChildNodes[0].InnerText;
                    string chan_id = node_tv.Attributes["id"].InnerText;
                    System.Diagnostics.Debug.WriteLine(chan_name);
                    // The logo address is taken from the first attribute of the channel's icon
                    // child, when there is one.
                    XmlNode node_icon = node_tv["icon"];
                    Image img = (node_icon != null && node_icon.Attributes.Count > 0) ? cls_http.get_picture(node_icon.Attributes[0].Value) : null;
                    if (img != null)
                    {
                        MemoryStream mem_stream = new MemoryStream();
                        // Channel logos are stored as GIF and programme images as JPEG.
                        img.Save(mem_stream, ImageFormat.Gif);
                        binary = mem_stream.GetBuffer();
                        insert_command.CommandText = "insert into tbl_channel (chan_name, chan_image) values (?, ?)";

                        insert_command.Parameters.Clear();
                        insert_command.Parameters.Add("chan_name", chan_name);
                        insert_command.Parameters.Add(new OleDbParameter("chan_image", OleDbType.VarBinary, binary.Length, ParameterDirection.Input, false, Convert.ToByte(0), Convert.ToByte(0), null, DataRowVersion.Current, binary));
                    }
                    else
                    {
                        insert_command.CommandText = "insert into tbl_channel (chan_name) values (?)";

                        insert_command.Parameters.Clear();
                        insert_command.Parameters.Add("chan_name", chan_name);
                    }
                    try
                    {
                        insert_command.ExecuteNonQuery();
                        // An id is recorded only after its row is inserted, so a channel whose
                        // insert fails gets no entry and its programmes are skipped further down.
                        ids_list.Add(chan_id, chan_name);
                    }
                    catch (Exception exc)
                    {
                       System.Diagnostics.Debug.WriteLine("Chaine non insérée :" + chan_name + " - " + exc.Message);
                    }
                }
                else if(node_name == "programme")
                {
                    // Defaults stored when a child element is missing; director and actors start
                    // from a single space.
                    int prog_duration = 0;
                    string prog_category = "n/r";
                    string prog_year = "n/r";
                    string prog_director = " ";
                    string prog_actors = " ";
                    string prog_age_limit = "n/r";
                    string prog_summary = "n/r";
                    string prog_channel = "n/r";
                    Image prog_image = null;
                    DateTime prog_time_start = date_from_string(node_tv.Attributes["start"].Value);
                    DateTime prog_time_stop = date_from_string(node_tv.Attributes["stop"].Value);
                    // Whole minutes between start and stop, e.g. 20:50 to 22:35 gives 105; checked
                    // throws if the difference does not fit an int.
                    prog_duration = checked((int)DateAndTime.DateDiff(DateInterval.Minute, prog_time_start, prog_time_stop, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1));
                    DateTime prog_day = prog_time_start.Date;
                    // The Hashtable indexer returns null for an id that was never recorded.
                    prog_channel = (string)ids_list[node_tv.Attributes["channel"].Value];

                    foreach (XmlNode node_child in node_tv.ChildNodes)
                    {
                        string node_child_name = node_child.Name.ToLower();
                        if (node_child_name == "title")
                        {
                            final_title = node_child.InnerText;
                        }
                        else if (node_child_name == "sub-title")
                        {
                            // Appended to the title already held, e.g. "News" with sub-title
                            // "Evening" becomes "News - Evening".
                            final_title += " - " + node_child.InnerText;
                        }
                        else if (node_child_name == "category")
                        {
                            prog_category = node_child.InnerText;
                        }
                        else if (node_child_name == "desc")
                        {
                            prog_summary = node_child.InnerText;
                        }
                        else if(node_child_name == "icon")
                        {
                            // Uses the icon's first attribute as the picture address.
                            prog_image = cls_http.get_picture(node_child.Attributes[0].Value);
                        }
                        else if (node_child_name == "date")
                        {
                            prog_year = node_child.InnerText;
                        }
                        else if (node_child_name == "credits")
                        {
                            foreach (XmlNode node_grand_child in node_child.ChildNodes)
                            {
                                string node_grand_child_name = node_grand_child.Name.ToLower();
                                if (node_grand_child_name == "director")
                                {
                                    // Each name is followed by ", ", so two directors A and B give
                                    // " A, B, ".
                                    prog_director += node_grand_child.InnerText + ", ";
                                }
                                else if (node_grand_child_name == "actor")
                                {
                                    prog_actors += node_grand_child.InnerText + ", ";
                                }

                            }
                        }
                    }

                    // Text is cut to fixed lengths before the insert: 90 characters for the title,
                    // 99 for the director and 254 for the actors.
                    if (final_title.Length > 90)
                        final_title = final_title.Substring(0, 90);


                    if (prog_director.Length > 99)
                        prog_director = prog_director.Substring(0, 99);
                    if (prog_actors.Length > 254)
                        prog_actors = prog_actors.Substring(0, 254);


                    MemoryStream mem_stream = new MemoryStream();
                    if (prog_image != null)
                    {
                        prog_image.Save(mem_stream, ImageFormat.Jpeg);

                        binary = mem_stream.GetBuffer();
                    }

                    // The image column is listed only when there is an image, so the placeholder
                    // count matches the parameters added below.
                    if (prog_image != null)
                        insert_command.CommandText = "insert into tbl_program (prog_day, prog_time_start, prog_time_stop, prog_title, prog_duration, prog_category, prog_year, prog_summary, prog_channel, prog_actors, prog_director, prog_age_limit, prog_image) values (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)";
                    else
                    {
                        insert_command.CommandText = "insert into tbl_program (prog_day, prog_time_start, prog_time_stop, prog_title, prog_duration, prog_category, prog_year, prog_summary, prog_channel, prog_actors, prog_director, prog_age_limit) values (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)";
                    }
                    // OleDb binds parameters by position, so they are added in the column order of
                    // the insert text.
                    insert_command.Parameters.Clear();
                    insert_command.Parameters.Add("prog_day", prog_day);
                    insert_command.Parameters.Add("prog_time_start", prog_time_start);
                    insert_command.Parameters.Add("prog_time_stop", prog_time_stop);
                    insert_command.Parameters.Add("prog_title", final_title);
                    insert_command.Parameters.Add("prog_duration", prog_duration);
                    insert_command.Parameters.Add("prog_category", prog_category);
                    insert_command.Parameters.Add("prog_year", prog_year);
                    insert_command.Parameters.Add("prog_summary", prog_summary);
                    insert_command.Parameters.Add("prog_channel", prog_channel);
                    insert_command.Parameters.Add("prog_actors", prog_actors);
                    insert_command.Parameters.Add("prog_director", prog_director);
                    insert_command.Parameters.Add("prog_age_limit", prog_age_limit);

                    if (prog_image != null)
                        insert_command.Parameters.Add(new OleDbParameter("prog_image", OleDbType.VarBinary, binary.Length, ParameterDirection.Input, false, Convert.ToByte(0), Convert.ToByte(0), null, DataRowVersion.Current, binary));
                    try
                    {
                        // The non-short-circuit & evaluates both sides; a programme is inserted
                        // only when its channel resolved to a non-empty name.
                        if (prog_channel != null & prog_channel != "")
                            insert_command.ExecuteNonQuery();
                    }
                    catch (Exception exc)
                    {
                        // A failed programme insert is logged and the loop goes on to the next
                        // node.
                        cls_log.log(cls_log.enum_log_criticity.error, exc.Message);
                    }
                }
                
                //refresh sometimes to avoid blockage
                Application.DoEvents();
                ++count_nodes;
                // Every 50 nodes the loop pauses 600 ms in all and publishes a percentage, e.g.
                // 150 of 1200 nodes gives 12.5, which Math.Round turns into 12 by rounding half to
                // even.
                if(count_nodes % 50 == 0)
                {
                    System.Threading.Thread.Sleep(500);
                    generation_progress.value = "Avancement: " + ((int)Math.Round(((double)count_nodes / doc.DocumentElement.ChildNodes.Count * 100.0))).ToString() + " %";
                    System.Threading.Thread.Sleep(100);
                }
            }
            return true;
            }
            finally
            {
                conn.Close();
            }
        }

        /// <summary>
        /// Expects at least 12 leading digits in the form yyyyMMddHHmm; the seconds are set to
        /// zero. A shorter string makes Substring throw, and non-digits make int.Parse throw.
        /// </summary>
        private DateTime date_from_string(string e_txt)
        {
            string year = e_txt.Substring(0, 4);
            string day;
            string month = e_txt.Substring(4, 2);
            day = e_txt.Substring(6, 2);
            string hour = e_txt.Substring(8, 2);
            string minute = e_txt.Substring(10, 2);
            // Any timezone offset after the first 12 characters is ignored. For example,
            // "20240131205000 +0100" becomes 31 January 2024 20:50.
            return new DateTime(int.Parse(year), int.Parse(month), int.Parse(day), int.Parse(hour), int.Parse(minute), 0);
        }
    }
}
