' Drives a report form for expiring employee records. It loads the companies the logged-in user
' may see, and for the chosen company it fills checked lists of branches, worker types and
' grouping values, plus a payroll-type combo. On Aceptar, the choice in cmbVencimiento picks one
' of five report routines. Each routine first calls PreparaFiltro, which turns the checked items
' and combo choices into SQL condition fragments held in the Cadena fields. Four routines pass
' those fragments and the date range to a stored procedure and then show a report in a modal
' CR_VISOR; the fifth passes them straight to the report as parameters.
Imports Procnasa.Nomina.CPagos
Imports LORVAVEX.PROCNASA.DataAccess
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.Skins
Imports System.Data.SqlClient

Namespace ESPIRIT.REPRH

Public Class NR300010

    Private da As LORVAVEX.PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Catalog tables for the current company, reloaded by FiltraPorEmpresa; departments, cost
    ''' centres and positions are kept so cmbAgrupar can rebind chkAgrupado without fetching again.
    ''' </summary>
    Private dtCOMPANIAS As System.Data.DataTable
    Private dtSUCURSALES As System.Data.DataTable
    Private dtTIPOTRABAJADOR As System.Data.DataTable
    Private dtDEPARTAMENTOS As System.Data.DataTable
    Private dtCENTROCOSTO As System.Data.DataTable
    Private dtPUESTO As System.Data.DataTable
    Public cmbOpcionSeleccionada As String = ""
    Private CadenaFiltro As String

    ''' <summary>
    ''' Stays False until the first company load finishes, so cmbEmpresa_SelectedIndexChanged
    ''' ignores the events raised while the combo is being bound.
    ''' </summary>
    Private lContinua As Boolean = False
    ''' <summary>
    ''' Company key taken from cmbEmpresa.SelectedValue; it scopes every catalog query and is sent
    ''' with every report.
    ''' </summary>
    Private FiltroEmpresa As String
    ''' <summary>
    ''' SQL condition fragments rebuilt from scratch by PreparaFiltro on each report run; only
    ''' CadenaSucursal starts without " and ", so it is the leading clause.
    ''' </summary>
    Private CadenaSucursal As String
    Private CadenaTipoTrabajador As String
    Private CadenaAgrupado As String
    Private CadenaTipoNomina As String
    Private CadenaActivo As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Form load only delegates to SetCatalogosGenerales_, which does all the initial binding.
    ''' </summary>
    Private Sub NR300010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbDummy As New System.Windows.Forms.ComboBox
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Defaults both dates to today, then either binds the user's companies and enables the filters
    ''' or, with no company available, disables every input and Aceptar.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        dtpInicio.Value = Now.Date
        dtpFinal.Value = Now.Date

        'COMBO DE LA EMPRESA 
        dtCOMPANIAS = ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        ' A Nothing or empty table means the login has no company to report on.
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            cmbVencimiento.Enabled = True
            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            cmbAgrupar.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True

            'ACTUALIZA LOS COMBOS
            FiltraPorEmpresa()
            ' Set only after the explicit FiltraPorEmpresa call, so the catalogs load once rather
            ' than again from the SelectedIndexChanged raised by binding cmbEmpresa.
            lContinua = True
        Else
            ' Without a company there is no key for FiltroEmpresa, so every control that could
            ' start a report is turned off.
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            cmbVencimiento.Enabled = False
            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Enter moves focus to the next control in tab order, as Tab does.
    ''' </summary>
    Private Sub NR300010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

    ''' <summary>
    ''' The index of cmbVencimiento selects the report; any index outside 0 to 4, such as -1 with
    ''' nothing selected, does nothing.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        If cmbVencimiento.SelectedIndex = 0 Then
            Vencimiento_FM3()
        ElseIf cmbVencimiento.SelectedIndex = 1 Then
            Vencimiento_TarjetaSalud()
        ElseIf cmbVencimiento.SelectedIndex = 2 Then
            Vencimiento_Contrato()
        ElseIf cmbVencimiento.SelectedIndex = 3 Then
            Vencimiento_ContratoContBaja()
        ElseIf cmbVencimiento.SelectedIndex = 4 Then
            Vencimiento_Evaluacion_Reef()
        End If

    End Sub
    Private Sub Vencimiento_Evaluacion_Reef()

        Try

            PreparaFiltro()

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Each fragment is trimmed before being sent; an empty fragment, such as
            ' CadenaTipoTrabajador with nothing checked, goes through as an empty string.
            Dim T_Reporte As New Vencimientos_de_Contratos_Reef : With T_Reporte
                .SetParameterValue("@FiltroEmpresa", FiltroEmpresa.Trim)
                .SetParameterValue("@CadenaSucursal", CadenaSucursal.Trim)
                .SetParameterValue("@CadenaTipoTrabajador", CadenaTipoTrabajador.Trim)
                .SetParameterValue("@CadenaAgrupado", CadenaAgrupado.Trim)
                .SetParameterValue("@CadenaTipoNomina", CadenaTipoNomina.Trim)
                .SetParameterValue("@CadenaActivo", CadenaActivo.Trim)
                .SetParameterValue("@FECHA_I", dtpInicio.Value)
                .SetParameterValue("@FECHA_F", dtpFinal.Value)

                Dim Visor As New CR_VISOR
                Visor.ReporteLogon(T_Reporte)
                Visor.crvVisor.ReportSource = T_Reporte
                ' ShowDialog blocks, so the Finally block re-enables the buttons only after the
                ' viewer is closed.
                Visor.ShowDialog()
            End With

        Catch ex As Exception
            MessageBox.Show("Vencimiento_Evaluacion_Reef : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Builds the filter, then runs sp_RH_GetDatosVenceFM3_ with the fragments and the date range
    ''' before opening report NR300010_R. The procedure must finish before the report is created,
    ''' which is why the two steps are sequential inside one Try.
    ''' </summary>
    Private Sub Vencimiento_FM3()

        Try

            PreparaFiltro()

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim iReturnValue As Integer
            ' The connection and command are disposed when the Using blocks end, before the viewer
            ' opens.
            Using sqlConn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            Using sqlComm As New SqlClient.SqlCommand
            With sqlComm
                .Connection = sqlConn
                ' CommandTimeout is in seconds, so 30000 allows about 8.3 hours before the call
                ' gives up.
                .CommandTimeout = 30000
                .CommandType = Data.CommandType.StoredProcedure
                .CommandText = "sp_RH_GetDatosVenceFM3_"
                .Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                .Parameters.Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
                .Parameters.Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
                .Parameters.Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
                .Parameters.Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
                .Parameters.Add("@FILTROACTIVO", CadenaActivo.Trim)
                .Parameters.Add("@FECHA_I", dtpInicio.Value)
                .Parameters.Add("@FECHA_F", dtpFinal.Value)
                ' ExecuteNonQuery returns a row count that the following code does not read; any
                ' SQL error jumps to the Catch, and no report is shown.
                iReturnValue = .ExecuteNonQuery()
                .Parameters.Clear()
            End With
            End Using
            End Using

            'REPORTE
            Dim T_Reporte As New NR300010_R : With T_Reporte
                ' The report gets only the grouping text; it does not receive the SQL fragments.
                .SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
                Dim Visor As New CR_VISOR
                Visor.ReporteLogon(T_Reporte)
                Visor.crvVisor.ReportSource = T_Reporte
                Visor.ShowDialog()
            End With

        Catch ex As Exception
            MessageBox.Show("Vencimiento_FM3 : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as Vencimiento_FM3, using sp_RH_GetDatosVenceTarjetaSalud_ and report
    ''' NR300011_R.
    ''' </summary>
    Private Sub Vencimiento_TarjetaSalud()

        Try

            PreparaFiltro()

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim iReturnValue As Integer
            Using sqlConn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            Using sqlComm As New SqlClient.SqlCommand
            With sqlComm
                .Connection = sqlConn
                .CommandTimeout = 30000
                .CommandType = Data.CommandType.StoredProcedure
                .CommandText = "sp_RH_GetDatosVenceTarjetaSalud_"
                .Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                .Parameters.Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
                .Parameters.Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
                .Parameters.Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
                .Parameters.Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
                .Parameters.Add("@FILTROACTIVO", CadenaActivo.Trim)
                .Parameters.Add("@FECHA_I", dtpInicio.Value)
                .Parameters.Add("@FECHA_F", dtpFinal.Value)
                iReturnValue = .ExecuteNonQuery()
                .Parameters.Clear()
            End With
            End Using
            End Using

            'REPORTE
            Dim T_Reporte As New NR300011_R : With T_Reporte
                .SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
                Dim Visor As New CR_VISOR
                Visor.ReporteLogon(T_Reporte)
                Visor.crvVisor.ReportSource = T_Reporte
                Visor.ShowDialog()
            End With

        Catch ex As Exception
            MessageBox.Show("Vencimiento_TarjetaSalud : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as Vencimiento_FM3, using sp_RH_GetDatosVenceContratos_ and report
    ''' NR300012_R.
    ''' </summary>
    Private Sub Vencimiento_Contrato()

        Try

            PreparaFiltro()

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim iReturnValue As Integer
            Using sqlConn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            Using sqlComm As New SqlClient.SqlCommand
            With sqlComm
                .Connection = sqlConn
                .CommandTimeout = 30000
                .CommandType = Data.CommandType.StoredProcedure
                .CommandText = "sp_RH_GetDatosVenceContratos_"
                .Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                .Parameters.Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
                .Parameters.Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
                .Parameters.Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
                .Parameters.Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
                .Parameters.Add("@FILTROACTIVO", CadenaActivo.Trim)
                .Parameters.Add("@FECHA_I", dtpInicio.Value)
                .Parameters.Add("@FECHA_F", dtpFinal.Value)
                iReturnValue = .ExecuteNonQuery()
                .Parameters.Clear()
            End With
            End Using
            End Using

            'REPORTE
            Dim T_Reporte As New NR300012_R : With T_Reporte
                .SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
                Dim Visor As New CR_VISOR
                Visor.ReporteLogon(T_Reporte)
                Visor.crvVisor.ReportSource = T_Reporte
                Visor.ShowDialog()
            End With

        Catch ex As Exception
            MessageBox.Show("Vencimiento_Contrato : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Calls the same stored procedure with the same parameters as Vencimiento_Contrato; only the
    ''' report class, NR300013_R, differs.
    ''' </summary>
    Private Sub Vencimiento_ContratoContBaja()

        Try

            PreparaFiltro()

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Dim iReturnValue As Integer
            Using sqlConn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()
            Using sqlComm As New SqlClient.SqlCommand
            With sqlComm
                .Connection = sqlConn
                .CommandTimeout = 30000
                .CommandType = Data.CommandType.StoredProcedure
                .CommandText = "sp_RH_GetDatosVenceContratos_"
                .Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
                .Parameters.Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
                .Parameters.Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
                .Parameters.Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
                .Parameters.Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
                .Parameters.Add("@FILTROACTIVO", CadenaActivo.Trim)
                .Parameters.Add("@FECHA_I", dtpInicio.Value)
                .Parameters.Add("@FECHA_F", dtpFinal.Value)
                iReturnValue = .ExecuteNonQuery()
                .Parameters.Clear()
            End With
            End Using
            End Using

            'REPORTE
            Dim T_Reporte As New NR300013_R : With T_Reporte
                .SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
                Dim Visor As New CR_VISOR
                Visor.ReporteLogon(T_Reporte)
                Visor.crvVisor.ReportSource = T_Reporte
                Visor.ShowDialog()
            End With

        Catch ex As Exception
            MessageBox.Show("Vencimiento_ContratoContBaja : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

#Region "INFO CHK"

    ''' <summary>
    ''' Binds a data table to a checked list box with the given display and value columns; callers
    ''' ignore the returned value.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function


#End Region

    ''' <summary>
    ''' One handler serves the three select-all buttons and picks the list that belongs to the
    ''' button that raised the click.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim cad As String
        ' Only the first character decides: "S" means select, so a caption starting with "D" leads
        ' to unchecking.
        cad = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or cad = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S") '"Seleccionar Todos"
        End If
    End Sub

#Region "StatusCheckBox"

    ''' <summary>
    ''' Checks every item; on an empty list the upper bound is -1, so the loop does not run.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)

        Dim ii, i As Int32

        ii = chkList.Items.Count - 1 'Numero de elementos de la lista
        For i = 0 To ii 'Estado de cada item
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next i

    End Sub

    ''' <summary>
    ''' Mirror of CheckListItems_ that clears every item; an empty list is likewise left untouched.
    ''' </summary>
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)

        Dim ii, i As Int32

        ii = chkList.Items.Count - 1 'Numero de elementos de la lista
        For i = 0 To ii 'Estado de cada item
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next i

    End Sub

