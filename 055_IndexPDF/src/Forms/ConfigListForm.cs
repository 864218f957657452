/*
 * Maintains the list of employer registries with their input and output directories. The grid
 * shows every live row from CLS_Config_BAL.All, and selecting a row copies it into the three text
 * boxes. Guardar or Eliminar send the edited or selected entry back through the same BAL and then
 * reload the grid. IdActual is the state that ties these steps together: it holds the Id of the
 * row last selected and is reset to 0 by Nuevo. The text boxes and the grid selection must
 * therefore stay in step for Save and Delete to act on the intended row.
 */
using IndexPDFCore.BussinesLayer;
using IndexPDFCore.EntityObject;
using System;
using System.Data;
using System.Windows.Forms;

namespace IndexPDF.Forms
{
    /// <summary>
    /// Configuración general (opciones BAA y EAA): los registros patronales con su directorio de
    /// entrada de PDF y de salida de procesados (libro de configuración, CLS_Config_BAL).
    /// </summary>
    public class ConfigListForm : Form
    {
        private DataGridView Grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false };
        private TextBox txtRegistro = new TextBox { Width = 130 };
        private TextBox txtEntrada = new TextBox { Width = 200 };
        private TextBox txtSalida = new TextBox { Width = 200 };
        private Button btnNuevo = new Button { Text = "Nuevo" };
        private Button btnGuardar = new Button { Text = "Guardar" };
        private Button btnEliminar = new Button { Text = "Eliminar" };
        private CLS_Config_BAL ConfigBAL = new CLS_Config_BAL();
        /// <summary>
        /// Id of the row loaded into the text boxes; 0 means none is loaded, and Eliminar returns
        /// without asking while it is 0.
        /// </summary>
        private int IdActual = 0;

        public ConfigListForm()
        {
            Text = "Configuración General";
            Width = 900; Height = 450;
            StartPosition = FormStartPosition.CenterScreen;
            FlowLayoutPanel Captura = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 60 };
            Captura.Controls.AddRange(new Control[] { new Label { Text = "Registro Patronal", AutoSize = true }, txtRegistro,
                new Label { Text = "Directorio de Entrada", AutoSize = true }, txtEntrada, new Label { Text = "Directorio de Salida", AutoSize = true }, txtSalida });
            FlowLayoutPanel Botones = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34 };
            Botones.Controls.AddRange(new Control[] { btnNuevo, btnGuardar, btnEliminar });
            // The grid is added before the docked panels because WinForms lays out docking from
            // the last added control back to the first, so the Fill grid gets only the space the
            // top and bottom panels leave.
            Controls.Add(Grid);
            Controls.Add(Captura);
            Controls.Add(Botones);
            btnNuevo.Click += (s, e) => Limpia();
            btnGuardar.Click += (s, e) => Guardar();
            btnEliminar.Click += (s, e) => Eliminar();
            Grid.SelectionChanged += (s, e) => Selecciona();
            Load += (s, e) => Carga();
        }

        private void Carga()
        {
            try
            {
                // Rebinding can raise SelectionChanged, which refills the text boxes and IdActual
                // from the new current row.
                Grid.DataSource = ConfigBAL.All();
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Carga:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void Limpia()
        {
            IdActual = 0;
            txtRegistro.Text = txtEntrada.Text = txtSalida.Text = string.Empty;
        }

        private void Selecciona()
        {
            // Runs on every selection change, including when the grid is empty or the current row
            // is not bound to a DataRowView; in those cases the boxes and IdActual keep their
            // values.
            if (Grid.CurrentRow == null || !(Grid.CurrentRow.DataBoundItem is DataRowView Renglon)) return;
            CLS_Config_INFO Info = ConfigBAL.GetEntityObject(Renglon.Row);
            IdActual = Info.Id;
            txtRegistro.Text = Info.EmployerRegistry;
            txtEntrada.Text = Info.DirectoryIn;
            txtSalida.Text = Info.DirectoryOut;
        }

        private void Guardar()
        {
            try
            {
                // An empty or whitespace-only registry stops the save before the BAL is called;
                // the two directories may be left empty.
                if (string.IsNullOrWhiteSpace(txtRegistro.Text))
                {
                    MessageBox.Show("Capture el registro patronal", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                // Values are trimmed before saving, and Id carries IdActual, so the BAL receives
                // which row, if any, is being edited.
                ConfigBAL.Save(new CLS_Config_INFO { Id = IdActual, EmployerRegistry = txtRegistro.Text.Trim(), DirectoryIn = txtEntrada.Text.Trim(), DirectoryOut = txtSalida.Text.Trim() });
                Carga();
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Guardar:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void Eliminar()
        {
            try
            {
                if (IdActual == 0) return;
                if (MessageBox.Show("¿Elimina el registro patronal seleccionado?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes) return;
                ConfigBAL.Delete(new CLS_Config_INFO { Id = IdActual });
                // Clearing first resets IdActual, so a later Guardar does not target the deleted
                // Id unless another row is selected; the reload then drops the deleted row from
                // the grid.
                Limpia();
                Carga();
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Eliminar:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
