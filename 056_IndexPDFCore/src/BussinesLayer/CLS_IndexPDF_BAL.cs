/*
 * Business-layer logic for an IndexPDF book. It defines the book's structure and a fixed field
 * template, inserts new records, checks folio uniqueness, lists imports by date range, maps a row
 * to an entity, and registers a report along with its attached report file. Each instance creates
 * one data-access object in its constructor, and the other methods either call that object or
 * build objects from the data it provides. BookName is taken from that data object and names the
 * header and detail tables in GetBookStructure. Every method except the constructor rethrows any
 * failure as a new Exception whose message is prefixed with the method name.
 */
using IndexPDFCore.EntityObject;
using IndexPDFCore.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using System;
using System.Collections.Generic;
using System.Data;

namespace IndexPDFCore.BussinesLayer
{
    public class CLS_IndexPDF_BAL
    {
        /// <summary>
        /// Created once per instance and shared by Save, UniqueData, GetImportOfDate, GetData and
        /// the report SQL, which reads its header and detail table names.
        /// </summary>
        private CLS_IndexPDF_DAL IndexPDFDAL;
        /// <summary>
        /// Has no value when the constructor runs, so it is filled from the data layer there; a
        /// caller who assigns it later changes the table names GetBookStructure produces.
        /// </summary>
        public string BookName;
        /// <summary>
        /// Name used both to look up the report and to name it when it is created or updated in
        /// GetOrCreateReportEmployerPDF.
        /// </summary>
        public const string ReportName = "IDSEPDF";
        /// <summary>
        /// Version string stamped on the template built in GetBookStructure.
        /// </summary>
        private string TVersion = "1.0.0.6";

        public CLS_IndexPDF_BAL()
        {
            IndexPDFDAL = new CLS_IndexPDF_DAL();
            if (string.IsNullOrEmpty(BookName))
            {
                BookName = IndexPDFDAL.BookName;
            }
        }

        /// <summary>
        /// Builds the book description from BookName and combines it with a fresh template whose
        /// fields come from GetTempleteFields, all passed to CLS_BookStructure with the caller's
        /// assembly name.
        /// </summary>
        public CLS_BookStructure GetBookStructure(string AssemblyName)
        {
            try
            {
                CLS_BookInfo Book = new CLS_BookInfo();
                Book.Name = BookName;
                Book.HeaderTableName = BookName;
                // The detail table name is the book name with "det" appended, so a BookName of
                // "ABC" gives "ABCdet", while the header table uses the name unchanged.
                Book.DetailTableName = string.Format("{0}det", BookName);
                Book.Description = "Importacion de archivos pdf IMSS";
                Book.Status = CLS_BookInfo.eStatus.Active;

                CLS_Template Template = new CLS_Template();
                Template.Version = TVersion;
                Template.Description = BookName;
                // The field list is rebuilt on every call, so callers each get a separate
                // collection.
                Template.Fields = GetTempleteFields();

                return new CLS_BookStructure(AssemblyName, Book, Book.Description, Template);
            }
            catch (Exception e)
            {
                // Only the caught exception's message is carried over, prefixed with the method
                // name; its type is replaced by a plain Exception.
                throw new Exception(string.Format("getBookStructure: {0}", e.Message));
            }
        }

