/*
 * Collects the inputs for an import run (employer registry, import type, period year and month,
 * and an .xls path) and runs CLS_Process_BAL.ProcessDataEMAEBAV2 on a separate thread, showing its
 * progress in a status grid. The radio buttons set TypeImport and rebuild the month list as either
 * single months or two-month periods. The start button validates the inputs, packs them into a
 * PARAMSFILE_INFO and hands a new Thread to CLS_BackgroundCallBack. The handler subscribed to
 * CallBack.GralCallBack reads each StepCustom string and loads the grid, updates a row's Status,
 * or shows or hides the splash. Load must run first, because it creates the CallBack, Splash and
 * ConfigBAL that the other handlers use.
 */
using IndexPDFCore.BussinesLayer;
using IndexPDFCore.EntityObject;
using LORVAVEX.PROCNASA.BackgroundTask;
using LORVAVEX.PROCNASA.Controls;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

namespace IndexPDF.Forms
{
    public class xINEM100010 : LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
    {
        /// <summary>
        /// Created in Load. It holds the worker thread in ThreadToRun, which the start and cancel
        /// buttons both check, and it raises GralCallBack for each step of the run.
        /// </summary>
        CLS_BackgroundCallBack CallBack;
        /// <summary>
        /// Loading overlay. SHOWLOADING shows it, and HIDELOADING or FINISHED hides it.
        /// </summary>
        CTRL_LoadingSplash Splash;
        DataTable dtData;
        CLS_Process_BAL ProcessBAL;
        /// <summary>
        /// Import type sent to the worker. SelectTypeImport rewrites it whenever a type radio
        /// button changes; until then it stays EBA.
        /// </summary>
        PARAMSFILE_INFO.TypesImport TypeImport = PARAMSFILE_INFO.TypesImport.EBA;
        CLS_Config_BAL ConfigBAL;
        /// <summary>
        /// The cancel button clears this after aborting the worker.
        /// </summary>
        public bool RumImport = false;
        private int TotalRegistry = 0;

