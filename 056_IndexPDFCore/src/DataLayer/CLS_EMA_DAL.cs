/*
 * Stores and reads worker movement records for the "gEMA" book. Inserts and updates go through the
 * book framework's Functions helpers, and reads build raw SQL against the book's header table and
 * run it through SqlHelper. The constructor resolves the connection string and the header table
 * name once; the read methods return null, or 0 for the count, when that name is empty. A row
 * counts as active only while NUM_DOC > 0, which is why Detele negates NUM_DOC and nearly every
 * query filters on it. GetOnlyEma and GetDate also read the "gSUAM" book's header table, resolved
 * through the same maestraDAL instance.
 */
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer;
using LORVAVEX.PROCNASA.DataAccess;
using IndexPDFCore.EntityObject;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using static LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.ModEnums;
using LORVAVEX.PROCNASA.GLOBAL;

namespace IndexPDFCore.DataLayer
{
    /// <summary>
    /// Each instance fixes its connection string and table name at construction, so a later change
    /// to ConnectionString does not re-resolve HeaderTableName.
    /// </summary>
    public class CLS_EMA_DAL
    {
        /// <summary>
        /// Passed to InsertinBook and UpdateinBook, and to GetHeaderTableName to find the physical
        /// header table.
        /// </summary>
        public const string BookName = "gEMA";
        /// <summary>
        /// Stays empty unless the global SystemConnectionString is set. A value assigned after
        /// construction reaches the SQL calls but not maestraDAL, which keeps the string it was
        /// given.
        /// </summary>
        public string ConnectionString = string.Empty;
        private string HeaderTableName;
        private string DetailsTableName;
        /// <summary>
        /// Created only in the constructor. GetOnlyEma and GetDate use it again to resolve the
        /// gSUAM table on every call.
        /// </summary>
        private CLS_MAESTRA maestraDAL;
        public CLS_EMA_DAL()
        {
            // An empty or null global value leaves ConnectionString as string.Empty.
            if (!string.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString))
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString;
            // HeaderTableName has no initializer, so it is null here and this branch runs on every
            // construction; maestraDAL is therefore always created.
            if (string.IsNullOrEmpty(HeaderTableName))
            {
                maestraDAL = new CLS_MAESTRA() { ConnectionString = ConnectionString };
                // If this lookup yields null or empty, every read method below short-circuits
                // instead of building SQL.
                HeaderTableName = maestraDAL.GetHeaderTableName(BookName);
            }
        }