        /// <summary>
        /// Returns 28 hard-coded template fields in a fixed order: 18 in section 'E' and 10 in
        /// section 'D'. The FieldName values double as column names, and four of them are read back
        /// by GetEntityObject.
        /// </summary>
        public CLS_Template_Field_Collection GetTempleteFields()
        {
            try
            {
                CLS_Template_Field_Collection Fields = new CLS_Template_Field_Collection();
                // Field is reassigned to a newly constructed object before each field is filled
                // and added.
                CLS_Template_Fields Field = new CLS_Template_Fields();

                Field.SectionType = 'E';
                Field.FieldName = "NumerodeFolio";
                Field.FieldType = "CLAVE";
                Field.Description = "FOLIO";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 200;
                Field.TabIndex = 0;
                Field.Length = 250;
                // The folio is the only field here that sets isMandatory; the others keep whatever
                // default the field class has.
                Field.isMandatory = true;

                Fields.Add(Field);

                // The left column of header fields sits at X 5, 200 wide, with Y rising by 25 from
                // 25 to 100 and TabIndex rising by 4.
                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "NumerodeLote";
                Field.FieldType = "TEXTO";
                Field.Description = "Numero de Lote";
                Field.Coord_X = 5;
                Field.Coord_Y = 50;
                Field.Width = 200;
                Field.TabIndex = 4;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "RFCPatron";
                Field.FieldType = "TEXTO";
                Field.Description = "RFC Patron";
                Field.Coord_X = 5;
                Field.Coord_Y = 75;
                Field.Width = 200;
                Field.TabIndex = 8;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "RegistroPatrona";
                Field.FieldType = "TEXTO";
                Field.Description = "Registro Patronal";
                Field.Coord_X = 5;
                Field.Coord_Y = 100;
                Field.Width = 200;
                Field.TabIndex = 12;
                Field.Length = 250;

                Fields.Add(Field);

                // Razonsocial, FechaLote and seriecertificad form a second column at X 354, 250
                // wide, on the same Y rows of 25, 50 and 75 as the first three left-column fields.
                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "Razonsocial";
                Field.FieldType = "TEXTO";
                Field.Description = "Razon social";
                Field.Coord_X = 354;
                Field.Coord_Y = 25;
                Field.Width = 250;
                Field.TabIndex = 16;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "FechaLote";
                Field.FieldType = "FECHA";
                Field.Description = "Fecha lote";
                Field.Coord_X = 354;
                Field.Coord_Y = 50;
                Field.Width = 250;
                Field.TabIndex = 20;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "seriecertificad";
                Field.FieldType = "TEXTO";
                Field.Description = "Serie Certificado";
                Field.Coord_X = 354;
                Field.Coord_Y = 75;
                Field.Width = 250;
                Field.TabIndex = 24;
                Field.Length = 250;

                Fields.Add(Field);

                // The next three fields are 600 wide and stacked at Y 150, 175 and 200 across the
                // form.
                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "HuellaDigital";
                Field.FieldType = "TEXTO";
                Field.Description = "Huella digital";
                Field.Coord_X = 5;
                Field.Coord_Y = 150;
                Field.Width = 600;
                Field.TabIndex = 28;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "archivoImportado";
                Field.FieldType = "TEXTO";
                Field.Description = "Nombre de Archivo";
                Field.Coord_X = 5;
                Field.Coord_Y = 175;
                Field.Width = 600;
                Field.TabIndex = 28;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "SelloDigital";
                Field.FieldType = "TEXTO";
                Field.Description = "Sello Digital";
                Field.Coord_X = 5;
                Field.Coord_Y = 200;
                Field.Width = 600;
                Field.TabIndex = 30;
                Field.Length = 250;

                Fields.Add(Field);

                // The four fields from here to totalimss sit at X 27 with Y 250, 275, 300 and 325
                // and a Length of 50. Each is matched by an "ope" field at X 450 on the same row,
                // for example bajasimss and bajasope both at Y 250.
                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "bajasimss";
                Field.FieldType = "NUMERO";
                Field.Description = "Baja";
                Field.Coord_X = 27;
                Field.Coord_Y = 250;
                Field.Width = 200;
                Field.TabIndex = 32;
                Field.Length = 50;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "modifimss";
                Field.FieldType = "NUMERO";
                Field.Description = "Modif";
                Field.Coord_X = 27;
                Field.Coord_Y = 275;
                Field.Width = 200;
                Field.TabIndex = 36;
                Field.Length = 50;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "reingimss";
                Field.FieldType = "NUMERO";
                Field.Description = "Reing";
                Field.Coord_X = 27;
                Field.Coord_Y = 300;
                Field.Width = 200;
                Field.TabIndex = 40;
                Field.Length = 50;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "totalimss";
                Field.FieldType = "NUMERO";
                Field.Description = "Total";
                Field.Coord_X = 27;
                Field.Coord_Y = 325;
                Field.Width = 200;
                Field.TabIndex = 44;
                Field.Length = 50;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "bajasope";
                Field.FieldType = "NUMERO";
                Field.Description = "Baja";
                Field.Coord_X = 450;
                Field.Coord_Y = 250;
                Field.Width = 200;
                Field.TabIndex = 48;
                Field.Length = 50;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "modifope";
                Field.FieldType = "NUMERO";
                Field.Description = "Modif";
                Field.Coord_X = 450;
                Field.Coord_Y = 275;
                Field.Width = 200;
                Field.TabIndex = 52;
                Field.Length = 50;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "reingope";
                Field.FieldType = "NUMERO";
                Field.Description = "Reing";
                Field.Coord_X = 450;
                Field.Coord_Y = 300;
                Field.Width = 200;
                Field.TabIndex = 56;
                Field.Length = 50;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'E';
                Field.FieldName = "totalope";
                Field.FieldType = "NUMERO";
                Field.Description = "Total";
                Field.Coord_X = 450;
                Field.Coord_Y = 325;
                Field.Width = 200;
                Field.TabIndex = 60;
                Field.Length = 50;

                Fields.Add(Field);

                // Detail-section ('D') fields all share coordinates (5, 25) and width 100, so
                // their order is set only by TabIndex, which runs from 100 to 136 in steps of 4.
                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "TipoMovimiento";
                Field.FieldType = "TEXTO";
                Field.Description = "Tipo Mov.";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 100;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "NSS";
                Field.FieldType = "TEXTO";
                Field.Description = "Numero de seguro social.";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 104;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "NombreAsegurado";
                Field.FieldType = "TEXTO";
                Field.Description = "Nombre Asegurado.";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 108;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "SalarioBase";
                Field.FieldType = "NUMERO";
                Field.Description = "Sal Base.";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 112;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "EXT";
                Field.FieldType = "TEXTO";
                Field.Description = "EXT";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 116;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "UMF";
                Field.FieldType = "TEXTO";
                Field.Description = "UMF";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 120;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "TipoSalario";
                Field.FieldType = "NUMERO";
                Field.Description = "Tipo Sal";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 124;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "FechaMovimiento";
                Field.FieldType = "FECHA";
                Field.Description = "Fecha Mov.";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 128;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "TipoTrabaajador";
                Field.FieldType = "NUMERO";
                Field.Description = "Tipo Trab.";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 132;
                Field.Length = 250;

                Fields.Add(Field);

                Field = new CLS_Template_Fields();
                Field.SectionType = 'D';
                Field.FieldName = "CBaja";
                Field.FieldType = "NUMERO";
                Field.Description = "C Baja";
                Field.Coord_X = 5;
                Field.Coord_Y = 25;
                Field.Width = 100;
                Field.TabIndex = 136;
                Field.Length = 250;
                Fields.Add(Field);

                return Fields;
            }
            catch (Exception e)
            {
                throw new Exception(string.Format("GetTempleteFields:{0}",e.Message));
            }
        }

