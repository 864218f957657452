/*
 * Saves and reads IDSE acknowledgements in the gIndexPDF book, which has a header table and a
 * detail table. The constructor resolves both table names from the book name. Insert maps one
 * CLS_IndexPDF_INFO to a header field list plus one field list per movement and hands both to
 * Functions.InsertinBook. The readers build SQL against the resolved table names and pass values
 * as parameters, and each one filters on NUM_DOC>0 so rows marked deleted never come back.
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
    /// Acceso al libro de acuses IDSE: encabezado (folio, lote, patrón, totales) y un detalle por
    /// movimiento de asegurado.
    /// </summary>
    public class CLS_IndexPDF_DAL
    {
        /// <summary>
        /// The table names below are resolved from this value only once, in the constructor.
        /// </summary>
        public string BookName = "gIndexPDF";
        public string ConnectionString = string.Empty;
        public string HeaderTableName;
        public string DetailsTableName;

        public CLS_IndexPDF_DAL()
        {
            if (!string.IsNullOrEmpty(LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString))
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.MOD_CONFIG.CONFIG.SystemConnectionString;
            CLS_MAESTRA maestraDAL = new CLS_MAESTRA() { ConnectionString = ConnectionString };
            HeaderTableName = maestraDAL.GetHeaderTableName(BookName);
            DetailsTableName = maestraDAL.GetDetailTableName(BookName);
        }

        public int Insert(CLS_IndexPDF_INFO IndexPDF)
        {
            try
            {
                // A null entity writes nothing and returns 0.
                if (IndexPDF == null) return 0;
                // Column names must match the book's columns as written; GetImportOfDate filters
                // on the same RegistroPatrona column.
                List<CLS_FieldValues> lstHeader = new List<CLS_FieldValues>();
                lstHeader.Add(new CLS_FieldValues("NumerodeFolio", IndexPDF.FolioNumber, FieldType.Text));
                lstHeader.Add(new CLS_FieldValues("NumerodeLote", IndexPDF.NumberLot, FieldType.Text));
                lstHeader.Add(new CLS_FieldValues("RFCPatron", IndexPDF.RFCPattern, FieldType.Text));
                lstHeader.Add(new CLS_FieldValues("RegistroPatrona", IndexPDF.EmployerRegistry, FieldType.Text));
                lstHeader.Add(new CLS_FieldValues("Razonsocial", IndexPDF.BussinesName, FieldType.Text));
                // FechaLote is the date that GetImportOfDate later filters on.
                lstHeader.Add(new CLS_FieldValues("FechaLote", IndexPDF.DateLot, FieldType.Date));
                lstHeader.Add(new CLS_FieldValues("seriecertificad", IndexPDF.CertifiedSeries, FieldType.Text));
                lstHeader.Add(new CLS_FieldValues("HuellaDigital", IndexPDF.Fingerprint, FieldType.Text));
                lstHeader.Add(new CLS_FieldValues("archivoImportado", IndexPDF.NameFile, FieldType.Text));
                lstHeader.Add(new CLS_FieldValues("SelloDigital", IndexPDF.DigitalStamp, FieldType.Text));
                // The IMSS and operation counts per movement kind and their totals are stored as
                // given, not recomputed here.
                lstHeader.Add(new CLS_FieldValues("bajasimss", IndexPDF.DownImss, FieldType.Numeric));
                lstHeader.Add(new CLS_FieldValues("modifimss", IndexPDF.ModifImss, FieldType.Numeric));
                lstHeader.Add(new CLS_FieldValues("reingimss", IndexPDF.ReingImss, FieldType.Numeric));
                lstHeader.Add(new CLS_FieldValues("totalimss", IndexPDF.TotalImss, FieldType.Numeric));
                lstHeader.Add(new CLS_FieldValues("bajasope", IndexPDF.DownOpe, FieldType.Numeric));
                lstHeader.Add(new CLS_FieldValues("modifope", IndexPDF.ModifOpe, FieldType.Numeric));
                lstHeader.Add(new CLS_FieldValues("reingope", IndexPDF.ReingOpe, FieldType.Numeric));
                lstHeader.Add(new CLS_FieldValues("totalope", IndexPDF.TotalOpe, FieldType.Numeric));

                // Each inner list is one detail row, in the order of IndexPDF.Details.
                List<List<CLS_FieldValues>> lstDetails = new List<List<CLS_FieldValues>>();
                // A null Details list stores a header with no movements.
                foreach (CLS_IndexPDFDetails_INFO Item in IndexPDF.Details ?? new List<CLS_IndexPDFDetails_INFO>())
                {
                    List<CLS_FieldValues> lstDetail = new List<CLS_FieldValues>();
                    lstDetail.Add(new CLS_FieldValues("TipoMovimiento", Item.TypeMov, FieldType.Text));
                    lstDetail.Add(new CLS_FieldValues("NSS", Item.NSS, FieldType.Text));
                    lstDetail.Add(new CLS_FieldValues("NombreAsegurado", Item.NameAssured, FieldType.Text));
                    lstDetail.Add(new CLS_FieldValues("SalarioBase", Item.BaseSalary, FieldType.Numeric));
                    lstDetail.Add(new CLS_FieldValues("EXT", Item.EXT, FieldType.Text));
                    lstDetail.Add(new CLS_FieldValues("UMF", Item.UMF, FieldType.Text));
                    lstDetail.Add(new CLS_FieldValues("TipoSalario", Item.TypeSalary, FieldType.Numeric));
                    // A MoveDate still at DateTime.MinValue leaves FechaMovimiento out of that row
                    // rather than writing the minimum date.
                    if (Item.MoveDate != DateTime.MinValue)
                        lstDetail.Add(new CLS_FieldValues("FechaMovimiento", Item.MoveDate, FieldType.Date));
                    lstDetail.Add(new CLS_FieldValues("TipoTrabaajador", Item.TypeJob, FieldType.Numeric));
                    lstDetail.Add(new CLS_FieldValues("CBaja", Item.Down, FieldType.Numeric));
                    lstDetails.Add(lstDetail);
                }
                // The header and all detail rows are passed together in one InsertinBook call, and
                // its return value is handed back unchanged.
                return Functions.InsertinBook(BookName, lstHeader, lstDetails, ConnectionString);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }

        public DataTable GetEntity(string FolioNumber)
        {
            try
            {
                if (string.IsNullOrEmpty(HeaderTableName)) return null;
                // A null folio is searched as an empty string.
                return CLS_Consulta.Tabla(string.Format("SELECT * FROM {0} WHERE NUM_DOC>0 AND NumerodeFolio=@FOLIO", HeaderTableName), ConnectionString, new SqlParameter("@FOLIO", FolioNumber ?? string.Empty));
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntity:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Acuses de un registro patronal (todos si RP viene vacío) cuya fecha de lote cae en el rango.
        /// </summary>
        public DataTable GetImportOfDate(DateTime DateStart, DateTime DateEnd, string RP)
        {
            try
            {
                if (string.IsNullOrEmpty(HeaderTableName)) return null;
                // The start is cut to midnight and the end is moved to the last second of its day,
                // so BETWEEN covers both whole days. An end of 15:30 becomes 23:59:59 of that day,
                // and equal dates cover one full day.
                return CLS_Consulta.Tabla(string.Format("SELECT * FROM {0} WHERE NUM_DOC>0 AND FechaLote BETWEEN @INICIO AND @FIN AND (@RP='' OR RegistroPatrona=@RP)", HeaderTableName), ConnectionString,
                    new SqlParameter("@INICIO", DateStart.Date), new SqlParameter("@FIN", DateEnd.Date.AddDays(1).AddSeconds(-1)), new SqlParameter("@RP", RP ?? string.Empty));
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetImportOfDate:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Encabezado y movimientos de un acuse (CVE_ENC = Id), un renglón por movimiento: el origen
        /// de datos del reporte IDSEPDF.
        /// </summary>
        public DataTable GetData(int Id)
        {
            try
            {
                if (string.IsNullOrEmpty(HeaderTableName)) return null;
                // The INNER JOIN returns one row per movement with the header columns repeated. An
                // acknowledgement without movements, or one marked deleted, therefore yields an
                // empty table.
                return CLS_Consulta.Tabla(string.Format("SELECT E.*, D.* FROM {0} AS E INNER JOIN {1} AS D ON D.CVE_ENC = E.CVE_ENC WHERE E.NUM_DOC>0 AND E.CVE_ENC=@ID", HeaderTableName, DetailsTableName), ConnectionString, new SqlParameter("@ID", Id));
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetData:{0}", ex.Message));
            }
        }
    }
}
