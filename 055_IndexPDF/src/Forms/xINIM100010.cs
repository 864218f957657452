/*
 * Imports IDSE acknowledgement PDFs on a background thread and shows per-file progress in a grid.
 * Iniciar hands CLS_Process_BAL.ProcessDataIDSE to a new thread through the shared CallBack
 * object. The worker reports back by raising GralCallBack with a StepCustom code: LOADONGRID
 * supplies the table the grid binds to, UPDATEROW and ERROR mark one row by index, and CANCELLED
 * or FINISHED re-enable the start button. The CallBack, grid and buttons are protected, and
 * xINIM100012 derives from this form and calls Iniciar when it is shown.
 */
using IndexPDFCore.BussinesLayer;
using LORVAVEX.PROCNASA.BackgroundTask;
using System;
using System.Data;
using System.Threading;
using System.Windows.Forms;

namespace IndexPDF.Forms
{
    /// <summary>
    /// Importación de PDF (opción CAA): importa los acuses IDSE de los directorios de entrada de cada
    /// registro patronal configurado (CLS_Process_BAL.ProcessDataIDSE) y muestra el estado de cada archivo.
    /// </summary>
    public class xINIM100010 : Form
    {
        /// <summary>
        /// ThreadToRun on this object is what Iniciar and Cancelar check to tell whether an import
        /// is still running.
        /// </summary>
        protected CLS_BackgroundCallBack CallBack = new CLS_BackgroundCallBack();
        protected DataGridView Grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
        protected Button btnIniciar = new Button { Text = "INICIAR", Dock = DockStyle.Right, Width = 100 };
        protected Button btnCancelar = new Button { Text = "Cancelar", Dock = DockStyle.Right, Width = 100 };
        /// <summary>
        /// Table last received with LOADONGRID; the row indexes in UPDATEROW and ERROR responses
        /// point into it.
        /// </summary>
        private DataTable dtData;

        public xINIM100010()
        {
            Text = "Importación de PDF";
            Width = 700; Height = 450;
            StartPosition = FormStartPosition.CenterScreen;
            Panel Barra = new Panel { Dock = DockStyle.Top, Height = 32 };
            Barra.Controls.Add(btnIniciar);
            Barra.Controls.Add(btnCancelar);
            Controls.Add(Grid);
            Controls.Add(Barra);
            btnIniciar.Click += (s, e) => Iniciar();
            btnCancelar.Click += (s, e) => Cancelar();
            CallBack.GralCallBack += CallBack_GralCallBack;
        }

        public void Iniciar()
        {
            try
            {
                // A click while the worker thread is still alive is ignored, so only one import
                // runs per form at a time.
                if (CallBack.ThreadToRun == null || !CallBack.ThreadToRun.IsAlive)
                {
                    btnIniciar.Enabled = false;
                    CLS_Process_BAL ProcessBAL = new CLS_Process_BAL();
                    // dtData is read when the thread body runs, not when the button is clicked, so
                    // on a first run nothing has assigned it yet.
                    CallBack.RunMethod(new Thread(() => ProcessBAL.ProcessDataIDSE(CallBack, dtData)));
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Iniciar:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void Cancelar()
        {
            // The same button cancels a running import and otherwise closes the form.
            if (CallBack.ThreadToRun != null && CallBack.ThreadToRun.IsAlive)
                CallBack.CancelTask();
            else
                Close();
        }

        private void Estatus(int Renglon, string Valor)
        {
            // An index inside the table writes the Status cell. Any other index, such as -1 with a
            // non-empty text, is shown in a message box instead, and an empty text outside the
            // range is dropped.
            if (dtData != null && Renglon >= 0 && Renglon < dtData.Rows.Count) dtData.Rows[Renglon]["Status"] = Valor;
            else if (!string.IsNullOrEmpty(Valor)) MessageBox.Show(Valor, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        private void CallBack_GralCallBack(object sender, CLS_BackgroundResponse e)
        {
            try
            {
                // Step codes not listed here are ignored. ERROR leaves the start button disabled;
                // only CANCELLED and FINISHED enable it again.
                switch (e.Response.StepCustom)
                {
                    case "LOADONGRID":
                        dtData = e.Response.TableValue;
                        Grid.DataSource = dtData;
                        break;
                    case "UPDATEROW":
                        Estatus(e.Response.IntValue, "Procesado");
                        break;
                    case "ERROR":
                        Estatus(e.Response.IntValue, e.Response.StrValue);
                        break;
                    case "CANCELLED":
                        MessageBox.Show("Proceso cancelado por el usuario.");
                        btnIniciar.Enabled = true;
                        break;
                    case "FINISHED":
                        MessageBox.Show("Proceso finalizado");
                        btnIniciar.Enabled = true;
                        break;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("CallBack_GralCallBack:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