        /// <summary>
        /// Inserts only when Id is 0 and then returns the data layer's Insert result. For any other
        /// Id nothing is written and 0 is returned, so a record with Id 5 yields 0 without being
        /// updated.
        /// </summary>
        public int Save(CLS_IndexPDF_INFO IndexPDF)
        {
            try
            {
                if (IndexPDF.Id == 0) return IndexPDFDAL.Insert(IndexPDF);
                return 0;
            }
            catch (Exception e)
            {
                throw new Exception(string.Format("Save:{0}",e.Message));
            }
        }
        /// <summary>
        /// Returns true when the data layer finds no rows for the folio and false when it finds one
        /// or more. A failing lookup, or a null table, throws inside the try and reaches the caller
        /// as a "UniqueData:" exception.
        /// </summary>
        public bool UniqueData(string FolioNumber)
        {
            try
            {
                DataTable Dt = IndexPDFDAL.GetEntity(FolioNumber);
                if (Dt.Rows.Count == 0) return true;
                return false;
            }catch(Exception e)
            {
                throw new Exception(string.Format("UniqueData:{0}", e.Message));
            }
        }

        /// <summary>
        /// Passes the date range and RP value straight to the data layer and wraps any failure with
        /// the method name.
        /// </summary>
        public DataTable GetImportOfDate(DateTime DateStart, DateTime DateEnd, string RP)
        {
            try
            {
                return IndexPDFDAL.GetImportOfDate(DateStart, DateEnd, RP);
            }
            catch (Exception e)
            {
                throw new Exception(string.Format("GetImportOfDate: {0}", e.Message));
            }
        }

        /// <summary>
        /// Copies four header columns into a new entity and turns DBNull into an empty string. A
        /// null row returns the entity with default values. A row missing any of these columns
        /// makes the DataRow indexer throw an ArgumentException, which is rewrapped.
        /// </summary>
        public CLS_IndexPDF_INFO GetEntityObject(DataRow Row)
        {
            try
            {
                CLS_IndexPDF_INFO IndexPDF = new CLS_IndexPDF_INFO();
                if (Row != null)
                {
                    // These column names match FieldName values from GetTempleteFields, so the row
                    // is expected to come from the header table built from that template.
                    IndexPDF.EmployerRegistry = Row["RegistroPatrona"] != DBNull.Value ? Row["RegistroPatrona"].ToString() : string.Empty;
                    IndexPDF.BussinesName = Row["Razonsocial"] != DBNull.Value?Row["Razonsocial"].ToString():string.Empty;
                    IndexPDF.RFCPattern = Row["RFCPatron"] != DBNull.Value ? Row["RFCPatron"].ToString():string.Empty;
                    IndexPDF.CertifiedSeries = Row["seriecertificad"] != DBNull.Value ? Row["seriecertificad"].ToString(): string.Empty;
                }
                return IndexPDF;
            }
            catch (Exception e)
            {
                throw new Exception(string.Format("GetEntityObject: {0}", e.Message));
            }
        }

