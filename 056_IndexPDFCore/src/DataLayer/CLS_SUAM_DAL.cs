/*
 * Reads and clears the header table of the gSUAM book through CLS_Consulta, using the connection
 * string chosen when the object is built. The constructor resolves the book's header table name
 * once through CLS_MAESTRA. When that name is empty, GetAll and GetOnlySUAM return null and
 * DeteleFrom silently skips its work. Errors come back as a new Exception that carries the method
 * name and the inner message, but not the original exception.
 */
using LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer;
using System;
using System.Data;

namespace IndexPDFCore.DataLayer
{
    /// <summary>
    /// Acceso al libro gSUAM (SUA mensual). Las lecturas omiten los renglones borrados (NUM_DOC &lt;= 0).
    /// </summary>
    public class CLS_SUAM_DAL
    {
        public const string BookName = "gSUAM";
        /// <summary>
        /// Changing this after construction affects later queries but not maestraDAL, which has
        /// already resolved the table name.
        /// </summary>
        public string ConnectionString = string.Empty;
        private string HeaderTableName;
        private CLS_MAESTRA maestraDAL;

        public CLS_SUAM_DAL()
        {
            // An empty or null system connection string leaves this at string.Empty instead of
            // overwriting it.
            if (!string.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString))
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString;
            maestraDAL = new CLS_MAESTRA() { ConnectionString = ConnectionString };
            // The order matters: maestraDAL needs the connection string before it can look up the
            // header table for gSUAM.
            HeaderTableName = maestraDAL.GetHeaderTableName(BookName);
        }

        public DataTable GetAll()
        {
            try
            {
                if (string.IsNullOrEmpty(HeaderTableName)) return null;
                return CLS_Consulta.Tabla(string.Format("SELECT * FROM {0} WHERE NUM_DOC>0", HeaderTableName), ConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Trabajadores del SUA sin renglón vigente en gEMA (comparados por número de afiliación).
        /// </summary>
        public DataTable GetOnlySUAM()
        {
            try
            {
                if (string.IsNullOrEmpty(HeaderTableName)) return null;
                // gEMA is resolved on each call rather than cached. Only its rows with NUM_DOC>0
                // exclude a worker, so an affiliation number that exists only in deleted gEMA rows
                // still appears.
                return CLS_Consulta.Tabla(string.Format("SELECT * FROM {0} WHERE NUM_DOC>0 AND NOT NumerodeAfiliacion IN (SELECT NSS FROM {1} WHERE NUM_DOC>0)", HeaderTableName, maestraDAL.GetHeaderTableName("gEMA")), ConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetOnlySUAM:{0}", ex.Message));
            }
        }

        public void DeteleFrom()
        {
            try
            {
                // Every row is deleted regardless of NUM_DOC; with no header table name the call
                // is a no-op.
                if (!string.IsNullOrEmpty(HeaderTableName))
                    CLS_Consulta.Tabla(string.Format("DELETE FROM {0}", HeaderTableName), ConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("DeteleFrom:{0}", ex.Message));
            }
        }
    }
}
