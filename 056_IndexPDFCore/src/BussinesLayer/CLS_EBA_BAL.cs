/*
 * Defines the gEBA book, whose template lists the fields of an EBA record, and forwards saving,
 * validating, reading and deleting of those records to CLS_EBA_DAL. GetBookStructure combines
 * BookName, the template version and the field list from GetTempleteFields into a
 * CLS_BookStructure. The fields are laid out in two columns, at x = 20 and x = 500, stepping 25
 * units down the y axis. All data work goes through the one CLS_EBA_DAL held by the instance. Each
 * public method except the constructor rethrows failures as a new Exception with a label prefixed
 * to the message.
 */
using System;
using System.Data;
using LORVAVEX.MINETRA.CoreFoundation;
using IndexPDFCore.DataLayer;
using IndexPDFCore.EntityObject;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;

namespace IndexPDFCore.BussinesLayer
{
    public class CLS_EBA_BAL
    {
        /// <summary>
        /// Created once in the constructor and shared by every data method below, so those methods
        /// depend on construction having completed.
        /// </summary>
        CLS_EBA_DAL EBADAL;
        /// <summary>
        /// Public and always "gEBA" after construction. Reassigning it before GetBookStructure
        /// changes the book name, the header table name and the template description together.
        /// </summary>
        public string BookName;
        /// <summary>
        /// Stamped into the template by GetBookStructure.
        /// </summary>
        string TVersion = "1.0.0.9";

        public CLS_EBA_BAL()
        {
            EBADAL = new CLS_EBA_DAL();
            // BookName has no initializer, so this check always succeeds during construction.
            if (string.IsNullOrEmpty(BookName))
            {
                BookName = "gEBA";
            }
        }

