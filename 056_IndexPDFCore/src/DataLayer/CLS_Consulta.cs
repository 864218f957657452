/*
 * Runs one parameterized query and returns its rows in a new DataTable; it is the query path the
 * data-layer classes share.
 */
using System.Data;
using System.Data.SqlClient;

namespace IndexPDFCore.DataLayer
{
    /// <summary>
    /// Consultas con parámetros para los DAL de IndexPDF (SqlHelper sólo recibe SQL armado).
    /// </summary>
    internal static class CLS_Consulta
    {
        internal static DataTable Tabla(string Sql, string ConnectionString, params SqlParameter[] Parametros)
        {
            // An empty connection string falls back to the global system connection.
            if (string.IsNullOrEmpty(ConnectionString))
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString;
            using (SqlConnection cn = new SqlConnection(ConnectionString))
            using (SqlCommand cmd = new SqlCommand(Sql, cn))
            {
                cmd.Parameters.AddRange(Parametros);
                DataTable dt = new DataTable();
                // Fill opens the closed connection itself and closes it again, and the using
                // blocks dispose of the command and the connection.
                new SqlDataAdapter(cmd).Fill(dt);
                return dt;
            }
        }
    }
}
