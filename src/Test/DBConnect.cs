using System.Configuration;
using System.Data;
using MySql.Data.MySqlClient;

namespace Test
{
    // The program's MySQL access (connection string "Ruta" in App.config). Each call closes the
    // connection when done; Insert opens it itself, as parseCSV calls it right after a Select.
    class DBConnect
    {
        private MySqlConnection connection;

        public DBConnect()
        {
            connection = new MySqlConnection(ConfigurationManager.ConnectionStrings["Ruta"].ConnectionString);
        }

        // A server that can't be reached throws here; the caller's catch reports it.
        public bool OpenConnection()
        {
            if (connection.State != ConnectionState.Open)
                connection.Open();
            return true;
        }

        // true when the query finds a row
        public bool Select(string query)
        {
            try
            {
                using (MySqlCommand cmd = new MySqlCommand(query, connection))
                using (MySqlDataReader reader = cmd.ExecuteReader())
                    return reader.Read();
            }
            finally
            {
                connection.Close();
            }
        }

        public void Insert(string query)
        {
            OpenConnection();
            try
            {
                using (MySqlCommand cmd = new MySqlCommand(query, connection))
                    cmd.ExecuteNonQuery();
            }
            finally
            {
                connection.Close();
            }
        }

        public string GetRuta(string query)
        {
            return FirstValue(query, "Ruta");
        }

        public string GetCodigo(string query)
        {
            return FirstValue(query, "Codigo");
        }

        // the column's value in the first row, or "false" when there is none
        private string FirstValue(string query, string column)
        {
            try
            {
                using (MySqlCommand cmd = new MySqlCommand(query, connection))
                using (MySqlDataReader reader = cmd.ExecuteReader())
                    return reader.Read() ? reader[column].ToString() : "false";
            }
            finally
            {
                connection.Close();
            }
        }
    }
}
