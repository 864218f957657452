/*
 * Maps a menu option key to an action. PerformOption first drops a project-id entry from the
 * inherited parameter list, then switches on OptionKeys to open a form or run a table
 * verification. Most actions create a new form on each call and block in ShowDialog until it
 * closes. CheckFolders can instead start a message loop for its form when the thread has none. The
 * verification asks for confirmation and shows a progress window while the work runs.
 */
using IndexPDF.Forms;
using IndexPDFCore.BussinesLayer;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace IndexPDF.Class
{
    public class CLS_MenuOptions : LORVAVEX.MINETRA.WinForms.Common.BaseMenuOptions
    {
        /// <summary>
        /// The key is handed to the base constructor; PerformOption later switches on OptionKeys.
        /// </summary>
        public CLS_MenuOptions(string OptionKey) : base(OptionKey) { }


        public override void PerformOption()
        {
            if (m_ParameterList != null && m_ParameterList.Count > 0)
            {
                // Find returns only the first entry containing the marker, or null, so a second
                // matching entry would stay. For example, ["A", "[ProjectId=7]"] becomes ["A"].
                var ParId = m_ParameterList.Find(x => x.Contains("[ProjectId="));
                if (ParId != null && !string.IsNullOrEmpty(ParId))
                {
                    m_ParameterList.Remove(ParId);
                }

            }

            // Matching is exact and case-sensitive; "AAA" and any unlisted key end without doing
            // anything.
            switch (OptionKeys)
            {
                case "CHK":
                    this.PerformBookVerification();
                    break;
                case "AAA":
                    break;
                case "BAA":
                    Config();
                    break;
                case "CAA":
                    ImportDirectory();
                    break;
                case "DAA":
                    ReporteImport();
                    break;

                case "EAA":
                    ListEmployerRegistry();
                    break;

                case "FAA":
                    // Sets the form's RumImport flag, and with Ext true lets CheckFolders start a
                    // message loop if none is running.
                    CheckFolders(true, true);
                    break;
                case "GAA":
                    ImporTxlm();
                    break;
                case "HAA":
                    Confronta();
                    break;
            }
        }
        
        public void ReporteImport()
        {
            xINRI100010 ConfigIndex = new xINRI100010();
            ConfigIndex.ShowDialog();
        }

        
        public void Config()
        {
            ConfigListForm ConfigIndex = new ConfigListForm();
            ConfigIndex.ShowDialog();
        }

        public void ListEmployerRegistry()
        {
            ConfigListForm ConfigIndex = new ConfigListForm();
            ConfigIndex.ShowDialog();
        }

        public void ImportDirectory()
        {
            xINIM100010 xINIM100010 = new xINIM100010();
            xINIM100010.ShowDialog();
        }

        public void ImporTxlm()
        {
            xINEM100010 xINEM100010 = new xINEM100010();
            xINEM100010.ShowDialog();
        }


        public void Confronta()
        {
            xINRG100010 xINRG100010 = new xINRG100010();
            xINRG100010.ShowDialog();
        }

        /// <summary>
        /// With the defaults, RumImport is false and a message loop may be started.
        /// </summary>
        public void CheckFolders(bool Run = false, bool Ext = true)
        {
            try
            {

                // With Ext, and no message loop yet on this thread, Application.Run gives the form
                // its own message loop and returns only when that form closes. Otherwise, the form
                // opens as a modal dialog.
                if (Ext && !Application.MessageLoop)
                    Application.Run(new xINIM100012 { RumImport = Run  });
                else
                {
                    // Used when a loop already exists or Ext is false; ShowDialog blocks until the
                    // form closes.
                    xINIM100012 xINIM100012 = new xINIM100012();
                    xINIM100012.RumImport = Run;
                    xINIM100012.ShowDialog();
                }
                
            }
            catch (Exception ex)
            {

                throw ex;
            }

        }


        public void PerformBookVerification()
        {
            DialogResult Result = MessageBox.Show(
                    "¿Confirma que desea ejecutar el proceso de verificación de tabla?",
                    "Pregunta",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question);

            // Any answer other than Yes returns without running the verification.
            if (Result == DialogResult.Yes)
            {
                CHK_BAL Assembly = new CHK_BAL();
                // The progress window is shown modelessly while the work runs on this same thread,
                // so the call blocks until the work is done. If ExecuteAssemblyBookStructure
                // throws, using still disposes the window, but the completion message is skipped.
                using (var ProgressManager = new LORVAVEX.MINETRA.WinForms.xFrmProgress(Assembly.ProgressTable))
                {
                    ProgressManager.Show();
                    Assembly.ExecuteAssemblyBookStructure();
                    ProgressManager.Close();
                }
                MessageBox.Show("Proceso de verificación de tablas terminado correctamente.",
                    "Información",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
            }
        }
    }
}