#End Region

    ''' <summary>
    ''' Rebinds chkAgrupado to departments, cost centres or positions according to the combo text,
    ''' and checks all items. Any other text clears and disables the list. The same block is
    ''' repeated at the end of FiltraPorEmpresa.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged

        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            ' Replace is case-sensitive, and "Deseleccionar" has no capital S, so running this on
            ' a caption that already reads "Des..." leaves it unchanged.
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        ' Stored for every choice, including ones that disable the list, because the reports group
        ' by this text.
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    ''' <summary>
    ''' Rebuilds all the Cadena fragments from the current control state. For example, with branches
    ''' 01 and 02 checked, CadenaSucursal becomes "(T.cve111 in ('01','02'))". Only the payroll
    ''' fragment uses alias N; the rest use T.
    ''' </summary>
    Private Sub PreparaFiltro()

        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""

        'SUCURSAL
        Dim campo As String = "T.cve111"
        ' Reads the checked items of each list and quotes each item's value into an IN list, with
        ' a comma between items but not after the last.
        Dim collect As CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems
        If collect.Count > 0 Then
            Dim cad As String
            CadenaSucursal = "(" & campo & " in ("
            For i As Integer = 0 To collect.Count - 1
                ' Selecting each checked item makes SelectedValue return that item's value column,
                ' so the list's visible selection ends on the last checked item.
                chkSucursales.SelectedItem = collect(i)
                cad = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal += "'" & cad & "'"
                If i < collect.Count - 1 Then
                    CadenaSucursal += ","
                End If
            Next
            CadenaSucursal += "))"
        Else
            ' With no branch checked, the clause is still written with an empty key, so the
            ' leading clause is always present.
            CadenaSucursal = "(" & campo & " in (''))"
        End If

        'TIPO TRABAJADOR
        campo = "T.cve329"
        collect = chkTipoTrabajador.CheckedItems
        If collect.Count > 0 Then
            Dim cad As String
            CadenaTipoTrabajador = " and (" & campo & " in ("
            For i As Integer = 0 To collect.Count - 1
                chkTipoTrabajador.SelectedItem = collect(i)
                cad = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador += "'" & cad & "'"
                If i < collect.Count - 1 Then
                    CadenaTipoTrabajador += ","
                End If
            Next
            CadenaTipoTrabajador += "))"
        Else
            ' With no worker type checked, this filter is simply omitted.
            CadenaTipoTrabajador = ""
        End If

        'AGRUPADO
        If cmbAgrupar.SelectedIndex = 0 Then
            ' The grouping column is chosen by combo index, while cmbAgrupar_SelectedIndexChanged
            ' chooses the list by combo text; reordering or renaming the combo items affects the
            ' two differently.
            campo = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            campo = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            campo = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            campo = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            campo = "T.cve340"

        End If
        ' Only the first three indexes take values from chkAgrupado; an unmatched index, such as
        ' -1, leaves CadenaAgrupado empty.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            collect = chkAgrupado.CheckedItems
            If collect.Count > 0 Then
                Dim cad As String
                CadenaAgrupado = " and (" & campo & " in ("
                For i As Integer = 0 To collect.Count - 1
                    chkAgrupado.SelectedItem = collect(i)
                    cad = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado += "'" & cad & "'"
                    If i < collect.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            ' Indexes 3 and 4 have no checked list, so they only require the grouping column to be
            ' non-empty.
            CadenaAgrupado = " and (" & campo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = " and (" & campo & " <> '')"
        End If

        'PERSONAL/ACTIVO
        If cmbPersonal.SelectedIndex = 0 Then
            ' Index 0 keeps 'SI' rows, index 1 keeps 'NO' rows and index 2 keeps any non-empty
            ' value; any other index adds no condition.
            CadenaActivo = " and (T.cve343 = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = " and (T.cve343 = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = " and (T.cve343 <> '')"
        End If

        'Tipo Nomina
        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina += ""
        Else
            ' The selected payroll key is quoted directly into the fragment.
            CadenaTipoNomina += " and (N.cve116 = '" & cmbNomina.SelectedValue.Trim & "')"
        End If

    End Sub

    ''' <summary>
    ''' Reloads every company-scoped catalog, resets each combo to its first entry and leaves all
    ''' three lists fully checked. Runs once at load and then on each company change.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        ' SelectedValue is the CLAVE_COMPANIA of the chosen row; the catalog calls below depend on
        ' it.
        FiltroEmpresa = cmbEmpresa.SelectedValue

        'sucursales
        dtSUCURSALES = ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        'TIPO TRABAJADOR
        dtTIPOTRABAJADOR = ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        'DEPARTAMENTOS, PUESTOS
        dtDEPARTAMENTOS = ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        ' The cost-centre catalog is fetched by company only, without the user's login, and
        ' exposes the columns cve1 and txt1.
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        'tipos de nomina
        cmbNomina.DataSource = ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Index 0 assumes the payroll catalog returns at least one row.
        cmbNomina.SelectedIndex = 0

        'INICIALIZA LOS CHK
        cmbVencimiento.SelectedIndex = 0

        cmbPersonal.SelectedIndex = 0
        ' Changing the index can raise cmbAgrupar_SelectedIndexChanged, which rebinds and checks
        ' chkAgrupado before the lines below run.
        cmbAgrupar.SelectedIndex = 0

        ' On freshly bound lists with nothing checked this checks everything and flips the
        ' captions; if the grouping handler has already checked chkAgrupado and changed its
        ' caption, this call unchecks that list instead.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)

        'INICIALIZA EL LIST DE AGRUPADOS
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
        ' Repeats the grouping handler's logic, because setting SelectedIndex to the value it
        ' already holds raises no event after a company change.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        ' Keeps the report grouping text in step with the combo even when no event fired.
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim

    End Sub

    ''' <summary>
    ''' Ignored until lContinua is set; afterwards, every company change reloads all the catalogs
    ''' and resets the filters.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then : FiltraPorEmpresa() : End If
    End Sub

End Class
End Namespace
