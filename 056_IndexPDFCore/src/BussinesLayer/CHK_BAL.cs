/*
 * Registers the IndexPDF assembly with the host framework. It supplies the assembly's name and
 * description and builds the default list of book structures from seven business classes. After
 * the base class builds the books, it makes sure a report, a menu tree and a ribbon page exist.
 * Each menu entry is looked up by caption in the list returned by one FindBy call, and it is
 * created only when no entry there has that caption. Every catch block rethrows a new Exception
 * that carries the original message, optionally behind a method prefix, and not the original
 * exception object.
 */
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace IndexPDFCore.BussinesLayer
{
    /// <summary>
    /// Overrides the CLS_AssemblyStructure members that report the assembly's name and description,
    /// its default book structures and the setup steps that run after the books are built.
    /// </summary>
    public class CHK_BAL : CLS_AssemblyStructure
    {
        /// <summary>
        /// Nombre del package principal 
        /// </summary>
        public const string AssemblyName = "IndexPDF";
        /// <summary>
        /// Nombre del exe
        /// </summary>
        private const string DefaultExe = "IndexPDF.exe";

        /// <summary>
        /// Descricio
        /// </summary>
        private const string AssemblyDescription = "Importacion de pdf";
        public CHK_BAL()
        {
        
        }

        public override string GetAssemblyDescription()
        {
            return AssemblyDescription;
        }

        public override string GetAssemblyName()
        {
            return AssemblyName;
        }

        public override List<CLS_BookStructure> GetDefaultBookStruct()
        {

            try
            {
                // Holds one structure per business class, seven entries in all, in the order of
                // the Add calls below, and each is tagged with AssemblyName.
                List<CLS_BookStructure> auxLstStrucs = new List<CLS_BookStructure>();

                CLS_IndexPDF_BAL bal = new CLS_IndexPDF_BAL();
                auxLstStrucs.Add(bal.GetBookStructure(AssemblyName));


                 CLS_Config_BAL Config = new CLS_Config_BAL();
                auxLstStrucs.Add(Config.GetBookStructure(AssemblyName));

                 CLS_EMA_BAL EMA = new CLS_EMA_BAL();
                auxLstStrucs.Add(EMA.GetBookStructure(AssemblyName));

                 CLS_EBA_BAL EBA = new CLS_EBA_BAL();
                auxLstStrucs.Add(EBA.GetBookStructure(AssemblyName));

                 CLS_SUAM_BAL SUAM = new CLS_SUAM_BAL();
                auxLstStrucs.Add(SUAM.GetBookStructure(AssemblyName));

                 CLS_SUAB_BAL SUAB = new CLS_SUAB_BAL();
                auxLstStrucs.Add(SUAB.GetBookStructure(AssemblyName));

                 CLS_CIN_BAL CIN = new CLS_CIN_BAL();
                auxLstStrucs.Add(CIN.GetBookStructure(AssemblyName));


                return auxLstStrucs;
            }
            catch (Exception ex)
            {

                // If any GetBookStructure call throws, no partial list is returned. A failure in
                // CLS_CIN_BAL, for example, surfaces as "GetDefaultBookStruct:getBookStructure:
                // <message>" with no InnerException attached.
                throw new Exception(String.Format("GetDefaultBookStruct:{0}", ex.Message));
            }
        }
        /// <summary>
        /// Validaciones posteriores a consturccion de booklet
        /// </summary>
        /// <returns></returns>
        public override int ExecuteAssemblyBookStructure()
        {

            try
            {
                // The base build runs first, and its result is returned unchanged only if all
                // three steps below succeed; any failure in them discards it.
                int Result = base.ExecuteAssemblyBookStructure();

                //Creo repores
                verifyDefaultReport();

                
                // The menu step runs before the ribbon step, so the two menu options whose
                // captions the ribbon lists already exist by then.
                verifyAuditaNETMenu();

                verifyAuditaNETRibbon();

                return Result;
            }
            catch(Exception ex)
            {
                // Prefixes nest, so a failing report step reads
                // "ExecuteAssemblyBookStructure:RegisterReports:<message>".
                throw new Exception(string.Format("ExecuteAssemblyBookStructure:{0}", ex.Message));
            }
        }
        #region "Default Reporter"
        /// <summary>
        /// Verify default reporte
        /// </summary>
        /// <returns></returns>
        public void verifyDefaultReport()
        {
            try
            {
                CLS_IndexPDF_BAL reportBAL = new CLS_IndexPDF_BAL();
                reportBAL.GetOrCreateReportEmployerPDF();

              
            }
            catch (Exception ex)
            {
                // Callers see the prefix RegisterReports for failures raised in this method.
                throw new Exception(string.Format("RegisterReports:{0}", ex.Message));
            }
        }

        /// <summary>
        /// Verifica que exista la definicion en el menu
        /// </summary>
        private void verifyAuditaNETMenu()
        {
            try
            {
                //verificar con programname AssemblyName

                LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo filter = new LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo();
                filter.ParentId = 0;
                // The filter sets parent id 0 and this assembly's program code. The list it
                // returns is the only place the Create* helpers below search for existing
                // captions.
                filter.ProgramCode = AssemblyName;
                LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_MENU MenuBAL = new LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_MENU();
                // This list is fetched once, and entries created later in this method are not
                // added to it. Lookups therefore only see entries that existed before this call.
                List<LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo> Menus = MenuBAL.FindBy(filter);

                
                CLS_Book BookBAL = new CLS_Book();
                LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet SubSetBAL = new LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_SubSet();
                LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_IntegradorConfigBAL ConfigBAL = new LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_IntegradorConfigBAL();
                var ConfigBookEncuesta = ConfigBAL.GetEntityObject("eIntegradorEmployee");

                // The tree built below is root > Configuración > Inicializa Sistema >
                // Configuración General, root > Operación > Diaria > two options, and root >
                // Procesos > Verificación de tablas.
                int parent = 0;
                int menu = 0;
                    // parent becomes the Id of the root entry, captioned with AssemblyName under
                    // ParentId 0. menu and itemId are reused for each branch, so the order of
                    // these calls decides which parent each entry gets.
                    parent = CreateMenuItem(MenuBAL, Menus, 0, AssemblyName, "", AssemblyName);
                    menu = CreateMenuItem(MenuBAL, Menus, parent, "Configuración", "", AssemblyName);
                
                    int itemId = CreateMenuItem(MenuBAL, Menus, menu, "Inicializa Sistema", "", AssemblyName);
        
                 // Every option launches DefaultExe with "&USR &PASS" followed by a three-letter
                 // code that differs per option. The icon is an embedded resource converted to a
                 // PNG byte array. String.Format("{0}", DefaultExe) yields the same text as
                 // DefaultExe.
                 int option = CreateMenuOption(MenuBAL, Menus, itemId, "Configuración General", "", "EXE", String.Format("{0}", DefaultExe), "&USR &PASS BAA", LORVAVEX.PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(global::IndexPDFCore.Properties.Resources.Configuration_Wizard, System.Drawing.Imaging.ImageFormat.Png), "", AssemblyName);


                    // Reassigning menu starts the Operación branch, and Diaria is then created
                    // under it.
                    menu = CreateMenuItem(MenuBAL, Menus, parent, "Operación", "", AssemblyName);

                   

                    itemId = CreateMenuItem(MenuBAL, Menus, menu, "Diaria", "", AssemblyName);
        
                    // Both Diaria options use itemId as their parent. Their captions are the same
                    // strings the ribbon step adds.
                    option = CreateMenuOption(MenuBAL, Menus, itemId, "Importacin de PDF", "", "EXE", DefaultExe, "&USR &PASS CAA", LORVAVEX.PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(global::IndexPDFCore.Properties.Resources.Folder_2_Down, System.Drawing.Imaging.ImageFormat.Png), "", AssemblyName);
                    option = CreateMenuOption(MenuBAL, Menus, itemId, "Empleados importados", "", "EXE", DefaultExe, "&USR &PASS DAA", LORVAVEX.PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(global::IndexPDFCore.Properties.Resources.Company_icon2, System.Drawing.Imaging.ImageFormat.Png), "", AssemblyName);
                    
                    menu = CreateMenuItem(MenuBAL, Menus, parent, "Procesos", "", AssemblyName);

                    // This option is attached directly to Procesos, with no intermediate item.
                    option = CreateMenuOption(MenuBAL,Menus, menu, "Verificación de tablas", "", "EXE", DefaultExe, "&USR &PASS CHK", LORVAVEX.PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(global::IndexPDFCore.Properties.Resources.Tools_4, System.Drawing.Imaging.ImageFormat.Png), "", AssemblyName);
                }
            catch (Exception ex)
            {

                // Only the message is rethrown, with no prefix, so the nearest prefix callers see
                // is ExecuteAssemblyBookStructure:.
                throw new Exception(ex.Message);
            }
        }

        /// <summary>
        /// Matches on MenuConfig.OptionName alone, whatever the parent. When Menus is null, no
        /// lookup is done and a new entry is always created. When several entries share the
        /// caption, List.Find returns the first one.
        /// </summary>
        public int CreateMenuItem(LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_MENU MenuBAL, List<LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo> Menus, LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo MenuConfig, LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuOptionInfo OptionConfig)
        {
            if (Menus != null)
            {
                var m = Menus.Find(x => x.OptionName == MenuConfig.OptionName);
                if (m != null)
                    return m.Id;
            }

            // This line is reached only when no caption matched, and it returns whatever Id
            // MenuBAL.CreateMenuItem produces.
            return MenuBAL.CreateMenuItem(MenuConfig, OptionConfig);
        }

        /// <summary>
        /// Same find-or-create rule, keyed on Caption. If Menus already holds an entry captioned
        /// "Operación", its Id is returned, and ParentId, Description and ProgramCode are not
        /// compared.
        /// </summary>
        public int CreateMenuItem(LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_MENU MenuBAL, List<LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo> Menus, int ParentId, string Caption, string Description, string ProgramCode)
        {
            if (Menus != null)
            {
                var m = Menus.Find(x => x.OptionName == Caption);
                if (m != null)
                    return m.Id;
            }

            return MenuBAL.CreateMenuItem(ParentId, Caption, Description, ProgramCode);
        }

        /// <summary>
        /// The lookup is still by caption only, so no option is created when any entry in Menus
        /// already has the same caption.
        /// </summary>
        public int CreateMenuOption(LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_MENU MenuBAL, List<LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo> Menus, int ParentId, string Caption, string Description, string OptionType, int OptionId, byte[] Icon, string UrlDocumentation, string ProgramCode)
        {
            if (Menus != null)
            {
                var m = Menus.Find(x => x.OptionName == Caption);
                if (m != null)
                    return m.Id;
            }

            return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, OptionId, Icon, UrlDocumentation, ProgramCode);

        }

        /// <summary>
        /// verifyAuditaNETMenu uses this variant. It creates an option that runs AssemblyPath with
        /// Parameters when no entry in Menus has the caption.
        /// </summary>
        public int CreateMenuOption(LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_MENU MenuBAL, List<LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo> Menus, int ParentId, string Caption, string Description, string OptionType, string AssemblyPath, string Parameters, byte[] Icon, string UrlDocumentacion, string ProgramCode)
        {
            if (Menus != null)
            {
                var m = Menus.Find(x => x.OptionName == Caption);
                if (m != null)
                    return m.Id;
            }

            return MenuBAL.CreateMenuOption(ParentId, Caption, Description, OptionType, AssemblyPath, Parameters, Icon, UrlDocumentacion, ProgramCode);
      
        }

        /// <summary>
        /// Verify if existe Ribbon y crear las pestañas para autodiagnostico
        /// </summary>
        private void verifyAuditaNETRibbon()
        {
            // The ribbon helper is created outside the try, so a failure in its constructor
            // reaches the caller unwrapped.
            LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration ribbonBAL = new LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration();
            try
            {
               //Add or Merge Pages
                int Page = ribbonBAL.RibbonAddPage(CHK_BAL.AssemblyName, CHK_BAL.AssemblyName);

                //Add or Merge Group
                ribbonBAL.RibbonCleanObsoleteGroup(Page,"Operación", CHK_BAL.AssemblyName);

                // The group is added only after RibbonCleanObsoleteGroup has run for the same
                // caption on the same page. Its returned id is the target of the item calls below.
                int itemGroupApertura = ribbonBAL.RibbonAddGroup(Page, 0, "Operación", CHK_BAL.AssemblyName);

                
                //Add or Merge Items
                List<string> apertures = new List<string>();
                // These captions are the same two Diaria option captions created in
                // verifyAuditaNETMenu.
                apertures.Add("Importacin de PDF");
                apertures.Add("Empleados importados");
                ribbonBAL.RibbonAddItems(itemGroupApertura, apertures, CHK_BAL.AssemblyName);

                // This runs after RibbonAddItems with the same list, so the group is first
                // extended and then pruned against that list.
                ribbonBAL.RibbonRemoveMissingItems(itemGroupApertura, apertures);

                // Empty groups are handled last, after items have been added and pruned.
                ribbonBAL.RibbonRemoveEmptyGroups(Page);
            }
             catch(Exception ex)
             {
                 // Only the message is rethrown, with no prefix of its own.
                 throw new Exception(ex.Message);
            }
        }
        #endregion
    }
}
