/*
 * Describes one booklet, named "gCIN", whose template has two mandatory text fields and three
 * numeric fields, and it gives access to the booklet's data through CLS_CIN_DAL. GetBookStructure
 * combines a CLS_BookInfo with the template from GetTempleteFields into the CLS_BookStructure that
 * CHK_BAL adds to its default list. GetAll and DeleteFrom pass straight through to the DAL
 * instance the constructor creates.
 */
using IndexPDFCore.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using System;
using System.Data;

namespace IndexPDFCore.BussinesLayer
{
  public  class CLS_CIN_BAL
    {

       /// <summary>
       /// Created once in the constructor and shared by GetAll and DeleteFrom.
       /// </summary>
       private CLS_CIN_DAL CINDAL;
      
        /// <summary>
        /// Booklet definition
        /// </summary>
        public string BookName;

      

       /// <summary>
       /// Version string stamped on every template this class builds.
       /// </summary>
       private string TVersion = "1.0.0.1";
       public CLS_CIN_BAL() {
           CINDAL = new CLS_CIN_DAL();

           // BookName has no initializer, so it is always null here and always becomes "gCIN"
           // (string.Format("g{0}", "CIN")). Callers may overwrite the public field afterwards,
           // and GetBookStructure reads it at call time.
           if (String.IsNullOrEmpty(BookName))
           {
               BookName = string.Format("g{0}", "CIN");
           }
       }

       /// <summary>
       ///  nombre unico del booklet
       /// </summary>
       /// <returns></returns>
       /// 

       public CLS_BookStructure GetBookStructure( string AssemblyName)
       {
           try
           {
               CLS_BookInfo bookInfo = new CLS_BookInfo();
               // The same name serves as the book name, the header table name and the template
               // description.
               bookInfo.Name = BookName;
               bookInfo.HeaderTableName = BookName;
               bookInfo.Description = "Tablade credidos infonavit nomina";
               bookInfo.Status = CLS_BookInfo.eStatus.NORMAL;

               CLS_Template template = new CLS_Template();
               template.Version = TVersion;
               template.Description = BookName;
               template.Fields = GetTempleteFields();

               // The book's description is passed again as a separate constructor argument.
               return new CLS_BookStructure(AssemblyName, bookInfo, bookInfo.Description, template);
           }
           catch(Exception ex)
           {
               // A failure here reaches CHK_BAL as "getBookStructure: <message>" and gains its
               // prefix there.
               throw new Exception(String.Format("getBookStructure: {0}", ex.Message));
           }
       }

       public CLS_Template_Field_Collection GetTempleteFields()
       {
           try
           {
               CLS_Template_Field_Collection Fields = new CLS_Template_Field_Collection();
               CLS_Template_Fields varField;

             



               // Fields stack vertically at X 20, with Y stepping 25 per field (0, 25, 50, 75,
               // 100). All are 200 wide, with length 250 and section 'E'.
               varField = new CLS_Template_Fields();
               varField.SectionType = 'E';
               varField.FieldName = "NSS";
               varField.FieldType = "TEXTO";
               varField.Description = "NSS";
               varField.Coord_X = 20;
               varField.Coord_Y = 0;
               varField.Width = 200;
               varField.TabIndex = 0;
               varField.Length = 250;
               // Only NSS and NUMINFO set isMandatory; the three NUMERO fields leave it at its
               // default.
               varField.isMandatory = true;
               Fields.Add(varField);

               
               varField = new CLS_Template_Fields();
               varField.SectionType = 'E';
               varField.FieldName = "NUMINFO";
               varField.FieldType = "TEXTO";
               varField.Description = "NUMINFO";
               varField.Coord_X = 20;
               varField.Coord_Y = 25 ;
               varField.Width = 200;
               varField.TabIndex = 8;
               varField.Length = 250;
               varField.isMandatory = true;
               Fields.Add(varField);

               
               varField = new CLS_Template_Fields();
               varField.SectionType = 'E';
               // Replace strips every "56" in the string, giving "CREDITOINFONAVIT", while
               // Description keeps the 56- prefix for display.
               varField.FieldName = "56CREDITOINFONAVIT".Replace("56",""); // se cambia por que los nombres no pueden comenzar con numeros excel
               varField.FieldType = "NUMERO";
               varField.Description = "56-CREDITO INFONAVIT";
               varField.Coord_X = 20;
               varField.Coord_Y = 50;
               varField.Width = 200;
               varField.TabIndex = 0;
               varField.Length = 250;
               Fields.Add(varField);

               
               varField = new CLS_Template_Fields();
               varField.SectionType = 'E';
               // Becomes "AAJUSTEINFONAVIT" after the same replacement.
               varField.FieldName = "56AAJUSTEINFONAVIT".Replace("56", "");
               varField.FieldType = "NUMERO";
               varField.Description = "56A-AJUSTE INFONAVIT";
               varField.Coord_X = 20;
               varField.Coord_Y = 75;
               varField.Width = 200;
               varField.TabIndex = 4;
               varField.Length = 250;
               Fields.Add(varField);

                
               varField = new CLS_Template_Fields();
               varField.SectionType = 'E';
               varField.FieldName = "Total";
               varField.FieldType = "NUMERO";
               varField.Description = "total";
               varField.Coord_X = 20;
               varField.Coord_Y = 100;
               varField.Width = 200;
               varField.TabIndex = 4;
               varField.Length = 250;
               Fields.Add(varField);

               return Fields;
           }
           catch(Exception ex)
           {
               throw new Exception(String.Format("GetTempleteFields:{0}", ex.Message));
           }
       }

        public void DeleteFrom()
        {
            try
            {
               

                CINDAL.DeteleFrom();
              
            }
            catch (Exception ex)
            {
                // Failures here are reported with the prefix "GetAll:", the same prefix that
                // GetAll uses.
                throw new Exception(String.Format("GetAll:{0}", ex.Message));
            }
        }
        public DataTable GetAll()
        {
            try
            {
               

                // The DataTable is returned exactly as the DAL gives it, with no checks in this
                // layer.
                return CINDAL.GetAll();
              
            }
            catch (Exception ex)
            {
                throw new Exception(String.Format("GetAll:{0}", ex.Message));
            }
        }
    }
}
