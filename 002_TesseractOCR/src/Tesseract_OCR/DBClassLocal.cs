/*
 * Gives Form1 its access to the local MySQL database through one connection and one command that
 * each instance reuses across calls. Statements without results go through
 * RunInsertDeleteUpdateQry, which opens, executes and then closes the connection. Queries go
 * through GetRecords, which fills a new DataTable. Both have overloads that take MySqlParameter
 * values.
 */
using System;
using System.Collections.Generic;
using MySql.Data.MySqlClient;
using System.Data;

namespace Tesseract_OCR
{
    class DBClassLocal
    {
        MySqlConnection cn = new MySqlConnection("server=localhost;database=infinite;password=YOUR_DB_PASSWORD;username=root");

        MySqlCommand cmd = new MySqlCommand();

        MySqlDataAdapter da;

        public void RunInsertDeleteUpdateQry(string sql)
        {
            try
            {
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

        public void RunInsertDeleteUpdateQry(string sql, params MySqlParameter[] parameters)
        {
            // The parameters ride on the shared cmd that the plain overload executes. The finally
            // clears them so no later call on this instance inherits them, even after a failed
            // statement.
            cmd.Parameters.Clear();
            cmd.Parameters.AddRange(parameters);
            try
            {
                RunInsertDeleteUpdateQry(sql);
            }
            finally
            {
                cmd.Parameters.Clear();
            }
        }

        public DataTable GetRecords(string sql)
        {
            DataTable dt = new DataTable();

            da = new MySqlDataAdapter(sql, cn);
            da.Fill(dt);

            return dt;

        }

        public DataTable GetRecords(string sql, params MySqlParameter[] parameters)
        {
            DataTable dt = new DataTable();

            da = new MySqlDataAdapter(sql, cn);
            // These parameters go onto the adapter's own SelectCommand rather than the shared cmd,
            // so nothing needs clearing afterwards.
            da.SelectCommand.Parameters.AddRange(parameters);
            da.Fill(dt);

            return dt;
        }
    }
}
