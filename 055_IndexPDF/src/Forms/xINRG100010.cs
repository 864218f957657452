/*
 * Runs the monthly or bimonthly IMSS-versus-SUA comparison on a background thread and binds the
 * resulting table to the grid. Ejecuta disables both buttons and starts the worker through
 * CallBack, and the worker always ends by raising a FINALLY step. CallBack_GralCallBack binds the
 * LOADONGRID tables, shows ERROR text and re-enables the buttons on FINALLY.
 */
using IndexPDFCore.BussinesLayer;
using LORVAVEX.PROCNASA.BackgroundTask;
using System;
using System.Threading;
using System.Windows.Forms;

namespace IndexPDF.Forms
{
    /// <summary>
    /// Confronta (opción HAA): EMA contra SUA mensual o EBA contra SUA bimestral y créditos Infonavit
    /// (CLS_Report_BAL.GetDataMonthly / GetDataBiMonthly), resultado en la rejilla.
    /// </summary>
    public class xINRG100010 : Form
    {
        private CLS_BackgroundCallBack CallBack = new CLS_BackgroundCallBack();
        private DataGridView Grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
        private Button btnMensual = new Button { Text = "Mensual (EMA vs SUA)", Width = 170 };
        private Button btnBimestral = new Button { Text = "Bimestral (EBA vs SUA)", Width = 170 };

        public xINRG100010()
        {
            Text = "Confronta IMSS - SUA";
            Width = 1000; Height = 600;
            StartPosition = FormStartPosition.CenterScreen;
            FlowLayoutPanel Barra = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 32 };
            Barra.Controls.AddRange(new Control[] { btnMensual, btnBimestral });
            Controls.Add(Grid);
            Controls.Add(Barra);
            btnMensual.Click += (s, e) => Ejecuta(true);
            btnBimestral.Click += (s, e) => Ejecuta(false);
            CallBack.GralCallBack += CallBack_GralCallBack;
        }

        private void Ejecuta(bool Mensual)
        {
            try
            {
                // While a comparison is still running, further clicks on either button do nothing.
                if (CallBack.ThreadToRun != null && CallBack.ThreadToRun.IsAlive) return;
                btnMensual.Enabled = btnBimestral.Enabled = false;
                CLS_Report_BAL ReportBAL = new CLS_Report_BAL();
                CallBack.RunMethod(new Thread(() =>
                {
                    try
                    {
                        // The Mensual flag is captured by the lambda, so each thread runs the
                        // report chosen by the button that was clicked.
                        if (Mensual) ReportBAL.GetDataMonthly(CallBack); else ReportBAL.GetDataBiMonthly(CallBack);
                    }
                    catch (Exception ex)
                    {
                        // A failure inside the report is turned into an ERROR response instead of
                        // ending the thread, so the FINALLY step below is still raised.
                        CallBack.FireEvent(new CLS_BackgroundResponseInfo { StepCustom = "ERROR", StrValue = ex.Message });
                    }
                    // Raised after success and after an error alike; it is the only step that
                    // re-enables the buttons.
                    CallBack.FireEvent(new CLS_BackgroundResponseInfo { StepCustom = "FINALLY" });
                }));
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Ejecuta:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void CallBack_GralCallBack(object sender, CLS_BackgroundResponse e)
        {
            switch (e.Response.StepCustom)
            {
                // Both report kinds share one grid, so a new run replaces the previous result.
                case "LOADONGRIDMONTHLY":
                case "LOADONGRIDBIMONTHLY":
                    Grid.DataSource = e.Response.TableValue;
                    break;
                case "ERROR":
                    MessageBox.Show(e.Response.StrValue, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
                case "FINALLY":
                    btnMensual.Enabled = btnBimestral.Enabled = true;
                    break;
            }
        }
    }
}
