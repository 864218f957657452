/*
 * Runs background import jobs and reports their progress through a callback. The IDSE path gathers
 * PDF files from every configured input directory. The EMA/EBA path takes one spreadsheet, checks
 * its employer registry and period against the parameters, and bulk-loads its rows according to
 * the import type. Both paths first fill the shared DtTable through SetDataTable and send it as a
 * LOADONGRID event. They then report each file by its zero-based position CountN with UPDATEROW,
 * PROGRESS, FINIMPORT or ERROR steps, and close with FINISHED, or with CANCELLED when an exception
 * arrives while cancellation is pending. Because SetDataTable appends to the table that LoadData
 * creates, the constructor runs LoadData first.
 */
using LORVAVEX.PROCNASA.BackgroundTask;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

namespace IndexPDFCore.BussinesLayer
{
    /// <summary>
    /// PROCESOS DE IMPORTACION
    /// </summary>
    public class CLS_Process_BAL
    {

        /// <summary>
        /// Result grid that SetDataTable shares across calls; LoadData creates it with the columns
        /// Id, Value and Status, and rows are only appended here, so a second run on the same
        /// instance adds to the earlier rows.
        /// </summary>
        DataTable DtTable;
        /// <summary>
        /// Zero-based index of the file being processed, sent as IntValue so the receiver can match
        /// events to grid rows; it is a field so the catch blocks can report where a failure
        /// happened.
        /// </summary>
        int CountN = 0;

