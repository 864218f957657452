/*
 * Stores employer-registry configuration rows in the gConfig book. Insert and UpdateBook write the
 * three fields built by Campos through the eBook Functions, and reads go through CLS_Consulta with
 * SQL parameters. Detele marks a row as deleted by negating its NUM_DOC instead of removing it.
 * The header table name is resolved once in the constructor, and every read returns null when it
 * is empty.
 */
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer;
using IndexPDFCore.EntityObject;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using static LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.ModEnums;

namespace IndexPDFCore.DataLayer
{
    /// <summary>
    /// Acceso al libro de configuración (registro patronal, directorio de entrada y de salida).
    /// Los renglones borrados llevan NUM_DOC negativo y ninguna lectura los regresa.
    /// </summary>
    public class CLS_Config_DAL
    {
        /// <summary>
        /// A public field, so writes use whatever value it holds at call time, while the header
        /// table used by reads is fixed at construction.
        /// </summary>
        public string BookName = "gConfig";
        public string ConnectionString = string.Empty;
        private string HeaderTableName;

        public CLS_Config_DAL()
        {
            if (!string.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString))
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString;
            HeaderTableName = new CLS_MAESTRA() { ConnectionString = ConnectionString }.GetHeaderTableName(BookName);
        }

        /// <summary>
        /// Shared by Insert and UpdateBook, so both write the same three columns; the entity Id is
        /// not among them.
        /// </summary>
        private List<CLS_FieldValues> Campos(CLS_Config_INFO Config)
        {
            List<CLS_FieldValues> lstHeader = new List<CLS_FieldValues>();
            lstHeader.Add(new CLS_FieldValues("RegistroPatronal", Config.EmployerRegistry, FieldType.Text));
            lstHeader.Add(new CLS_FieldValues("directorioEntrada", Config.DirectoryIn, FieldType.Text));
            lstHeader.Add(new CLS_FieldValues("directorioSalida", Config.DirectoryOut, FieldType.Text));
            return lstHeader;
        }

        public int Insert(CLS_Config_INFO Config)
        {
            try
            {
                // A null entity returns 0 without touching the database.
                return Config != null ? Functions.InsertinBook(BookName, Campos(Config), null, ConnectionString) : 0;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }

        public int UpdateBook(CLS_Config_INFO Config)
        {
            try
            {
                // Config.Id is passed as the document key, so the Id taken from the grid selects
                // the row to overwrite.
                return Config != null ? Functions.UpdateinBook(BookName, Campos(Config), null, Config.Id, ConnectionString) : 0;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }

        public DataTable GetEntity(int Id)
        {
            try
            {
                if (string.IsNullOrEmpty(HeaderTableName)) return null;
                // NUM_DOC>0 makes a deleted row, or an Id of zero or less, return an empty table.
                return CLS_Consulta.Tabla(string.Format("SELECT * FROM {0} WHERE NUM_DOC>0 AND NUM_DOC=@NUM_DOC", HeaderTableName), ConnectionString, new SqlParameter("@NUM_DOC", Id));
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }

        public DataTable GetEntity(string EmployerRegistry)
        {
            try
            {
                if (string.IsNullOrEmpty(HeaderTableName)) return null;
                // A null registry is searched as an empty string.
                return CLS_Consulta.Tabla(string.Format("SELECT * FROM {0} WHERE NUM_DOC>0 AND RegistroPatronal=@RP", HeaderTableName), ConnectionString, new SqlParameter("@RP", EmployerRegistry ?? string.Empty));
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }

        public DataTable All()
        {
            try
            {
                if (string.IsNullOrEmpty(HeaderTableName)) return null;
                return CLS_Consulta.Tabla(string.Format("SELECT * FROM {0} WHERE NUM_DOC>0", HeaderTableName), ConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("All:{0}", ex.Message));
            }
        }

        public int Detele(CLS_Config_INFO Config)
        {
            try
            {
                List<CLS_FieldValues> lstHeader = new List<CLS_FieldValues>();
                // For Id 7 the value written is the text "-7" as a numeric field, so NUM_DOC
                // becomes -7 and every NUM_DOC>0 read skips the row. A null Config fails here and
                // surfaces as an exception prefixed Detele.
                lstHeader.Add(new CLS_FieldValues("NUM_DOC", string.Format("-{0}", Config.Id), FieldType.Numeric));
                return Functions.UpdateinBook(BookName, lstHeader, null, Config.Id, ConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Detele:{0}", ex.Message));
            }
        }
    }
}