        /// <summary>
        /// Maps each CLS_EMA_INFO property to its column name, with the value as a string plus a
        /// FieldType tag, and returns whatever InsertinBook returns. A null Ema inserts nothing and
        /// returns 0. Numeric and date values use plain ToString(), so they follow the current
        /// culture.
        /// </summary>
        public int Insert(CLS_EMA_INFO Ema)
        {
            //Variables internas
            List<CLS_FieldValues> lstHeader = new List<CLS_FieldValues>();
            try
            {
                if (Ema != null)
                {
                    lstHeader.Add(new CLS_FieldValues("registroPatronal", Ema.EmployerRegistry, FieldType.VarChar));
                    lstHeader.Add(new CLS_FieldValues("NSS", Ema.NSS, FieldType.VarChar));
                    lstHeader.Add(new CLS_FieldValues("nombre", Ema.NameEmployer, FieldType.VarChar));
                    lstHeader.Add(new CLS_FieldValues("origenDelMovimiento", Ema.OriginofMov.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("tipoDelMovimiento", Ema.TypeMov.ToString(), FieldType.Numeric));
                    // DateTime.MinValue is treated as "no date": the fechaDelMovimiento column is
                    // left out of the insert list entirely.
                    if (Ema.DateMov != DateTime.MinValue)
                        lstHeader.Add(new CLS_FieldValues("fechaDelMovimiento", Ema.DateMov.ToString(), FieldType.Date));
                    lstHeader.Add(new CLS_FieldValues("dias", Ema.Days.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("salarioDiario", Ema.DailySalary.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("cuotaFija", Ema.FixedFee.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("excedentePatronal", Ema.EmployerSurplus.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("excedenteObrero", Ema.Laborsurplus.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("prestacionesEnDineroPatronal", Ema.BenefitsEmployeMoney.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("prestacionesEnDineroObrero", Ema.WorkersMoneyBenefits.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("GastosMedicosYPensionadosPatronal", Ema.MedicalExpensesEmployedPensioners.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("GastosMedicosYPensionadosObrero", Ema.MedicalExpensesWorkersPensioners.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("RiesgosDeTrabajo", Ema.WorkRisks.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("InvalidezYVidaPatronal", Ema.DisabilityEmployerLife.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("InvalidezyVidaObrero", Ema.DisabilityWorkerLife.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("GuarderiasyPrestacionesSociales", Ema.NurseriesSocialBenefits.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("Total", Ema.Total.ToString(), FieldType.Numeric));
                    // Null is passed for the details list, so only header fields are written.
                    return Functions.InsertinBook(BookName, lstHeader, null, ConnectionString);
                }
                else
                    return 0;
            }
            catch (Exception ex)
            {
                // The original exception is replaced by a new one carrying only its message,
                // prefixed with "Save:".
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Sends the same column set as Insert to UpdateinBook, keyed by Ema.Id, and returns its
        /// result. A null Ema returns 0.
        /// </summary>
        public int UpdateBook(CLS_EMA_INFO Ema)
        {
            //Variables internas
            List<CLS_FieldValues> lstHeader = new List<CLS_FieldValues>();
            try
            {
                if (Ema != null)
                {
                    lstHeader.Add(new CLS_FieldValues("registroPatronal", Ema.EmployerRegistry, FieldType.VarChar));
                    lstHeader.Add(new CLS_FieldValues("NSS", Ema.NSS, FieldType.VarChar));
                    lstHeader.Add(new CLS_FieldValues("nombre", Ema.NameEmployer, FieldType.VarChar));
                    lstHeader.Add(new CLS_FieldValues("origenDelMovimiento", Ema.OriginofMov.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("tipoDelMovimiento", Ema.TypeMov.ToString(), FieldType.Numeric));
                    // Unlike Insert there is no MinValue check, so an unset date is sent as
                    // DateTime.MinValue's string form.
                    lstHeader.Add(new CLS_FieldValues("fechaDelMovimiento", Ema.DateMov.ToString(), FieldType.Date));
                    lstHeader.Add(new CLS_FieldValues("dias", Ema.Days.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("salarioDiario", Ema.DailySalary.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("cuotaFija", Ema.FixedFee.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("excedentePatronal", Ema.EmployerSurplus.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("excedenteObrero", Ema.Laborsurplus.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("prestacionesEnDineroPatronal", Ema.BenefitsEmployeMoney.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("prestacionesEnDineroObrero", Ema.WorkersMoneyBenefits.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("GastosMedicosYPensionadosPatronal", Ema.MedicalExpensesEmployedPensioners.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("GastosMedicosYPensionadosObrero", Ema.MedicalExpensesWorkersPensioners.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("RiesgosDeTrabajo", Ema.WorkRisks.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("InvalidezYVidaPatronal", Ema.DisabilityEmployerLife.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("InvalidezyVidaObrero", Ema.DisabilityWorkerLife.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("GuarderiasyPrestacionesSociales", Ema.NurseriesSocialBenefits.ToString(), FieldType.Numeric));
                    lstHeader.Add(new CLS_FieldValues("Total", Ema.Total.ToString(), FieldType.Numeric));
                    // Ema.Id selects the row to update; the Id value itself is not among the
                    // written fields.
                    return Functions.UpdateinBook(BookName, lstHeader, null, Ema.Id, ConnectionString);
                }
                else
                    return 0;
            }
            catch (Exception ex)
            {
                // Uses the same "Save:" prefix as Insert, so the message alone does not tell an
                // update failure from an insert failure.
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Returns the active rows whose NUM_DOC equals the argument. For NUM_DOC = 5 the text is
        /// SELECT * FROM table WHERE NUM_DOC&gt;0 AND NUM_DOC=5. Zero or a negative argument
        /// matches nothing because of the first condition.
        /// </summary>
        public DataTable GetEntity(int NUM_DOC)
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" * ");
                    // AppendFormat adds no newline, so the leading and trailing spaces inside each
                    // fragment are what keep the SQL keywords apart.
                    sqlEntity.AppendFormat(" FROM {0}", HeaderTableName);
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendFormat("{0}>0", "NUM_DOC");
                    sqlEntity.AppendLine(" AND ");
                    // The int argument is formatted straight into the statement; no parameters are
                    // used.
                    sqlEntity.AppendFormat("{0}={1}", "NUM_DOC", NUM_DOC);
                    return SqlHelper.ExecuteDatatable(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Builds the same statement as GetAll: every active row. The two differ only in the
        /// "GetEntity:" error prefix.
        /// </summary>
        public DataTable All()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" * ");
                    sqlEntity.AppendFormat(" FROM {0}", HeaderTableName);
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendFormat("{0}>0", "NUM_DOC");
                    return SqlHelper.ExecuteDatatable(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Soft delete: writes NUM_DOC as the negated Id through UpdateinBook, so an Id of 42
        /// stores -42. The NUM_DOC&gt;0 filters then hide the row. A null Ema raises inside the try
        /// and is rethrown with the "Detele:" prefix.
        /// </summary>
        public int Detele(CLS_EMA_INFO Ema)
        {
            try
            {
                List<CLS_FieldValues> lstHeader = new List<CLS_FieldValues>();
                lstHeader.Add(new CLS_FieldValues("NUM_DOC", string.Format("-{0}", Ema.Id), FieldType.Numeric));
                return Functions.UpdateinBook(BookName, lstHeader, null, Ema.Id, ConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Detele:{0}", ex.Message));
            }
        }


        /// <summary>
        /// Counts active rows matching the DataRow's NSS and tipoDelMovimiento, plus its
        /// fechaDelMovimiento when that parses. The row must contain all three columns. Single
        /// quotes in the text values are doubled, so a'b becomes 'a''b'. Returns 0 without querying
        /// when the table name is empty.
        /// </summary>
        public int GetRegistryValid(DataRow Ema)
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" COUNT(*) ");
                    sqlEntity.AppendFormat(" FROM {0}", HeaderTableName);
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendFormat("{0}>0", "NUM_DOC");
                    sqlEntity.AppendLine(" AND ");
                    sqlEntity.AppendFormat("{0}='{1}'", "NSS", Ema["NSS"].ToString().Replace("'", "''"));
                    sqlEntity.AppendLine(" AND ");
                    sqlEntity.AppendFormat("{0}='{1}'", "tipoDelMovimiento", Ema["tipoDelMovimiento"].ToString().Replace("'", "''"));
                    // DBNull and unparseable text fail TryParse, so the date condition is dropped
                    // and the count then covers every active row with that NSS and type.
                    if (DateTime.TryParse(Ema["fechaDelMovimiento"].ToString(), out DateTime fechaDelMovimiento))
                    {
                        sqlEntity.AppendLine(" AND ");
                        // The date is written as yyyy-MM-dd, without time, for the comparison.
                        sqlEntity.AppendFormat("{0}='{1}'", "fechaDelMovimiento", fechaDelMovimiento.ToString("yyyy-MM-dd"));
                    }
                    // The unboxing cast only succeeds if the scalar comes back as a boxed int.
                    return (int)SqlHelper.ExecuteScalar(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return 0;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetRegistryValid:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Returns the active rows whose archivo column equals NameFile. Null is treated as an
        /// empty string, and quotes are doubled as in GetRegistryValid.
        /// </summary>
        public DataTable GetFileProcess(string NameFile)
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" * ");
                    sqlEntity.AppendFormat(" FROM {0}", HeaderTableName);
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendFormat("{0}>0", "NUM_DOC");
                    sqlEntity.AppendLine(" AND ");
                    sqlEntity.AppendFormat("{0}='{1}'", "archivo", (NameFile ?? string.Empty).Replace("'", "''"));
                    return SqlHelper.ExecuteDatatable(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Returns every active row of the header table, or null when the table name is empty.
        /// </summary>
        public DataTable GetAll()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" * ");
                    sqlEntity.AppendFormat(" FROM {0}", HeaderTableName);
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendFormat("{0}>0", "NUM_DOC");
                    return SqlHelper.ExecuteDatatable(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }


        /// <summary>
        /// For each NSS, the subquery takes the highest CVE_ENC among rows with tipoDelMovimiento
        /// 1, 7, 8 or 9, and the join keeps only that row if it is active. Example: rows with
        /// CVE_ENC 3 (type 1), 5 (type 8) and 6 (type 2) give 5. The subquery ignores NUM_DOC, so
        /// if row 5 has been soft-deleted, that NSS returns nothing.
        /// </summary>
        public DataTable GetAllOnly()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" EMA.* ");
                    sqlEntity.AppendFormat(" FROM {0} AS EMA ", HeaderTableName);
                    // Placeholders: {0} is the header table, {1} is NSS (grouping key and join
                    // column), {2} is tipoDelMovimiento (the filtered type).
                    sqlEntity.AppendFormat("INNER JOIN ( SELECT {1}, MAX(CVE_ENC) AS ID FROM {0} WHERE {2} IN (1,7,8,9) GROUP BY {1}) AS T1 on T1.NSS = EMA.NSS AND T1.ID = EMA.CVE_ENC", HeaderTableName, "NSS", "tipoDelMovimiento");
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendFormat("EMA.{0}>0", "NUM_DOC");
                    return SqlHelper.ExecuteDatatable(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }

        /// <summary>
        /// The condition 0&gt;0 is never true, so the result has the table's columns and no rows.
        /// </summary>
        public DataTable GetOnlyStructure()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" * ");
                    sqlEntity.AppendFormat(" FROM {0}", HeaderTableName);
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendLine("0>0");
                    return SqlHelper.ExecuteDatatable(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }


        /// <summary>
        /// Returns active gEMA rows, or null when the gEMA table name is empty. The gSUAM name is
        /// looked up again on each call.
        /// </summary>
        public DataTable GetOnlyEma()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" * ");
                    sqlEntity.AppendFormat(" FROM {0}", HeaderTableName);
                    sqlEntity.AppendLine(" WHERE ");
                    // Keeps only workers whose NSS has no active row (NUM_DOC>0) in the gSUAM
                    // book, matched against its NumerodeAfiliacion column. The table name is
                    // resolved through maestraDAL, as in GetDate.
                    sqlEntity.AppendFormat("not {0} in (select {1} from {2} where {3} > 0) ", "NSS", "NumerodeAfiliacion", maestraDAL.GetHeaderTableName("gSUAM"), "NUM_DOC");
                    sqlEntity.AppendLine(" AND ");
                    sqlEntity.AppendFormat("{0}>0", "NUM_DOC");
                    return SqlHelper.ExecuteDatatable(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetOnlyEma:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Physically deletes every row of the header table, active or not, unlike Detele's soft
        /// delete. Does nothing when the table name is empty.
        /// </summary>
        public void DeteleFrom()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendFormat("DELETE FROM {0}", HeaderTableName);
                    SqlHelper.ExecuteNonQuery(sqlEntity.ToString(), ConnectionString);
                }
            }
            catch (Exception ex)
            {
                // Errors here carry the "GetAll:" prefix.
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }


        /// <summary>
        /// Returns anioproceso and mesproceso from at most one active gEMA row and at most one
        /// active gSUAM row. A book with no active rows contributes nothing, so the table holds
        /// zero, one or two rows.
        /// </summary>
        public DataTable GetDate()
        {
            try
            {
                if (!string.IsNullOrEmpty(HeaderTableName))
                {
                    StringBuilder sqlEntity = new StringBuilder();
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" Top 1  ");
                    sqlEntity.AppendFormat(" {0}, ", "anioproceso");
                    sqlEntity.AppendFormat(" {0} ", "mesproceso");
                    sqlEntity.AppendFormat(" FROM {0}", HeaderTableName);
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendFormat("{0}>0", "NUM_DOC");
                    // UNION ALL appends a second SELECT on the gSUAM book's header table, so one
                    // table carries both books' processing year and month. TOP
                    // 1 has no ORDER BY, so either statement may return any active row.
                    sqlEntity.AppendLine(" UNION ALL ");
                    sqlEntity.AppendLine("SELECT ");
                    sqlEntity.AppendLine(" Top 1  ");
                    sqlEntity.AppendFormat(" {0}, ", "anioproceso");
                    sqlEntity.AppendFormat(" {0} ", "mesproceso");
                    // Both SELECTs name the same two columns, which the UNION ALL needs in order
                    // to line them up.
                    sqlEntity.AppendFormat(" FROM {0}", maestraDAL.GetHeaderTableName("gSUAM"));
                    sqlEntity.AppendLine(" WHERE ");
                    sqlEntity.AppendFormat("{0}>0", "NUM_DOC");
                    return SqlHelper.ExecuteDatatable(sqlEntity.ToString(), ConnectionString);
                }
                else
                    return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }
    }
}
