/*
 * Builds the structure definition of a record book, made of its book info plus a template of 41
 * hard-coded entry fields, and passes table reads and a delete straight through to a data-layer
 * object. GetBookStructure reads the public BookName, which the constructor defaults, so a caller
 * that wants another name must assign it after construction and before that call. GetBookStructure
 * calls GetTempleteFields for the template's field list. GetAll, GetOnlySUAB and DeleteFrom share
 * the one data-layer instance created in the constructor. Every public method other than the
 * constructor catches any exception and throws a new plain Exception whose message is the old one
 * with a method label in front.
 */
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using System;
using System.Data;

namespace IndexPDFCore.BussinesLayer
{
    /// <summary>
    /// Business-layer wrapper that pairs a fixed template description with calls into CLS_SUAB_DAL;
    /// it holds no cached data of its own beyond the book name and the data-layer reference.
    /// </summary>
    public class CLS_SUAB_BAL
    {
        /// <summary>
        /// Created once per instance in the constructor and reused by GetAll, GetOnlySUAB and
        /// DeleteFrom, so those three calls all go through the same data-layer object.
        /// </summary>
        IndexPDFCore.DataLayer.CLS_SUAB_DAL SUAB;
        /// <summary>
        /// Copied into the template's Version on every GetBookStructure call; changing it changes
        /// the version reported for every book structure this class builds from then on.
        /// </summary>
        private string TVersion = "1.0.0.6";

        /// <summary>
        /// Public and writable, so it can be replaced at any time; GetBookStructure uses its value
        /// at call time for the book name, the header table name and the template description.
        /// </summary>
        public string BookName;


        /// <summary>
        /// Sets up the data-layer object first, then gives BookName its default.
        /// </summary>
        public CLS_SUAB_BAL()
        {
            SUAB = new DataLayer.CLS_SUAB_DAL();
            // A field with no initializer is null when the constructor runs, so this test always
            // passes here and BookName always starts as "gSUAB"; a different name only takes
            // effect if assigned afterwards.
            if ( String.IsNullOrEmpty(BookName)) {
                BookName = "gSUAB";
            }
        }