        /// <summary>
        /// Builds a fresh book info, template and field list on every call. The book description
        /// string also serves as the structure's description argument.
        /// </summary>
        public CLS_BookStructure GetBookStructure(string AssemblyName)
        {
            try
            {
                CLS_BookInfo BookInfo = new CLS_BookInfo();
                BookInfo.Name = BookName;
                BookInfo.HeaderTableName = BookName;
                BookInfo.Description = "Table general de registros EBA";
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
        /// Returns 21 fields. The left column at x = 20 runs from nombre at y = 0 down in steps of
        /// 25 to cesantiaenEdadAvanzadayVejezPatronal at y = 225, with anioproceso and mesproceso
        /// after it. The right column at x = 500 runs from y = 25 to y = 225. The order in the
        /// collection is not the screen order: AportacionPatronal is added before tipodeDescuento,
        /// although it sits lower.
        /// </summary>
        public CLS_Template_Field_Collection GetTempleteFields()
        {
            try
            {
                CLS_Template_Field_Collection tp = new CLS_Template_Field_Collection();

                CLS_Template_Fields FieldParameter = new CLS_Template_Fields();
                // Every field is in section 'E'.
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "nombre";
                FieldParameter.FieldType = "TEXTO";
                FieldParameter.Description = "NOMBRE";
                FieldParameter.Coord_X = 20;
                // nombre is the only field at y = 0; each later left-column field sits 25 units
                // below the one before it.
                FieldParameter.Coord_Y = 0;
                FieldParameter.Width = 200;
                // Most fields share TabIndex 4. Only nombre, NSS, subtotalRCV and
                // AportacionPatronal use 0, and only registroPatronal and
                // cesantiaenEdadAvanzadayVejezObrero use 8.
                FieldParameter.TabIndex = 0;
                // Every field in this template uses Width 200 and Length 250.
                FieldParameter.Length = 250;
                // Only three fields are mandatory: nombre, registroPatronal and
                // cesantiaenEdadAvanzadayVejezObrero.
                FieldParameter.isMandatory = true;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                // This field is TEXTO and spelled with a lowercase r, while the configuration
                // book's RegistroPatronal is CLAVE; the two books do not share a field definition.
                FieldParameter.FieldName = "registroPatronal";
                FieldParameter.FieldType = "TEXTO";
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
                // NSS is stored as TEXTO, not NUMERO, unlike most of the fields after it.
                FieldParameter.FieldName = "NSS";
                FieldParameter.FieldType = "TEXTO";
                FieldParameter.Description = "Numero de seguro social";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 50;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 0;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "origenDelMovimiento";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Origen Movimiento";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 75;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "tipoDelMovimiento";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "tipo Movimiento";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 100;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                // fechaDelMovimiento is the only FECHA field in the template.
                FieldParameter.FieldName = "fechaDelMovimiento";
                FieldParameter.FieldType = "FECHA";
                FieldParameter.Description = "Fecha Movimiento";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 125;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "dias";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Dias";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 150;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                // The field name is salarioDiario but its label reads Salario Base, so the UI text
                // and the stored name differ.
                FieldParameter.FieldName = "salarioDiario";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Salario Base";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 175;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "retiro";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Retiro";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 200;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "cesantiaenEdadAvanzadayVejezPatronal";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Cesantia en Edad Avanzada y Vejez Patronal";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 225;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "cesantiaenEdadAvanzadayVejezObrero";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Cesantia en Edad Avanzada y Vejez Obrero";
                // First field of the right column, at y = 25, level with registroPatronal on the
                // left; it is also mandatory and shares TabIndex 8 with it.
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 25;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 8;
                FieldParameter.Length = 250;
                FieldParameter.isMandatory = true;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                // subtotalRCV sits next in the right column, at y = 50.
                FieldParameter.FieldName = "subtotalRCV";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "RCV Subtotal";
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 50;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 0;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                // AportacionPatronal is placed at (500, 225), below the other right-column fields.
                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "AportacionPatronal";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Aportacion Patronal";
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 225;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 0;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                // tipodeDescuento and numerodeCredito are the only TEXTO fields in the right
                // column.
                FieldParameter.FieldName = "tipodeDescuento";
                FieldParameter.FieldType = "TEXTO";
                FieldParameter.Description = "Tipo de descuento";
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 75;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "valordeDescuento";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Valor Descuento ";
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 100;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "numerodeCredito";
                FieldParameter.FieldType = "TEXTO";
                FieldParameter.Description = "Numero de credito";
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 125;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "amortizacion";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Amortization";
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 150;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "subtotalInfonavit";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Infonavit Subtotal";
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 175;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                // Total is placed at (500, 200), after subtotalInfonavit in the right column.
                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "Total";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "Total";
                FieldParameter.Coord_X = 500;
                FieldParameter.Coord_Y = 200;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                // anioproceso and mesproceso both sit at (20, 250) and overlap.
                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                // anioproceso and mesproceso are the last two entries in the collection.
                FieldParameter.FieldName = "anioproceso";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "año proceso";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 250;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);

                FieldParameter = new CLS_Template_Fields();
                FieldParameter.SectionType = 'E';
                FieldParameter.FieldName = "mesproceso";
                FieldParameter.FieldType = "NUMERO";
                FieldParameter.Description = "mes Fin";
                FieldParameter.Coord_X = 20;
                FieldParameter.Coord_Y = 250;
                FieldParameter.Width = 200;
                FieldParameter.TabIndex = 4;
                FieldParameter.Length = 250;
                tp.Add(FieldParameter);
            // Each call returns a newly built collection; nothing is cached between calls.
            return tp;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetTempleteFields:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Id 0 sends the record to EBADAL.Insert, and any other Id, such as 12, goes to
        /// UpdateBook. The data layer's integer result is returned as is. A null EbaInfo fails on
        /// the Id read and is rethrown with the Save: prefix.
        /// </summary>
        public int Save(CLS_EBA_INFO EbaInfo)
        {
            try
            {
                if (EbaInfo.Id == 0)
                    return EBADAL.Insert(EbaInfo);
                else
                    return EBADAL.UpdateBook(EbaInfo);

            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("Save:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Turns the integer from EBADAL.GetRegistryValid into a flag. A result of 0 gives true,
        /// and any other value, such as 1 or -1, gives false.
        /// </summary>
        public bool GetRegistryValid(DataRow EBA)
        {
            try
            {
                if (EBADAL.GetRegistryValid(EBA) == 0)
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
        /// Returns the table from EBADAL.GetAllOnly without changes.
        /// </summary>
        public DataTable GetAllOnly()
        {
            try
            {
                return EBADAL.GetAllOnly();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Returns the table from EBADAL.GetAll without changes.
        /// </summary>
        public DataTable GetAll()
        {
            try
            {
                return EBADAL.GetAll();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
     
        /// <summary>
        /// Returns nothing; it runs EBADAL.DeteleFrom only for its effect, and any failure is
        /// rethrown as a new Exception.
        /// </summary>
        public void DeleteFrom() {
            try
            {
                EBADAL.DeteleFrom();         
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }

        }
        /// <summary>
        /// Returns the table from EBADAL.GetDate without changes.
        /// </summary>
        public DataTable GetDate()
        {
            try
            {
                return EBADAL.GetDate();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }

        }

        /// <summary>
        /// Takes no arguments and returns the table from EBADAL.GetOnlyEBA without changes.
        /// </summary>
        public DataTable GetOnlyEBA()
        {
            try
            {
                return EBADAL.GetOnlyEBA();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }


        }

    }
}
