/*
 * Reads and writes the records of the book named by BookName through a header table whose name is
 * looked up once, in the constructor, from the maestra data layer. Inserts and updates pass lists
 * of column/value pairs to Functions. Reads build SQL text with StringBuilder and run it through
 * SqlHelper against ConnectionString. Every read filters on NUM_DOC>0, and Detele makes a row fail
 * that filter by writing its Id negated into NUM_DOC, while DeteleFrom empties the table. GetDate
 * and GetOnlyEBA also read the header table of the gSUAB book, and every method rethrows failures
 * as a new Exception whose message is a short prefix plus the original message.
 */
using IndexPDFCore.EntityObject;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer;
using LORVAVEX.PROCNASA.DataAccess;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace IndexPDFCore.DataLayer
{
    public class CLS_EBA_DAL
    {
        /// <summary>
        /// Book key passed to Functions for inserts, updates and the negating delete, and used by
        /// the constructor to look up HeaderTableName.
        /// </summary>
        public const string BookName = "gEBA";
        //Librería de conexión
        public string ConnectionString = string.Empty;
        /// <summary>
        /// HeaderTableName is assigned only in the constructor; each SQL-building method checks it
        /// and returns null, 0 or nothing when it is empty, without touching the database.
        /// </summary>
        private string HeaderTableName; private string DetailsTableName;
        /// <summary>
        /// Kept after construction because GetDate and GetOnlyEBA ask it for the gSUAB header table
        /// name on every call.
        /// </summary>
        LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.CLS_MAESTRA maestraDAL;
        //Constructor para tomar valores de la configuración global
        public CLS_EBA_DAL()
        {
            // Only a non-empty global connection string replaces the empty default; otherwise
            // ConnectionString stays empty unless a caller later sets the public field.
            if (!string.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString))
            {
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString;
            }
            if (string.IsNullOrEmpty(HeaderTableName))
            {
                // maestraDAL gets the connection string as it stands at this moment, so a later
                // change to ConnectionString affects the queries run here but not this lookup or
                // the gSUAB lookups made through maestraDAL.
                maestraDAL = new LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.CLS_MAESTRA() { ConnectionString = this.ConnectionString };
                HeaderTableName = maestraDAL.GetHeaderTableName(CLS_EBA_DAL.BookName);
            }
        }
        /// <summary>
        /// Inserta registro
        /// </summary>
        /// <param name="Eba"></param>
        /// <returns></returns>
        public int Insert(CLS_EBA_INFO Eba)
        {
            // One pair per stored property, keyed by column name. Numeric and date values become
            // text through ToString under the current culture and are tagged with a field type,
            // while the first three pairs and tipodeDescuento carry no type.
            var cls_fieldValuesList = new List<CLS_FieldValues>();
            try
            {
                // A null Eba writes nothing and returns 0.
                if (Eba != null)
                {
                    //Adicionar las propiedades de la clase que se desan grabar
                    cls_fieldValuesList.Add(new CLS_FieldValues("registroPatronal", Eba.EmployerRegistry));
                    cls_fieldValuesList.Add(new CLS_FieldValues("NSS", Eba.NSS));
                    cls_fieldValuesList.Add(new CLS_FieldValues("nombre", Eba.NameEmployer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("origenDelMovimiento", Eba.OriginofMov.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("tipoDelMovimiento", Eba.TypeMov.ToString(), ModEnums.FieldType.Integer));
                    // A DateMov equal to DateTime.MinValue leaves fechaDelMovimiento out of the
                    // insert entirely; UpdateBook sends the date without this check.
                    if (Eba.DateMov != DateTime.MinValue)
                        cls_fieldValuesList.Add(new CLS_FieldValues("fechaDelMovimiento", Eba.DateMov.ToString(), ModEnums.FieldType.Date));
                    cls_fieldValuesList.Add(new CLS_FieldValues("dias", Eba.Days.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("salarioDiario", Eba.DailySalary.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("retiro", Eba.Retirement.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("cesantiaenEdadAvanzadayVejezPatronal", Eba.SeveranceEmployerOldAge.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("cesantiaenEdadAvanzadayVejezObrero", Eba.SeveranceOldAgeWorker.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("subtotalRCV", Eba.RCVSubtotal.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("tipodeDescuento", Eba.DiscountType.ToString()));
                    cls_fieldValuesList.Add(new CLS_FieldValues("valordeDescuento", Eba.DiscountValue.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("numerodeCredito", Eba.CreditNumber.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("amortizacion", Eba.Amortization.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("subtotalInfonavit", Eba.InfonavitSubtotal.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("Total", Eba.Total.ToString(), ModEnums.FieldType.Integer));
                    // Returns whatever Functions.InsertinBook reports for this book and list.
                    return Functions.InsertinBook(CLS_EBA_DAL.BookName, cls_fieldValuesList, null, ConnectionString);
                }
                return 0;
            }
            catch (Exception ex)
            {
                // Only the message carries over, because the caught exception is not attached as
                // the inner exception.
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }
        public int UpdateBook(CLS_EBA_INFO Eba)
        {
            // Builds the same column set as Insert, except that fechaDelMovimiento is always sent,
            // even when DateMov is DateTime.MinValue.
            var cls_fieldValuesList = new List<CLS_FieldValues>();
            try
            {
                if (Eba != null)
                {
                    //Adicionar las propiedades de la clase que se desan grabar
                    cls_fieldValuesList.Add(new CLS_FieldValues("registroPatronal", Eba.EmployerRegistry));
                    cls_fieldValuesList.Add(new CLS_FieldValues("NSS", Eba.NSS));
                    cls_fieldValuesList.Add(new CLS_FieldValues("nombre", Eba.NameEmployer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("origenDelMovimiento", Eba.OriginofMov.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("tipoDelMovimiento", Eba.TypeMov.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("fechaDelMovimiento", Eba.DateMov.ToString(), ModEnums.FieldType.Date));
                    cls_fieldValuesList.Add(new CLS_FieldValues("dias", Eba.Days.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("salarioDiario", Eba.DailySalary.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("retiro", Eba.Retirement.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("cesantiaenEdadAvanzadayVejezPatronal", Eba.SeveranceEmployerOldAge.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("cesantiaenEdadAvanzadayVejezObrero", Eba.SeveranceOldAgeWorker.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("subtotalRCV", Eba.RCVSubtotal.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("tipodeDescuento", Eba.DiscountType.ToString()));
                    cls_fieldValuesList.Add(new CLS_FieldValues("valordeDescuento", Eba.DiscountValue.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("numerodeCredito", Eba.CreditNumber.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("amortizacion", Eba.Amortization.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("subtotalInfonavit", Eba.InfonavitSubtotal.ToString(), ModEnums.FieldType.Integer));
                    cls_fieldValuesList.Add(new CLS_FieldValues("Total", Eba.Total.ToString(), ModEnums.FieldType.Integer));

                    // Eba.Id selects the row to overwrite.
                    return Functions.UpdateinBook(CLS_EBA_DAL.BookName, cls_fieldValuesList, null, Eba.Id, ConnectionString);
                }
                return 0;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Obtiene Registro de cabecero
        /// </summary>
        /// <param name="NUM_DOC"></param>
        /// <returns></returns>
        public DataTable GetEntity(int NUM_DOC)
        {
            try
            {
                // With no resolved header table the method returns null instead of querying.
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sb_Query = new StringBuilder();
                    // For NUM_DOC 5 the text becomes SELECT * FROM <table> WHERE NUM_DOC>0 AND
                    // NUM_DOC=5, split across lines. A negative argument, the form Detele writes,
                    // can therefore never match.
                    sb_Query.AppendLine("SELECT ");
                    sb_Query.AppendLine(" * ");
                    // AppendFormat adds no line break, so the leading spaces keep each piece from
                    // running into the token before it.
                    sb_Query.AppendFormat(" FROM {0}", HeaderTableName);
                    sb_Query.AppendLine(" WHERE ");
                    sb_Query.AppendFormat("{0}>0", "NUM_DOC");
                    sb_Query.AppendLine(" AND ");
                    sb_Query.AppendFormat("{0}={1}", "NUM_DOC", NUM_DOC);

                    return SqlHelper.ExecuteDatatable(sb_Query.ToString(), ConnectionString);
                }
                return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Builds the same query as GetAll: every header row with a positive NUM_DOC.
        /// </summary>
        public DataTable All()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sb_Query = new StringBuilder();
                    sb_Query.AppendLine("SELECT ");
                    sb_Query.AppendLine(" * ");
                    sb_Query.AppendFormat(" FROM {0}", HeaderTableName);
                    sb_Query.AppendLine(" WHERE ");
                    sb_Query.AppendFormat("{0}>0", "NUM_DOC");


                    return SqlHelper.ExecuteDatatable(sb_Query.ToString(), ConnectionString);
                }
                return null;
            }
            catch (Exception ex)
            {
                // All, GetDate and GetRegistryValid also use the GetEntity prefix, so the prefix
                // alone does not show which method failed.
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Returns at most two rows of anioproceso and mesproceso. One branch reads this book's
        /// header table and the other reads the gSUAB header table, and each branch contributes a
        /// row only if its table holds a row with a positive NUM_DOC.
        /// </summary>
        public DataTable GetDate()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sb_Query = new StringBuilder();
                    sb_Query.AppendLine("SELECT ");
                    // TOP 1 has no ORDER BY, so the query text does not fix which qualifying row
                    // supplies the values.
                    sb_Query.AppendLine(" Top 1  ");
                    sb_Query.AppendFormat(" {0}, ", "anioproceso");
                    sb_Query.AppendFormat(" {0} ", "mesproceso");
                    sb_Query.AppendFormat(" FROM {0}", HeaderTableName);
                    sb_Query.AppendLine(" WHERE ");
                    sb_Query.AppendFormat("{0}>0 ", "NUM_DOC");
                    // UNION ALL keeps both rows even when they carry the same year and month.
                    sb_Query.AppendLine(" UNION ALL ");
                    sb_Query.AppendLine("SELECT ");
                    sb_Query.AppendLine(" Top 1  ");
                    sb_Query.AppendFormat(" {0}, ", "anioproceso");
                    sb_Query.AppendFormat(" {0} ", "mesproceso");
                    // The gSUAB table name is fetched through maestraDAL on each call and is not
                    // cached the way HeaderTableName is.
                    sb_Query.AppendFormat(" FROM {0}", maestraDAL.GetHeaderTableName("gSUAB"));
                    sb_Query.AppendLine(" WHERE ");
                    sb_Query.AppendFormat("{0}>0", "NUM_DOC");

                    return SqlHelper.ExecuteDatatable(sb_Query.ToString(), ConnectionString);
                }
                return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Elimina entidad del expediente
        /// </summary>
        /// <param name="Ema"></param>
        /// <returns></returns>
        public int Detele(CLS_EMA_INFO Ema)
        {
            try
            {
                // Marks the record as removed by writing its Id negated into NUM_DOC; for example,
                // Id 42 becomes -42. Every NUM_DOC>0 filter in this class then skips the row,
                // which stays in the table.
                List<CLS_FieldValues> _a_FieldValues_list = new List<CLS_FieldValues>();
                _a_FieldValues_list.Add(new CLS_FieldValues("NUM_DOC", string.Format("-{0}", Ema.Id.ToString()), ModEnums.FieldType.Integer));
                // Ema.Id also selects the row to update. Unlike the query methods, this does not
                // check HeaderTableName, and a null Ema ends in the catch with the Detele prefix.
                return Functions.UpdateinBook(CLS_EBA_DAL.BookName, _a_FieldValues_list, null, Ema.Id, ConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Detele:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Counts header rows with a positive NUM_DOC that share NSS and tipoDelMovimiento with the
        /// given DataRow, plus its movement date when that parses. A result above 0 means a
        /// matching record is already stored.
        /// </summary>
        public int GetRegistryValid(DataRow Eba)
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sb_Query = new StringBuilder();
                    sb_Query.AppendLine("SELECT ");
                    sb_Query.AppendLine(" COUNT(*) ");
                    sb_Query.AppendFormat(" FROM {0}", HeaderTableName);
                    sb_Query.AppendLine(" WHERE ");
                    sb_Query.AppendFormat("{0}>0", "NUM_DOC");
                    sb_Query.AppendLine(" AND ");
                    // Single quotes are doubled before the value goes inside the literal, so 12'34
                    // is written as '12''34'.
                    sb_Query.AppendFormat("{0}='{1}'", "NSS", Eba["NSS"].ToString().Replace("'", "''"));
                    sb_Query.AppendLine(" AND ");
                    sb_Query.AppendFormat("{0}='{1}'", "tipoDelMovimiento", Eba["tipoDelMovimiento"].ToString().Replace("'", "''"));
                    DateTime date;
                    // An empty or unparsable date, including DBNull, whose ToString is an empty
                    // string, leaves the date condition out and widens the match to NSS and
                    // movement type only.
                    if (DateTime.TryParse(Eba["fechaDelMovimiento"].ToString(), out date))
                    {
                        sb_Query.AppendLine(" AND ");
                        // Formatting as yyyy-MM-dd drops any time part of the parsed value, so
                        // rows match on the calendar day alone.
                        sb_Query.AppendFormat("{0}='{1}'", "fechaDelMovimiento", date.ToString("yyyy-MM-dd"));
                    }
                    // The object returned by ExecuteScalar is unboxed straight to int.
                    return (int)SqlHelper.ExecuteScalar(sb_Query.ToString(), ConnectionString);
                }
                return 0;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }
        /// <summary>
        /// For each NSS, returns the single row with the highest CVE_ENC among that NSS's rows
        /// whose tipoDelMovimiento is 1, 7, 8 or 9, provided that row's NUM_DOC is positive.
        /// </summary>
        public DataTable GetAllOnly()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sb_Query = new StringBuilder();
                    sb_Query.AppendLine("SELECT ");
                    sb_Query.AppendLine(" EMA.* ");
                    sb_Query.AppendFormat(" FROM {0} AS EMA ", HeaderTableName);
                    // Example: an NSS with rows CVE_ENC 3 (type 1), 5 (type 7) and 9 (type 2)
                    // yields only row 5, since type 2 is outside the list. The subquery ignores
                    // NUM_DOC, so if the winning row was negated by Detele, the outer filter drops
                    // that NSS instead of falling back to an older row.
                    sb_Query.AppendFormat("INNER JOIN ( SELECT {1}, MAX(CVE_ENC) AS ID FROM {0} WHERE {2} IN (1,7,8,9) GROUP BY {1}) AS T1 on T1.NSS = EMA.NSS AND T1.ID = EMA.CVE_ENC", HeaderTableName, "NSS", "tipoDelMovimiento");
                    sb_Query.AppendLine(" WHERE ");
                    sb_Query.AppendFormat("EMA.{0}>0", "NUM_DOC");
                    

                    return SqlHelper.ExecuteDatatable(sb_Query.ToString(), ConnectionString);
                }
                return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Removes every row of the header table, including rows already negated by Detele, because
        /// the statement has no WHERE clause. It does nothing when no header table name was found,
        /// and failures carry the GetAll prefix.
        /// </summary>
        public void DeteleFrom()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sb_Query = new StringBuilder();
                    sb_Query.AppendFormat("DELETE FROM {0}", HeaderTableName);
                    SqlHelper.ExecuteNonQuery(sb_Query.ToString(), ConnectionString);
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Returns header rows with a positive NUM_DOC and a tipoDelMovimiento of 1, 7, 8 or 9
        /// whose NSS does not appear as NumerodeAfiliacion in any gSUAB header row with a positive
        /// NUM_DOC. Unlike GetAllOnly, it keeps every such row for an NSS, not just the latest.
        /// </summary>
        public DataTable GetOnlyEBA()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sb_Query = new StringBuilder();
                    sb_Query.AppendLine("SELECT ");
                    sb_Query.AppendLine(" * ");
                    sb_Query.AppendFormat(" FROM {0}", HeaderTableName);
                    sb_Query.AppendLine(" WHERE ");
                    // gSUAB rows whose NUM_DOC is not positive are left out of the subquery, so an
                    // NSS found only on such rows still counts as absent and its rows here are
                    // returned.
                    sb_Query.AppendFormat("not {0} in (select {1} from {2} where {3} > 0) ","NSS", "NumerodeAfiliacion", maestraDAL.GetHeaderTableName("gSUAB"), "NUM_DOC");
                    sb_Query.AppendLine(" AND ");
                    sb_Query.AppendFormat("{0} IN (1,7,8,9)", "tipoDelMovimiento");
                    sb_Query.AppendLine(" AND ");
                    sb_Query.AppendFormat("{0}>0", "NUM_DOC");

                    return SqlHelper.ExecuteDatatable(sb_Query.ToString(), ConnectionString);
                }
                return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetOnlySUAM:{0}", ex.Message));
            }
        }
        /// <summary>
        /// devuelve todo el expediente
        /// </summary>
        /// <returns></returns>
        public DataTable GetAll()
        {
            try
            {
                // Returns null, not a query result, when the constructor found no header table
                // name.
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sb_Query = new StringBuilder();
                    sb_Query.AppendLine("SELECT ");
                    sb_Query.AppendLine(" * ");
                    sb_Query.AppendFormat(" FROM {0}",HeaderTableName);
                    sb_Query.AppendLine(" WHERE ");
                    // Only rows with a positive NUM_DOC are returned, which excludes records
                    // negated by Detele; All builds the identical query.
                    sb_Query.AppendFormat("{0}>0","NUM_DOC");

                    return SqlHelper.ExecuteDatatable(sb_Query.ToString(), ConnectionString);
                }
                return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
    }
}