        public CLS_Process_BAL()
        { 
            // Builds the empty three-column table before any Process method runs, since
            // SetDataTable adds rows to DtTable.
            LoadData();
        }
        ///CARGA ESTRUCTURA DE DATOS
        public DataTable LoadData() 
        {
            try
            {
                // Replaces any earlier table and drops its rows; the columns are added without a
                // type, so they hold their values as strings.
                DtTable = new DataTable();
                DtTable.Columns.Add("Id");
                DtTable.Columns.Add("Value");
                DtTable.Columns.Add("Status");

                return DtTable;
            }
            catch(Exception ex) 
            {
                throw ex;
            }
        }
        /// <summary>
        /// PROCESO DE IMPORTACON DE PDF IDSE
        /// </summary>
        public void ProcessDataIDSE(CLS_BackgroundCallBack CallBack, DataTable dtData)
        {
            try
            {
                // Config supplies the input directories and Import lists and imports the files;
                // both are created fresh for each run.
                CLS_Config_BAL BalConfig = new CLS_Config_BAL();
                CLS_Import_BAL BalImport = new CLS_Import_BAL();

                ///TRAE DIRECTORIOS DE ENTRADA
                DataTable dt = BalConfig.All();
                // With no configuration rows the method returns before any event fires, so the
                // receiver gets neither LOADONGRID nor FINISHED.
                if (dt.Rows.Count == 0) return;
                List<FileInfo> ListPDF = new List<FileInfo>();
                foreach(DataRow row in dt.Rows)
                {
                    // A row with an empty input directory is reported as an ERROR with IntValue 0
                    // and skipped; processing goes on with the other directories.
                    if (string.IsNullOrEmpty(row["directorioEntrada"].ToString()))
                    {
                        CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                        {
                            StepCustom = "ERROR",
                            StrValue = "Falta ubicacion",
                            IntValue = 0,
                        });
                    }
                    else
                    {
                        // Files from all directories are gathered into one list in directory
                        // order, and their position in that list is the position used for the grid
                        // and for CountN.
                        var files = BalImport.GetFilesDirectory(row["directorioEntrada"].ToString(), "pdf");
                        ListPDF.AddRange(files.ToList());
                    }
                }
                // The dtData argument is replaced here by the shared table, so the grid receives
                // the shared table rather than the caller's table.
                dtData = SetDataTable(ListPDF);

                // The grid gets every file in the "En Espera..." state before any import starts,
                // so later events only need to refer to rows by index.
                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                {
                    StepCustom = "LOADONGRID",
                    TableValue = dtData
                });
                // Reset so each run counts from the first grid row; CountN 0 matches the row whose
                // Id is 1.
                CountN=0;
                foreach (FileInfo Obj in ListPDF)
                {
                    // Cancellation is checked once per file; once it is pending, each remaining
                    // file calls Abort instead of importing, and CountN stops advancing.
                    if (!CallBack.CancellationPending)
                    {
                        string resp = BalImport.ImportPDF(Obj);
                        // ImportPDF signals success with a null or empty string; any other text is
                        // its error message and is passed on as StrValue.
                        if (string.IsNullOrEmpty(resp))
                        {
                            CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                            {
                                StepCustom = "UPDATEROW",
                                IntValue = CountN,
                            });
                        }
                        else
                        {
                            CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                            {
                                StepCustom = "ERROR",
                                IntValue = CountN,
                                StrValue = resp
                            });
                            
                        }
                      // Incremented after both success and error so the next file's events point
                      // at the next row.
                      CountN++;
                    }
                    else
                    {
                        CallBack.Abort();
                    }
            

                }
                // Fired after the loop even when cancellation stopped the imports, unless Abort or
                // an import throws first.
                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                {
                    StepCustom = "FINISHED"
                });
            }
            catch(Exception ex) 
            {
                // An exception seen while cancellation is pending is reported as CANCELLED;
                // otherwise it becomes an ERROR with the message prefixed and CountN pointing at
                // the file in progress. No FINISHED follows in either case.
                if (CallBack.CancellationPending)
                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                    {
                        StepCustom = "CANCELLED"
                    });
                else
                {
                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                    {
                        StepCustom = "ERROR",
                        StrValue = string.Format("ProcessData: {0}", ex.Message),
                        IntValue = CountN,
                    });
                }
            }
            finally
            {
                
            }
        }
        //TABLA CON RESULTADOS
        public DataTable SetDataTable(List<FileInfo> ListFileInfo)
        {
            try {
                // Id restarts at 1 on each call and is not tied to rows already in the table; for
                // three files the new rows get Ids 1, 2 and 3 and the Status "En Espera...".
                int Id =0;
                foreach(System.IO.FileInfo fil in ListFileInfo)
                {
                    Id++;
                    // NewRow gives the row DtTable's schema before it is added.
                    DataRow dr = DtTable.NewRow();
                    dr["Id"] = Id;
                    dr["Value"] = fil.Name;
                    dr["Status"] = "En Espera...";
                    DtTable.Rows.Add(dr);
                }
                // Returns the shared table itself, so the caller and this class see the same rows.
                return DtTable;

            }
            catch(Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// PROCESO DE IMPORTACION DE EXCEL EMA y EBA NEW
        /// </summary>
        public void ProcessDataEMAEBAV2(CLS_BackgroundCallBack CallBack, EntityObject.PARAMSFILE_INFO Params)
        {
            try
            {
                CLS_Config_BAL BalConfig = new CLS_Config_BAL();
                CLS_Import_BAL BalImport = new CLS_Import_BAL();
                string RegistroPatronal = string.Empty;
                string DatePeriod = string.Empty;
                // Configuration is looked up by the employer registry; if none is found, the
                // method ends without firing any event.
                EntityObject.CLS_Config_INFO Entypes = BalConfig.GetEntityObject(Params.EmployerRegistry);
                if (Entypes == null) return;
                List<FileInfo> ListPDF = new List<FileInfo>();
                // Only one file is processed here, the one named in Params.NameFile; the list and
                // loop keep the same shape as the IDSE path, so CountN is 0 for that file.
                FileInfo fil = new System.IO.FileInfo(Params.NameFile);
                ListPDF.Add(new System.IO.FileInfo(Params.NameFile));
                DataTable dtData = SetDataTable(ListPDF);

                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                {
                    StepCustom = "LOADONGRID",
                    TableValue = dtData
                });
                CountN = 0;
                foreach (FileInfo Obj in ListPDF)
                {
                    if (!CallBack.CancellationPending)
                    {
                        // Reads the spreadsheet text and splits it into tables according to
                        // TypeImport; the table indices used below depend on this layout.
                        DataSet ds = BalImport.SetTables(BalImport.GetTextOfFileExcel(Params.NameFile), Params.TypeImport);
                        // A null DataSet is reported as an ERROR, but execution goes on to the
                        // checks below.
                        if (ds == null) CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                            {
                                StepCustom = "ERROR",
                                IntValue =CountN,
                                StrValue ="Archivo no se puede importar"
                            });
                        //////VALIDATE VALORES
                        if (Params.TypeImport!=EntityObject.PARAMSFILE_INFO.TypesImport.CIN)
                        {
                            // EMA and EBA carry their header in table 0, read from fixed rows of
                            // Column1. SUAM and SUAB carry it in table 4 as named columns of row
                            // 0. CIN skips this whole validation block.
                            DataTable dtDesc = (Params.TypeImport==EntityObject.PARAMSFILE_INFO.TypesImport.EBA || Params.TypeImport==EntityObject.PARAMSFILE_INFO.TypesImport.EMA) ? ds.Tables[0]:ds.Tables[4];

                            if(Params.TypeImport==EntityObject.PARAMSFILE_INFO.TypesImport.EBA || Params.TypeImport==EntityObject.PARAMSFILE_INFO.TypesImport.EMA)
                            {
                                // Row 4 of Column1 holds the employer registry; an empty or blank
                                // cell leaves RegistroPatronal empty, which then fails the
                                // comparison below.
                                if (!string.IsNullOrEmpty(dtDesc.Rows[4]["Column1"].ToString()) && !string.IsNullOrWhiteSpace(dtDesc.Rows[4]["Column1"].ToString()))
                                    RegistroPatronal = dtDesc.Rows[4]["Column1"].ToString();

                                if (!string.IsNullOrEmpty(dtDesc.Rows[3]["Column1"].ToString()) && !string.IsNullOrWhiteSpace(dtDesc.Rows[3]["Column1"].ToString())) 
                                    {
                                    // Row 3 holds the period as month/year, which is rewritten as
                                    // the year followed by a two-digit month; for example, month 7
                                    // with year text Y gives Y07, while month 11 gives Y11.
                                    string[] DtMP = dtDesc.Rows[3]["Column1"].ToString().Split(new Char[] { '/'});
                                    DatePeriod = Convert.ToInt32(DtMP[0]) < 10 ? string.Format("{0}0{1}", DtMP[1], DtMP[0]) : string.Format("{0}{1}", DtMP[1], DtMP[0]);
                                    }
                            }
                            else
                            {
                                // For SUAM and SUAB, Periodo is taken as stored without
                                // reformatting, so it must already be in the year-month form built
                                // below for the comparison to pass.
                                if (!string.IsNullOrEmpty(dtDesc.Rows[0]["Registro Patronal"].ToString()) && !string.IsNullOrWhiteSpace(dtDesc.Rows[0]["Registro Patronal"].ToString()))
                                    RegistroPatronal = dtDesc.Rows[0]["Registro Patronal"].ToString();

                                if (!string.IsNullOrEmpty(dtDesc.Rows[0]["Periodo"].ToString()) && !string.IsNullOrWhiteSpace(dtDesc.Rows[0]["Periodo"].ToString())) 
                                    DatePeriod = dtDesc.Rows[0]["Periodo"].ToString();
                            }
                            ///compara parametros
                            if (RegistroPatronal != Params.EmployerRegistry)
                            {
                                // A registry mismatch reports an ERROR and skips the rest of this
                                // file with continue, so no table is cleared and nothing is
                                // imported.
                                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                {
                                    StepCustom = "ERROR",
                                    IntValue = CountN,
                                    StrValue = "Registro patronal no es correcto."
                                });
                                continue;
                            }
                            // Builds the expected period from the parameters the same way as the
                            // EMA/EBA header; for example, year Y and month 3 give Y03. The two
                            // values are compared as strings.
                            if (DatePeriod != 
                                (Convert.ToInt32(Params.MonthProcess) < 10 ? string.Format("{0}0{1}" , Params.YearProcess , Params.MonthProcess) : string.Format("{0}{1}", Params.YearProcess, Params.MonthProcess)))
                            {
                                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                {
                                    StepCustom = "ERROR",
                                    IntValue = CountN,
                                    StrValue = "Fecha de importacion incorrecto."
                                });
                                continue;
                            }
                        }
                        ///EJECUTA QUERY BULK
                        CLS_BULK_BAL BulkBal = new CLS_BULK_BAL();

                        //EMA
                        if(Params.TypeImport == EntityObject.PARAMSFILE_INFO.TypesImport.EMA)
                        {
                            // Each import type first calls its DeleteFrom, then declares the bulk
                            // buffer, passes the rows one at a time and finally calls InsertBook;
                            // the existing data is cleared even when the file turns out to have no
                            // data rows.
                            CLS_EMA_BAL EmaBal = new CLS_EMA_BAL();
                            //DELETE FROM
                            EmaBal.DeleteFrom();
                            BulkBal.DeclareEMA();

                            // EMA data rows are in table 1; fewer than two tables is reported as
                            // an ERROR, and an empty table 1 fires no further event for this file.
                            if(ds.Tables.Count<2)CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                            {
                                StepCustom = "ERROR",
                                IntValue = CountN,
                                StrValue = "Archivo no tiene estructura EBA"
                            });
                            else if(ds.Tables[1].Rows.Count>0)
                            {
                                // Only EMA sends an UPDATEROW with a "0 de N" text before its
                                // rows; the other types send only PROGRESS.
                                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                {
                                    StepCustom = "UPDATEROW",
                                    IntValue = CountN,
                                    StrValue = string.Format("Importando...  0 de {0}", ds.Tables[1].Rows.Count)
                                });
                                int I = 1;
                                foreach(DataRow row in ds.Tables[1].Rows)
                                {
                                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                    {
                                        StepCustom = "PROGRESS",
                                        IntValue = CountN,
                                        StrValue = string.Format("Importando... {0} de {1}",I, ds.Tables[1].Rows.Count)
                                    });
                                    BulkBal.ImportBulkEMA(row, Params);
                                    I++;
                                }
                                // Called once after every row has been passed to ImportBulkEMA,
                                // and followed by FINIMPORT for this file's grid row.
                                BulkBal.InsertBook();

                                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                {
                                    StepCustom = "FINIMPORT",
                                    IntValue = CountN,
                                  
                                });

                            }
                        }

                        //EBA
                        if(Params.TypeImport == EntityObject.PARAMSFILE_INFO.TypesImport.EBA)
                        {
                            // EBA follows the EMA steps with its own delete and declare calls but
                            // sends no initial UPDATEROW.
                            CLS_EBA_BAL EBABal = new CLS_EBA_BAL();
                            //DELETE FROM
                            EBABal.DeleteFrom();
                            BulkBal.DeclareEBA();

                            // EBA rows are in table 2, so at least three tables are required.
                            if (ds.Tables.Count < 3) CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                            {
                                StepCustom = "ERROR",
                                IntValue = CountN,
                                StrValue = "Archivo no tiene estructura EBA"
                            });
                            else if (ds.Tables[2].Rows.Count > 0)
                            {
                    
                                int I = 1;
                                foreach (DataRow row in ds.Tables[2].Rows)
                                {
                                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                    {
                                        StepCustom = "PROGRESS",
                                        IntValue = CountN,
                                        StrValue = string.Format("Importando... {0} de {1}", I, ds.Tables[2].Rows.Count)
                                    });
                                    BulkBal.ImportBulkEBA(row, Params);
                                    I++;
                                }
                                BulkBal.InsertBook();

                                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                {
                                    StepCustom = "FINIMPORT",
                                    IntValue = CountN,

                                });

                            }
                        }
                        //SUAM

                        if (Params.TypeImport == EntityObject.PARAMSFILE_INFO.TypesImport.SUAM)
                        {
                            CLS_SUAM_BAL SUAMBal = new CLS_SUAM_BAL();
                            //DELETE FROM
                            SUAMBal.DeleteFrom();
                            BulkBal.DeclareSUAM();

                            // SUAM needs at least four tables; table 2 must have rows for the
                            // import to run, but the rows imported come from table 3.
                            if (ds.Tables.Count < 4) CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                            {
                                StepCustom = "ERROR",
                                IntValue = CountN,
                                StrValue = "Archivo no tiene estructura EBA"
                            });
                            else if (ds.Tables[2].Rows.Count > 0)
                            {

                                int I = 1;
                                foreach (DataRow row in ds.Tables[3].Rows)
                                {
                                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                    {
                                        StepCustom = "PROGRESS",
                                        IntValue = CountN,
                                        StrValue = string.Format("Importando... {0} de {1}", I, ds.Tables[3].Rows.Count)
                                    });
                                    BulkBal.ImportBulkSUAM(row, Params);
                                    I++;
                                }
                                BulkBal.InsertBook();

                                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                {
                                    StepCustom = "FINIMPORT",
                                    IntValue = CountN,

                                });

                            }
                        }
                        // SUAB

                        if (Params.TypeImport == EntityObject.PARAMSFILE_INFO.TypesImport.SUAB)
                        {
                            // SUAB follows the SUAM steps with its own DeleteFrom and DeclareSUAB,
                            // reads its rows from table 3 and passes each one to ImportBulkSUAM.
                            CLS_SUAB_BAL SUABBal = new CLS_SUAB_BAL();
                            //DELETE FROM
                            SUABBal.DeleteFrom();
                            BulkBal.DeclareSUAB();

                            if (ds.Tables.Count < 4) CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                            {
                                StepCustom = "ERROR",
                                IntValue = CountN,
                                StrValue = "Archivo no tiene estructura EBA"
                            });
                            else if (ds.Tables[2].Rows.Count > 0)
                            {

                                int I = 1;
                                foreach (DataRow row in ds.Tables[3].Rows)
                                {
                                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                    {
                                        StepCustom = "PROGRESS",
                                        IntValue = CountN,
                                        StrValue = string.Format("Importando... {0} de {1}", I, ds.Tables[3].Rows.Count)
                                    });
                                    BulkBal.ImportBulkSUAM(row, Params);
                                    I++;
                                }
                                BulkBal.InsertBook();

                                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                {
                                    StepCustom = "FINIMPORT",
                                    IntValue = CountN,

                                });

                            }
                        }
                        /////////////////CIN
                        if (Params.TypeImport == EntityObject.PARAMSFILE_INFO.TypesImport.CIN)
                        {
                           
                            /// DELETE FROM
                            if (ds.Tables.Count == 0) CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                            {
                                StepCustom = "ERROR",
                                IntValue = CountN,
                                StrValue = "Archivo no tiene estructura"
                            });
                            // CIN rows come from table 0; a DataSet with no tables is reported as
                            // an ERROR, and the delete, declare and import steps still follow.
                            CLS_CIN_BAL CINBAL = new CLS_CIN_BAL();
                            CINBAL.DeleteFrom();
                            BulkBal.DeclareCIN();

                            int I = 1;
                                foreach (DataRow row in ds.Tables[0].Rows)
                                {
                                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                    {
                                        StepCustom = "PROGRESS",
                                        IntValue = CountN,
                                        StrValue = string.Format("Importando... {0} de {1}", I, ds.Tables[0].Rows.Count)
                                    });
                                    BulkBal.ImportBulkCIN(row, Params);
                                    I++;
                                }
                                BulkBal.InsertBook();

                                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                                {
                                    StepCustom = "FINIMPORT",
                                    IntValue = CountN,

                                });
                          
                            }
                        // Not reached for a file rejected by the registry or period checks,
                        // because continue jumps past it.
                        CountN++;
                    }


                }
                // FINISHED is sent after the loop, also when the file was rejected or when
                // cancellation was pending.
                CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                {
                    StepCustom = "FINISHED"
                });
            }
            catch (Exception ex)
            {
                // Unlike the IDSE path, an exception without cancellation fires an ERROR with the
                // bare message and then FINISHED, so the receiver gets a closing event after the
                // error.
                if (CallBack.CancellationPending)
                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                    {
                        StepCustom = "CANCELLED"
                    });
                else
                {


                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                    {
                        StepCustom = "ERROR",
                        StrValue = string.Format("{0}", ex.Message),
                        IntValue = CountN,

                    });
                    CallBack.FireEvent(new CLS_BackgroundResponseInfo()
                    {
                        StepCustom = "FINISHED"
                    });
                }
            }
            finally
            {

            }
        }
    }
}
