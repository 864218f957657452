' Windows form that produces the net-pay report for either payroll or severance settlements,
' depending on Operacion_Origen. On load it embeds a prefilter control, switches it between the
' payroll and settlement setups, and gives it the stored-procedure field names and grouping
' options. On accept it checks the prefilter, reads its selections, fills the report's selection
' formula and parameters, and shows the report in a modal viewer. Operacion_Origen must be set
' before the form loads, because Load calls Trim on it and a Nothing value would throw.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ControlesUsuario

Namespace ESPIRIT.REPNOM
Public Class NR750010

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Created in Load and read by btnAceptar_Click, so every report setting comes from this one
    ''' instance.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2EMP_TN2
    Private _Operacion_Origen As String
    Dim _tipreporte As String

    Public Property Operacion_Origen() As String
        Get
            Return _Operacion_Origen
        End Get
        Set(ByVal Value As String)
            _Operacion_Origen = Value
        End Set
    End Property

    Private Sub NR750010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbBox As New System.Windows.Forms.ComboBox

        mPREFILTRO = New CTRL_PREFILTRO2EMP_TN2

        mPREFILTRO.OperacionNF = _Operacion_Origen.Trim

        ' Needs at least one item in cmbEstadoFin, otherwise setting index 0 throws.
        mPREFILTRO.cmbEstadoFin.SelectedIndex = 0
        ' The compare is exact and case-sensitive on the untrimmed value, so anything other than
        ' "N", including an empty string, takes the settlement branch.
        If _Operacion_Origen = "N" Then
            mPREFILTRO.pnlFiniquitos.Visible = False
            _tipreporte = "NOMINA"
            Me.Label1.Text = "NETOS A PAGAR DE NOMINA"
        Else
            mPREFILTRO.pnlFiniquitos.Visible = True
            _tipreporte = "FINIQUITO"
            Me.Label1.Text = "NETOS A PAGAR DE FINIQUITO"
        End If
        pnlPrefiltro.Controls.Add(mPREFILTRO)

        mPREFILTRO.CheckAllItems()

        ' The braced names point to spNetosPagar result columns in Crystal formula syntax. Filtro
        ' is later read from this same control and used as the record selection formula.
        mPREFILTRO.campoCia = "{spNetosPagar;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{spNetosPagar;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{spNetosPagar;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{spNetosPagar;1.CCOSTO}"
        mPREFILTRO.campoPuesto = "{spNetosPagar;1.PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{spNetosPagar;1.CLAVE_INTEGRACION}"
        mPREFILTRO.campoTipoNomina = "{spNetosPagar;1.NOMINA}"
        mPREFILTRO.campoBanco = "CLAVE_SAT"

        cmbBox.Items.Add("Departamento")
        cmbBox.Items.Add("Centro Costo")
        cmbBox.Items.Add("Puesto")
        cmbBox.Items.Add("Tipo Trabajador")
        cmbBox.Items.Add("Sucursal")
        cmbBox.Items.Add("General")
        cmbBox.Items.Add("Banco")
        ' Replaces the control's options list with a new ComboBox built from the item order above.
        mPREFILTRO.cmbOpciones = cmbBox

    End Sub

    Private Sub NR750010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus forward like Tab.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim mDR As DataRow
        Dim mReporte As LORVAVEX.NR750010_R
        Dim mVisor As CR_VISOR
        Dim mDT As DataTable
        Dim mSQL As String
        Try
            ' If the lists fail validation, only the warning is shown, but Finally still
            ' re-enables the buttons.
            If mPREFILTRO.validaListas = True Then

                Dim mTipoNomina, mPeriodo, campoOperacion As String
                Dim mSortBy As Integer
                Dim mFechaInicio, mFechaFin As Date
                Dim mEstadoFin As Integer
                Dim mCveEmpresa As String
                Dim mFiltro As String
                Dim mBanco As String

                ' With Option Strict Off, SelectedValue is converted at run time. A Nothing value
                ' only fails later at Trim, and the Catch reports it.
                mTipoNomina = Me.mPREFILTRO.cmbTipoNomina.SelectedValue
                mPeriodo = mPREFILTRO.campoPeriodo.Trim
                campoOperacion = mPREFILTRO.campoOperacion.Trim
                ' The order combo's index is sent as @ORDEN, so the order of its items decides the
                ' sort codes.
                mSortBy = mPREFILTRO.cmbOrden.SelectedIndex
                mFechaInicio = mPREFILTRO.dtpFechaIni.Value
                mFechaFin = mPREFILTRO.dtpFechaFin.Value
                mEstadoFin = mPREFILTRO.cmbEstadoFin.SelectedIndex
                mCveEmpresa = mPREFILTRO.campoCveEmpresa.Trim
                mFiltro = mPREFILTRO.Filtro
                mBanco = mPREFILTRO.FiltroBanco.Trim

                ' Creamos un objeto mReporte de nuestro reporte
                Cursor.Current = Cursors.WaitCursor
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False

                mReporte = New LORVAVEX.NR750010_R

                'Creamos un objeto mVisor del para visualizar el reporte
                mVisor = New CR_VISOR
                ' Log on before parameters and ReportSource are set, so the report can reach its
                ' data.
                mVisor.ReporteLogon(mReporte)

                mReporte.RecordSelectionFormula = mFiltro

                ' Payroll ignores the date pickers: a chosen range is replaced by today's date for
                ' both @FECHA_I and @FECHA_F.
                If _Operacion_Origen = "N" Then
                    mFechaInicio = Now.Date
                    mFechaFin = Now.Date
                End If

                mReporte.SetParameterValue("@CampoAgrupacion", Me.mPREFILTRO.cmbAgrupacion.Text.Trim)
                mReporte.SetParameterValue("@TIPONOMINA", mTipoNomina.Trim)
                mReporte.SetParameterValue("@PERIODO", mPeriodo)
                mReporte.SetParameterValue("@NEGATIVOS", mPREFILTRO.ImportesNegativos.Trim)
                mReporte.SetParameterValue("@MENORA", mPREFILTRO.ImportesMenoresA)
                mReporte.SetParameterValue("@FORMAPAGO", mPREFILTRO.FormadePago)
                mReporte.SetParameterValue("@ORDEN", mSortBy)
                mReporte.SetParameterValue("@OPERACION", _Operacion_Origen)
                mReporte.SetParameterValue("@FECHA_I", mFechaInicio)
                mReporte.SetParameterValue("@FECHA_F", mFechaFin)
                mReporte.SetParameterValue("@ESTADOFIN", mEstadoFin)
                mReporte.SetParameterValue("@CVEEMPRESA", mCveEmpresa.Trim)
                mReporte.SetParameterValue("@FILTRO_BANCO", mBanco.Trim)
                mVisor.crvVisor.ReportSource = mReporte
                ' visualizamos el reporte
                mVisor.ShowDialog()

            Else
                MessageBox.Show("Seleccione informacion", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)
        Finally
            ' Both locals start as Nothing and stay so when validation fails or an early step
            ' throws, hence the checks.
            If mReporte IsNot Nothing Then mReporte.Dispose()
            If mVisor IsNot Nothing Then mVisor.Dispose()
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

End Class
End Namespace
