using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using System;
using System.Data;

namespace IndexPDFCore.BussinesLayer
{

    public class CLS_SUAM_BAL
    {
        DataLayer.CLS_SUAM_DAL SUAM;
        public string BookName;
        /// <summary>
        /// Becomes the template version in GetBookStructure. Keep it in step with any change to the
        /// field list below, since the version is the only value here that tells one field layout
        /// apart from another.
        /// </summary>
        private string TVersion = "1.0.0.6";

        public CLS_SUAM_BAL() {
            this.SUAM = new DataLayer.CLS_SUAM_DAL();

            // BookName has no initializer, so it is always null at this point and this branch
            // always runs. A different name can only be set on the public field after
            // construction, before GetBookStructure is called.
            if (string.IsNullOrEmpty(this.BookName))
            {
                // This name is used as the book name, the header table name and the template
                // description, so changing it changes all three together.
                this.BookName = "gSUAM";
            }
        }
        /// <summary>
        /// Builds the full book definition for this record type. The book info, the template and
        /// the field list are created new on every call, so callers can change the result without
        /// affecting later calls.
        /// </summary>
        public CLS_BookStructure GetBookStructure(string AssemblyName) {
            try
            {
                //Creacion de la estructura del Libro
                CLS_BookInfo MyBookInfo = new CLS_BookInfo();
                MyBookInfo.Name = this.BookName;
                // The header table carries the same name as the book, so captured header fields
                // are stored under this name.
                MyBookInfo.HeaderTableName = this.BookName;
                MyBookInfo.Description = "Table general de registros SUA Mensual";
                MyBookInfo.Status = CLS_BookInfo.eStatus.BETA;

                //Creacion del template del ICL
                CLS_Template MyTemplate = new CLS_Template();
                MyTemplate.Version =  TVersion;
                MyTemplate.Description = this.BookName;
                // The field list is rebuilt from GetTempleteFields each time, so the template
                // always reflects the current hard-coded layout.
                MyTemplate.Fields = this.GetTempleteFields();

                // The book description is passed again as a separate argument alongside the book
                // info that already holds it.
                return (new CLS_BookStructure(AssemblyName, MyBookInfo, MyBookInfo.Description, MyTemplate));
            }
            catch (Exception ex)
            {
                // Every failure reaches the caller as a plain Exception whose message starts with
                // the method name. The original exception type and stack trace are not carried
                // along, only its message text.
                throw new Exception(string.Format("getBookStructure: {0}", ex.Message));
            }
        }
        /// <summary>
        /// Returns the header fields captured from each document, in the order they are added.
        /// Every field is a header field ('E'). Field types used are TEXTO, FECHA and NUMERO. Each
        /// field is 200 wide with a Length of 250. Fields are laid out in two columns, with X 20
        /// for the first and X 500 for the second. Within a column Y grows by 25 per field, so the
        /// nth field of the first column sits at Y = 25 * (n - 1); for example, the fifth field,
        /// numerodeCredito, is at Y 100.
        /// </summary>
        public CLS_Template_Field_Collection GetTempleteFields()
        {
            try
            {
                CLS_Template_Field_Collection MyResponse = new CLS_Template_Field_Collection();

                //Primer columna
                CLS_Template_Fields MyTemplFld = new CLS_Template_Fields();
                // 'E' marks the field as part of the header section.
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "registroPatronal";
                MyTemplFld.FieldType = "TEXTO";
                MyTemplFld.Description = "registroPatronal";
                // Coordinates and width are positions on the PDF page. Changing them moves where
                // the value is read or shown for this field only.
                MyTemplFld.Coord_X = 20;    //ubicación X en PDF
                MyTemplFld.Coord_Y = 0;      //Ubicación Y en PDF
                MyTemplFld.Width = 200;          //tamaño del campo en pixeles
                MyTemplFld.TabIndex = 8;
                MyTemplFld.Length = 250;         //Tamaño 
                // Only the fields that set isMandatory to true are required. Fields that leave it
                // unset keep whatever default the field class gives them.
                MyTemplFld.isMandatory = true;
                // The field is added to the collection as soon as it is filled in, so the order of
                // the Add calls is the order of the fields in the template.
                MyResponse.Add(MyTemplFld);

                // A new field object is created before each field is filled in, so the entries
                // already added are not overwritten when the variable is reused.
                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "NumerodeAfiliacion";
                MyTemplFld.FieldType = "TEXTO";
                MyTemplFld.Description = "NumerodeAfiliacion";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 25;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 8;
                MyTemplFld.Length = 250;         //Tamaño 
                MyTemplFld.isMandatory = true;
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "rFCTrabajador";
                MyTemplFld.FieldType = "TEXTO";
                MyTemplFld.Description = "rFCTrabajador";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 50;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 0;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "CURP";
                MyTemplFld.FieldType = "TEXTO";
                MyTemplFld.Description = "CURP";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 75;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "numerodeCredito";
                MyTemplFld.FieldType = "TEXTO";
                MyTemplFld.Description = "numerodeCredito";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 100;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "fechadeInicioCredito";
                // This is the only FECHA field in the list. Every other field is either TEXTO or
                // NUMERO.
                MyTemplFld.FieldType = "FECHA";
                MyTemplFld.Description = "fechadeInicioCredito";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 125;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "numerodeMovimientos";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "numerodeMovimientos";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 150;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "nombreTrabajador";
                MyTemplFld.FieldType = "TEXTO";
                MyTemplFld.Description = "nombreTrabajador";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 175;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "ultimosalario";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "ultimosalario";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 200;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "tipodeTrabajador";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "tipodeTrabajador";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 225;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                // Mandatory, like registroPatronal, NumerodeAfiliacion,
                // guarderiasyPrestacionesSociales and actualizacionyRecargosCyV.
                MyTemplFld.FieldName = "JORSEM";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "JORSEM";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 250;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 8;
                MyTemplFld.Length = 250;         //Tamaño 
                MyTemplFld.isMandatory = true;
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "diasMes";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "diasMes";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 275;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 0;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "diasIncapacidadMes";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "diasIncapacidadMes";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 300;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "diasAusentismoMes";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "diasAusentismoMes";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 325;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "cuotaFija";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "cuotaFija";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 350;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "cuotaExcedente";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "cuotaExcedente";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 375;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "prestacionesenDinero";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "prestacionesenDinero";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 400;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "gastosMedicosPensionados";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "gastosMedicosPensionados";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 425;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "RiesgosdeTrabajo";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "RiesgosdeTrabajo";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 450;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "invalidezyVida";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "invalidezyVida";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 475;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "guarderiasyPrestacionesSociales";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "guarderiasyPrestacionesSociales";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 500;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 8;
                MyTemplFld.Length = 250;         //Tamaño 
                MyTemplFld.isMandatory = true;
                MyResponse.Add(MyTemplFld);

                //Segunda Columna
                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "actualizacionyRecargosIMSS";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "actualizacionyRecargosIMSS";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 25;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 0;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "diasBimestre";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "diasBimestre";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 50;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "diasIncapacidadBimestre";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "diasIncapacidadBimestre";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 75;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "diasAusentismoBimestre";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "diasAusentismoBimestre";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 100;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "retiro";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "retiro";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 125;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "actualizacionyRecargosRetiro";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "actualizacionyRecargosRetiro";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 150;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "cesantiayVejezPatronal";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "cesantiayVejezPatronal";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 175;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "cesantiayVejezObrero";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "cesantiayVejezObrero";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 200;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "actualizacionyRecargosCyV";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "actualizacionyRecargosCyV";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 225;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 8;
                MyTemplFld.Length = 250;         //Tamaño 
                MyTemplFld.isMandatory = true;
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "aportacionVoluntaria";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "aportacionVoluntaria";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 250;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 0;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "aportacionPatronal";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "aportacionPatronal";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 275;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "amortizacion";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "amortizacion";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 225;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "cuotaExcedenteObrera";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "cuotaExcedenteObrera";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 250;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "prestacionesenDineroObrera";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "prestacionesenDineroObrera";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 275;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "gastosMedicosPensionadosObrera";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "gastosMedicosPensionadosObrera";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 300;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "invalidezyVidaObrera";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "invalidezyVidaObrera";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 325;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "cesantiayVejezObrera";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "cesantiayVejezObrera";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 350;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                MyTemplFld.FieldName = "municipio";
                MyTemplFld.FieldType = "TEXTO";
                MyTemplFld.Description = "municipio";
                MyTemplFld.Coord_X = 500;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 375;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                // The Description text differs from FieldName here, so anything showing
                // Description will display "año Inicio" rather than the field name.
                MyTemplFld.FieldName = "anioproceso";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "año Inicio";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 250;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                MyTemplFld = new CLS_Template_Fields();
                MyTemplFld.SectionType = 'E'; // Encabezado
                // As with anioproceso, the shown Description is "mes Fin", not the field name.
                MyTemplFld.FieldName = "mesproceso";
                MyTemplFld.FieldType = "NUMERO";
                MyTemplFld.Description = "mes Fin";
                MyTemplFld.Coord_X = 20;    //ubicacion X en PDF
                MyTemplFld.Coord_Y = 250;      //Ubicacion Y en PDF
                MyTemplFld.Width = 200;          //Tamaño del campo en Pixeles
                MyTemplFld.TabIndex = 4;
                MyTemplFld.Length = 250;         //Tamaño 
                MyResponse.Add(MyTemplFld);

                // The collection holds every field added above, all of them in the header section.
                return MyResponse;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetTempleteFields:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Returns every stored record as a DataTable straight from the data layer. Any data-layer
        /// error is rewrapped with the GetAll prefix.
        /// </summary>
        public DataTable GetAll()
        {
            try
            {
                return this.SUAM.GetAll();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetAll:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Returns the rows the data layer selects through GetOnlySUAM. Errors are rewrapped with
        /// this method's name, the same way as in GetAll.
        /// </summary>
        public DataTable GetOnlySUAM()
        {
            try
            {
                return this.SUAM.GetOnlySUAM();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("GetOnlySUAM:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Removes stored records through the data layer's DeteleFrom. It takes no filter here, so
        /// which rows are removed is decided entirely by that call.
        /// </summary>
        public void DeleteFrom()
        {
            try
            {
                this.SUAM.DeteleFrom();
            }
            catch (Exception ex)
            {
                // The error is rethrown with the DeleteFrom prefix, so a failed delete always
                // reaches the caller as an exception rather than being swallowed.
                throw new Exception(string.Format("DeleteFrom:{0}", ex.Message));
            }
        }
    }
}