        /// <summary>
        /// Finds the report named by ReportName or starts a new one. It then always overwrites the
        /// name, description, type and SQL before an optional save and attachment, and returns the
        /// report id.
        /// </summary>
        public int GetOrCreateReportEmployerPDF()
        {
            try
            {
                int rID = 0;
                CLS_ReportBAL ReportBAL = new CLS_ReportBAL();
                CLS_ReportInfo EmployerPDFReport = ReportBAL.GetReport(ReportName);
                if (EmployerPDFReport == null) EmployerPDFReport = new CLS_ReportInfo();
                EmployerPDFReport.Name = ReportName;
                EmployerPDFReport.Description = "Movimientos empleado";
                EmployerPDFReport.ReportType = CLS_ReportInfo.eReportType.CristalRPT;
                // The embedded SQL resource has its "<dbENC>" and "<dbDET>" placeholders replaced
                // with the data layer's header and detail table names. Every occurrence is
                // replaced, so a template with two "<dbENC>" markers gets the header table name in
                // both places.
                EmployerPDFReport.SQLStatement = Properties.Resources.EmployePDF.Replace("<dbENC>", IndexPDFDAL.HeaderTableName).Replace("<dbDET>", IndexPDFDAL.DetailsTableName);

                // Builds a single mandatory numeric filter "@IDDET", compared with "=" and with an
                // empty default. It is passed to ReportBAL.Save together with the report.
                List<CLS_ReportQuestionInfo> Lpregunta = new List<CLS_ReportQuestionInfo>();
                CLS_ReportQuestionInfo pregunta = new CLS_ReportQuestionInfo();
                pregunta.FilterName = "@IDDET";
                pregunta.FilterPrompt = "CVE_ENC";
                pregunta.FieldType = "NUMERO";
                pregunta.CompareOperator = "=";
                pregunta.DefaultValue = "";
                pregunta.Obligatorio = true;
                Lpregunta.Add(pregunta);


                // Saving happens only when the report's ActualizarPorChk flag is set; otherwise
                // rID stays 0 unless the report already has an Id.
                if (EmployerPDFReport.ActualizarPorChk) rID = ReportBAL.Save(EmployerPDFReport, Lpregunta);
                // When the report's Id is above 0, it replaces whatever Save returned. For
                // example, an existing report with Id 7 returns 7 whether or not it was saved,
                // while a report whose Id is still 0 returns Save's result, or 0 if Save did not
                // run.
                if (EmployerPDFReport.Id > 0) rID = EmployerPDFReport.Id;
                // The report file is attached under the same flag as the save, so the report
                // definition and its file are refreshed together.
                if (EmployerPDFReport.ActualizarPorChk)
                {
                    byte[] Content = Properties.Resources.IDSEREPORT;
                    CLS_FileAttach fileAttach = new CLS_FileAttach();
                    // Looks up the existing attachment for program "dbCONF_REPORTES" and this
                    // report id. If none is found, or its Id is not positive, a new attachment
                    // keyed the same way is used instead.
                    CLS_FileAttachInfo FileAttachInfo = fileAttach.GetFileAttach("dbCONF_REPORTES", rID, false);
                    if (FileAttachInfo == null || FileAttachInfo.Id <= 0) FileAttachInfo = new CLS_FileAttachInfo() { ProgramSec = "dbCONF_REPORTES", IdSec = rID, };
                    // Program and id are set again even for an existing attachment, so it always
                    // points at rID. The date and file contents are refreshed from the embedded
                    // IDSEREPORT resource on every run.
                    FileAttachInfo.ProgramSec = "dbCONF_REPORTES";
                    FileAttachInfo.IdSec = rID;
                    FileAttachInfo.AttachDate = DateTime.Now;
                    FileAttachInfo.FileName = "IDSEREPORT.rpt";
                    FileAttachInfo.FileData = Content;
                    CLS_FileAttach.Save(FileAttachInfo);
                }
                return rID;
            }catch(Exception e)
            {
                throw new Exception(string.Format("GetOrCreateReportEmployerPDF: {0}",e.Message));
            }
        }

        /// <summary>
        /// Passes the id straight to the data layer and wraps any failure with the method name.
        /// </summary>
        public DataTable GetData(int Id)
        {
            try
            {
                return IndexPDFDAL.GetData(Id);
            }
            catch (Exception e)
            {
                throw new Exception(string.Format("GetData: {0}",e.Message));
            }
        }
    }
}
