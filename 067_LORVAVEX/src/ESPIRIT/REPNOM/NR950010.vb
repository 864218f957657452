' Drives a report filter form. On load it fills the company combo from the logged-in user's
' company catalog, and each company choice reloads that company's sucursal, tipo de trabajador,
' department, position, cost-center, nomina and year catalogs into the lists and combos. Accept
' turns the checked items into IN-clause strings and sends them, with year, month and grouping,
' either as parameters to the NR950010_R Crystal report shown in CR_VISOR or as properties to the
' NR950011 form. State passes between steps through form fields: FiltraPorEmpresa sets
' FiltroEmpresa and the catalog tables, PreparaFiltro must run before either output to set the
' Cadena strings, and lContinua keeps company-change events idle until the first load is done.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.REPNOM
Partial Public Class NR950010

    Public cmbOpcionSeleccionada As String = ""
    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Dim dtCOMPANIAS As DataTable
    Dim dtCOMPANIAS2 As DataTable
    ''' <summary>
    ''' Per-company catalogs loaded by FiltraPorEmpresa. The department, cost-center and position
    ''' tables are kept so the grouping handler can rebind chkAgrupado without querying again.
    ''' </summary>
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtEJERCICIOS As DataTable

    Dim CadenaFiltroOriginal As String
    Dim CadenaFiltro As String
    Dim CadenaFiltro2 As String
    ''' <summary>
    ''' Filter strings built by PreparaFiltro just before output, shaped like "(KEY in ('a','b'))"
    ''' or "(KEY &lt;&gt; '')".
    ''' </summary>
    Dim CadenaSucursal As String
    Dim CadenaTipoTrabajador As String
    Dim CadenaAgrupado As String
    Dim CadenaNomina As String
    ''' <summary>
    ''' Stays False until SetCatalogosGenerales_ has finished its first FiltraPorEmpresa, so
    ''' company-combo events raised while binding do not reload catalogs early.
    ''' </summary>
    Dim lContinua As Boolean = False
    Dim NominaCan As String

    Dim _tipreporte As String
    ''' <summary>
    ''' Company key read from cmbEmpresa.SelectedValue. Every per-company catalog query and both
    ''' outputs use it.
    ''' </summary>
    Dim FiltroEmpresa As String

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub NR950010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

    ' Inicializa los componentes en el Formulario 
    Private Sub SetCatalogosGenerales_()
        ' When the user has no companies, the inputs stay disabled and lContinua stays False, so
        ' the company combo never triggers a reload.
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS2 Is Nothing AndAlso dtCOMPANIAS2.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS2
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' This may raise SelectedIndexChanged, but lContinua is still False at this point, so
            ' the explicit FiltraPorEmpresa call below performs the first load.
            cmbEmpresa.SelectedIndex = 0
            HabilitaDesa(True)
            FiltraPorEmpresa()
            lContinua = True
        Else
            HabilitaDesa(False)
        End If
    End Sub

    Private Sub NR950010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter behaves like Tab and moves focus to the next control in tab order.
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        '' A ) Preparar Filtro
        PreparaFiltro()
        ' Index 0 of cmbSalida shows the Crystal report viewer. Any other index opens the NR950011
        ' form instead.
        If cmbSalida.SelectedIndex = 0 Then
            GeneraReporte()
        Else
            GeneraPantalla()
        End If

    End Sub

    Private Sub GeneraReporte()
        Dim rdoc As NR950010_R = Nothing
        Dim f As CR_VISOR = Nothing
        Try
            ' The buttons stay disabled while the report is built and shown. Finally re-enables
            ' them whether or not an error occurs.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            rdoc = New NR950010_R

            '' 2 ) Definir valor del Parametro
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@cvenomina", CadenaNomina.Trim)
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@Ejercicio", cmbEjercicio.Text.ToUpper.Trim)
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@Mes", cmbMes.Text.ToUpper.Trim)
            ' This is always 0 here, because GeneraReporte is only called when
            ' cmbSalida.SelectedIndex is 0.
            CType(rdoc, CrystalDecisions.CrystalReports.Engine.ReportDocument).SetParameterValue("@salidaen", cmbSalida.SelectedIndex)

            f = New CR_VISOR
            ' ShowDialog blocks until the viewer closes, so the disposal in Finally only runs
            ' after the user is done with the report.
            f.ReporteLogon(rdoc)
            f.crvVisor.ReportSource = rdoc
            f.ShowDialog()

        Catch ex As Exception
            ' Any exception is shown in a message box rather than propagated, and the form stays
            ' open.
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally
            If Not f Is Nothing Then
                f.Dispose()
            End If
            If Not rdoc Is Nothing Then
                rdoc.Close()
                rdoc.Dispose()
            End If
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub GeneraPantalla()
        Dim f As NR950011 = Nothing
        Try
            f = New NR950011
            f.FiltroEmpresa = FiltroEmpresa.Trim
            f.FiltroNomina = CadenaNomina.Trim
            f.FiltroSucursal = CadenaSucursal.Trim
            f.FiltroTipoTrabajador = CadenaTipoTrabajador.Trim
            f.FiltroAgrupado = CadenaAgrupado.Trim
            ' CInt throws when the year text is not numeric, for example when it is empty. The
            ' Catch below reports that error.
            f.Ejercicio = CInt(cmbEjercicio.Text.ToUpper.Trim)
            f.Mes = cmbMes.Text.ToUpper.Trim
            f.SalidaEn = CStr(cmbSalida.SelectedIndex)
            f.ShowDialog()

        Catch ex As Exception
            MessageBox.Show("GeneraPantalla : " & ex.Message)
        Finally
            If Not f Is Nothing Then
                f.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Binds a CheckedListBox to a table using the given display and value column names.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function


    ''' <summary>
    ''' One handler serves three select buttons. Each button toggles its own list, and its caption
    ''' tracks the toggle state.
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

    ''' <summary>
    ''' Example: with no items checked, or a caption starting with "S" such as "Seleccionar", every
    ''' item is checked and Replace turns the caption into "Deseleccionar". With a caption starting
    ''' with "D" and some items checked, all items are cleared and the caption goes back to
    ''' "Seleccionar". Replace is case-sensitive and changes every uppercase S.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim letra As String
        letra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub


    ''' <summary>
    ''' Sets both the check state and the checked flag for each index. An empty list is left
    ''' unchanged.
    ''' </summary>
    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim I As Integer
        For I = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(I, CheckState.Checked)
            chkList.SetItemChecked(I, True)
        Next
    End Sub

    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim I As Integer
        For I = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(I, CheckState.Unchecked)
            chkList.SetItemChecked(I, False)
        Next
    End Sub

    ''' <summary>
    ''' Chooses the catalog by the combo's display text, while PreparaFiltro maps grouping by index
    ''' (0 to 2 for department, cost center and position). The item order in cmbAgrupar must
    ''' therefore stay consistent with these texts.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        If cmbAgrupar.Text = "Departamento" Then
            Me.infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            Me.infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            Me.infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            ' For any other grouping the list is cleared and disabled. PreparaFiltro then ignores
            ' chkAgrupado for indexes 3 and 4.
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        Me.cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Example: sucursales with keys 01 and 03 checked give "(CLAVE_SUCURSAL in ('01','03'))". With
    ''' nothing checked the result is "(CLAVE_SUCURSAL in (''))", which matches only an empty key.
    ''' </summary>
    Private Sub PreparaFiltro()
        Dim vchTabla As String
        Dim cvecadena As String
        Dim d As CheckedListBox.CheckedItemCollection

        ' Preparar Filtro de Sucursales
        vchTabla = "CLAVE_SUCURSAL"
        d = chkSucursales.CheckedItems
        If d.Count > 0 Then
            CadenaSucursal = "(" & vchTabla & " in ("
            For i As Integer = 0 To d.Count - 1
                ' Each checked item's key is read by making that item the selected item and then
                ' reading SelectedValue. This moves the list's selection as a side effect.
                chkSucursales.SelectedItem = d.Item(i)
                cvecadena = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal += "'" & cvecadena & "'"
                If i < d.Count - 1 Then
                    CadenaSucursal += ","
                End If
            Next
            CadenaSucursal += "))"
        Else
            CadenaSucursal = "(" & vchTabla & " in (''))"
        End If

        ' Preparar Filtro de Tipo de Trabajador
        vchTabla = "CLAVE_FACTOR"
        d = chkTipoTrabajador.CheckedItems
        If d.Count > 0 Then
            CadenaTipoTrabajador = "(" & vchTabla & " in ("
            For i As Integer = 0 To d.Count - 1
                chkTipoTrabajador.SelectedItem = d.Item(i)
                cvecadena = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador += "'" & cvecadena & "'"
                If i < d.Count - 1 Then
                    CadenaTipoTrabajador += ","
                End If
            Next
            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = "(" & vchTabla & " in (''))"
        End If

        ' Preparar Valor para la Agrupacion
        If cmbAgrupar.SelectedIndex = 0 Then
            vchTabla = "CLAVE_DEPTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            vchTabla = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            vchTabla = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            vchTabla = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            vchTabla = "CLAVE_COMPANIA"
        End If

        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            d = chkAgrupado.CheckedItems
            If d.Count > 0 Then
                CadenaAgrupado = "(" & vchTabla & " in ("
                For i As Integer = 0 To d.Count - 1
                    chkAgrupado.SelectedItem = d.Item(i)
                    cvecadena = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado += "'" & cvecadena & "'"
                    If i < d.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = "(" & vchTabla & " in (''))"
            End If
        Else
            ' Grouping by sucursal or company does not restrict by checked items. The "<> ''"
            ' condition keeps every row whose key is not empty.
            If cmbAgrupar.SelectedIndex = 3 Then
                CadenaAgrupado = "(" & vchTabla & " <> '')"
            ElseIf cmbAgrupar.SelectedIndex = 4 Then
                CadenaAgrupado = "(" & vchTabla & " <> '')"
            End If
        End If

        ' Preparar filtro de nomina
        CadenaNomina = CType(cmbNomina.SelectedValue, String)

    End Sub

    ''' <summary>
    ''' Reloads every company-dependent catalog and resets the form's choices. It runs once at load
    ''' and again on each later company change.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        ' A ) Tomar Clave de Empresa
        FiltroEmpresa = CStr(cmbEmpresa.SelectedValue)

        ' B ) Filtrar Sucursales 
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        ' C ) Filtrar Tipo de Trabajador
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        ' D ) Tomar CatalogoDeptos
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)

        ' E ) Tomar CatalogoPuestos y Centros de Costo
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        ' Unlike the other catalogs here, cost centers and years are queried by company only,
        ' without the user login.
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        ' F ) Tomar Tipo de Calculo
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Setting SelectedIndex to 0 raises ArgumentOutOfRangeException when the bound catalog has
        ' no rows, so each of these catalogs needs at least one row.
        cmbNomina.SelectedIndex = 0

        ' G ) Obtener los ejercicios que tiene el acumulado y colocarlos en el cmbEjercicio
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"


        ' H ) Habilitar Todos los conceptos de Agrupacion y su Primera opn de combo
        cmbAgrupar.SelectedIndex = 0
        cmbEjercicio.SelectedIndex = 0
        cmbMes.SelectedIndex = 0
        cmbSalida.SelectedIndex = 0

        ' I ) Ejecutar boton de seleccionar todos check en la sucursal y tipo trabajador
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)

        ' J ) Marcar todas las concideraciones a leer
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ' Forces every item to be checked regardless of what selecdeselec did. The Replace leaves
        ' a caption already in its "Des" form unchanged, as long as that caption has no uppercase
        ' S.
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
        If cmbAgrupar.Text = "Departamento" Then
            Me.infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            Me.infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            Me.infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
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
        Me.cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Skips the reload during the initial binding in SetCatalogosGenerales_, which calls
        ' FiltraPorEmpresa itself.
        If lContinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Switches company, nomina, grouping, the three select buttons and Accept together. Year,
    ''' month, output and Cancel are left as they are.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbAgrupar.Enabled = Valor
        btnSeleccion2.Enabled = Valor
        btnSeleccion3.Enabled = Valor
        btnSeleccion4.Enabled = Valor
        btnAceptar.Enabled = Valor
    End Sub


End Class
End Namespace
