/*
 * Reads PDF files from a folder, turns each file's text into a numbered table of lines, and maps
 * fixed row positions and marker lines of that table into one header record with a list of detail
 * items. ImportPDF drives the flow: GetText extracts the lines, ValidateData checks configuration
 * and uniqueness, CLS_IndexPDF_BAL saves the record, and on success MoveFilev2 moves the PDF into
 * a monthly output folder. A second group of methods prepares spreadsheet data. SetTables turns
 * the first non-empty cell of each column into its header name, normalized by GetSingleText, and
 * converts date columns with SetDate or SetDateFormat. The class has no fields, so nothing is
 * shared between calls and each method creates its own helper objects.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Data;
using System.Text;
using LORVAVEX.PROCNASA.BusinessLayer;
using iTextSharp.text.pdf;
using IndexPDFCore.EntityObject;
using IndexPDFCore.BussinesLayer;
using System.Text.RegularExpressions;
namespace IndexPDFCore.BussinesLayer
{
    public class CLS_Import_BAL
    {
        /// <summary>
        /// Creates the folder when it is missing, so a first run returns an empty array instead of
        /// failing. TypeFile is the extension without a dot and goes into a *.ext pattern. Any
        /// failure is rethrown with an ImportGetDirectory prefix and only the original message.
        /// </summary>
        public FileInfo[] GetFilesDirectory(string Path, string TypeFile = "pdf")
        {
            try
            {
                if (!Directory.Exists(Path)) Directory.CreateDirectory(Path);
                DirectoryInfo info = new DirectoryInfo(Path);
                return info.GetFiles($"*.{TypeFile}");
            }
            catch (Exception ex)
            {
                throw new Exception($"ImportGetDirectory: {ex.Message}");
            }
        }
        /// <summary>
        /// Returns an empty string when the file was saved and moved. Otherwise it returns a
        /// message for the caller: a fixed text for a missing, foreign or rejected file, or the
        /// message of any exception raised along the way, because the catch turns exceptions into
        /// return values.
        /// </summary>
        public string ImportPDF(FileInfo PathPDF)
        {
            try
            {
                DataTable data = GetText(PathPDF.FullName);
                // GetText returns an empty table both for a missing path and for a PDF with no
                // extractable text, so both cases end here.
                if (data.Rows.Count == 0) return "Archivo no Encontrado";
                CLS_IndexPDF_INFO ip = new CLS_IndexPDF_INFO();
                string security = "INSTITUTO MEXICANO DEL SEGURO SOCIAL";
                // The first extracted line must equal the header exactly, case and spacing
                // included. Any other first line rejects the file before any row position is
                // trusted.
                if (!data.Rows[0]["Text"].ToString().Equals(security)) return "Archivo no valido para importar";
                string[] splitString = { " " };
                // Header fields come from fixed zero-based row positions, so row 9 is the line
                // with Id 10. A layout that adds or drops a line before them shifts every field.
                // These positions also depend on GetText dropping empty lines.
                ip.FolioNumber = data.Rows[9]["Text"].ToString();
                ip.NumberLot = data.Rows[10]["Text"].ToString();
                ip.RFCPattern = data.Rows[12]["Text"].ToString();
                ip.EmployerRegistry = data.Rows[14]["Text"].ToString();
                // Convert.ToDateTime parses with the current culture, so the same text can read
                // differently under other date settings.
                ip.DateLot = Convert.ToDateTime(data.Rows[15]["Text"]);
                ip.Fingerprint = data.Rows[16]["Text"].ToString();
                ip.NameFile = PathPDF.Name;
                DataRow[] information = data.Select("Text  in ( 'Información General','En términos del Artículo 6 del Reglamento de la Ley del Seguro Social en Materia de Afiliación, Clasificación de Empresas, Recaudación y' )");
                // With fewer than two marker lines found, BussinesName stays unset and the import
                // carries on.
                if (information.Length > 1)
                {
                    var rowFirts = information[0];
                    var rowSecond = information[1];
                    string razonSocial = "";
                    // Rows from the first marker run up to the one before the second marker, so the
                    // business name is whatever text lies between them; Id is one-based, so it is
                    // the position of the row after the first marker.
                    for (int i = Convert.ToInt32(rowFirts[0].ToString()); i < Convert.ToInt32(rowSecond[0].ToString()) - 1; i++)
                    {
                        // For markers at Id 20 and Id 25, i runs from 20 to 23, which are Ids 21
                        // to 24. Their trimmed texts are joined with no separator.
                        razonSocial += data.Rows[i]["Text"].ToString().Trim();
                    }
                    ip.BussinesName = razonSocial;
                }
                var dtSeries = data.Select("Text = 'Bajas Modif. Total'");
                if (dtSeries.Length > 0)
                {
                    var rowS = dtSeries[0];
                    // Column 0 is Id, which is one more than the row index, so rows[x - 2] is the
                    // line just before the marker. For example, a marker at Id 40 gives row 38,
                    // which is Id 39.
                    int x = Convert.ToInt32(rowS[0].ToString());
                    ip.CertifiedSeries = data.Rows[x - 2]["Text"].ToString();
                }
                var dtStamp = data.Select("Text = 'Sello Digital:'");
                if (dtStamp.Length > 0)
                {
                    var rowS = dtStamp[0];
                    int x = Convert.ToInt32(rowS[0].ToString());
                    // rows[x] and rows[x + 1] are the two lines after the label, so a label at Id
                    // 60 gives Ids 61 and 62. The stamp spans two extracted lines, and they are
                    // joined without a separator.
                    ip.DigitalStamp = $"{data.Rows[x]["Text"].ToString()}{data.Rows[x + 1]["Text"].ToString()}";
                }
                var dtTotal = data.Select("Text = 'Relación de movimientos operados'");
                if (dtTotal.Length > 0)
                {
                    var rowS = dtTotal[0];
                    int x = Convert.ToInt32(rowS[0].ToString());
                    // The totals are on the line before the marker, as space-separated numbers. At
                    // least 11 tokens are needed, and tokens are not taken in the order they are
                    // assigned: index 0 feeds ModifOpe and index 10 feeds TotalImss. Fewer tokens
                    // raise an exception that ImportPDF returns as its message.
                    var oldArray = data.Rows[x - 2]["Text"].ToString().Split(splitString, StringSplitOptions.RemoveEmptyEntries);
                    // float.Parse reads the decimal separator of the current culture.
                    ip.DownImss = float.Parse(oldArray[4]);
                    ip.ModifImss = float.Parse(oldArray[2]);
                    ip.ReingImss = float.Parse(oldArray[8]);
                    ip.TotalImss = float.Parse(oldArray[10]);
                    ip.DownOpe = float.Parse(oldArray[6]);
                    ip.ModifOpe = float.Parse(oldArray[0]);
                    ip.ReingOpe = float.Parse(oldArray[9]);
                    ip.TotalOpe = float.Parse(oldArray[7]);
                }
                // Detail lines are recognized by a leading dollar sign, and each matching line
                // yields one detail item.
                DataRow[] result = data.Select("Text LIKE '$%'");
                List<CLS_IndexPDFDetails_INFO> lstDetails = new List<CLS_IndexPDFDetails_INFO>();
                foreach (DataRow row in result)
                {
                    CLS_IndexPDFDetails_INFO Item = new CLS_IndexPDFDetails_INFO();
                    // Keeps only ASCII letters, carets and spaces, so digits, punctuation and
                    // accented letters such as Ñ are dropped from the name.
                    Item.NameAssured = Regex.Replace(row["Text"].ToString(), "[^A-Za-z\\^ ]", string.Empty);
                    // Keeps only digits, carets, spaces, slashes and dots. The name's letters
                    // vanish and the numeric fields remain as space-separated tokens.
                    var oldArray = Regex.Replace(row["Text"].ToString(), "[^0-9\\^ /.]", string.Empty);
                    string[] splitArray = oldArray.Split(splitString, StringSplitOptions.RemoveEmptyEntries);
                    // The two line layouts are told apart by token count; with 9 tokens the salary
                    // is at 1 and the NSS at 6.
                    if (splitArray.Length == 9)
                    {
                        Item.TypeMov = splitArray[0];
                        Item.NSS = splitArray[6];
                        Item.EXT = splitArray[2];
                        Item.BaseSalary = float.Parse(splitArray[1]);
                        Item.TypeSalary = splitArray[4];
                        Item.UMF = splitArray[3];
                        Item.MoveDate = Convert.ToDateTime(splitArray[5]);
                        Item.TypeJob = splitArray[7];
                        Item.BaseSalary = float.Parse(splitArray[1]);
                        Item.Down = float.Parse(splitArray[8]);
                    }
                    // The 10-token layout has one extra token at position 1 that is skipped, so
                    // every later field moves up one: salary at 2, NSS at 7 and the last value at
                    // 9. A line with any other count is still added, with only its name set.
                    if (splitArray.Length == 10)
                    {
                        Item.TypeMov = splitArray[0];
                        Item.NSS = splitArray[7].ToString();
                        Item.EXT = splitArray[3];
                        Item.BaseSalary = float.Parse(splitArray[2]);
                        Item.TypeSalary = splitArray[5];
                        Item.UMF = splitArray[4];
                        Item.MoveDate = Convert.ToDateTime(splitArray[6].ToString());
                        Item.TypeJob = splitArray[8];
                        Item.Down = float.Parse(splitArray[9]);
                    }
                    lstDetails.Add(Item);
                }
                ip.Details = lstDetails;
                // Validation runs before saving, so a rejected file is neither stored nor moved.
                string validate = ValidateData(ip);
                if (!string.IsNullOrEmpty(validate)) return validate;
                CLS_IndexPDF_BAL bal = new CLS_IndexPDF_BAL();
                int save = bal.Save(ip);
                // Only a positive result from Save counts as success. The file is moved only in
                // that case, so a failed save leaves it where it was.
                if (save > 0)
                {
                    MoveFilev2(PathPDF, ip.EmployerRegistry);
                    return string.Empty;
                }
                else
                    return "Error";
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }
        /// <summary>
        /// Checks run in order, and the message of the first failing check is returned; an empty
        /// string means the record may be saved. The registry must have a configuration, the folio
        /// must pass UniqueData, and Details must not be null. Errors from the data layer are
        /// rethrown with a ValidateData prefix, which ImportPDF then returns as text.
        /// </summary>
        private string ValidateData(CLS_IndexPDF_INFO Data)
        {
            try
            {
                string message = string.Empty;
                CLS_Config_BAL bal = new CLS_Config_BAL();
                CLS_Config_INFO Item = bal.GetEntityObject(Data.EmployerRegistry);
                CLS_IndexPDF_BAL bal2 = new CLS_IndexPDF_BAL();
                if (Item == null)
                {
                    return "Registro Patronal no configurado";
                }
                if (!bal2.UniqueData(Data.FolioNumber))
                {
                    return "Registro ya se tiene en la base de datos";
                }
                if (Data.Details == null)
                {
                    return "Archivo sin Operaciones";
                }
                return message;
            }
            catch (Exception ex)
            {
                throw new Exception($"ValidateData:{ex.Message}");
            }
        }
        /// <summary>
        /// Builds a two-column table with one row per non-empty text line of the PDF, numbered from
        /// 1 in Id. ImportPDF relies on Id being the row index plus one. A missing file yields the
        /// empty table rather than an error.
        /// </summary>
        public DataTable GetText(string InPathPDF)
        {
            try
            {
                DataTable DT = new DataTable();
                DT.Clear();
                DT.Columns.Add("Id", typeof(int));
                DT.Columns.Add("Text", typeof(string));
                if (File.Exists(InPathPDF))
                {
                    StringBuilder text = new StringBuilder();
                    PdfReader reader = new PdfReader(InPathPDF);
                    for (int page = 1; page <= reader.NumberOfPages; page++)
                    {
                        iTextSharp.text.pdf.parser.ITextExtractionStrategy strategy = new iTextSharp.text.pdf.parser.SimpleTextExtractionStrategy();
                        string currentText = iTextSharp.text.pdf.parser.PdfTextExtractor.GetTextFromPage(reader, page, strategy);
                        // Encodes the text with the system default encoding, converts those bytes
                        // to UTF-8 and decodes them. The result is the page text after a round
                        // trip through the default encoding, so characters that encoding cannot
                        // represent are replaced.
                        currentText = Encoding.UTF8.GetString(Encoding.Convert(Encoding.Default, Encoding.UTF8, Encoding.Default.GetBytes(currentText)));
                        text.Append(currentText);
                    }
                    reader.Close();
                    // Pages are appended with no separator between them. Splitting on \n with
                    // RemoveEmptyEntries drops blank lines, so Ids count only lines that have
                    // text.
                    List<string> contentOfFile = text.ToString().Split(new string[] { "\n" }, StringSplitOptions.RemoveEmptyEntries).ToList();
                    int IDPosition = 1;
                    foreach (string value in contentOfFile)
                    {
                        DataRow row = DT.NewRow();
                        row["Id"] = IDPosition;
                        row["Text"] = value;
                        DT.Rows.Add(row);
                        IDPosition = IDPosition + 1;
                    }
                }
                return DT;
            }
            catch (Exception ex)
            {
                throw new Exception($"GetTextFDF:{ex.Message}");
            }
        }
        /// <summary>
        /// Moves the processed PDF into DirectoryOut\Procesados\ followed by the year and a
        /// two-digit month, with DirectoryOut read from the configuration of the employer registry
        /// RP. ImportPDF calls this only after ValidateData has found that configuration.
        /// </summary>
        public void MoveFilev2(FileInfo FileNamePDF, string RP)
        {
            try
            {
                CLS_Config_BAL bal = new CLS_Config_BAL();
                CLS_Config_INFO DataConf = bal.GetEntityObject(RP);
                // Months below 10 get a leading zero, so month 3 gives 03 and month 11 stays 11,
                // and folder names sort in time order.
                string pathDirectory = $@"{DataConf.DirectoryOut}\Procesados\{DateTime.Now.Year}{(DateTime.Now.Month < 10 ? $"0{DateTime.Now.Month.ToString()}" : DateTime.Now.Month.ToString())}";
                if (!Directory.Exists(pathDirectory))
                {
                    Directory.CreateDirectory(pathDirectory);
                }
                string newFullPath = $@"{pathDirectory}\{FileNamePDF.Name}";
                // When a file with that name already exists there, the move is skipped without an
                // error and the source file stays where it was.
                if (!File.Exists(newFullPath))
                    File.Move(FileNamePDF.FullName, newFullPath);
            }
            catch (Exception ex)
            {
                throw new Exception($"MoveFile:{ex.Message}");
            }
        }
        #region Excel
        /// <summary>
        /// Any failure from the Excel reader is rethrown with a GetTextOfFileExcel prefix.
        /// </summary>
        public DataSet GetTextOfFileExcel(string Path)
        {
            try
            {
                return CLS_Excel.GetExcelData(Path);
            }
            catch (Exception ex)
            {
                throw new Exception($"GetTextOfFileExcel:{ex.Message}");
            }
        }
        /// <summary>
        /// Renames columns of the table chosen by import type: table 1 for EMA, table 2 for EBA,
        /// tables 2 and 3 for SUAM and SUAB, and table 0 for CIN. The same DataSet is changed in
        /// place and returned, or null is returned when it has no tables. Any exception becomes a
        /// generic structure error without the original message.
        /// </summary>
        public DataSet SetTables(DataSet Data, PARAMSFILE_INFO.TypesImport Type)
        {
            try
            {
                if (Data.Tables.Count == 0) return null;
                bool flag;

                if (Type == PARAMSFILE_INFO.TypesImport.EMA)
                {
                    foreach (DataColumn col in Data.Tables[1].Columns)
                    {
                        flag = true;
                        // The first non-empty cell of each column becomes its name and is then
                        // blanked; for every column but the movement date the loop stops there.
                        // For example, Fecha del Movimiento becomes FECHADELMOVIMIENTO, which
                        // equals the uppercased constant, so the loop goes on through the date
                        // column.
                        foreach (DataRow row in col.Table.Rows)
                        {

                            if (row[col] != DBNull.Value && !string.IsNullOrWhiteSpace(row[col].ToString()) && flag)
                            {
                                col.ColumnName = GetSingleText(row[col].ToString().Replace(" ", ""));
                                row[col] = string.Empty;
                                flag = false;

                                if (col.ColumnName.ToString().Replace(" ", "").ToUpper() != "fechaDelMovimiento".ToUpper())
                                {
                                    break;
                                }

                            }
                            // For the date column, each later non-blank cell is converted with
                            // SetDate. The blanked header cell and cells holding only dashes and
                            // spaces are skipped.
                            if (col.ColumnName.Replace(" ", "").ToUpper() == "fechaDelMovimiento".ToUpper())
                            {
                                if(!string.IsNullOrWhiteSpace(row[col].ToString().Replace("-","").Replace(" ","").Trim()))
                                row[col] = SetDate(row[col].ToString());
                            }
                        }
                    }
                    var dtReorder = Data.Tables[1];
                    DataView dv = dtReorder.DefaultView;
                    // GetSingleText gave the date column an uppercase name, so the sort names it
                    // in uppercase too. The sorted copy replaces the rows by clearing the table
                    // and merging them back, so the DataSet keeps the same DataTable object.
                    dv.Sort = string.Format("{0} ASC", "FechadelMovimiento".ToUpper());
                    dtReorder = dv.ToTable();
                    Data.Tables[1].Clear();
                    Data.Tables[1].Merge(dtReorder);
                }
                if (Type == PARAMSFILE_INFO.TypesImport.EBA)
                {
                    // Same header promotion, date conversion and sorting as for EMA, applied to
                    // table 2.
                    foreach (DataColumn col in Data.Tables[2].Columns)
                    {
                        flag = true;
                        foreach (DataRow row in col.Table.Rows)
                        {

                            if (row[col] != DBNull.Value && !string.IsNullOrWhiteSpace(row[col].ToString()) && flag)
                            {
                                col.ColumnName = GetSingleText(row[col].ToString().Replace(" ", ""));
                                row[col] = string.Empty;
                                flag = false;

                                if (col.ColumnName.ToString().Replace(" ", "").ToUpper() != "fechaDelMovimiento".ToUpper())
                                {
                                    break;
                                }

                            }
                            if (col.ColumnName.Replace(" ", "").ToUpper() == "fechaDelMovimiento".ToUpper())
                            {
                                if (!string.IsNullOrWhiteSpace(row[col].ToString().Replace("-", "").Replace(" ", "").Trim()))
                                    row[col] = SetDate(row[col].ToString());
                            }
                        }
                    }
                    var dtReorder = Data.Tables[2];
                    DataView dv = dtReorder.DefaultView;
                    dv.Sort = string.Format("{0} ASC", "FechadelMovimiento".ToUpper());
                    dtReorder = dv.ToTable();
                    Data.Tables[2].Clear();
                    Data.Tables[2].Merge(dtReorder);
                }
                // These types look for the column name FECHADEMOVIMIENTO and use SetDateFormat,
                // which expects month/day/year text and writes a yyyy-MM-dd string. The table is
                // not re-sorted.
                if (Type == PARAMSFILE_INFO.TypesImport.SUAM || Type == PARAMSFILE_INFO.TypesImport.SUAB)
                {
                    foreach (DataColumn col in Data.Tables[2].Columns)
                    {
                        var index = 0;
                        flag = true;
                        foreach (DataRow row in col.Table.Rows)
                        {

                            if (row[col] != DBNull.Value && !string.IsNullOrWhiteSpace(row[col].ToString()) && flag)
                            {
                                col.ColumnName = GetSingleText(row[col].ToString().Replace(" ", ""));
                                flag = false;
                                row[col] = string.Empty;

                                if (col.ColumnName.ToString().ToUpper() != "Fechademovimiento".ToUpper())
                                {
                                    break;
                                }
                            }
                            if (col.ColumnName.Replace(" ", "").ToUpper() == "Fechademovimiento".ToUpper())
                            {
                               

                                if (!string.IsNullOrWhiteSpace(row[col].ToString().Replace("-", "").Replace(" ", "").Trim()))
                                    row[col] = SetDateFormat(row[col].ToString());
                            }
                            index++;
                        }
                    }
                    foreach (DataColumn col in Data.Tables[3].Columns)
                    {
                        var index = 0;
                        foreach (DataRow row in col.Table.Rows)
                        {
                            // In table 3 the first row always supplies the column name and is
                            // blanked, and the loop ends after it.
                            if (index == 0)
                            {
                                col.ColumnName = GetSingleText(row[col].ToString().Replace(" ", ""));
                                row[col] = string.Empty;
                                break;
                            }
                            index++;
                        }
                    }
                }
                if (Type == PARAMSFILE_INFO.TypesImport.CIN)
                {
                    // CIN tables already carry header names, so only those names are normalized,
                    // with hyphens also removed, and no row is consumed.
                    foreach (DataColumn col in Data.Tables[0].Columns)
                    {
                        col.ColumnName = GetSingleText(col.ColumnName.Replace(" ", "").Replace("-",""));                       
                    }
                }
                return Data;
            }
            catch (Exception)
            {
                throw new Exception($"Error en estructura de archivo");
            }
        }
        /// <summary>
        /// Normalizes text for name comparisons. It uppercases first, so lowercase accented letters
        /// are caught too, then maps the listed acute and diaeresis vowels and Ñ to plain letters
        /// and removes spaces. For example, Año Fiscal becomes ANOFISCAL. Other accented letters
        /// are kept.
        /// </summary>
        public string GetSingleText(string cadena)
        {
            cadena = cadena.ToUpper();
            // Quitamos los acentos agudos
            cadena = cadena.Replace('Á', 'A');
            cadena = cadena.Replace('É', 'E');
            cadena = cadena.Replace('Í', 'I');
            cadena = cadena.Replace('Ó', 'O');
            cadena = cadena.Replace('Ú', 'U');
            cadena = cadena.Replace('Ñ', 'N');
            // Quitamos la dieresis
            cadena = cadena.Replace('Ä', 'A');
            cadena = cadena.Replace('Ë', 'E');
            cadena = cadena.Replace('Ï', 'I');
            cadena = cadena.Replace('Ö', 'O');
            cadena = cadena.Replace('Ü', 'U');
            cadena = cadena.Replace(" ", "");
            return cadena.Trim();
        }
        /// <summary>
        /// Convierte una fecha mes/dia/año al formato yyyy-MM-dd
        /// </summary>
        private string SetDateFormat(string Data)
        {
            try
            {
                // Input must split into exactly three parts on slashes, which are rebuilt as
                // year-month-day: M/D/YYYY becomes YYYY-M-D before parsing. Any other part count
                // returns an empty string, and a parse failure becomes a generic date error.
                var newFormat = Data.Split('/');
                if (newFormat.Length ==3)
                {
                    DateTime date = Convert.ToDateTime(string.Format("{0}-{1}-{2}", newFormat[2], newFormat[0], newFormat[1]));
                    return date.ToString("yyyy-MM-dd");
                }
                else
                {
                    return string.Empty;
                }
            }
            catch (Exception)
            {
                throw new Exception($"Error en estructura de fecha");
            }
        }
        /// <summary>
        /// Obtenemos la fecha con mes abreviado yyyy-mm-dd
        /// </summary>
        public DateTime SetDate(string Data)
        {
            try
            {
                // Expects day/month/year with the month as a three-letter uppercase Spanish
                // abbreviation, so DD/ENE/YYYY becomes DD-01-YYYY. A wrong part count, an unknown
                // or lowercase month (which leaves Mont empty), or text that TryParse rejects all
                // return DateTime.MinValue instead of throwing.
                var newFormat = Data.Split('/');
                if (newFormat.Length == 3)
                {
                    
                    string Mont = string.Empty;
                    switch (newFormat[1])
                    {
                        case "ENE":
                            Mont = "01";
                            break;
                        case "FEB":
                            Mont = "02";
                            break;
                        case "MAR":
                            Mont = "03";
                            break;
                        case "ABR":
                            Mont = "04";
                            break;
                        case "MAY":
                            Mont = "05";
                            break;
                        case "JUN":
                            Mont = "06";
                            break;
                        case "JUL":
                            Mont = "07";
                            break;
                        case "AGO":
                            Mont = "08";
                            break;
                        case "SEP":
                            Mont = "09";
                            break;
                        case "OCT":
                            Mont = "10";
                            break;
                        // Both NOB and NOV are accepted for November.
                        case "NOB":
                        case "NOV":
                            Mont = "11";
                            break;
                        case "DIC":
                            Mont = "12";
                            break;
                    }
                    DateTime date = DateTime.MinValue;
                    // TryParse uses the current culture, so reading the rebuilt day-month-year
                    // text depends on its date settings.
                    if (DateTime.TryParse(string.Format("{0}-{1}-{2}", newFormat[0], Mont, newFormat[2]), out date))
                            return date;
                    
                }
                return  DateTime.MinValue;
            }
            catch (Exception ex)
            {
                // Exceptions are rethrown carrying only the original message.
                throw new Exception(string.Format("{0}", ex.Message));
            }
        }
        #endregion
    }
}
