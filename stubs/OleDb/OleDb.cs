// Stands for System.Data.OleDb over the Jet engine (Microsoft.Jet.OLEDB.4.0, the .mdb files), which
// Mono lacks: the members that DomotixDeezer2 cls_deezer_lib, BrilaDor cls_vignette and MimeLor cls_guidetv_generator
// call, compiled into each of their projects (a type of the compilation takes precedence over
// System.Data's), handing the work on to SQLite (Mono.Data.Sqlite). The connection string's Data
// Source names the database, a SQLite file; its other keys are ignored. A database that is missing
// is made from the SQL text of its name beside the module (tv_prog.sql for tv_prog.mdb); with no
// such text it fails to open, as Jet does. ? parameters bind in order.
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public enum OleDbType { VarBinary = 204 }

    /// <summary>
    /// The opening of a Jet connection string as SQLite, for callers written in Visual Basic, which
    /// would find the OleDb types twice: they read through the System.Data interfaces.
    /// </summary>
    public static class cls_jet
    {
        public static IDbConnection open(string e_connection_string)
        {
            Match l_match = Regex.Match(e_connection_string, "Data Source=(?:\"([^\"]*)\"|([^;]*))", RegexOptions.IgnoreCase);
            string l_path = (l_match.Groups[1].Success ? l_match.Groups[1].Value : l_match.Groups[2].Value).Replace('\\', Path.DirectorySeparatorChar);
            string l_sql = Path.Combine(Path.GetDirectoryName(typeof(cls_jet).Assembly.Location), Path.GetFileNameWithoutExtension(l_path) + ".sql");
            bool l_create = !File.Exists(l_path) && File.Exists(l_sql);
            SqliteConnection l_conn = new SqliteConnection("Data Source=" + l_path + (l_create ? "" : ";FailIfMissing=True"));
            l_conn.Open();
            if (l_create)
            {
                using (SqliteCommand l_cmd = new SqliteCommand(File.ReadAllText(l_sql), l_conn))
                    l_cmd.ExecuteNonQuery();
            }
            return l_conn;
        }
    }

    public class OleDbConnection
    {
        internal SqliteConnection sqlite;
        public string ConnectionString;

        public OleDbConnection() { }
        public OleDbConnection(string e_connection_string) { ConnectionString = e_connection_string; }

        public void Open() { sqlite = (SqliteConnection)cls_jet.open(ConnectionString); }
        public void Close() { sqlite.Close(); }
    }

    public class OleDbParameter
    {
        internal object value;

        public OleDbParameter(string e_name, OleDbType e_type, int e_size, ParameterDirection e_direction, bool e_nullable, byte e_precision, byte e_scale, string e_column, DataRowVersion e_version, object e_value)
        {
            value = e_value;
        }
    }

    public class OleDbParameterCollection
    {
        internal List<object> values = new List<object>();

        public void Add(OleDbParameter e_parameter) { values.Add(e_parameter.value); }
        public void Add(string e_name, object e_value) { values.Add(e_value); }
        public void AddWithValue(string e_name, object e_value) { values.Add(e_value); }
        public void Clear() { values.Clear(); }
    }

    public class OleDbCommand
    {
        public OleDbConnection Connection;
        public string CommandText;
        public CommandType CommandType;
        public OleDbParameterCollection Parameters = new OleDbParameterCollection();

        public OleDbCommand() { }
        public OleDbCommand(string e_text) { CommandText = e_text; }

        private SqliteCommand sqlite()
        {
            SqliteCommand l_cmd = new SqliteCommand(CommandText, Connection.sqlite);
            foreach (object l_value in Parameters.values)
                l_cmd.Parameters.Add(new SqliteParameter { Value = l_value });
            return l_cmd;
        }

        public int ExecuteNonQuery()
        {
            using (SqliteCommand l_cmd = sqlite())
                return l_cmd.ExecuteNonQuery();
        }

        public object ExecuteScalar()
        {
            using (SqliteCommand l_cmd = sqlite())
                return l_cmd.ExecuteScalar();
        }


        public OleDbDataReader ExecuteReader() { return new OleDbDataReader(sqlite().ExecuteReader()); }
    }

    public class OleDbDataReader
    {
        private SqliteDataReader reader;

        internal OleDbDataReader(SqliteDataReader e_reader) { reader = e_reader; }

        public bool Read() { return reader.Read(); }
        public bool HasRows { get { return reader.HasRows; } }
        public object this[string e_name] { get { return reader[e_name]; } }
        public void Close() { reader.Close(); }
    }
}