        /// <summary>
        /// Assembles a CLS_BookStructure from three parts built on each call: a CLS_BookInfo, a
        /// CLS_Template and the template's field collection; AssemblyName is passed through
        /// untouched as the first constructor argument.
        /// </summary>
        public CLS_BookStructure GetBookStructure(string AssemblyName)
        {
            try
            {
                // A fresh book info object is built on each call, so changes a caller makes to a
                // returned structure do not carry into the next call.
                CLS_BookInfo tBook = new CLS_BookInfo();
                tBook.Name = BookName;
                // The header table name is kept equal to the book name; with the default both are
                // "gSUAB".
                tBook.HeaderTableName = BookName;
                // This text is also passed as the third CLS_BookStructure constructor argument
                // below, so both places always hold the same description.
                tBook.Description = "Table general de registros SUA BIMESTRAL";
                tBook.Status = CLS_BookInfo.eStatus.NORMAL;
                CLS_Template tTemplate = new CLS_Template();
                tTemplate.Version = TVersion;
                tTemplate.Description = BookName;
                // The field list is rebuilt from scratch by GetTempleteFields each time, not
                // cached, so every structure gets its own collection.
                tTemplate.Fields = GetTempleteFields();
                return new CLS_BookStructure(AssemblyName, tBook, tBook.Description, tTemplate);
            }
            catch (Exception ex)
            {
                // Failures from GetTempleteFields arrive already labelled, so the message nests:
                // an error text E raised there reaches the caller as "getBookStructure:
                // GetTempleteFields:E", with a lower-case g in the outer label.
                throw new Exception(String.Format("getBookStructure: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Builds and returns the 41 field definitions in a fixed order, and all of them share
        /// Width 200 and Length 250. Field types are TEXTO for 7 fields, FECHA for 1 and NUMERO for
        /// the other 33. Five fields are flagged mandatory, and each of those has TabIndex 8; the
        /// rest leave isMandatory unset and use TabIndex 4 or 0.
        /// </summary>
        public CLS_Template_Field_Collection GetTempleteFields()
        {
            try
            {
                // The collection is the only thing returned; each field object below is filled in
                // and then added to it.
                CLS_Template_Field_Collection tTFC = new CLS_Template_Field_Collection();
                CLS_Template_Fields tTFS = new CLS_Template_Fields();

                // Every field gets section type 'E'.
                tTFS.SectionType = 'E';
                // The first column of fields sits at X 20, with Y starting at 0 and rising by 25
                // per field through guarderiasyPrestacionesSociales at Y 500.
                tTFS.FieldName = "registroPatronal";
                tTFS.FieldType = "TEXTO";
                tTFS.Description = "registroPatronal";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 0;
                tTFS.Width = 200;
                tTFS.TabIndex = 8;
                tTFS.Length = 250;
                // The first of the five mandatory fields; the others are NumerodeAfiliacion,
                // JORSEM, guarderiasyPrestacionesSociales and actualizacionyRecargosCyV.
                tTFS.isMandatory = true;
                tTFC.Add(tTFS);


                // A new object is created before each field so that setting the next field's
                // properties does not alter the entry already added to the collection.
                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "NumerodeAfiliacion";
                tTFS.FieldType = "TEXTO";
                tTFS.Description = "NumerodeAfiliacion";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 25;
                tTFS.Width = 200;
                tTFS.TabIndex = 8;
                tTFS.Length = 250;
                tTFS.isMandatory = true;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "rFCTrabajador";
                tTFS.FieldType = "TEXTO";
                tTFS.Description = "rFCTrabajador";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 50;
                tTFS.Width = 200;
                // One of four fields given TabIndex 0, together with diasMes,
                // actualizacionyRecargosIMSS and aportacionVoluntaria; it also leaves isMandatory
                // unset.
                tTFS.TabIndex = 0;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "CURP";
                tTFS.FieldType = "TEXTO";
                tTFS.Description = "CURP";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 75;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "numerodeCredito";
                tTFS.FieldType = "TEXTO";
                tTFS.Description = "numerodeCredito";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 100;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "fechadeInicioCredito";
                // The only field of type FECHA; every other field in this list is TEXTO or NUMERO.
                tTFS.FieldType = "FECHA";
                tTFS.Description = "fechadeInicioCredito";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 125;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "numerodeMovimientos";
                // From here on, most fields are NUMERO; the TEXTO ones after this point are
                // nombreTrabajador and municipio.
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "numerodeMovimientos";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 150;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "nombreTrabajador";
                tTFS.FieldType = "TEXTO";
                tTFS.Description = "nombreTrabajador";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 175;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "ultimosalario";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "ultimosalario";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 200;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "tipodeTrabajador";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "tipodeTrabajador";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 225;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "JORSEM";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "JORSEM";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 250;
                tTFS.Width = 200;
                // Like the other mandatory fields, it pairs isMandatory true with TabIndex 8.
                tTFS.TabIndex = 8;
                tTFS.Length = 250;
                tTFS.isMandatory = true;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "diasMes";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "diasMes";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 275;
                tTFS.Width = 200;
                tTFS.TabIndex = 0;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "diasIncapacidadMes";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "diasIncapacidadMes";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 300;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "diasAusentismoMes";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "diasAusentismoMes";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 325;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "cuotaFija";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "cuotaFija";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 350;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "cuotaExcedente";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "cuotaExcedente";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 375;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "prestacionesenDinero";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "prestacionesenDinero";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 400;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "gastosMedicosPensionados";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "gastosMedicosPensionados";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 425;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "RiesgosdeTrabajo";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "RiesgosdeTrabajo";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 450;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "invalidezyVida";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "invalidezyVida";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 475;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "guarderiasyPrestacionesSociales";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "guarderiasyPrestacionesSociales";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 500;
                tTFS.Width = 200;
                tTFS.TabIndex = 8;
                tTFS.Length = 250;
                tTFS.isMandatory = true;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "actualizacionyRecargosIMSS";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "actualizacionyRecargosIMSS";
                // The second column starts here at X 500, with Y beginning at 25 and mostly rising
                // by 25 per field.
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 25;
                tTFS.Width = 200;
                tTFS.TabIndex = 0;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "diasBimestre";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "diasBimestre";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 50;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "diasIncapacidadBimestre";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "diasIncapacidadBimestre";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 75;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "diasAusentismoBimestre";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "diasAusentismoBimestre";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 100;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "retiro";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "retiro";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 125;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "actualizacionyRecargosRetiro";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "actualizacionyRecargosRetiro";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 150;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "cesantiayVejezPatronal";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "cesantiayVejezPatronal";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 175;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "cesantiayVejezObrero";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "cesantiayVejezObrero";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 200;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "actualizacionyRecargosCyV";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "actualizacionyRecargosCyV";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 225;
                tTFS.Width = 200;
                tTFS.TabIndex = 8;
                tTFS.Length = 250;
                tTFS.isMandatory = true;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "aportacionVoluntaria";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "aportacionVoluntaria";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 250;
                tTFS.Width = 200;
                tTFS.TabIndex = 0;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "aportacionPatronal";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "aportacionPatronal";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 275;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "amortizacion";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "amortizacion";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 225;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "cuotaExcedenteObrera";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "cuotaExcedenteObrera";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 250;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "prestacionesenDineroObrera";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "prestacionesenDineroObrera";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 275;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "gastosMedicosPensionadosObrera";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "gastosMedicosPensionadosObrera";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 300;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "invalidezyVidaObrera";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "invalidezyVidaObrera";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 325;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "cesantiayVejezObrera";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "cesantiayVejezObrera";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 350;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "municipio";
                tTFS.FieldType = "TEXTO";
                tTFS.Description = "municipio";
                tTFS.Coord_X = 500;
                tTFS.Coord_Y = 375;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "anioproceso";
                tTFS.FieldType = "NUMERO";
                // Unlike the other fields, whose Description repeats FieldName, this one and
                // mesproceso carry a separate readable label.
                tTFS.Description = "año Inicio";
                tTFS.Coord_X = 20;
                // Both this field and mesproceso return to the first column at X 20 instead of
                // following the second column.
                tTFS.Coord_Y = 250;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);

                tTFS = new CLS_Template_Fields();
                tTFS.SectionType = 'E';
                tTFS.FieldName = "mesproceso";
                tTFS.FieldType = "NUMERO";
                tTFS.Description = "mes Fin";
                tTFS.Coord_X = 20;
                tTFS.Coord_Y = 250;
                tTFS.Width = 200;
                tTFS.TabIndex = 4;
                tTFS.Length = 250;
                tTFC.Add(tTFS);
                // At this point the collection holds 41 entries in the order they were added
                // above.
                return tTFC;
            }
            catch (Exception ex)
            {

                // Any failure while building the list is rethrown with the "GetTempleteFields:"
                // label; when called through GetBookStructure it is labelled a second time there.
                throw new Exception (String.Format("GetTempleteFields:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Returns whatever DataTable the data layer produces, with no filtering or copying here;
        /// any data-layer error comes back with a "GetAll:" label.
        /// </summary>
        public DataTable GetAll()
        {
            try
            {
                return SUAB.GetAll();
            }
            catch (Exception ex)
            {
                throw new Exception(String.Format("GetAll:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Passes straight through to the data layer's GetOnlySUAB and returns its table unchanged.
        /// </summary>
        public DataTable GetOnlySUAB()
        {
            try
            {
                return SUAB.GetOnlySUAB();
            }
            catch (Exception ex)
            {
                // The label used here is "GetAll:", the same one GetAll and DeleteFrom use, so a
                // message with that label may come from any of the three methods.
                throw new Exception(String.Format("GetAll:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Runs the data layer's delete and returns nothing; the caller learns of a failure only
        /// through the rethrown exception.
        /// </summary>
        public void DeleteFrom()
        {
            try
            {
                // Calls the data-layer method under the name DeteleFrom; this class exposes it as
                // DeleteFrom.
                SUAB.DeteleFrom();
            }
            catch (Exception ex)
            {
                // Failures here also carry the "GetAll:" label rather than a label of their own.
                throw new Exception(String.Format("GetAll:{0}", ex.Message));
            }
        }

    }
}
