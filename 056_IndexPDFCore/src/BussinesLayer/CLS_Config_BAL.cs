/*
 * Builds the book definition for the PDF configuration record and moves configuration rows between
 * DataRow form and CLS_Config_INFO objects. GetBookStructure combines BookName, the template
 * version and the field list from GetTempleteFields into a CLS_BookStructure. Save, Delete, All
 * and the GetEntityObject lookups pass their work to CLS_Config_DAL. BookName is filled from the
 * data layer when the object is built, and it can be reassigned before GetBookStructure is called.
 * Every public method except the constructor rethrows a failure as a new Exception whose message
 * starts with a method label.
 */
using System;
using System.Data;
using System.Linq;
using LORVAVEX.MINETRA.CoreFoundation;
using IndexPDFCore.DataLayer;
using IndexPDFCore.EntityObject;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;

namespace IndexPDFCore.BussinesLayer
{
    public class CLS_Config_BAL{
        /// <summary>
        /// Created in the constructor and used there and by Save; the Id and name lookups, All and
        /// Delete each create their own CLS_Config_DAL instead.
        /// </summary>
        CLS_Config_DAL ConfigDAL;
        public string BookName;
        /// <summary>
        /// Stamped into Template.Version each time GetBookStructure runs.
        /// </summary>
        string TVersion = "1.0.0.5";
        public CLS_Config_BAL() {
            ConfigDAL = new CLS_Config_DAL();

            // BookName has no initializer, so it is null at this point and is always taken from
            // ConfigDAL.BookName; callers can still overwrite the public field afterwards.
            if (string.IsNullOrEmpty(BookName))
            {
                BookName = ConfigDAL.BookName;
            }
        }

        /// <summary>
        /// Builds a fresh structure on every call. The book and its header table are both named
        /// after BookName, the same description string goes into the book info and the structure,
        /// and the field list is rebuilt by GetTempleteFields.
        /// </summary>
        public CLS_BookStructure GetBookStructure(string AssemblyName) {
            try
            {
                CLS_BookInfo BookInfo = new CLS_BookInfo();
                BookInfo.Name = BookName;
                BookInfo.HeaderTableName = BookName;
                BookInfo.Description = "Configuracion de pdf IMSS";
                BookInfo.Status = CLS_BookInfo.eStatus.ACTIVO;

                CLS_Template Template = new CLS_Template();
                Template.Version = TVersion;
                Template.Description = BookName;
                Template.Fields = GetTempleteFields();

                return new CLS_BookStructure(AssemblyName, BookInfo, BookInfo.Description, Template);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("getBookStructure: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Returns four fields in one column at x = 20, stacked 25 units apart from y = 25 to y =
        /// 100; only RegistroPatronal is marked mandatory.
        /// </summary>
        public CLS_Template_Field_Collection GetTempleteFields()
        {
            try
            {
                CLS_Template_Field_Collection tp = new CLS_Template_Field_Collection();

                CLS_Template_Fields FieldParameter = new CLS_Template_Fields();
                // Every field here is in section 'E'.
                FieldParameter.SectionType = 'E';
                // RegistroPatronal, directorioEntrada and directorioSalida are the same strings as
                // the column names GetEntityObject(DataRow) reads, so keep them in step when
                // renaming.
                FieldParameter.FieldName = "RegistroPatronal";
                FieldParameter.FieldType = "CLAVE";
                FieldParameter.Description = "Registro Patronal";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 25;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 8;
                FieldParameter.Length = 250;
                FieldParameter.isMandatory = true;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "directorioEntrada";
                FieldParameter.FieldType = "TEXTO";
                FieldParameter.Description = "Directorio de Entrada"; 
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 50;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 0;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "directorioSalida";
                FieldParameter.FieldType = "TEXTO";
                FieldParameter.Description = "Directorio de Salida";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 75;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "importacionAutomatica";
                FieldParameter.FieldType = "SINO";
                FieldParameter.Description = "Importacion automatica";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 100;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                return tp;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetTempleteFields:{0}", ex.Message));
            }
        }

        /// <summary>
        /// An Id of 0 marks an unsaved record. Id 0 goes to Insert, and any other Id, such as 7,
        /// goes to UpdateBook; the data layer's integer result is returned unchanged. A null
        /// ConfigINFO fails on the Id read and is rethrown with the Save: prefix.
        /// </summary>
        public int Save(CLS_Config_INFO ConfigINFO) {
            try
            {
                if (ConfigINFO.Id == 0)
                    return ConfigDAL.Insert(ConfigINFO);
                else
                    return ConfigDAL.UpdateBook(ConfigINFO);
                
            }
            catch (Exception ex) {
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }

        /// <summary>
        /// A null row gives an INFO with default values. Otherwise a DBNull column maps to 0 for Id
        /// or to string.Empty for the text fields. The row must contain all four columns, or the
        /// indexer throws and the error is rethrown with the GetEntityObject: prefix.
        /// </summary>
        public CLS_Config_INFO GetEntityObject(DataRow Row) {
            try
            {
                CLS_Config_INFO ConfigInfo = new CLS_Config_INFO();
                if (Row != null)
                {
                    ConfigInfo.Id = Row["NUM_DOC"] != DBNull.Value ? Convert.ToInt32(Row["NUM_DOC"]) : 0;
                    ConfigInfo.EmployerRegistry = Row["RegistroPatronal"] != DBNull.Value ? Row["RegistroPatronal"].ToString() : string.Empty;
                    ConfigInfo.DirectoryIn = Row["directorioEntrada"] != DBNull.Value ? Row["directorioEntrada"].ToString() : string.Empty;
                    ConfigInfo.DirectoryOut = Row["directorioSalida"] != DBNull.Value ? Row["directorioSalida"].ToString() : string.Empty;
                }

                return ConfigInfo;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntityObject: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Maps only the first row returned for the Id. An empty result gives null, while the
        /// DataRow overload given a null row gives an empty INFO, so callers must check for null
        /// here.
        /// </summary>
        public CLS_Config_INFO GetEntityObject(Int32 Id)
        {
            try
            {
                CLS_Config_DAL ConfigDAL = new CLS_Config_DAL();
                DataTable dt = ConfigDAL.GetEntity(Id);
                if (dt.Rows.Count > 0) return GetEntityObject(dt.Rows[0]);

                return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntityObject: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Works like the Id overload but looks the record up by EmployerName; callers must handle
        /// a null return when no row comes back.
        /// </summary>
        public CLS_Config_INFO GetEntityObject(string EmployerName)
        {
            try
            {
                CLS_Config_DAL ConfigDAL = new CLS_Config_DAL();
                DataTable dt = ConfigDAL.GetEntity(EmployerName);
                if (dt.Rows.Count > 0) return GetEntityObject(dt.Rows[0]);

                return null;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetEntityObject: {0}", ex.Message));
            }
        }
        
        public DataTable All() {
            try {
                CLS_Config_DAL ConfigDAL = new CLS_Config_DAL();
                return ConfigDAL.All();
            }
            catch (Exception ex) {
                throw new Exception(string.Format("All: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Passes the INFO to the data layer's Detele and returns its integer result.
        /// </summary>
        public int Delete(CLS_Config_INFO ConfigInfo)
        {
            try
            {
                CLS_Config_DAL ConfigDAL = new CLS_Config_DAL();
                return ConfigDAL.Detele(ConfigInfo);
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Detele:{0}", ex.Message));
            }
        }
    }
}