        public xINEM100010()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Start button. Validation runs first and shows its own message. The button is then
        /// disabled before the thread starts, so repeated clicks do nothing until FINISHED or
        /// cancel re-enables it. bEnableEvents is false while the splash is up, and that also
        /// blocks starting.
        /// </summary>
        private void barButtonItem1_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            try
            {
                if (!ValidateFields())
                    return;

                if (bEnableEvents && barButtonItem1.Enabled)
                {
                    barButtonItem1.Enabled = false;
                    ClickImportRunthread();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("barButtonItem1_ItemClick:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Rebuilds the month list for the checked type: EMA and SUA monthly get single months, and
        /// EBA and SUA bimonthly get two-month periods. DataSource is cleared first, so when
        /// neither group is checked, as with CFN, the list stays empty and unbound. It reads the
        /// Checked states rather than the sender.
        /// </summary>
        private void CalculareDates()
        {
            comboBoxMesproceso.DataSource = null;
            if (radioButtonEma.Checked || radioButtonSuaM.Checked)
                Selectmes();

            if (radioButtonEba.Checked || radioButtonSuaB.Checked)
                SelectmesBi();
        }

        /// <summary>
        /// ConfigBAL must exist before LoadEmployersRegistry reads it. SelectAnio and Selectmes run
        /// after the EMA click, so the form opens with the monthly list and the current year and
        /// month preselected. CallBack and Splash are created here, so the ribbon buttons and the
        /// step handler depend on Load having completed.
        /// </summary>
        private void xINIM100010_Load(object sender, EventArgs e)
        {
            try
            {
                ConfigBAL = new CLS_Config_BAL();
                LoadEmployersRegistry();
                radioButtonEma.PerformClick();
                SelectAnio();
                Selectmes();
                FormNameBarStaticItem.Caption = Name;
                CallBack = new CLS_BackgroundCallBack();
                Splash = new CTRL_LoadingSplash(this, CTRL_LoadingSplash.eLoadingType.Point, DevExpress.Utils.HorzAlignment.Default);
                CallBack.GralCallBack += CallBack_GralCallBack;
            }

            catch (Exception ex)
            {
                MessageBox.Show(string.Format("xINIM100010_Load:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Cancel button. It acts only when a worker thread has been assigned: it asks the task to
        /// cancel, aborts the thread and re-enables start. Nothing here hides the splash; only the
        /// FINISHED and HIDELOADING steps do that.
        /// </summary>
        private void barButtonItem2_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            try
            {
                if (CallBack.ThreadToRun != null)
                {
                    CallBack.CancelTask();
                    CallBack.Abort();
                    barButtonItem1.Enabled = true;
                    RumImport = false;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("barButtonItem2_ItemClick:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void ClickImportRunthread()
        {
            try
            {
                // Guards against a second run. A new thread starts only if none was created yet or
                // the previous one has ended.
                if (CallBack.ThreadToRun == null || !CallBack.ThreadToRun.IsAlive)
                {
                    barButtonItem1.Enabled = false;
                    PARAMSFILE_INFO Params = new PARAMSFILE_INFO();
                    Params.EmployerRegistry = comboBoxEditER.Text;
                    // CFN carries no period, so year and month are read only for the other types.
                    // SelectedValue is the Value column: for example, "Mayo - Junio" in the
                    // bimonthly list gives MonthProcess "6".
                    if (TypeImport != PARAMSFILE_INFO.TypesImport.CFN)
                    {
                        Params.YearProcess = comboBoxPeriodoanio.SelectedValue.ToString();
                        Params.MonthProcess = comboBoxMesproceso.SelectedValue.ToString();
                    }
                    Params.NameFile = buttonEditFile.Text;
                    Params.TypeImport = (PARAMSFILE_INFO.TypesImport)TypeImport;
                    // A fresh CLS_Process_BAL is created for each run. The lambda captures Params
                    // and CallBack, so the worker reports through the same object whose thread the
                    // cancel button aborts.
                    ProcessBAL = new CLS_Process_BAL();
                    CallBack.RunMethod(new Thread(() => ProcessBAL.ProcessDataEMAEBAV2(CallBack, Params)));
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("ClickImportRunthread:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Dispatches on StepCustom. For ERROR, UPDATEROW and PROGRESS, IntValue is the grid row
        /// handle and StrValue is its new Status text; FINIMPORT writes the fixed text "Procesado"
        /// instead. Status is the field bound by gridColumn3. A step matching no case has no
        /// effect.
        /// </summary>
        private void CallBack_GralCallBack(object sender, CLS_BackgroundResponse e)
        {
            try
            {

                switch (e.Response.StepCustom)
                {
                    case "ERROR":
                        gridView1.SetRowCellValue(e.Response.IntValue, "Status", e.Response.StrValue);
                        break;

                    case "CANCELLED":
                        MessageBox.Show("Proceso cancelado por el usuario.");
                        break;

                    case "UPDATEROW":
                        gridView1.SetRowCellValue(e.Response.IntValue, "Status", e.Response.StrValue);
                        break;

                    case "LOADONGRID":
                        // Replaces the grid's data source with the worker's table. Later steps
                        // address its rows by IntValue.
                        gridControl1.DataSource = (DataTable)e.Response.TableValue;
                        gridControl1.RefreshDataSource();
                        break;

                    case "FINISHED":
                        Splash.Hide();
                        MessageBox.Show("Proceso finalizado");
                        barButtonItem1.Enabled = true;
                        break;

                    case "SHOWLOADING":
                        // Turning bEnableEvents off while the splash shows makes
                        // barButtonItem1_ItemClick ignore clicks until HIDELOADING turns it back
                        // on.
                        bEnableEvents = false;
                        Splash.SetProgressValue(0);
                        Splash.Show("Importando", "Procesando...");
                        break;

                    case "HIDELOADING":
                        Splash.Hide();
                        bEnableEvents = true;
                        break;

                    case "PROGRESS":
                        gridView1.SetRowCellValue(e.Response.IntValue, "Status", e.Response.StrValue);
                        break;

                    case "FINIMPORT":
                        gridView1.SetRowCellValue(e.Response.IntValue, "Status", "Procesado");
                        break;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("CallBack_GralCallBack:{0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Fills the employer combo with the RegistroPatronal column of every row returned by
        /// ConfigBAL.All() and selects the first. Any exception is shown as a message instead of
        /// propagating to Load.
        /// </summary>
        private void LoadEmployersRegistry()
        {
            try
            {
                foreach (DataRow item in ConfigBAL.All().Rows)
                {
                    comboBoxEditER.Properties.Items.Add(item["RegistroPatronal"]);
                }
                comboBoxEditER.SelectedIndex = 0;
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("LoadEmployersRegistry:{0}", ex.Message), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void dateEditStart_TextChanged(object sender, EventArgs e)
        {
            CalculareDates();
        }

        /// <summary>
        /// Lets the user pick the file to import. The chosen path is copied into buttonEditFile,
        /// and cancelling the dialog leaves the current text. buttonEditFile_ButtonClick does the
        /// same for the edit's button.
        /// </summary>
        private void buttonEditFile_DoubleClick(object sender, EventArgs e)
        {
            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                openFileDialog1.Filter = "xls files (*.xls)|*.xls";
                openFileDialog1.FilterIndex = 2;
                openFileDialog1.RestoreDirectory = true;

                if (openFileDialog1.ShowDialog() == DialogResult.OK)
                {
                    buttonEditFile.Text = openFileDialog1.FileName;
                }
            }
        }

        /// <summary>
        /// Independent ifs over the five radio buttons. If none is checked, TypeImport keeps its
        /// previous value.
        /// </summary>
        public void SelectTypeImport()
        {
            try
            {
                if (radioButtonEba.Checked)
                    TypeImport = PARAMSFILE_INFO.TypesImport.EBA;

                if (radioButtonEma.Checked)
                    TypeImport = PARAMSFILE_INFO.TypesImport.EMA;

                if (radioButtonSuaM.Checked)
                    TypeImport = PARAMSFILE_INFO.TypesImport.SUAM;

                if (radioButtonSuaB.Checked)
                    TypeImport = PARAMSFILE_INFO.TypesImport.SUAB;

                if (radioButtonCFN.Checked)
                    TypeImport = PARAMSFILE_INFO.TypesImport.CFN;
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("SelectTypeImport:{0}", ex.Message), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Monthly types clear labelBimonthly; the bimonthly handlers leave it unchanged.
        /// </summary>
        private void radioButtonEma_CheckedChanged(object sender, EventArgs e)
        {
            CalculareDates();
            labelBimonthly.Text = String.Empty;
            SelectTypeImport();

        }

        private void radioButtonEba_CheckedChanged(object sender, EventArgs e)
        {
            CalculareDates();
            SelectTypeImport();
        }

        private void radioButtonSuaM_CheckedChanged(object sender, EventArgs e)
        {
            CalculareDates();
            SelectTypeImport();
            labelBimonthly.Text = String.Empty;
        }

        private void radioButtonSuaB_CheckedChanged(object sender, EventArgs e)
        {
            CalculareDates();
            SelectTypeImport();
        }

        bool ValidateFields()
        {
            try
            {
                // Index 0 in both period lists is the "Seleccione" placeholder with value "0", so
                // index 0 means nothing was chosen; so does -1, where SelectAnio found no row for the
                // current year. Each check focuses the offending control and throws, so the catch
                // below shows one message and returns false.
                if (comboBoxPeriodoanio.SelectedIndex <= 0)
                {
                    comboBoxPeriodoanio.Focus();
                    throw new Exception(string.Format("Campo requerido: {0}", "Año"));
                }

                // Only the placeholder at index 0 is rejected. An unbound list, at index -1,
                // passes this check, and ClickImportRunthread reads no month for CFN.
                if (comboBoxMesproceso.SelectedIndex == 0)
                {
                    comboBoxMesproceso.Focus();
                    throw new Exception(string.Format("Campo requerido: {0}", "Mes"));
                }

                if (string.IsNullOrWhiteSpace(buttonEditFile.Text))
                {
                    buttonEditFile.Focus();
                    throw new Exception(string.Format("Campo requerido: {0}", "Archivo"));
                }

                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "INFORMACION", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;

            }
        }

        private void buttonEditFile_ButtonClick(object sender, DevExpress.XtraEditors.Controls.ButtonPressedEventArgs e)
        {
            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                openFileDialog1.Filter = "xls files (*.xls)|*.xls";
                openFileDialog1.FilterIndex = 2;
                openFileDialog1.RestoreDirectory = true;

                if (openFileDialog1.ShowDialog() == DialogResult.OK)
                {
                    buttonEditFile.Text = openFileDialog1.FileName;
                }
            }
        }

        private void dateEditEnd_EditValueChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Year list whose row 0 is the placeholder with value "0". SelectedValue matches against
        /// the Value column, so the current year is selected when it has a row; otherwise nothing
        /// is selected and ValidateFields asks for the year.
        /// </summary>
        private void SelectAnio()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("Text");
            dt.Columns.Add("Value");
            dt.Rows.Add(new object[] { "Seleccione año", "0" });
            dt.Rows.Add(new object[] { "2022", "2022" });
            dt.Rows.Add(new object[] { "2021", "2021" });
            dt.Rows.Add(new object[] { "2020", "2020" });
            dt.Rows.Add(new object[] { "2019", "2019" });
            comboBoxPeriodoanio.DataSource = dt;
            comboBoxPeriodoanio.DisplayMember = "Text";
            comboBoxPeriodoanio.ValueMember = "Value";

            comboBoxPeriodoanio.SelectedValue = System.DateTime.Now.Year.ToString();
        }

        /// <summary>
        /// Single-month list in which the row index equals the month number, because row 0 is the
        /// placeholder. In March, Month is 3, so index 3 "Marzo" is selected with value "3".
        /// </summary>
        private void Selectmes()
        {
            DataTable dt = new DataTable();
            dt.Columns.Add("Text");
            dt.Columns.Add("Value");
            dt.Rows.Add(new object[] { "Seleccione mes", "0" });
            dt.Rows.Add(new object[] { "Enero", "1" });
            dt.Rows.Add(new object[] { "Febrero", "2" });
            dt.Rows.Add(new object[] { "Marzo", "3" });
            dt.Rows.Add(new object[] { "Abril", "4" });
            dt.Rows.Add(new object[] { "Mayo", "5" });
            dt.Rows.Add(new object[] { "Junio", "6" });
            dt.Rows.Add(new object[] { "Julio", "7" });
            dt.Rows.Add(new object[] { "Agosto", "8" });
            dt.Rows.Add(new object[] { "Septiembre", "9" });
            dt.Rows.Add(new object[] { "Octubre", "10" });
            dt.Rows.Add(new object[] { "Noviembre", "11" });
            dt.Rows.Add(new object[] { "Diciembre", "12" });

            comboBoxMesproceso.DataSource = dt;
            comboBoxMesproceso.DisplayMember = "Text";
            comboBoxMesproceso.ValueMember = "Value";
            comboBoxMesproceso.SelectedIndex = System.DateTime.Now.Month;
        }

        /// <summary>
        /// Two-month list whose Value is the closing month of each pair. The selected index is the
        /// month rounded up to its pair. In May, 5 is odd, so 5 / 2 + 1 = 3 selects "Mayo - Junio";
        /// in June, 6 / 2 = 3 selects the same row. Any error is rethrown to the caller.
        /// </summary>
        private void SelectmesBi()
        {
            try
            {
                DataTable dt = new DataTable();
                dt.Columns.Add("Text");
                dt.Columns.Add("Value");
                dt.Rows.Add(new object[] { "Seleccione mes", "0" });
                dt.Rows.Add(new object[] { "Enero - Febrero", "2" });
                dt.Rows.Add(new object[] { "Marzo - Abril", "4" });
                dt.Rows.Add(new object[] { "Mayo - Junio", "6" });
                dt.Rows.Add(new object[] { "Julio - Agosto", "8" });
                dt.Rows.Add(new object[] { "Septiembre - Octubre", "10" });
                dt.Rows.Add(new object[] { "Noviembre - Diciembre", "12" });
                comboBoxMesproceso.DataSource = dt;
                comboBoxMesproceso.DisplayMember = "Text";
                comboBoxMesproceso.ValueMember = "Value";
                comboBoxMesproceso.SelectedIndex = System.DateTime.Now.Month % 2 == 0 ? System.DateTime.Now.Month / 2 : (System.DateTime.Now.Month / 2) + 1;
            }
            catch (Exception ex)
            {
                throw ex;
            }           
        }

        /// <summary>
        /// CFN only updates TypeImport; this handler does not call CalculareDates.
        /// </summary>
        private void radioButtonCFN_CheckedChanged(object sender, EventArgs e)
        {
            SelectTypeImport();
        }

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Disposes the designer container only when disposing is true, then lets the base form
        /// clean up.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer-built layout: the filter panel sits above the grid, and both are docked in
        /// ClientPanel. It wires the radio CheckedChanged handlers, both file-picking handlers, the
        /// two ribbon buttons and Load. The grid columns bind Id, Value and Status, and Status is
        /// the field the step handler writes.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(xINEM100010));
            layoutControl1 = new DevExpress.XtraLayout.LayoutControl();
            radioButtonCFN = new RadioButton();
            comboBoxMesproceso = new ComboBox();
            comboBoxPeriodoanio = new ComboBox();
            labelBimonthly = new Label();
            radioButtonSuaM = new RadioButton();
            radioButtonSuaB = new RadioButton();
            buttonEditFile = new DevExpress.XtraEditors.ButtonEdit();
            label1 = new Label();
            radioButtonEma = new RadioButton();
            radioButtonEba = new RadioButton();
            comboBoxEditER = new DevExpress.XtraEditors.ComboBoxEdit();
            layoutControlGroup1 = new DevExpress.XtraLayout.LayoutControlGroup();
            emptySpaceItem1 = new DevExpress.XtraLayout.EmptySpaceItem();
            layoutControlItem3 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem4 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem5 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem6 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem8 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem9 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem10 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem11 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem2 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem7 = new DevExpress.XtraLayout.LayoutControlItem();
            layoutControlItem12 = new DevExpress.XtraLayout.LayoutControlItem();
            ribbonPage1 = new DevExpress.XtraBars.Ribbon.RibbonPage();
            ribbonPageGroup1 = new DevExpress.XtraBars.Ribbon.RibbonPageGroup();
            barButtonItem1 = new DevExpress.XtraBars.BarButtonItem();
            barButtonItem2 = new DevExpress.XtraBars.BarButtonItem();
            layoutControl2 = new DevExpress.XtraLayout.LayoutControl();
            gridControl1 = new DevExpress.XtraGrid.GridControl();
            gridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            gridColumn1 = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumn2 = new DevExpress.XtraGrid.Columns.GridColumn();
            gridColumn3 = new DevExpress.XtraGrid.Columns.GridColumn();
            layoutControlGroup2 = new DevExpress.XtraLayout.LayoutControlGroup();
            layoutControlItem1 = new DevExpress.XtraLayout.LayoutControlItem();
            openFileDialog1 = new OpenFileDialog();
            ((System.ComponentModel.ISupportInitialize)RibbonControl).BeginInit();
            ((System.ComponentModel.ISupportInitialize)ClientPanel).BeginInit();
            ClientPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)GeneralSmallImageCollection).BeginInit();
            ((System.ComponentModel.ISupportInitialize)RepositoryItemProgressBar1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControl1).BeginInit();
            layoutControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)buttonEditFile.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)comboBoxEditER.Properties).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlGroup1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)emptySpaceItem1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem3).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem4).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem5).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem6).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem8).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem9).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem10).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem11).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem2).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem7).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem12).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControl2).BeginInit();
            layoutControl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)gridControl1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)gridView1).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlGroup2).BeginInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem1).BeginInit();
            SuspendLayout();
            // 
            // RibbonControl
            // 
            RibbonControl.ExpandCollapseItem.Id = 0;
            RibbonControl.Items.AddRange(new DevExpress.XtraBars.BarItem[] { barButtonItem1, barButtonItem2 });
            RibbonControl.LargeImages = GeneralSmallImageCollection;
            RibbonControl.MaxItemId = 11;
            RibbonControl.Pages.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPage[] { ribbonPage1 });
            RibbonControl.Size = new Size(778, 130);
            RibbonControl.Toolbar.ShowCustomizeItem = false;
            // 
            // ClientPanel
            // 
            ClientPanel.Controls.Add(layoutControl2);
            ClientPanel.Controls.Add(layoutControl1);
            ClientPanel.Location = new Point(0, 130);
            ClientPanel.Size = new Size(778, 421);
            // 
            // GeneralSmallImageCollection
            // 
            GeneralSmallImageCollection.ImageSize = new Size(32, 32);
            GeneralSmallImageCollection.ImageStream = (DevExpress.Utils.ImageCollectionStreamer)resources.GetObject("GeneralSmallImageCollection.ImageStream");
            GeneralSmallImageCollection.Images.SetKeyName(0, "Start.png");
            GeneralSmallImageCollection.Images.SetKeyName(1, "Stop.png");
            // 
            // layoutControl1
            // 
            layoutControl1.Controls.Add(radioButtonCFN);
            layoutControl1.Controls.Add(comboBoxMesproceso);
            layoutControl1.Controls.Add(comboBoxPeriodoanio);
            layoutControl1.Controls.Add(labelBimonthly);
            layoutControl1.Controls.Add(radioButtonSuaM);
            layoutControl1.Controls.Add(radioButtonSuaB);
            layoutControl1.Controls.Add(buttonEditFile);
            layoutControl1.Controls.Add(label1);
            layoutControl1.Controls.Add(radioButtonEma);
            layoutControl1.Controls.Add(radioButtonEba);
            layoutControl1.Controls.Add(comboBoxEditER);
            layoutControl1.Dock = DockStyle.Top;
            layoutControl1.Location = new Point(0, 0);
            layoutControl1.Name = "layoutControl1";
            layoutControl1.OptionsView.UseDefaultDragAndDropRendering = false;
            layoutControl1.Root = layoutControlGroup1;
            layoutControl1.Size = new Size(778, 187);
            layoutControl1.TabIndex = 0;
            layoutControl1.Text = "layoutControl1";
            // 
            // radioButtonCFN
            // 
            radioButtonCFN.Location = new Point(491, 67);
            radioButtonCFN.Name = "radioButtonCFN";
            radioButtonCFN.Size = new Size(275, 25);
            radioButtonCFN.TabIndex = 17;
            radioButtonCFN.TabStop = true;
            radioButtonCFN.Text = "Credito Infonavit Nomina";
            radioButtonCFN.UseVisualStyleBackColor = true;
            radioButtonCFN.CheckedChanged += radioButtonCFN_CheckedChanged;
            // 
            // comboBoxMesproceso
            // 
            comboBoxMesproceso.FormattingEnabled = true;
            comboBoxMesproceso.Location = new Point(482, 96);
            comboBoxMesproceso.Name = "comboBoxMesproceso";
            comboBoxMesproceso.Size = new Size(284, 21);
            comboBoxMesproceso.TabIndex = 16;
            // 
            // comboBoxPeriodoanio
            // 
            comboBoxPeriodoanio.FormattingEnabled = true;
            comboBoxPeriodoanio.Location = new Point(103, 96);
            comboBoxPeriodoanio.Name = "comboBoxPeriodoanio";
            comboBoxPeriodoanio.Size = new Size(284, 21);
            comboBoxPeriodoanio.TabIndex = 15;
            // 
            // labelBimonthly
            // 
            labelBimonthly.Location = new Point(12, 121);
            labelBimonthly.Name = "labelBimonthly";
            labelBimonthly.Size = new Size(754, 20);
            labelBimonthly.TabIndex = 14;
            // 
            // radioButtonSuaM
            // 
            radioButtonSuaM.Location = new Point(226, 67);
            radioButtonSuaM.Name = "radioButtonSuaM";
            radioButtonSuaM.Size = new Size(130, 25);
            radioButtonSuaM.TabIndex = 13;
            radioButtonSuaM.TabStop = true;
            radioButtonSuaM.Text = "SUA Mensual";
            radioButtonSuaM.UseVisualStyleBackColor = true;
            radioButtonSuaM.CheckedChanged += radioButtonSuaM_CheckedChanged;
            // 
            // radioButtonSuaB
            // 
            radioButtonSuaB.Location = new Point(360, 67);
            radioButtonSuaB.Name = "radioButtonSuaB";
            radioButtonSuaB.Size = new Size(127, 25);
            radioButtonSuaB.TabIndex = 12;
            radioButtonSuaB.TabStop = true;
            radioButtonSuaB.Text = "SUA Bimestral";
            radioButtonSuaB.UseVisualStyleBackColor = true;
            radioButtonSuaB.CheckedChanged += radioButtonSuaB_CheckedChanged;
            // 
            // buttonEditFile
            // 
            buttonEditFile.Location = new Point(103, 145);
            buttonEditFile.MenuManager = RibbonControl;
            buttonEditFile.Name = "buttonEditFile";
            buttonEditFile.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton() });
            buttonEditFile.Size = new Size(663, 20);
            buttonEditFile.StyleController = layoutControl1;
            buttonEditFile.TabIndex = 11;
            buttonEditFile.ButtonClick += buttonEditFile_ButtonClick;
            buttonEditFile.DoubleClick += buttonEditFile_DoubleClick;
            // 
            // label1
            // 
            label1.Location = new Point(12, 36);
            label1.Name = "label1";
            label1.Size = new Size(754, 27);
            label1.TabIndex = 9;
            label1.Text = "Tipo de Importacion";
            // 
            // radioButtonEma
            // 
            radioButtonEma.Location = new Point(12, 67);
            radioButtonEma.Name = "radioButtonEma";
            radioButtonEma.Size = new Size(100, 25);
            radioButtonEma.TabIndex = 8;
            radioButtonEma.TabStop = true;
            radioButtonEma.Text = "EMA";
            radioButtonEma.UseVisualStyleBackColor = true;
            radioButtonEma.CheckedChanged += radioButtonEma_CheckedChanged;
            // 
            // radioButtonEba
            // 
            radioButtonEba.Location = new Point(116, 67);
            radioButtonEba.Name = "radioButtonEba";
            radioButtonEba.Size = new Size(106, 25);
            radioButtonEba.TabIndex = 7;
            radioButtonEba.TabStop = true;
            radioButtonEba.Text = "EBA";
            radioButtonEba.UseVisualStyleBackColor = true;
            radioButtonEba.CheckedChanged += radioButtonEba_CheckedChanged;
            // 
            // comboBoxEditER
            // 
            comboBoxEditER.Location = new Point(103, 12);
            comboBoxEditER.MenuManager = RibbonControl;
            comboBoxEditER.Name = "comboBoxEditER";
            comboBoxEditER.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] { new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo) });
            comboBoxEditER.Size = new Size(663, 20);
            comboBoxEditER.StyleController = layoutControl1;
            comboBoxEditER.TabIndex = 5;
            // 
            // layoutControlGroup1
            // 
            layoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.True;
            layoutControlGroup1.GroupBordersVisible = false;
            layoutControlGroup1.Items.AddRange(new DevExpress.XtraLayout.BaseLayoutItem[] { emptySpaceItem1, layoutControlItem3, layoutControlItem4, layoutControlItem5, layoutControlItem6, layoutControlItem8, layoutControlItem9, layoutControlItem10, layoutControlItem11, layoutControlItem2, layoutControlItem7, layoutControlItem12 });
            layoutControlGroup1.Name = "layoutControlGroup1";
            layoutControlGroup1.Size = new Size(778, 187);
            layoutControlGroup1.TextVisible = false;
            // 
            // emptySpaceItem1
            // 
            emptySpaceItem1.AllowHotTrack = false;
            emptySpaceItem1.Location = new Point(0, 157);
            emptySpaceItem1.Name = "emptySpaceItem1";
            emptySpaceItem1.Size = new Size(758, 10);
            emptySpaceItem1.TextSize = new Size(0, 0);
            // 
            // layoutControlItem3
            // 
            layoutControlItem3.Control = comboBoxEditER;
            layoutControlItem3.Location = new Point(0, 0);
            layoutControlItem3.Name = "layoutControlItem3";
            layoutControlItem3.Size = new Size(758, 24);
            layoutControlItem3.Text = "Registro Patronal";
            layoutControlItem3.TextSize = new Size(88, 13);
            // 
            // layoutControlItem4
            // 
            layoutControlItem4.Control = radioButtonEba;
            layoutControlItem4.Location = new Point(104, 55);
            layoutControlItem4.Name = "layoutControlItem4";
            layoutControlItem4.Size = new Size(110, 29);
            layoutControlItem4.TextSize = new Size(0, 0);
            layoutControlItem4.TextVisible = false;
            // 
            // layoutControlItem5
            // 
            layoutControlItem5.Control = radioButtonEma;
            layoutControlItem5.Location = new Point(0, 55);
            layoutControlItem5.Name = "layoutControlItem5";
            layoutControlItem5.Size = new Size(104, 29);
            layoutControlItem5.TextSize = new Size(0, 0);
            layoutControlItem5.TextVisible = false;
            // 
            // layoutControlItem6
            // 
            layoutControlItem6.Control = label1;
            layoutControlItem6.Location = new Point(0, 24);
            layoutControlItem6.Name = "layoutControlItem6";
            layoutControlItem6.Size = new Size(758, 31);
            layoutControlItem6.TextSize = new Size(0, 0);
            layoutControlItem6.TextVisible = false;
            // 
            // layoutControlItem8
            // 
            layoutControlItem8.Control = buttonEditFile;
            layoutControlItem8.Location = new Point(0, 133);
            layoutControlItem8.Name = "layoutControlItem8";
            layoutControlItem8.Size = new Size(758, 24);
            layoutControlItem8.Text = "Archivo a importar";
            layoutControlItem8.TextSize = new Size(88, 13);
            // 
            // layoutControlItem9
            // 
            layoutControlItem9.Control = radioButtonSuaB;
            layoutControlItem9.Location = new Point(348, 55);
            layoutControlItem9.Name = "layoutControlItem9";
            layoutControlItem9.Size = new Size(131, 29);
            layoutControlItem9.TextSize = new Size(0, 0);
            layoutControlItem9.TextVisible = false;
            // 
            // layoutControlItem10
            // 
            layoutControlItem10.Control = radioButtonSuaM;
            layoutControlItem10.Location = new Point(214, 55);
            layoutControlItem10.Name = "layoutControlItem10";
            layoutControlItem10.Size = new Size(134, 29);
            layoutControlItem10.TextSize = new Size(0, 0);
            layoutControlItem10.TextVisible = false;
            // 
            // layoutControlItem11
            // 
            layoutControlItem11.Control = labelBimonthly;
            layoutControlItem11.Location = new Point(0, 109);
            layoutControlItem11.Name = "layoutControlItem11";
            layoutControlItem11.Size = new Size(758, 24);
            layoutControlItem11.TextSize = new Size(0, 0);
            layoutControlItem11.TextVisible = false;
            // 
            // layoutControlItem2
            // 
            layoutControlItem2.Control = comboBoxPeriodoanio;
            layoutControlItem2.Location = new Point(0, 84);
            layoutControlItem2.Name = "layoutControlItem2";
            layoutControlItem2.Size = new Size(379, 25);
            layoutControlItem2.Text = "Año de Perido";
            layoutControlItem2.TextSize = new Size(88, 13);
            // 
            // layoutControlItem7
            // 
            layoutControlItem7.Control = comboBoxMesproceso;
            layoutControlItem7.Location = new Point(379, 84);
            layoutControlItem7.Name = "layoutControlItem7";
            layoutControlItem7.Size = new Size(379, 25);
            layoutControlItem7.Text = "Mes Periodo";
            layoutControlItem7.TextSize = new Size(88, 13);
            // 
            // layoutControlItem12
            // 
            layoutControlItem12.Control = radioButtonCFN;
            layoutControlItem12.Location = new Point(479, 55);
            layoutControlItem12.Name = "layoutControlItem12";
            layoutControlItem12.Size = new Size(279, 29);
            layoutControlItem12.TextSize = new Size(0, 0);
            layoutControlItem12.TextVisible = false;
            // 
            // ribbonPage1
            // 
            ribbonPage1.Groups.AddRange(new DevExpress.XtraBars.Ribbon.RibbonPageGroup[] { ribbonPageGroup1 });
            ribbonPage1.Name = "ribbonPage1";
            ribbonPage1.Text = "Operación";
            // 
            // ribbonPageGroup1
            // 
            ribbonPageGroup1.ItemLinks.Add(barButtonItem1);
            ribbonPageGroup1.ItemLinks.Add(barButtonItem2);
            ribbonPageGroup1.Name = "ribbonPageGroup1";
            ribbonPageGroup1.Text = "General";
            // 
            // barButtonItem1
            // 
            barButtonItem1.Caption = "INICIAR";
            barButtonItem1.Id = 9;
            barButtonItem1.ImageOptions.LargeImageIndex = 0;
            barButtonItem1.Name = "barButtonItem1";
            barButtonItem1.ItemClick += barButtonItem1_ItemClick;
            // 
            // barButtonItem2
            // 
            barButtonItem2.Caption = "Cancelar";
            barButtonItem2.Id = 10;
            barButtonItem2.ImageOptions.LargeImageIndex = 1;
            barButtonItem2.Name = "barButtonItem2";
            barButtonItem2.ItemClick += barButtonItem2_ItemClick;
            // 
            // layoutControl2
            // 
            layoutControl2.Controls.Add(gridControl1);
            layoutControl2.Dock = DockStyle.Fill;
            layoutControl2.Location = new Point(0, 187);
            layoutControl2.Name = "layoutControl2";
            layoutControl2.OptionsView.UseDefaultDragAndDropRendering = false;
            layoutControl2.Root = layoutControlGroup2;
            layoutControl2.Size = new Size(778, 234);
            layoutControl2.TabIndex = 1;
            layoutControl2.Text = "layoutControl2";
            // 
            // gridControl1
            // 
            gridControl1.Location = new Point(12, 12);
            gridControl1.MainView = gridView1;
            gridControl1.MenuManager = RibbonControl;
            gridControl1.Name = "gridControl1";
            gridControl1.Size = new Size(754, 210);
            gridControl1.TabIndex = 5;
            gridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] { gridView1 });
            // 
            // gridView1
            // 
            gridView1.ActiveFilterEnabled = false;
            gridView1.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] { gridColumn1, gridColumn2, gridColumn3 });
            gridView1.GridControl = gridControl1;
            gridView1.Name = "gridView1";
            gridView1.OptionsView.ShowGroupPanel = false;
            // 
            // gridColumn1
            // 
            gridColumn1.Caption = "Id";
            gridColumn1.FieldName = "Id";
            gridColumn1.Name = "gridColumn1";
            gridColumn1.Visible = true;
            gridColumn1.VisibleIndex = 0;
            // 
            // gridColumn2
            // 
            gridColumn2.Caption = "Archivo";
            gridColumn2.FieldName = "Value";
            gridColumn2.Name = "gridColumn2";
            gridColumn2.Visible = true;
            gridColumn2.VisibleIndex = 1;
            // 
            // gridColumn3
            // 
            gridColumn3.Caption = "Estatus";
            gridColumn3.FieldName = "Status";
            gridColumn3.Name = "gridColumn3";
            gridColumn3.Visible = true;
            gridColumn3.VisibleIndex = 2;
            // 
            // layoutControlGroup2
            // 
            layoutControlGroup2.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.True;
            layoutControlGroup2.GroupBordersVisible = false;
            layoutControlGroup2.Items.AddRange(new DevExpress.XtraLayout.BaseLayoutItem[] { layoutControlItem1 });
            layoutControlGroup2.Name = "layoutControlGroup2";
            layoutControlGroup2.Size = new Size(778, 234);
            layoutControlGroup2.TextVisible = false;
            // 
            // layoutControlItem1
            // 
            layoutControlItem1.Control = gridControl1;
            layoutControlItem1.Location = new Point(0, 0);
            layoutControlItem1.Name = "layoutControlItem1";
            layoutControlItem1.Size = new Size(758, 214);
            layoutControlItem1.TextSize = new Size(0, 0);
            layoutControlItem1.TextVisible = false;
            // 
            // openFileDialog1
            // 
            openFileDialog1.FileName = "openFileDialog1";
            // 
            // xINEM100010
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(778, 582);
            Name = "xINEM100010";
            Text = "xINEM100010";
            Load += xINIM100010_Load;
            ((System.ComponentModel.ISupportInitialize)RibbonControl).EndInit();
            ((System.ComponentModel.ISupportInitialize)ClientPanel).EndInit();
            ClientPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)GeneralSmallImageCollection).EndInit();
            ((System.ComponentModel.ISupportInitialize)RepositoryItemProgressBar1).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControl1).EndInit();
            layoutControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)buttonEditFile.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)comboBoxEditER.Properties).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlGroup1).EndInit();
            ((System.ComponentModel.ISupportInitialize)emptySpaceItem1).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem3).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem4).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem5).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem6).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem8).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem9).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem10).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem11).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem2).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem7).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem12).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControl2).EndInit();
            layoutControl2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)gridControl1).EndInit();
            ((System.ComponentModel.ISupportInitialize)gridView1).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlGroup2).EndInit();
            ((System.ComponentModel.ISupportInitialize)layoutControlItem1).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        private DevExpress.XtraLayout.LayoutControl layoutControl1;
        private DevExpress.XtraLayout.LayoutControlGroup layoutControlGroup1;
        private DevExpress.XtraBars.BarButtonItem barButtonItem1;
        private DevExpress.XtraBars.BarButtonItem barButtonItem2;
        private DevExpress.XtraBars.Ribbon.RibbonPage ribbonPage1;
        private DevExpress.XtraBars.Ribbon.RibbonPageGroup ribbonPageGroup1;
        private DevExpress.XtraLayout.LayoutControl layoutControl2;
        private DevExpress.XtraGrid.GridControl gridControl1;
        private DevExpress.XtraGrid.Views.Grid.GridView gridView1;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn1;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn2;
        private DevExpress.XtraGrid.Columns.GridColumn gridColumn3;
        private DevExpress.XtraLayout.LayoutControlGroup layoutControlGroup2;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem1;
        private DevExpress.XtraEditors.ComboBoxEdit comboBoxEditER;
        private DevExpress.XtraLayout.EmptySpaceItem emptySpaceItem1;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem3;
        private Label label1;
        private RadioButton radioButtonEma;
        private RadioButton radioButtonEba;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem4;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem5;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem6;
        private DevExpress.XtraEditors.ButtonEdit buttonEditFile;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem8;
        private OpenFileDialog openFileDialog1;
        private RadioButton radioButtonSuaM;
        private RadioButton radioButtonSuaB;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem9;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem10;
        private Label labelBimonthly;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem11;
        /// <summary>
        /// Bound at runtime by Selectmes or SelectmesBi and cleared by CalculareDates. Its Value
        /// column feeds MonthProcess.
        /// </summary>
        private ComboBox comboBoxMesproceso;
        /// <summary>
        /// Bound once by SelectAnio. Its Value column feeds YearProcess.
        /// </summary>
        private ComboBox comboBoxPeriodoanio;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem2;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem7;
        private RadioButton radioButtonCFN;
        private DevExpress.XtraLayout.LayoutControlItem layoutControlItem12;
    }
}
