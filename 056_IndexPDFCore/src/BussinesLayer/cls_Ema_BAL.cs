/*
 * Builds a fixed description of one book (its info record plus a template of field definitions)
 * and passes record operations through to a data-access object. GetBookStructure combines
 * BookName, TVersion and the list built by GetTempleteFields into a CLS_BookStructure. Every other
 * public method delegates to the one CLS_EMA_DAL created in the constructor, turning some of its
 * results into booleans. Each method catches any exception and throws a new plain Exception whose
 * text is a short prefix plus the caught message. BookName is read on every GetBookStructure call,
 * so reassigning it after construction changes later structures.
 */
using System;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using System.Data;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using IndexPDFCore.DataLayer;
using IndexPDFCore.EntityObject;

namespace IndexPDFCore.BussinesLayer
{
    public class CLS_EMA_BAL
    {
        /// <summary>
        /// Created once per instance in the constructor; every data method below goes through this
        /// same object.
        /// </summary>
        CLS_EMA_DAL EMADAL;

       
        
        /// <summary>
        /// Used three times per GetBookStructure call: as the book name, as the header table name
        /// and as the template description.
        /// </summary>
        public string BookName;
        /// <summary>
        /// Copied into the template's Version on every GetBookStructure call.
        /// </summary>
        private string TVersion = "1.0.0.10";
        /// <summary>
        /// Creates the data-access object and gives BookName its starting value.
        /// </summary>
        public CLS_EMA_BAL()
        {
            this.EMADAL = new CLS_EMA_DAL();

            // BookName has no field initializer, so it is still null when this runs and a new
            // instance always starts with "gEMA"; callers can overwrite it afterwards.
            if (string.IsNullOrEmpty(this.BookName))
            {
                this.BookName = "gEMA";
            }
        }
        /// <summary>
        /// AssemblyName is not checked or changed here; it goes straight to the CLS_BookStructure
        /// constructor with the book info, its description and the template.
        /// </summary>
        public CLS_BookStructure GetBookStructure(string AssemblyName)
        {

            try
            {
                CLS_BookInfo bookInfo = new CLS_BookInfo();
                bookInfo.Name = BookName;
                bookInfo.HeaderTableName = BookName;
                bookInfo.Description = "Table general de registros EMA";
                // Every structure built here is marked with the PROCESADO status, whatever the
                // state of the stored data.
                bookInfo.Status = CLS_BookInfo.eStatus.PROCESADO;

                CLS_Template templateBook = new CLS_Template();
                templateBook.Version = TVersion;
                templateBook.Description = BookName;
                // The field list is rebuilt on each call, so every structure gets its own new
                // collection.
                templateBook.Fields = GetTempleteFields();

                return new CLS_BookStructure(AssemblyName, bookInfo , bookInfo.Description, templateBook);
            }
            catch (Exception ex)
            {
                // Only the message text of the caught exception survives; its type and stack trace
                // are not attached to the new one.
                throw new Exception(string.Format("getBookStructure: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Returns 23 field definitions in a fixed order, all with SectionType 'E', Width 200 and
        /// Length 250. FieldType is one of TEXTO, NUMERO or FECHA. Positions form two columns at X
        /// 20 and X 500, stepping Y by 25; for example the NSS field in column one sits at (20, 50)
        /// and the field under it at (20, 75).
        /// </summary>
        public CLS_Template_Field_Collection GetTempleteFields()
        {

            try
            {
                CLS_Template_Field_Collection tempFieldCollection = new CLS_Template_Field_Collection();
                // Reassigned to a new instance before each field's properties are set, so each Add
                // receives a separate object.
                CLS_Template_Fields tempField = null;

                

                // This field and the next both sit at (20, 25), the top of the first column.
                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "registroPatronal";
                tempField.FieldType = "TEXTO";
                tempField.Description = "Registro Patronal";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 25;
                tempField.Width = 200;
                tempField.TabIndex = 8;
                tempField.Length = 250;
                // Only three fields assign isMandatory: registroPatronal, nombre and
                // excedenteObrero. The rest keep whatever default the field class gives.
                tempField.isMandatory = true;


                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "nombre";
                tempField.FieldType = "TEXTO";
                tempField.Description = "NOMBRE";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 25;
                tempField.Width = 200;
                tempField.TabIndex = 8;
                tempField.Length = 250;
                tempField.isMandatory = true;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "NSS";
                tempField.FieldType = "TEXTO";
                tempField.Description = "Numero de seguro social";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 50;
                tempField.Width = 200;
                // TabIndex takes only three values in this list: 8, 0 and 4. Many fields share 4,
                // so the tab value does not set a unique order.
                tempField.TabIndex = 0;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "origenDelMovimiento";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Origen Movimiento";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 75;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "tipoDelMovimiento";
                tempField.FieldType = "NUMERO";
                tempField.Description = "tipo Movimiento";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 100;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "fechaDelMovimiento";
                // The only field of type FECHA; the other fields are TEXTO or NUMERO.
                tempField.FieldType = "FECHA";
                tempField.Description = "Fecha Movimiento";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 125;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "dias";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Dias";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 150;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "salarioDiario";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Salario Base";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 175;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "cuotaFija"  ;
                tempField.FieldType = "NUMERO";
                tempField.Description = "Cuota Fija";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 200;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "excedentePatronal";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Excedente Patronal";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 225;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "excedenteObrero";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Excedente Obrero";
                // Starts the second column at X 500, which repeats the Y steps of the first: 25
                // for this field up to 225 for GuarderiasyPrestacionesSociales.
                tempField.Coord_X = 500;
                tempField.Coord_Y = 25;
                tempField.Width = 200;
                tempField.TabIndex = 8;
                tempField.Length = 250;
                tempField.isMandatory = true;


                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "prestacionesEnDineroPatronal";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Prestacion en dinero patronal";
                tempField.Coord_X = 500;
                tempField.Coord_Y = 50;
                tempField.Width = 200;
                tempField.TabIndex = 0;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "prestacionesEnDineroObrero";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Prestacion en dinero obrero";
                tempField.Coord_X = 500;
                tempField.Coord_Y = 75;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "GastosMedicosYPensionadosPatronal";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Gastos Medicos y pensionados Patronal ";
                tempField.Coord_X = 500;
                tempField.Coord_Y = 100;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "GastosMedicosYPensionadosObrero";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Gastos Medicos y pensiones Obrero";
                tempField.Coord_X = 500;
                tempField.Coord_Y = 125;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "RiesgosDeTrabajo";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Riesgos de trabajo";
                tempField.Coord_X = 500;
                tempField.Coord_Y = 150;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "InvalidezYVidaPatronal";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Invalidez y vida Pronal";
                tempField.Coord_X = 500;
                tempField.Coord_Y = 175;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "InvalidezyVidaObrero";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Invalidez y vida Obrero";
                tempField.Coord_X = 500;
                tempField.Coord_Y = 200;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "GuarderiasyPrestacionesSociales";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Guarderia y prestacion social";
                tempField.Coord_X = 500;
                tempField.Coord_Y = 225;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                // Total, ARCHIVO, anioproceso and mesproceso all use the same position (20, 250),
                // just below the last first-column row at Y 225.
                tempField.FieldName = "Total";
                tempField.FieldType = "NUMERO";
                tempField.Description = "Total";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 250;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);

                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                // Besides the first three fields, this is the only TEXTO field.
                tempField.FieldName = "ARCHIVO";
                tempField.FieldType = "TEXTO";
                tempField.Description = "ARCHIVO";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 250;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);
                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "anioproceso";
                tempField.FieldType = "NUMERO";
                tempField.Description = "año Inicio";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 250;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);
                tempField = new CLS_Template_Fields();
                tempField.SectionType = 'E';
                tempField.FieldName = "mesproceso";
                tempField.FieldType = "NUMERO";
                tempField.Description = "mes Fin";
                tempField.Coord_X = 20;
                tempField.Coord_Y = 250;
                tempField.Width = 200;
                tempField.TabIndex = 4;
                tempField.Length = 250;

                tempFieldCollection.Add(tempField);


                // Fields appear in the collection in the order they were added above.
                return tempFieldCollection;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetTempleteFields:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Chooses between insert and update from the Id alone and returns the DAL's integer result
        /// unchanged.
        /// </summary>
        public int Save(CLS_EMA_INFO EmaInfo)
        {
            try
            {
                // An Id of 0 is treated as a new record, so Id 0 goes to Insert. Any other value,
                // such as 15 or a negative number, goes to UpdateBook.
                if (EmaInfo.Id == 0)
                    return EMADAL.Insert(EmaInfo);
                else
                    return EMADAL.UpdateBook(EmaInfo);
            }
            catch (Exception ex)
            {
                // Rewraps with a "Save:" prefix, keeping only the caught message.
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }

        /// <summary>
        /// The row is handed to the DAL unchanged. The answer is true only when the DAL returns
        /// exactly 0; any other count, positive or negative, gives false.
        /// </summary>
        public bool GetRegistryValid(DataRow EmaInfo)
        {
            try
            {

                if (EMADAL.GetRegistryValid(EmaInfo) == 0)
                    return true;
                else
                    return false;
            }
            catch (Exception ex)
            {
                // Rewraps the failure with the "Save:" prefix and the caught message text only.
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Returns true when the table the DAL returns for NameFile has no rows and false when it
        /// has one or more. If that table were null, reading Rows would throw and the catch would
        /// rewrap it.
        /// </summary>
        public bool GetFileProcess(string NameFile)
        {
            try
            {
                // The file name is passed through as given, with no trimming or null check here.
                DataTable i = EMADAL.GetFileProcess( NameFile);
                if (i.Rows.Count == 0)
                    return true;
                else
                    return false;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Returns the DAL's table as-is, with no filtering or copying in this layer.
        /// </summary>
        public DataTable GetAll() 
        {
            try
            {
                return EMADAL.GetAll();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Pass-through to the DAL's GetAllOnly; the table is returned as received.
        /// </summary>
        public DataTable GetAllOnly()
        {
            try
            {
                return EMADAL.GetAllOnly();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Pass-through to GetOnlyStructure on the DAL.
        /// </summary>
        public DataTable GetOnlyStructure()
        {
            try
            {
                return EMADAL.GetOnlyStructure();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Pass-through to GetOnlyEma on the DAL; the result is not checked.
        /// </summary>
        public DataTable GetOnlyEma()
        {
            try
            {
                return EMADAL.GetOnlyEma();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Takes no arguments and returns nothing, so callers learn of failure only through the
        /// rewrapped exception; the work happens in the DAL's DeteleFrom.
        /// </summary>
        public void DeleteFrom()
        {
            try
            {
                EMADAL.DeteleFrom();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Returns the DAL's GetDate table unchanged.
        /// </summary>
        public DataTable GetDate()
        {
            try
            {
                return EMADAL.GetDate();
            }
            catch (Exception ex)
            {
                // Like the other pass-throughs, only the caught message is kept, behind a fixed
                // "GetAll:" prefix.
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
    }
}
