/*
 * Runs SQL against the MySQL database named in its connection string, through one connection and
 * one command kept per instance. RunInsertDeleteUpdateQry opens, executes and closes around each
 * statement, while GetRecords fills a new DataTable through an adapter. Neither method takes
 * parameters, so all values travel inside the SQL text.
 */
using System;
using MySql.Data.MySqlClient;
using System.Data;

namespace Tesseract_OCR
{
    class DBClass
    {
        MySqlConnection cn = new MySqlConnection("server=www.sensor-services.example;database=garnorex_sensor_data;password=YOUR_DB_PASSWORD;username=sensor_root");
        MySqlCommand cmd = new MySqlCommand();

        MySqlDataAdapter da;

        public void RunInsertDeleteUpdateQry(string sql)
        {
            try
            {
                // An Open failure is swallowed here, so ExecuteNonQuery still runs and any error
                // surfaces from that call instead.
                cn.Open();
            }
            catch
            {

            }

            cmd.Connection = cn;
            cmd.CommandText = sql;
            try
            {
                cmd.ExecuteNonQuery();
            }
            finally
            {
                try
                {
                    cn.Close();
                }
                catch
                {
                }
            }
        }

        public DataTable GetRecords(string sql)
        {
            DataTable dt = new DataTable();

            da = new MySqlDataAdapter(sql, cn);
            // The adapter opens the closed connection for Fill and closes it again afterwards, so
            // no explicit Open is needed here.
            da.Fill(dt);

            return dt;

        }
    }
}
