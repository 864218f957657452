/*
 * Stages rows from imported files into in-memory tables, one per book (gEMA, gEBA, gSUAM, gSUAB,
 * gCIN), and later bulk-copies each table into that book's header table. Each book's Declare
 * method must run first. It fetches an empty schema through GetTableSchema, registers it in
 * BooksList and loads the shared BookInfo field, whose Id every later row receives as CVE_BLOQ.
 * The ImportBulk and SetDataTable methods then map one source row at a time by column name. They
 * drop rows without a key and, except for gCIN, rows already staged, and count the rows they
 * accept. InsertBook then reserves a folio range per book through GetFolio, numbers NUM_DOC and
 * hands each table to BulkIns.
 */
using IndexPDFCore.EntityObject;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer;
using LORVAVEX.PROCNASA.DataAccess;
using LORVAVEX.PROCNASA.GLOBAL;
using static LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace IndexPDFCore.BussinesLayer
{
    /// <summary>
    /// Holds the state of one import run: the staged tables, the most recently loaded book info and
    /// one accepted-row counter per book. The methods depend on being called in the order declare,
    /// fill, insert. Find on a book that was never declared returns a default BooksStructure whose
    /// DataContent is null, so the SetDataTable methods throw for that book, and InsertBook does
    /// too if its counter is nonzero.
    /// </summary>
    class CLS_BULK_BAL
    {
        /// <summary>
        /// Gets one entry per Declare call, and every lookup goes through List.Find by BookName,
        /// which returns the first match. If a book is declared twice, the second entry is never
        /// reached by these methods. Find hands back a copy of the struct, but the copy's
        /// DataContent points to the same DataTable, so rows added through it land in the staged
        /// table.
        /// </summary>
        public List<BooksStructure> BooksList { get; set; }


        /// <summary>
        /// Used only by the Declare methods, to load the info of the book being declared into
        /// BookInfo.
        /// </summary>
        private CLS_Book BookBAL;
        /// <summary>
        /// Replaced by every Declare call. The ImportBulk methods pass whatever this holds, so
        /// CVE_BLOQ on each staged row comes from the book declared most recently, whichever table
        /// the row goes to.
        /// </summary>
        private CLS_BookInfo BookInfo;
        /// <summary>
        /// Supplies the header and detail table names for a book. It receives ConnectionString
        /// once, in the constructor. Reassigning the public field later does not update the value
        /// already handed to it.
        /// </summary>
        private CLS_MAESTRA dbMaestraDAL;

        /// <summary>
        /// Read at call time by GetTableSchema and GetFolio. It stays empty when
        /// CONFIG.SystemConnectionString is null or empty. BulkIns does not use it; it opens its
        /// own connection from CONFIG.CONN_STRING_BOOK.
        /// </summary>
        public string ConnectionString = string.Empty;

        /// <summary>
        /// Counts rows accepted into each staged table since its Declare call, and is incremented
        /// only next to Rows.Add. InsertBook treats a nonzero value both as the signal to insert
        /// the book and as the number of folios to reserve. The count must therefore equal the
        /// table's row count, or the NUM_DOC values would leave the reserved range.
        /// </summary>
        public int IdEMA { get; set; }
        public int IdEBA { get; set; }
        public int IdSUAM { get; set; }
        public int IdSUAB { get; set; }
        public int IdCIN { get; set; }

        /// <summary>
        /// The connection string is settled before dbMaestraDAL is created, because it is copied
        /// into that object right away. BooksList starts empty, so nothing can be staged until a
        /// Declare method has registered a table.
        /// </summary>
        public CLS_BULK_BAL()
        {
            if (!string.IsNullOrEmpty(CONFIG.SystemConnectionString))
            {
                ConnectionString = CONFIG.SystemConnectionString;
            }

            BookBAL = new CLS_Book();

            dbMaestraDAL = new CLS_MAESTRA();
            dbMaestraDAL.ConnectionString = ConnectionString;

            BooksList = new List<BooksStructure>();

        }

        /// <summary>
        /// Prepares the gEMA staging table: the header-table schema (type 1), emptied and
        /// registered under gEMA, with IdEMA reset to zero. It also replaces BookInfo, so CVE_BLOQ
        /// on rows imported after this call carries the gEMA book's Id. If GetTableSchema yields
        /// null, AddDTToProcess throws on the null table and no entry is added.
        /// </summary>
        public void DeclareEMA()
        {
            DataTable Data = GetTableSchema("gEMA", 1);

            BookInfo = new CLS_BookInfo();

            BookInfo = BookBAL.GetBook("gEMA");

            BooksList.Add(AddDTToProcess(Data, "gEMA"));
            IdEMA = 0;
        }

        /// <summary>
        /// Same preparation as DeclareEMA, for gEBA. It also points BookInfo at the gEBA book and
        /// resets IdEBA.
        /// </summary>
        public void DeclareEBA()
        {
            DataTable Data = GetTableSchema("gEBA", 1);

            BookInfo = new CLS_BookInfo();

            BookInfo = BookBAL.GetBook("gEBA");

            BooksList.Add(AddDTToProcess(Data, "gEBA"));
            IdEBA = 0;
        }

        /// <summary>
        /// Same preparation as DeclareEMA, for gSUAM. Its rows are staged by SetDataTableSUAM when
        /// Params.TypeImport is SUAM.
        /// </summary>
        public void DeclareSUAM()
        {
            DataTable Data = GetTableSchema("gSUAM", 1);

            BookInfo = new CLS_BookInfo();

            BookInfo = BookBAL.GetBook("gSUAM");

            BooksList.Add(AddDTToProcess(Data, "gSUAM"));
            IdSUAM = 0;
        }

        /// <summary>
        /// Prepares gSUAB the same way. No ImportBulk method is dedicated to it: its rows arrive
        /// through ImportBulkSUAM and SetDataTableSUAM when Params.TypeImport is SUAB.
        /// </summary>
        public void DeclareSUAB()
        {
            DataTable Data = GetTableSchema("gSUAB", 1);

            BookInfo = new CLS_BookInfo();

            BookInfo = BookBAL.GetBook("gSUAB");

            BooksList.Add(AddDTToProcess(Data, "gSUAB"));
            IdSUAB = 0;
        }

        /// <summary>
        /// Same preparation as DeclareEMA, for gCIN. It resets IdCIN and makes BookInfo refer to
        /// the gCIN book.
        /// </summary>
        public void DeclareCIN()
        {
            DataTable Data = GetTableSchema("gCIN", 1);

            BookInfo = new CLS_BookInfo();

            BookInfo = BookBAL.GetBook("gCIN");

            BooksList.Add(AddDTToProcess(Data, "gCIN"));
            IdCIN = 0;
        }


        /// <summary>
        /// Passes the BookInfo field rather than a book chosen per call, so the row's CVE_BLOQ
        /// follows the latest Declare. Any error is rethrown as a new Exception that carries only
        /// the message with this method's prefix added. A mapping failure therefore reads like
        /// 'ImportBulkEMA:SetDataTableEMA:' followed by the original message.
        /// </summary>
        public void ImportBulkEMA(DataRow Row, PARAMSFILE_INFO Params)
        {
            try
            {
                SetDataTableEMA(Row, Params, BookInfo);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("ImportBulkEMA:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Entry point for one gEBA source row. It wraps the error message the same way as
        /// ImportBulkEMA, so the prefixes record the call path.
        /// </summary>
        public void ImportBulkEBA(DataRow Row, PARAMSFILE_INFO Params)
        {
            try
            {
                SetDataTableEBA(Row, Params, BookInfo);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("ImportBulkEBA:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Also the entry point for gSUAB rows. SetDataTableSUAM chooses the target table from
        /// Params.TypeImport, so this one call stages into gSUAM or gSUAB.
        /// </summary>
        public void ImportBulkSUAM(DataRow Row, PARAMSFILE_INFO Params)
        {
            try
            {
                SetDataTableSUAM(Row, Params, BookInfo);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("ImportBulkSUAM:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Entry point for one gCIN source row. Params is passed on but not read by
        /// SetDataTableCIN.
        /// </summary>
        public void ImportBulkCIN(DataRow Row, PARAMSFILE_INFO Params)
        {
            try
            {
                SetDataTableCIN(Row, Params, BookInfo);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("ImportBulkCIN:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Builds one gCIN row from a source row. The fixed audit columns are set first, then the
        /// recognised source columns are copied as text, and the row is kept only if NSS ended up
        /// non-empty. Unlike the other books, gCIN has no duplicate check and gets no process year,
        /// month or employer registry. A failure is rethrown with the SetDataTableCIN prefix.
        /// </summary>
        public void SetDataTableCIN(DataRow Row, PARAMSFILE_INFO Params, CLS_BookInfo BookInfo)
        {
            try
            {
                // NewRow creates a detached row with the staged table's schema. It joins the table
                // only at Rows.Add below, so a rejected row is simply discarded.
                DataRow NewRow = BooksList.Find(x => x.BookName == "gCIN").DataContent.NewRow();

                NewRow["CVE_BLOQ"] = BookInfo.Id;
                // Stored as a formatted string in which H gives the hour without a leading zero,
                // for example 9:05:00 rather than 09:05:00.
                NewRow["FHA_ALTA"] = DateTime.Now.ToString("yyyy-MM-dd H:mm:ss");
                // Falls back to a fixed literal when no current user object is set.
                NewRow["USUARIO"] = gUsuario != null ? gUsuario.Iniciales : "DEMOCO";
                // These three values are the same for every imported row. NUM_DOC is assigned
                // later by InsertBook.
                NewRow["NUMDOCPADRE"] = 0;
                NewRow["BLQPADRE"] = 0;
                NewRow["CONT_ENC"] = 1;


                // Every source column is tested against each recognised name on its own, so the
                // column order in the source does not matter. Columns that match no name are
                // ignored.
                foreach (DataColumn ColumnName in Row.Table.Columns)
                {
                    // This renames the column on the caller's source table, not on a copy. After
                    // the first row, every column of that table is already upper case, and the
                    // comparisons below match against ToUpper of each name, which depends on that
                    // form.
                    ColumnName.ColumnName = ColumnName.ColumnName.ToUpper();

                    #region NSS
                    if (ColumnName.ColumnName.Equals("NSS".ToUpper()))
                    {
                        // DBNull converts to an empty string, so a null or empty cell leaves NSS
                        // at the value NewRow gave it. The NSS check at the end then rejects the
                        // row.
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["NSS"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region NUMINFO
                    if (ColumnName.ColumnName.Equals("NUMINFO".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["NUMINFO"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region 56CREDITOINFONAVIT

                    // The source header carries a numeric prefix that the target column lacks.
                    if (ColumnName.ColumnName.Equals("56CREDITOINFONAVIT".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            // Removing "56" from "56CREDITOINFONAVIT" gives the target column name
                            // CREDITOINFONAVIT.
                            NewRow["56CREDITOINFONAVIT".Replace("56", "")] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region 56AAJUSTEINFONAVIT

                    if (ColumnName.ColumnName.Equals("56AAJUSTEINFONAVIT".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            // Likewise writes to AAJUSTEINFONAVIT, the name without its prefix.
                            NewRow["56AAJUSTEINFONAVIT".Replace("56", "")] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region Total
                    if (ColumnName.ColumnName.Equals("Total".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            // In gCIN the total is copied as text, while the EMA and EBA rows
                            // parse it as a decimal first.
                            NewRow["Total"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                }

                // NSS is the required key. A row whose source had no NSS column, or an empty one,
                // is dropped silently and IdCIN does not move.
                if (!string.IsNullOrEmpty(NewRow["NSS"].ToString()))
                {
                    BooksList.Find(x => x.BookName == "gCIN").DataContent.Rows.Add(NewRow);
                    IdCIN++;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("SetDataTableCIN:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Builds one gEMA row from a source row. Integer fields go through int.TryParse and
        /// amounts through decimal.TryParse, both under the current culture, and text that fails to
        /// parse leaves the column unset instead of throwing. Only the movement date can throw,
        /// through Convert.ToDateTime. The row is then kept only if it has an NSS and no staged row
        /// shares its NSS, movement type and movement date.
        /// </summary>
        public void SetDataTableEMA(DataRow Row, PARAMSFILE_INFO Params, CLS_BookInfo BookInfo)
        {
            try
            {
                decimal CantidadDecimal = 0;
                int CantidadEntera = 0;

                DataRow NewRow = BooksList.Find(x => x.BookName == "gEMA").DataContent.NewRow();

                NewRow["CVE_BLOQ"] = BookInfo.Id;
                NewRow["FHA_ALTA"] = DateTime.Now.ToString("yyyy-MM-dd H:mm:ss");
                NewRow["USUARIO"] = gUsuario != null ? gUsuario.Iniciales : "DEMOCO";
                NewRow["NUMDOCPADRE"] = 0;
                NewRow["BLQPADRE"] = 0;
                NewRow["CONT_ENC"] = 1;

                // The process year, month and employer registry come from the import parameters,
                // so every row of one import call shares them. NUM_DOC stays 0 until InsertBook
                // numbers the rows.
                NewRow["anioproceso"] = Params.YearProcess;
                NewRow["mesproceso"] = Params.MonthProcess;
                NewRow["NUM_DOC"] = 0;
                NewRow["registroPatronal"] = Params.EmployerRegistry;


                foreach (DataColumn ColumnName in Row.Table.Columns)
                {
                    CantidadDecimal = 0;
                    CantidadEntera = 0;

                    ColumnName.ColumnName = ColumnName.ColumnName.ToUpper();

                    #region NSS
                    if (ColumnName.ColumnName.Equals("NSS".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["NSS"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region nombre
                    if (ColumnName.ColumnName.Equals("nombre".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["nombre"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region origenDelMovimiento

                    // Unlike the EBA and SUAM mappings, the header must match exactly once
                    // upper-cased. Here a header with spaces, such as 'ORIGEN DEL MOVIMIENTO', is
                    // ignored.
                    if (ColumnName.ColumnName.Equals("origenDelMovimiento".ToUpper()))
                    {
                        // Only whole numbers are accepted: '3' parses, while '3.0' or an empty
                        // cell fails and leaves the column unset.
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["origenDelMovimiento"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region tipoDelMovimiento
                    if (ColumnName.ColumnName.Equals("tipoDelMovimiento".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["tipoDelMovimiento"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region fechaDelMovimiento
                    if (ColumnName.ColumnName.Equals("fechaDelMovimiento".ToUpper()))
                    {
                        // There are three outcomes. Text containing anything besides dashes and
                        // blanks goes to Convert.ToDateTime, which throws on text it cannot read
                        // and aborts the row. A cell that trims to a single '-' gets the first day
                        // of the process month. An empty or blank cell, or one with several dashes
                        // such as '--', leaves the date unset.
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()) && !string.IsNullOrWhiteSpace(Row[ColumnName].ToString().Replace("-", "").Trim()))
                        {
                            DateTime date = Convert.ToDateTime(Row[ColumnName].ToString());
                            // Convert.ToDateTime yields MinValue only for text that names the
                            // minimum date itself, so only that value is dropped.
                            if (date != DateTime.MinValue)
                                NewRow["fechaDelMovimiento"] = date;
                        }
                        else
                        {
                            if (Row[ColumnName].ToString().Trim().Equals("-"))
                            {
                                // Builds 'year-month-1' from the parameters without zero padding,
                                // so month 3 gives '<year>-3-1'. The text is parsed with the
                                // current culture.
                                NewRow["fechaDelMovimiento"] = Convert.ToDateTime(string.Format("{0}-{1}-1", Params.YearProcess, Params.MonthProcess));
                            }
                        }
                    }

                    #endregion

                    #region dias
                    if (ColumnName.ColumnName.Equals("dias".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["dias"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region salarioDiario

                    if (ColumnName.ColumnName.Equals("salarioDiario".ToUpper()))
                    {
                        // Parsed with the current culture, so the decimal and thousands separators
                        // accepted depend on the machine's settings. A cell such as '1,234.50'
                        // parses only where ',' groups thousands.
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["salarioDiario"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region cuotaFija
                    if (ColumnName.ColumnName.Equals("cuotaFija".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cuotaFija"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region excedentePatronal
                    if (ColumnName.ColumnName.Equals("excedentePatronal".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["excedentePatronal"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region excedenteObrero
                    if (ColumnName.ColumnName.Equals("excedenteObrero".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["excedenteObrero"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region prestacionesEnDineroPatronal
                    if (ColumnName.ColumnName.Equals("prestacionesEnDineroPatronal".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["prestacionesEnDineroPatronal"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region prestacionesEnDineroObrero
                    if (ColumnName.ColumnName.Equals("prestacionesEnDineroObrero".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["prestacionesEnDineroObrero"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region GastosMedicosYPensionadosPatronal
                    if (ColumnName.ColumnName.Equals("GastosMedicosYPensionadosPatronal".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["GastosMedicosYPensionadosPatronal"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region GastosMedicosYPensionadosObrero
                    if (ColumnName.ColumnName.Equals("GastosMedicosYPensionadosObrero".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["GastosMedicosYPensionadosObrero"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region RiesgosDeTrabajo
                    if (ColumnName.ColumnName.Equals("RiesgosDeTrabajo".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["RiesgosDeTrabajo"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region InvalidezYVidaPatronal

                    if (ColumnName.ColumnName.Equals("InvalidezYVidaPatronal".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["InvalidezYVidaPatronal"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region InvalidezyVidaObrero

                    if (ColumnName.ColumnName.Equals("InvalidezyVidaObrero".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["InvalidezyVidaObrero"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region GuarderiasyPrestacionesSociales

                    if (ColumnName.ColumnName.Equals("GuarderiasyPrestacionesSociales".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["GuarderiasyPrestacionesSociales"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region Total

                    // The total is parsed as a decimal like the other amounts. A non-numeric cell
                    // leaves it unset rather than failing the row.
                    if (ColumnName.ColumnName.Equals("Total".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["Total"] = CantidadDecimal;
                        }
                    }

                    #endregion

                }

                // As in gCIN the row needs an NSS. It is also compared with rows already staged in
                // this table, so a given NSS, movement type and date is stored only once.
                if (!string.IsNullOrEmpty(NewRow["NSS"].ToString()))
                {
                    var DTAux = BooksList.Find(x => x.BookName == "gEMA").DataContent;

                    DateTime fecmov;

                    // Example: NSS AB'C with movement type 2 gives NSS='AB''C' and
                    // tipoDelMovimiento=2. Doubling the quote keeps the literal valid in DataTable
                    // expression syntax.
                    var FilterForEBA = string.Format("{0}='{1}' and {2}={3}", "NSS", NewRow["NSS"].ToString().Replace("'", "''"), "tipoDelMovimiento", NewRow["tipoDelMovimiento"].ToString());

                    // The date clause is added only when the new row holds a readable date. A row
                    // without a date therefore matches any staged row with the same NSS and type,
                    // whatever that row's date.
                    if (DateTime.TryParse(NewRow["fechaDelMovimiento"].ToString(), out fecmov))
                    {
                        FilterForEBA += " and ";
                        // The date is written as 'yyyy-MM-dd' text, which the expression engine
                        // converts when it compares against the staged column.
                        FilterForEBA += string.Format("{0}='{1}'", "fechaDelMovimiento", fecmov.ToString("yyyy-MM-dd"));
                    }

                    DataRow[] FilterDuplicated = DTAux.Select(FilterForEBA);


                    // A duplicate is dropped without an error and does not count toward IdEMA,
                    // which keeps the counter equal to the row count.
                    if (FilterDuplicated.Length == 0)
                    {
                        BooksList.Find(x => x.BookName == "gEMA").DataContent.Rows.Add(NewRow);
                        IdEMA++;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("SetDataTableEMA:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Builds one gEBA row the same way as SetDataTableEMA, covering the retirement,
        /// housing-credit and discount columns instead of the EMA ones. Column names are also
        /// compared with spaces removed, so a header 'SALARIO DIARIO' matches salarioDiario. The
        /// key, the duplicate rule and the movement-date handling, including the exception from
        /// Convert.ToDateTime, are the same as for gEMA.
        /// </summary>
        public void SetDataTableEBA(DataRow Row, PARAMSFILE_INFO Params, CLS_BookInfo BookInfo)
        {
            try
            {
                decimal CantidadDecimal = 0;
                int CantidadEntera = 0;

                DataRow NewRow = BooksList.Find(x => x.BookName == "gEBA").DataContent.NewRow();

                NewRow["CVE_BLOQ"] = BookInfo.Id;
                NewRow["FHA_ALTA"] = DateTime.Now.ToString("yyyy-MM-dd H:mm:ss");
                NewRow["USUARIO"] = gUsuario != null ? gUsuario.Iniciales : "DEMOCO";
                NewRow["NUMDOCPADRE"] = 0;
                NewRow["BLQPADRE"] = 0;
                NewRow["CONT_ENC"] = 1;

                NewRow["anioproceso"] = Params.YearProcess;
                NewRow["mesproceso"] = Params.MonthProcess;
                NewRow["NUM_DOC"] = 0;
                NewRow["registroPatronal"] = Params.EmployerRegistry;


                foreach (DataColumn ColumnName in Row.Table.Columns)
                {
                    CantidadDecimal = 0;
                    CantidadEntera = 0;

                    ColumnName.ColumnName = ColumnName.ColumnName.ToUpper();

                    #region NSS
                    // Removing spaces affects only this comparison; the source column keeps the
                    // spaces in its name. The ToUpper here repeats the rename just above.
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("NSS".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["NSS"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region nombre
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("nombre".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["nombre"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region origenDelMovimiento

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("origenDelMovimiento".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["origenDelMovimiento"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region tipoDelMovimiento
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("tipoDelMovimiento".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["tipoDelMovimiento"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region fechaDelMovimiento
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("fechaDelMovimiento".ToUpper()))
                    {
                        // Same three-way rule as for gEMA: readable text is converted, and a text
                        // that cannot be read throws. A lone '-' becomes the first day of the
                        // process month, and anything else blank is left unset.
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()) && !string.IsNullOrWhiteSpace(Row[ColumnName].ToString().Replace("-", "").Trim()))
                        {
                            DateTime date = Convert.ToDateTime(Row[ColumnName].ToString());
                            if (date != DateTime.MinValue)
                                NewRow["fechaDelMovimiento"] = date;
                        }
                        else
                        {
                            if (Row[ColumnName].ToString().Trim().Equals("-"))
                            {
                                NewRow["fechaDelMovimiento"] = Convert.ToDateTime(string.Format("{0}-{1}-1", Params.YearProcess, Params.MonthProcess));
                            }
                        }
                    }

                    #endregion

                    #region dias
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("dias".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["dias"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region salarioDiario

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("salarioDiario".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["salarioDiario"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region retiro
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("retiro".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["retiro"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region cesantiaenEdadAvanzadayVejezPatronal
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("cesantiaenEdadAvanzadayVejezPatronal".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cesantiaenEdadAvanzadayVejezPatronal"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region cesantiaenEdadAvanzadayVejezObrero
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("cesantiaenEdadAvanzadayVejezObrero".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cesantiaenEdadAvanzadayVejezObrero"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region subtotalRCV
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("subtotalRCV".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["subtotalRCV"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region AportacionPatronal

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("AportacionPatronal".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["AportacionPatronal"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region tipodeDescuento
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("tipodeDescuento".ToUpper()))
                    {
                        // The text is kept unless it is only dashes and whitespace, so '-' counts
                        // as empty. A null cell gives '' and is skipped as well.
                        if (!string.IsNullOrWhiteSpace(Row[ColumnName].ToString().Replace("-", "")))
                        {
                            NewRow["tipodeDescuento"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region valordeDescuento
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("valordeDescuento".ToUpper()))
                    {
                        // Parsed as a decimal under the current culture, unlike tipodeDescuento
                        // above, which is kept as text.
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["valordeDescuento"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region numerodeCredito
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("numerodeCredito".ToUpper()))
                    {
                        // Same dash rule as tipodeDescuento: a credit number of '-' or '--' is not
                        // stored, while any other text is stored as written.
                        if (!string.IsNullOrWhiteSpace(Row[ColumnName].ToString().Replace("-", "")))
                        {
                            NewRow["numerodeCredito"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region amortizacion

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("amortizacion".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["amortizacion"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region subtotalInfonavit

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("subtotalInfonavit".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["subtotalInfonavit"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region Total

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("Total".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["Total"] = CantidadDecimal;
                        }
                    }

                    #endregion

                }

                // Same acceptance rule as gEMA: the row needs an NSS and must not match a staged
                // row on NSS, movement type and, when present, movement date.
                if (!string.IsNullOrEmpty(NewRow["NSS"].ToString()))
                {
                    var DTAux = BooksList.Find(x => x.BookName == "gEBA").DataContent;

                    DateTime fecmov;

                    // The filter is built the same way as for gEMA, with quotes in the NSS
                    // doubled, but it is run against the gEBA table.
                    var FilterForEBA = string.Format("{0}='{1}' and {2}={3}", "NSS", NewRow["NSS"].ToString().Replace("'", "''"), "tipoDelMovimiento", NewRow["tipoDelMovimiento"].ToString());

                    if (DateTime.TryParse(NewRow["fechaDelMovimiento"].ToString(), out fecmov))
                    {
                        FilterForEBA += " and ";
                        FilterForEBA += string.Format("{0}='{1}'", "fechaDelMovimiento", fecmov.ToString("yyyy-MM-dd"));
                    }

                    DataRow[] FilterDuplicated = DTAux.Select(FilterForEBA);


                    // Only a row with no match is added and counted in IdEBA.
                    if (FilterDuplicated.Length == 0)
                    {
                        BooksList.Find(x => x.BookName == "gEBA").DataContent.Rows.Add(NewRow);
                        IdEBA++;
                    }
                }


            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("SetDataTableEBA:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Serves both gSUAM and gSUAB: Params.TypeImport picks which staged table supplies the new
        /// row and which one receives it. For any other TypeImport, NewRow stays null, the first
        /// assignment throws, and the error is reported with the SetDataTableSUAM prefix. Rows are
        /// keyed by NumerodeAfiliacion and de-duplicated on that value plus numerodeMovimientos.
        /// </summary>
        public void SetDataTableSUAM(DataRow Row, PARAMSFILE_INFO Params, CLS_BookInfo BookInfo)
        {
            try
            {
                decimal CantidadDecimal = 0;
                int CantidadEntera = 0;
                // Scratch output for DateTime.TryParse on the credit start date. It is reset with
                // the other scratch values for every column.
                DateTime CantidadFecha = DateTime.MinValue;

                DataRow NewRow = null;

                // The two checks compare against different members of one enum, so at most one of
                // them assigns NewRow.
                if (Params.TypeImport == PARAMSFILE_INFO.TypesImport.SUAM)
                {
                    NewRow = BooksList.Find(x => x.BookName == "gSUAM").DataContent.NewRow();
                }

                if (Params.TypeImport == PARAMSFILE_INFO.TypesImport.SUAB)
                {
                    NewRow = BooksList.Find(x => x.BookName == "gSUAB").DataContent.NewRow();
                }

                // The same audit and process columns as gEMA and gEBA, set before any source
                // column is read.
                NewRow["CVE_BLOQ"] = BookInfo.Id;
                NewRow["FHA_ALTA"] = DateTime.Now.ToString("yyyy-MM-dd H:mm:ss");
                NewRow["USUARIO"] = gUsuario != null ? gUsuario.Iniciales : "DEMOCO";
                NewRow["NUMDOCPADRE"] = 0;
                NewRow["BLQPADRE"] = 0;
                NewRow["CONT_ENC"] = 1;

                NewRow["anioproceso"] = Params.YearProcess;
                NewRow["mesproceso"] = Params.MonthProcess;
                NewRow["NUM_DOC"] = 0;
                NewRow["registroPatronal"] = Params.EmployerRegistry;


                foreach (DataColumn ColumnName in Row.Table.Columns)
                {
                    CantidadDecimal = 0;
                    CantidadEntera = 0;
                    CantidadFecha = DateTime.MinValue;

                    ColumnName.ColumnName = ColumnName.ColumnName.ToUpper();

                    #region NumerodeAfiliacion
                    // NumerodeAfiliacion is this book's key; the final check and the duplicate
                    // filter both depend on it.
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("NumerodeAfiliacion".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["NumerodeAfiliacion"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region rFCTrabajador
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("rFCTrabajador".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["rFCTrabajador"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region CURP
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("CURP".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["CURP"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region numerodeCredito

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("numerodeCredito".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["numerodeCredito"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region fechadeInicioCredito
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("fechadeInicioCredito".ToUpper()))
                    {
                        // Unlike the EMA and EBA movement dates, a value DateTime.TryParse cannot
                        // read is ignored rather than thrown. No dash rule applies here.
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()) && !string.IsNullOrWhiteSpace(Row[ColumnName].ToString()))
                        {
                            if (DateTime.TryParse(Row[ColumnName].ToString(), out CantidadFecha))
                                NewRow["fechadeInicioCredito"] = CantidadFecha;
                        }
                    }

                    #endregion

                    #region numerodeMovimientos
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("numerodeMovimientos".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            // Stored as text even though the duplicate filter later inserts it
                            // unquoted into the expression.
                            NewRow["numerodeMovimientos"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region nombreTrabajador

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("nombreTrabajador".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["nombreTrabajador"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                    #region ultimosalario
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("ultimosalario".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["ultimosalario"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region tipodeTrabajador
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("tipodeTrabajador".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["tipodeTrabajador"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region JORSEM

                    // Slashes are stripped as well as spaces, so headers such as 'JOR/SEM' and
                    // 'JOR / SEM' both match.
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Replace("/", "").Equals("JORSEM".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["JORSEM"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region diasMes
                    // The monthly day counts use int.TryParse, so '30.5' leaves diasMes unset.
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("diasMes".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["diasMes"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region diasIncapacidadMes
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("diasIncapacidadMes".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["diasIncapacidadMes"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region diasAusentismoMes
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("diasAusentismoMes".ToUpper()))
                    {
                        if (int.TryParse(Row[ColumnName].ToString(), out CantidadEntera))
                        {
                            NewRow["diasAusentismoMes"] = CantidadEntera;
                        }
                    }

                    #endregion

                    #region cuotaFija
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("cuotaFija".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cuotaFija"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region cuotaExcedente
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("cuotaExcedente".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cuotaExcedente"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region prestacionesenDinero
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("prestacionesenDinero".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["prestacionesenDinero"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region gastosMedicosPensionados
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("gastosMedicosPensionados".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["gastosMedicosPensionados"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region RiesgosdeTrabajo
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("RiesgosdeTrabajo".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["RiesgosdeTrabajo"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region invalidezyVida
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("invalidezyVida".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["invalidezyVida"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region guarderiasyPrestacionesSociales

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("guarderiasyPrestacionesSociales".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["guarderiasyPrestacionesSociales"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region actualizacionyRecargosIMSS

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("actualizacionyRecargosIMSS".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["actualizacionyRecargosIMSS"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region diasBimestre
                    // The bimonthly day counts are parsed as decimals, so '30.5' is accepted here,
                    // unlike in the monthly counts above.
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("diasBimestre".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["diasBimestre"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region diasIncapacidadBimestre
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("diasIncapacidadBimestre".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["diasIncapacidadBimestre"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region diasAusentismoBimestre
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("diasAusentismoBimestre".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["diasAusentismoBimestre"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region retiro

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("retiro".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["retiro"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region actualizacionyRecargosRetiro
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("actualizacionyRecargosRetiro".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["actualizacionyRecargosRetiro"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region cesantiayVejezPatronal

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("cesantiayVejezPatronal".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cesantiayVejezPatronal"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region cesantiayVejezObrero
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("cesantiayVejezObrero".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cesantiayVejezObrero"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region actualizacionyRecargosCyV
                    // Dots are removed too, so a header written 'ACTUALIZACION Y RECARGOS C.Y V.'
                    // matches.
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Replace(".", "").Equals("actualizacionyRecargosCyV".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["actualizacionyRecargosCyV"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region aportacionVoluntaria

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("aportacionVoluntaria".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["aportacionVoluntaria"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region aportacionPatronal

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("aportacionPatronal".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["aportacionPatronal"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region amortizacion
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("amortizacion".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["amortizacion"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region cuotaExcedenteObrera

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("cuotaExcedenteObrera".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cuotaExcedenteObrera"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region prestacionesenDineroObrera
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("prestacionesenDineroObrera".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["prestacionesenDineroObrera"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region gastosMedicosPensionadosObrera
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("gastosMedicosPensionadosObrera".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["gastosMedicosPensionadosObrera"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region invalidezyVidaObrera

                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("invalidezyVidaObrera".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["invalidezyVidaObrera"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region cesantiayVejezObrera
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("cesantiayVejezObrera".ToUpper()))
                    {
                        if (decimal.TryParse(Row[ColumnName].ToString(), out CantidadDecimal))
                        {
                            NewRow["cesantiayVejezObrera"] = CantidadDecimal;
                        }
                    }

                    #endregion

                    #region municipio
                    // Copied as text whenever the cell is non-empty.
                    if (ColumnName.ColumnName.ToUpper().Replace(" ", "").Equals("municipio".ToUpper()))
                    {
                        if (!string.IsNullOrEmpty(Row[ColumnName].ToString()))
                        {
                            NewRow["municipio"] = Row[ColumnName].ToString();
                        }
                    }

                    #endregion

                }

                // A row without NumerodeAfiliacion is dropped. The counters below move only when a
                // row is actually added.
                if (!string.IsNullOrEmpty(NewRow["NumerodeAfiliacion"].ToString()))
                {
                    if (Params.TypeImport == PARAMSFILE_INFO.TypesImport.SUAM)
                    {
                        var DTAux = BooksList.Find(x => x.BookName == "gSUAM").DataContent;

                        // Example: affiliation 123 with movements 2 gives NumerodeAfiliacion='123'
                        // and numerodeMovimientos=2. The movements value goes in unquoted, so the
                        // staged column's type decides how it is compared.
                        var FilterForEBA = string.Format("{0}='{1}' and {2}={3}", "NumerodeAfiliacion", NewRow["NumerodeAfiliacion"].ToString().Replace("'", "''"), "numerodeMovimientos", NewRow["numerodeMovimientos"].ToString());

                        DataRow[] FilterDuplicated = DTAux.Select(FilterForEBA);

                        // No matching staged row means the row is new for this book, so it is
                        // added and counted.
                        if (FilterDuplicated.Length == 0)
                        {
                            BooksList.Find(x => x.BookName == "gSUAM").DataContent.Rows.Add(NewRow);
                            IdSUAM++;
                        }
                    }

                    // Same check against the gSUAB table, counted in IdSUAB instead.
                    if (Params.TypeImport == PARAMSFILE_INFO.TypesImport.SUAB)
                    {
                        var DTAux = BooksList.Find(x => x.BookName == "gSUAB").DataContent;

                        var FilterForEBA = string.Format("{0}='{1}' and {2}={3}", "NumerodeAfiliacion", NewRow["NumerodeAfiliacion"].ToString().Replace("'", "''"), "numerodeMovimientos", NewRow["numerodeMovimientos"].ToString());

                        DataRow[] FilterDuplicated = DTAux.Select(FilterForEBA);

                        if (FilterDuplicated.Length == 0)
                        {
                            BooksList.Find(x => x.BookName == "gSUAB").DataContent.Rows.Add(NewRow);
                            IdSUAB++;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("SetDataTableSUAM:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Wraps a schema table in a BooksStructure under the given name. Clearing the rows
        /// guarantees the staged table starts empty, even though the schema query already returns
        /// no rows. A null table makes Rows.Clear throw, and the Declare methods let that
        /// propagate.
        /// </summary>
        private BooksStructure AddDTToProcess(DataTable dt, string BookName)
        {
            BooksStructure ParamRef;
            ParamRef = new BooksStructure();
            ParamRef.DataContent = dt;
            ParamRef.DataContent.Rows.Clear();
            ParamRef.BookName = BookName;
            return ParamRef;
        }

        /// <summary>
        /// Gets the empty table schema of the book's header or detail table.
        /// </summary>
        public DataTable GetTableSchema(string Book, int Type)
        {

            // Any failure, including one from the table-name lookup, is rethrown with the
            // GetTableSchema prefix.
            try
            {
                DataTable tableScheme = null;
                string tableName = string.Empty;

                // Type 1 selects the header table and type 2 the detail table. Any other value
                // leaves tableName empty, and the method returns null without querying.
                switch (Type)
                {
                    case 1://HEADER
                        tableName = dbMaestraDAL.GetHeaderTableName(Book);
                        break;
                    case 2://DETAIL
                        tableName = dbMaestraDAL.GetDetailTableName(Book);
                        break;
                }


                // An empty name from the lookup also leads to the null return below, with no query
                // sent.
                if (!string.IsNullOrEmpty(tableName))
                {
                    StringBuilder Query = new StringBuilder();

                    Query.AppendFormat("SELECT * FROM {0} ", tableName);
                    // WHERE 1=0 matches no row, so the result carries only the columns and their
                    // types. Because the staged table has the destination's exact column order,
                    // SqlBulkCopy can later map its columns to the table by position.
                    Query.AppendLine("WHERE 1=0");

                    // Runs with this instance's ConnectionString as it is at call time, not the
                    // copy held by dbMaestraDAL.
                    return SqlHelper.ExecuteDatatable(Query.ToString(), this.ConnectionString, 0);
                }

                return tableScheme;
            }
            catch (Exception ex)
            {
                throw new Exception(String.Format("GetTableSchema:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Insert the Tables recorded
        /// </summary>
        public void InsertBook()
        {
            // Processes the five books in a fixed order, and each one independently: a book with
            // no accepted rows is skipped. Each book reserves its folios and is copied before the
            // next begins. A failure part way through leaves earlier books already written and
            // their folios already consumed, and is rethrown with the InsertBooks prefix.
            try
            {
                if (IdEMA != 0)
                {
                    // GetFolio returns the counter value from before it added IdEMA, so the rows
                    // get consecutive numbers starting there. With a returned 100 and IdEMA 3, the
                    // rows get 100, 101 and 102, and the stored counter moves to 103.
                    int Folio = GetFolio("gEMA", IdEMA);

                    // Rows are numbered in the table's current order, which is the order in which
                    // they were accepted.
                    foreach (DataRow Row in BooksList.Find(x => x.BookName == "gEMA").DataContent.Rows)
                    {
                        Row["NUM_DOC"] = Folio;
                        Folio++;
                    }

                    // The destination comes from the same header-name lookup GetTableSchema used
                    // for type 1, so the staged schema and the destination table match.
                    BulkIns(dbMaestraDAL.GetHeaderTableName("gEMA"), BooksList.Find(x => x.BookName == "gEMA").DataContent);
                }

                if (IdEBA != 0)
                {
                    // Reserves IdEBA numbers for gEBA, the same way as for gEMA.
                    int Folio = GetFolio("gEBA", IdEBA);

                    foreach (DataRow Row in BooksList.Find(x => x.BookName == "gEBA").DataContent.Rows)
                    {
                        Row["NUM_DOC"] = Folio;
                        Folio++;
                    }

                    BulkIns(dbMaestraDAL.GetHeaderTableName("gEBA"), BooksList.Find(x => x.BookName == "gEBA").DataContent);
                }

                if (IdSUAM != 0)
                {
                    // The gSUAM folios come from the gSUAM counter row, separate from gSUAB's,
                    // even though one method staged both.
                    int Folio = GetFolio("gSUAM", IdSUAM);

                    foreach (DataRow Row in BooksList.Find(x => x.BookName == "gSUAM").DataContent.Rows)
                    {
                        Row["NUM_DOC"] = Folio;
                        Folio++;
                    }

                    BulkIns(dbMaestraDAL.GetHeaderTableName("gSUAM"), BooksList.Find(x => x.BookName == "gSUAM").DataContent);
                }

                if (IdSUAB != 0)
                {
                    // Reserves and assigns gSUAB folios as for the other books.
                    int Folio = GetFolio("gSUAB", IdSUAB);

                    foreach (DataRow Row in BooksList.Find(x => x.BookName == "gSUAB").DataContent.Rows)
                    {
                        Row["NUM_DOC"] = Folio;
                        Folio++;
                    }

                    BulkIns(dbMaestraDAL.GetHeaderTableName("gSUAB"), BooksList.Find(x => x.BookName == "gSUAB").DataContent);
                }

                if (IdCIN != 0)
                {
                    // gCIN rows were given no NUM_DOC when staged, so this loop is where the
                    // column gets its value.
                    int Folio = GetFolio("gCIN", IdCIN);

                    foreach (DataRow Row in BooksList.Find(x => x.BookName == "gCIN").DataContent.Rows)
                    {
                        Row["NUM_DOC"] = Folio;
                        Folio++;
                    }

                    // gCIN goes to its own header table like the other books.
                    BulkIns(dbMaestraDAL.GetHeaderTableName("gCIN"), BooksList.Find(x => x.BookName == "gCIN").DataContent);
                }
            }
            catch (Exception ex)
            {
                throw new Exception(String.Format("InsertBooks:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Get the Folio
        /// </summary>
        public int GetFolio(string BookName, int Folio)
        {
            // Reserves Folio consecutive numbers in one batch; the parameter is a count, not a
            // folio. The batch reads fol_act of the active dbconf_bloq row for the book, adds
            // Folio to it and returns the value read before the update. Both statements run inside
            // one begin/commit transaction, so the read and the increment are committed together.
            try
            {
                StringBuilder Query = new StringBuilder();

                Query.AppendLine("begin tran ");
                Query.AppendLine("declare @fol as int ");

                // TOP 1 reads a single row, while the update below adds to every active row with
                // this book name.
                Query.AppendLine("SELECT TOP 1 @fol = fol_act FROM dbconf_bloq ");
                Query.AppendLine("WHERE ");
                // AppendFormat adds no line break, so the leading space of the next fragment is
                // what separates the clauses. The update statement likewise relies on the line
                // break that ends the previous line.
                Query.AppendFormat("des_bloq = '{0}'", BookName);
                Query.AppendLine(" and estatus = 'A' ");

                Query.AppendFormat("update dbconf_bloq set fol_act =(fol_act+{0}) WHERE des_bloq = '{1}' and estatus = 'A' ", Folio, BookName);

                // The value captured before the update is selected last and cast to int on return.
                // The first folio handed out is therefore the old counter value.
                Query.AppendLine("select @fol ");

                Query.AppendLine("commit tran");

                return (int)SqlHelper.ExecuteScalar(Query.ToString(), ConnectionString, 999);
            }
            catch (Exception ex)
            {
                // Errors are rethrown with the GetFolio prefix, so inside InsertBook they read
                // 'InsertBooks:GetFolio:' followed by the message.
                throw new Exception(String.Format("GetFolio:{0}", ex.Message));
            }
        }

        public void BulkIns(string tableName, DataTable dt)
        {

            // Connects with CONFIG.CONN_STRING_BOOK, not the ConnectionString used for the schema
            // and folio queries. Without column mappings, SqlBulkCopy matches source and
            // destination columns by ordinal position. That holds here because the staged columns
            // come from SELECT * on the same table.
            using (SqlBulkCopy sbc = new SqlBulkCopy(CONFIG.CONN_STRING_BOOK))
            {

                sbc.DestinationTableName = tableName;
                // Sends the whole table as one batch. InsertBook calls this only for tables whose
                // counter is nonzero, so the batch size is at least one.
                sbc.BatchSize = dt.Rows.Count;
                // The timeout is in seconds.
                sbc.BulkCopyTimeout = 9999;
                sbc.WriteToServer(dt);
                sbc.Close();
            }
        }

        /// <summary>
        /// Normalises text for comparison. It folds the listed upper-case accented vowels and Ñ to
        /// plain letters, removes every space and upper-cases the result. The folding runs before
        /// ToUpper, so it covers only characters that are already upper case in the input: 'AÑO
        /// ÚNICO' becomes 'ANOUNICO'. A null argument throws at the first Replace.
        /// </summary>
        public string GetSingleText(string cadena)
        {

            cadena = cadena.Replace('Á', 'A');
            cadena = cadena.Replace('É', 'E');
            cadena = cadena.Replace('Í', 'I');
            cadena = cadena.Replace('Ó', 'O');
            cadena = cadena.Replace('Ú', 'U');
            cadena = cadena.Replace('Ñ', 'N');
            cadena = cadena.Replace('Ä', 'A');
            cadena = cadena.Replace('Ë', 'E');
            cadena = cadena.Replace('Ï', 'I');
            cadena = cadena.Replace('Ö', 'O');
            cadena = cadena.Replace('Ü', 'U');
            // Only the space character is removed here. The final Trim strips other whitespace,
            // such as tabs or line breaks, from the ends only.
            cadena = cadena.Replace(" ", "");

            return cadena.ToUpper().Trim();
        }

        /// <summary>
        /// Reads text of the form day/month/year where the month is a Spanish three-letter
        /// abbreviation. It rebuilds the text as day-MM-year and hands that to DateTime.TryParse
        /// with the current culture. Text without exactly two slashes, an unrecognised abbreviation
        /// or a result TryParse rejects gives DateTime.MinValue rather than an error.
        /// </summary>
        public DateTime SetDate(string Data)
        {
            try
            {
                string[] Format = Data.Split(new char[] { '/' });

                if (Format.Length == 3)
                {
                    string Month = string.Empty;

                    // Matching is exact and case-sensitive, so 'ene' or 'Ene' falls through and
                    // leaves Month empty; the rebuilt text 'dd--yyyy' then fails to parse. FER and
                    // NOB are accepted alongside FEB and NOV.
                    switch (Format[1])
                    {
                        case "ENE":
                            Month = "01";
                            break;
                        case "FEB":
                        case "FER":
                            Month = "02";
                            break;
                        case "MAR":
                            Month = "03";
                            break;
                        case "ABR":
                            Month = "04";
                            break;
                        case "MAY":
                            Month = "05";
                            break;
                        case "JUN":
                            Month = "06";
                            break;
                        case "JUL":
                            Month = "07";
                            break;
                        case "AGO":
                            Month = "08";
                            break;
                        case "SEP":
                            Month = "09";
                            break;
                        case "OCT":
                            Month = "10";
                            break;
                        case "NOV":
                        case "NOB":
                            Month = "11";
                            break;
                        case "DIC":
                            Month = "12";
                            break;
                    }

                    DateTime ParseDate = DateTime.MinValue;

                    // Example: '07/AGO/' followed by a year becomes '07-08-<year>'. The current
                    // culture then decides whether 07 is read as the day or the month.
                    if (DateTime.TryParse(string.Format("{0}-{1}-{2}", Format[0], Month, Format[2]), out ParseDate))
                        return ParseDate;

                }

                return DateTime.MinValue;
            }
            catch (Exception ex)
            {

                // This is reached only when Data is null and Split throws. The message is rethrown
                // without a method prefix.
                throw new Exception(string.Format("{0}", ex.Message));
            }

        }


        /// <summary>
        /// A value type. Copies returned by List.Find share the DataContent reference, so row
        /// changes made through them reach BooksList, but assigning a field on such a copy does not
        /// change the stored entry.
        /// </summary>
        public struct BooksStructure
        {
            public string BookName;
            /// <summary>
            /// Holds the schema and the staged rows for one book. It is emptied when the book is
            /// declared.
            /// </summary>
            public DataTable DataContent;
            public int GenericNumDoc;
            public int CurrentNumDoc;
            public int NextNumDoc;
        }

    }
}
