/*
 * Lists imported IDSE acknowledgements for an employer registry and a lot-date range, and shows
 * the movements of one acknowledgement on double click. On load the combo is filled from the
 * configuration book. Consultar passes both dates and the combo text to
 * CLS_IndexPDF_BAL.GetImportOfDate. Detalle reads CVE_ENC from the double-clicked row and fills
 * the lower grid.
 */
using IndexPDFCore.BussinesLayer;
using System;
using System.Data;
using System.Windows.Forms;

namespace IndexPDF.Forms
{
    /// <summary>
    /// Empleados importados (opción DAA): acuses IDSE de un registro patronal por fecha de lote
    /// (CLS_IndexPDF_BAL.GetImportOfDate); doble clic en un acuse muestra sus movimientos
    /// (LoadCrystal.GetReportDataSource, el origen del reporte IDSEPDF).
    /// </summary>
    public class xINRI100010 : Form
    {
        private DateTimePicker dtpDesde = new DateTimePicker { Format = DateTimePickerFormat.Short, Width = 110 };
        private DateTimePicker dtpHasta = new DateTimePicker { Format = DateTimePickerFormat.Short, Width = 110 };
        private ComboBox cboRegistro = new ComboBox { Width = 150 };
        private Button btnConsultar = new Button { Text = "Consultar", Width = 90 };
        private DataGridView Grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
        private DataGridView GridDetalle = new DataGridView { Dock = DockStyle.Bottom, Height = 180, ReadOnly = true, AllowUserToAddRows = false };

        public xINRI100010()
        {
            Text = "Empleados importados";
            Width = 900; Height = 550;
            StartPosition = FormStartPosition.CenterScreen;
            // The range opens on the last month up to today.
            dtpDesde.Value = DateTime.Today.AddMonths(-1);
            FlowLayoutPanel Filtro = new FlowLayoutPanel { Dock = DockStyle.Top, Height = 32 };
            Filtro.Controls.AddRange(new Control[] { new Label { Text = "Registro patronal", AutoSize = true }, cboRegistro,
                new Label { Text = "Desde", AutoSize = true }, dtpDesde, new Label { Text = "Hasta", AutoSize = true }, dtpHasta, btnConsultar });
            // Grid goes in first because docking is laid out from the last added control back, so
            // the filter bar and the detail grid claim their edges before Grid fills what remains.
            Controls.Add(Grid);
            Controls.Add(GridDetalle);
            Controls.Add(Filtro);
            btnConsultar.Click += (s, e) => Consultar();
            Grid.CellDoubleClick += (s, e) => Detalle(e.RowIndex);
            Load += (s, e) => CargaRegistros();
        }

        private void CargaRegistros()
        {
            try
            {
                DataTable dt = new CLS_Config_BAL().All();
                cboRegistro.Items.Clear();
                // A null table from All leaves the combo empty; each registry is listed as text
                // from the RegistroPatronal column.
                if (dt != null)
                    foreach (DataRow row in dt.Rows) cboRegistro.Items.Add(row["RegistroPatronal"].ToString());
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("CargaRegistros:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void Consultar()
        {
            try
            {
                // The combo text is used as typed, so leaving it blank queries every registry.
                Grid.DataSource = new CLS_IndexPDF_BAL().GetImportOfDate(dtpDesde.Value, dtpHasta.Value, cboRegistro.Text);
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Consultar:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void Detalle(int Renglon)
        {
            try
            {
                // Double-clicking a column header gives row index -1, which is ignored.
                if (Renglon < 0) return;
                // The key is the CVE_ENC column of the bound row, the acknowledgement header key
                // that selects its movements.
                int Id = Convert.ToInt32(((DataRowView)Grid.Rows[Renglon].DataBoundItem)["CVE_ENC"]);
                GridDetalle.DataSource = new LoadCrystal().GetReportDataSource(Id).Tables[0];
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Detalle:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
