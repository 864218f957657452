' Loads an .xls sheet of per-employee concept amounts and checks each row against the database's
' employee and concept catalogs. Accepted rows go to dt and problems go to dtE, both shown to the
' user before exporting. Load creates the columns of dt and dtE and binds the company list;
' FiltraporEmpresa then sets FiltroEmpresa, _tiponomina, the period labels and the screen lock.
' btnAceptar_Click fills dt and dtE and counts inactive employees. btnexportar_Click decides
' whether to call Exportar, which totals dt per concept and hands everything to Form2. The load
' step must run before btnAceptar_Click, because it builds the column names that click relies on.
Imports LORVAVEX.ESPIRIT
Imports System.Data.OleDb
Imports Procnasa.CD
Imports Procnasa.CN
Imports Espirit.MOD_GLOBAL
Imports Espirit.Framework.Common.Util
Imports LORVAVEX.ESPIRIT.PERDEDUC.CLS_CAPTURA
Imports LORVAVEX.ESPIRIT.CLS_PARAMETROS
Imports System.Data.SqlClient
Imports LORVAVEX.Data

Partial Public Class frmPrincipal
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Accepted rows, one per employee and concept. Its columns are created in Load, it is bound to
    ''' DataGrid1, and it is passed to Form2 as the detail table.
    ''' </summary>
    Private dt As New DataTable("Resultado")
    ''' <summary>
    ''' Error rows with employee key, concept key and message. They are shown in Form3, and their
    ''' presence makes btnexportar ask for confirmation.
    ''' </summary>
    Private dtE As New DataTable("ResultadoE")
    Private TableStyle1 As New DataGridTableStyle
    ''' <summary>
    ''' Number of accepted or rejected rows whose employee has cve343 equal to "NO" during a regular
    ''' payroll period. It is reset on each load and triggers a confirmation before export when
    ''' above zero.
    ''' </summary>
    Private inactivos As Integer = 0

    Private dtCOMPANIAS As DataTable
    Private FiltroEmpresa As String

    Private dtTIPOSNOMINA As DataTable
    Private _tiponomina As String
    ''' <summary>
    ''' Stays False until Load has bound the first company. This keeps the combo change handlers
    ''' from filtering while data sources are being assigned. It is never set when the user has no
    ''' companies.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Destination table name passed to Form2. It is set only by cmbCargar_SelectedIndexChanged,
    ''' and an index outside 0 to 2 keeps the previous value.
    ''' </summary>
    Private _TablaDestino As String
    Private mPERIODO As CLS_PERIODO
    ''' <summary>
    ''' Caps of the current Excel row's concept. They are reset to zero per row, and zero disables
    ''' that cap's check.
    ''' </summary>
    Private _TopeCap1 As Double
    Private _TopeCap2 As Double
    Private _TopeCap3 As Double
    ''' <summary>
    ''' User profile key read once in Load. When it trims to "999", all three caps are forced to
    ''' zero, so no cap check runs.
    ''' </summary>
    Private _CvePerfil As String

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' The period is read before the empty-path check, so it is refreshed even when nothing is
        ' loaded.
        mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresa(cmbNomina.SelectedValue, FiltroEmpresa.Trim)

        Dim EsNom As String
        With mPERIODO
            ' Especial alone gives Aguinaldo, Especial2 alone gives the savings-fund label, both
            ' give PTU, and neither gives Nomina. Only the value "Nomina" is used later, to decide
            ' whether inactive employees are counted.
            If .IsEspecial And Not .IsEspecial2 Then
                EsNom = "Aguinaldo"
            ElseIf Not .IsEspecial And .IsEspecial2 Then
                EsNom = "Fondo Ahorro]"
            ElseIf .IsEspecial And .IsEspecial2 Then
                EsNom = "PTU"
            Else
                EsNom = "Nomina"
            End If
        End With

        ' With no file chosen the method leaves before clearing anything, so the previous results
        ' stay on screen.
        If txtarchivo.Text = "" Then Exit Sub
        Dim Wb As DataSet
        Dim adap As OleDbDataAdapter
        Dim Cx As OleDbConnection
        Dim BD As CLS_CapaDeDatos
        Try
            Dim dtR As DataRow, dr As DataRow
            Dim drE As DataRow
            Dim drMA() As DataRow, drCO() As DataRow
            Dim drRep() As DataRow, drRepNom() As DataRow
            Dim Repi As Boolean
            Dim lExiste As Boolean

            lblcargando.Visible = True
            ' Lets the loading label paint before the blocking reads begin.
            System.Windows.Forms.Application.DoEvents()

            ' Only rows are cleared. The columns defined in Load must remain, because every row
            ' below is written by column name.
            dt.Clear()
            dtE.Clear()
            inactivos = 0

            BD = New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")

            ' The Jet OLE DB provider with Excel 8.0 reads only .xls workbooks, which matches the
            ' filter used in btnbuscar_Click.
            Cx = New OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0; data source=" & txtarchivo.Text & _
            ";" & " Extended Properties=Excel 8.0;")

            ' Sheet Hoja1 is read with blank-key rows skipped. Columns are then used by position:
            ' 0 is the employee key, 1 the concept key, 2 to 4 Cap1 to Cap3, and 5 Total.
            adap = New OleDbDataAdapter("select * from [Hoja1$] WHERE ClaveTrabajador is not NULL", Cx)

            Wb = New DataSet
            adap.Fill(Wb, "Excel")
            Cx.Close()

            ' Concept catalog limited to cve95 = 'V'. It carries both the concept key and the
            ' cross-reference key, so chkRefC can choose which one to match.
            BD.SetDataAdapter("SELECT cve93, txt79, ref_cruzada, TopeCap1, TopeCap2, TopeCap3 from dbENC49 where (cve95 = 'V')")
            BD.DataAdapter.Fill(Wb, "dbENC49")

            Dim sSql As String

            'Leer Checkbox 

            If chkActivos.Checked = True Then
                sSql = "SELECT t.cve107, t.txt93, t.txt91, t.txt92, t.cve343 " & _
                " FROM dbENC77 t inner join dbENC78 e ON t.num77 = e.NUM_DOC " & _
                           "                inner join dbENC73 n ON t.num75 = n.NUM_DOC " & _
                " where (t.cve340 = '" & FiltroEmpresa.Trim & "') and " & _
                   "       (upper(t.cve343) = 'SI') and " & _
                   "       (upper(e.cve121) = 'SI') and " & _
                   "       (e.omite_calculo = 0) and " & _
                   "       (n.cve116 = '" & _tiponomina.Trim & "') "
            Else
                sSql = "SELECT t.cve107, t.txt93, t.txt91, t.txt92, t.cve343 " & _
                       " FROM dbENC77 t inner join dbENC78 e ON t.num77 = e.NUM_DOC " & _
                                  "                inner join dbENC73 n ON t.num75 = n.NUM_DOC " & _
                       " where (t.cve340 = '" & FiltroEmpresa.Trim & "') and " & _
                       "       (n.cve116 = '" & _tiponomina.Trim & "') "
            End If

            ' Forcing replaces both queries with a company-only filter, ignoring payroll type and
            ' status.
            If chkForzar.Checked = True Then
                sSql = "SELECT t.cve107, t.txt93, t.txt91, t.txt92, t.cve343 " & _
                 " FROM dbENC77 t inner join dbENC78 e ON t.num77 = e.NUM_DOC " & _
                            "                inner join dbENC73 n ON t.num75 = n.NUM_DOC " & _
                 " where (t.cve340 = '" & FiltroEmpresa.Trim & "') "


            End If

            ' The same adapter is reused with new text, so the employee list lands in the same
            ' DataSet as the sheet and the concepts.
            BD.DataAdapter.SelectCommand.CommandText = sSql
            BD.DataAdapter.Fill(Wb, "dbENC77")


            lExiste = True
            Repi = False
            pbar.Value = 0
            pbar.Maximum = Wb.Tables("Excel").Rows.Count

            For Each dr In Wb.Tables("Excel").Rows

                ' The employee is matched by comparing the sheet's first column as text with
                ' cve107.
                drMA = Wb.Tables("dbENC77").Select("cve107 = '" & dr.Item(0) & "'")
                ' With chkRefC the sheet's concept key is looked up in ref_cruzada instead of
                ' cve93. Only the first match is used.
                If chkRefC.Checked = True Then
                    drCO = Wb.Tables("dbENC49").Select("ref_cruzada = '" & dr.Item(1) & "'")
                Else
                    drCO = Wb.Tables("dbENC49").Select("cve93 = '" & dr.Item(1) & "'")
                End If
                ' Resetting keeps the caps of the previous row from applying when this row's
                ' concept is not found.
                _TopeCap1 = 0
                _TopeCap2 = 0
                _TopeCap3 = 0
                If drCO.Length > 0 Then
                    ' For example, TopeCap1 = 500 and a Cap1 of 600 later yields a "tope" error
                    ' row, unless the profile is "999".
                    _TopeCap1 = CDbl(IIf(_CvePerfil.Trim = "999", 0, drCO(0).Item("TopeCap1")))
                    _TopeCap2 = CDbl(IIf(_CvePerfil.Trim = "999", 0, drCO(0).Item("TopeCap2")))
                    _TopeCap3 = CDbl(IIf(_CvePerfil.Trim = "999", 0, drCO(0).Item("TopeCap3")))
                End If

                ' Repi True means this row is processed as new. Only the duplicate checks below
                ' can clear it.
                Repi = True

                ' When forcing is off and both employee and concept exist, a row for the same pair
                ' already in dt absorbs this row's amounts instead of adding a new one. For
                ' example, Cap1 values of 100 and 50 become one row with 150.
                If Not chkForzar.Checked Then
                    If (drMA.Length > 0 And drCO.Length > 0) Then
                        drRep = dt.Select("ClaveConcepto = '" & drCO(0).Item("cve93") & "' AND ClaveEmpleado = '" & drMA(0).Item("cve107") & "'")
                        If drRep.Length > 0 Then
                            Repi = False
                            drRep(0).Item("Cap1") += dr.Item(2)
                            drRep(0).Item("Cap2") += dr.Item(3)
                            drRep(0).Item("Cap3") += dr.Item(4)
                            drRep(0).Item("Total") += dr.Item(5)
                        End If

                        ' Matches here are a subset of the drRep matches, so Repi is already False
                        ' whenever this finds a row.
                        drRepNom = dt.Select("ClaveConcepto = '" & drCO(0).Item("cve93") & "' AND ClaveEmpleado = '" & drMA(0).Item("cve107") & "' and cap1 = " & dr.Item(2) & " and cap2 = " & dr.Item(3) & " and cap3 = " & dr.Item(4) & " and total = " & dr.Item(5))
                        If drRepNom.Length > 0 Then
                            Repi = False
                        End If
                    End If

                End If

                ' A new row needs a known employee, unless forcing is on.
                If Repi = True Then
                    If (drMA.Length > 0 Or chkForzar.Checked) Then
                        dtR = dt.NewRow()
                        ' Forced rows keep the raw sheet key and an empty name, because no
                        ' employee lookup is required.
                        If chkForzar.Checked = True Then
                            dtR.Item("ClaveEmpleado") = dr.Item(0)
                            dtR.Item("Nombre") = ""

                        Else
                            dtR.Item("ClaveEmpleado") = drMA(0).Item("cve107")
                            ' The three name parts are joined with spaces and trimmed. For
                            ' example, "A ", "B" and "C" give "A B C".
                            dtR.Item("Nombre") = drMA(0).Item("txt93").trim & " " & drMA(0).Item("txt91").trim & " " & drMA(0).Item("txt92")
                            dtR.Item("Nombre") = dtR.Item("Nombre").trim
                        End If
                        ' From here lExiste means the row is rejected. Any failed check sets it
                        ' True and keeps dtR out of dt.
                        lExiste = False
                        If drCO.Length > 0 Then
                            dtR.Item("ClaveConcepto") = drCO(0).Item("cve93")
                            dtR.Item("Descripción") = drCO(0).Item("txt79")
                            dtR.Item("Cap1") = dr.Item(2)
                            dtR.Item("Cap2") = dr.Item(3)
                            dtR.Item("Cap3") = dr.Item(4)
                            dtR.Item("Total") = dr.Item(5)

                            lExiste = False
                            ' Each cap is checked on its own, so a row over two caps produces two
                            ' error rows. These rows carry the raw sheet concept key.
                            If _TopeCap1 > 0 Then
                                If dr.Item(2) > CDbl(_TopeCap1) Then
                                    lExiste = True
                                    drE = dtE.NewRow
                                    drE.Item("Clave Empleado") = dtR.Item("ClaveEmpleado")
                                    drE.Item("Clave Concepto") = dr.Item(1)
                                    drE.Item("Error") = "Valor rebasa el tope permitido"
                                    dtE.Rows.Add(drE)
                                End If
                            End If
                            If _TopeCap2 > 0 Then
                                If dr.Item(3) > CDbl(_TopeCap2) Then
                                    lExiste = True
                                    drE = dtE.NewRow
                                    drE.Item("Clave Empleado") = dtR.Item("ClaveEmpleado")
                                    drE.Item("Clave Concepto") = dr.Item(1)
                                    drE.Item("Error") = "Valor rebasa el tope permitido"
                                    dtE.Rows.Add(drE)
                                End If
                            End If
                            If _TopeCap3 > 0 Then
                                If dr.Item(4) > CDbl(_TopeCap3) Then
                                    lExiste = True
                                    drE = dtE.NewRow
                                    drE.Item("Clave Empleado") = dtR.Item("ClaveEmpleado")
                                    drE.Item("Clave Concepto") = dr.Item(1)
                                    drE.Item("Error") = "Valor rebasa el tope permitido"
                                    dtE.Rows.Add(drE)
                                End If
                            End If

                        Else
                            ' An unknown or non-current concept rejects the row.
                            lExiste = True
                            drE = dtE.NewRow
                            drE.Item("Clave Empleado") = dtR.Item("ClaveEmpleado")
                            drE.Item("Clave Concepto") = dr.Item(1)
                            drE.Item("Error") = "No existe el concepto o no esta vigente"
                            dtE.Rows.Add(drE)
                        End If
                        ' Only reached with a found employee. It counts rows, not distinct
                        ' employees, whether or not the row was rejected, and it does not block
                        ' adding.
                        If Not chkForzar.Checked Then
                            If drMA(0).Item("cve343").trim = "NO" And EsNom = "Nomina" Then
                                inactivos += 1
                            End If
                        End If
                        ' Upload mode 1 rejects zero totals, and after the loop it also disables
                        ' export when any error exists.
                        If cmbSubir.SelectedIndex = 1 Then
                            If dr.Item(5) = 0 Then
                                lExiste = True
                                drE = dtE.NewRow
                                drE.Item("Clave Empleado") = dr.Item(0)
                                If drCO.Length > 0 Then
                                    drE.Item("Clave Concepto") = drCO(0).Item("cve93")
                                Else
                                    drE.Item("Clave Concepto") = dr.Item(1)
                                End If
                                drE.Item("Error") = "Total debe ser diferente de Cero"
                                dtE.Rows.Add(drE)
                            End If
                        End If
                    Else
                        ' The employee is unknown. The message says whether the concept is missing
                        ' too, and the row is not added.
                        If Not chkForzar.Checked Then
                            lExiste = True
                            drE = dtE.NewRow
                            drE.Item("Clave Empleado") = dr.Item(0)

                            If drCO.Length > 0 Then
                                drE.Item("Clave Concepto") = drCO(0).Item("cve93")
                                drE.Item("Error") = "No existe el trabajador"
                            Else
                                drE.Item("Clave Concepto") = dr.Item(1)
                                drE.Item("Error") = "No existe el trabajador ni concepto"
                            End If
                            dtE.Rows.Add(drE)
                        End If
                    End If
                    If Not lExiste Then
                        dt.Rows.Add(dtR)
                    End If
                End If
                pbar.PerformStep()
            Next

            ' Export is enabled when any row was accepted. The error branch below may turn it off
            ' again.
            If dt.Rows.Count > 0 Then
                btnexportar.Enabled = True
            End If

            lblcargando.Visible = False
            DataGrid1.DataSource = dt

            ' Errors are shown modally in Form3. With no errors, export is enabled even if dt is
            ' empty.
            If dtE.Rows.Count > 0 Then
                If cmbSubir.SelectedIndex = 1 Then
                    btnexportar.Enabled = False
                End If
                Dim f3 As New Form3
                f3.dtE = dtE
                f3.ShowDialog()
                f3.Dispose()
            Else
                btnexportar.Enabled = True

            End If


        Catch ex As Exception
            ' Any failure while reading or matching is reported as a message box, and the loop
            ' stops at that row.
            MessageBox.Show(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Picks the .xls to load. btnAceptar is enabled even if the dialog is cancelled, and an empty
    ''' path is handled by the early exit there.
    ''' </summary>
    Private Sub btnbuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbuscar.Click
        oFile.Filter = "Excel Files (*.xls)|*.xls"
        oFile.FilterIndex = 1
        oFile.RestoreDirectory = True

        oFile.ShowDialog()
        txtarchivo.Text = oFile.FileName
        btnAceptar.Enabled = True
    End Sub

    ''' <summary>
    ''' Asks first about errors, otherwise about inactive employees, and exports directly when there
    ''' are neither. Whatever the answer, the buttons and path are reset, so a new file must be
    ''' chosen before the next load.
    ''' </summary>
    Private Sub btnexportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnexportar.Click
        If dtE.Rows.Count > 0 Then
            If MessageBox.Show("Existen errores en la captura ¿Desea continuar?", "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                Exportar()
            End If
        Else
            If inactivos > 0 Then
                If MessageBox.Show("Existen Trabajadores inactivos o que no estan dados de alta ¿Desea continuar?", "Eliga una opcion para continuar", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                    Exportar()
                End If

            Else
                Exportar()
            End If
        End If

        btnexportar.Enabled = False
        btnAceptar.Enabled = False
        pbar.Value = 0
        txtarchivo.Text = ""
    End Sub


    Private Sub frmPrincipal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Shows the form first, so it is visible while the catalogs load.
        Me.Show()
        cmbSubir.SelectedIndex = 0
        chkRefC.Checked = False
        ' These column names and types are the ones btnAceptar_Click, Exportar and the grid style
        ' refer to.
        dt.Columns.Add("ClaveEmpleado", GetType(String))
        dt.Columns.Add("Nombre", GetType(String))
        dt.Columns.Add("ClaveConcepto", GetType(String))
        dt.Columns.Add("Descripción", GetType(String))
        dt.Columns.Add("Cap1", GetType(Double))
        dt.Columns.Add("Cap2", GetType(Double))
        dt.Columns.Add("Cap3", GetType(Double))
        dt.Columns.Add("Total", GetType(Double))

        dtE.Columns.Add("Clave Empleado", GetType(String))
        dtE.Columns.Add("Clave Concepto", GetType(String))
        dtE.Columns.Add("Error", GetType(String))


        ' The grid applies this style only to a bound table whose name matches, which here is
        ' "Resultado".
        TableStyle1.MappingName = Me.dt.TableName
        TableStyle1.AlternatingBackColor = Color.GhostWhite
        TableStyle1.BackColor = Color.GhostWhite
        TableStyle1.ForeColor = Color.MidnightBlue

        TableStyle1.GridLineColor = Color.RoyalBlue
        TableStyle1.HeaderBackColor = Color.MidnightBlue
        TableStyle1.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle1.HeaderForeColor = Color.Lavender
        TableStyle1.LinkColor = Color.Teal
        TableStyle1.SelectionBackColor = Color.MediumSlateBlue
        TableStyle1.SelectionForeColor = Color.White

        Dim colCve As New DataGridTextBoxColumn
        colCve.HeaderText = "Clave"
        ' Each column shows "XXXX" for null cells.
        colCve.NullText = "XXXX"
        colCve.Width = 50
        colCve.MappingName = "ClaveEmpleado"
        TableStyle1.GridColumnStyles.Add(colCve)

        Dim colNom As New DataGridTextBoxColumn
        colNom.HeaderText = "Nombre Empleado"
        colNom.NullText = "XXXX"
        colNom.Width = 180
        colNom.MappingName = "Nombre"
        TableStyle1.GridColumnStyles.Add(colNom)

        Dim colConcepto As New DataGridTextBoxColumn
        colConcepto.HeaderText = "Concepto"
        colConcepto.NullText = "XXXX"
        colConcepto.Width = 40
        colConcepto.MappingName = "ClaveConcepto"
        colConcepto.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colConcepto)

        Dim colDescrip As New DataGridTextBoxColumn
        colDescrip.HeaderText = "Descripción"
        colDescrip.NullText = "XXXX"
        colDescrip.Width = 120
        colDescrip.MappingName = "Descripción"
        TableStyle1.GridColumnStyles.Add(colDescrip)

        Dim colCap1 As New DataGridTextBoxColumn
        colCap1.HeaderText = "Cap1"
        colCap1.NullText = "XXXX"
        colCap1.Width = 50
        colCap1.MappingName = "Cap1"
        colCap1.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colCap1)

        Dim colCap2 As New DataGridTextBoxColumn
        colCap2.HeaderText = "Cap2"
        colCap2.NullText = "XXXX"
        colCap2.Width = 35
        colCap2.MappingName = "Cap2"
        colCap2.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colCap2)

        Dim colCap3 As New DataGridTextBoxColumn
        colCap3.HeaderText = "Cap3"
        colCap3.NullText = "XXXX"
        colCap3.Width = 35
        colCap3.MappingName = "Cap3"
        colCap3.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colCap3)

        Dim colTotal As New DataGridTextBoxColumn
        colTotal.HeaderText = "Total"
        colTotal.NullText = "XXXX"
        colTotal.Width = 37
        colTotal.MappingName = "Total"
        colTotal.Alignment = HorizontalAlignment.Center
        TableStyle1.GridColumnStyles.Add(colTotal)

        DataGrid1.TableStyles.Add(TableStyle1)

        Dim BD As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
        cmbCargar.SelectedIndex = 0
        ' Read once here and used only for the cap bypass in btnAceptar_Click.
        _CvePerfil = CLS_PARAMETROS.GetClavePerfilUsuario(gUSUARIO.Login.Trim)

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        ' Without any company every input is disabled, and lcontinua stays False, so the combo
        ' handlers do nothing.
        If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            ' Controls are enabled first, so the lock applied inside FiltraporEmpresa can then
            ' disable them. lcontinua is set afterwards, so binding events during this call do not
            ' re-run the filtering.
            HabilitaDesa(True)

            FiltraporEmpresa()
            lcontinua = True
            ' Loading waits until a file is chosen, and export waits until a load succeeds.
            btnAceptar.Enabled = False
            btnexportar.Enabled = False
        Else
            HabilitaDesa(False)
        End If

    End Sub

    ''' <summary>
    ''' Builds the list of distinct concepts in dt in order of first appearance, then sums Cap1 to
    ''' Total per concept with Compute. For example, two X rows with Total 100 and 50 give one
    ''' summary row with 150. The summary, the detail and the current settings go to Form2, and the
    ''' grid is unbound when it closes.
    ''' </summary>
    Private Sub Exportar()
        Dim dt1 As New DataTable
        Dim dtReporte As DataTable
        Dim dr, drC As DataRow
        Dim drSU() As DataRow
        dt1.Columns.Add("ClaveConcepto", GetType(String))
        dt1.Columns.Add("Descripción", GetType(String))

        For Each dr In dt.Rows
            ' Skips concepts already listed, so each concept gets a single summary row.
            drSU = dt1.Select("ClaveConcepto = '" & dr.Item("ClaveConcepto") & "'")
            If drSU.Length = 0 Then
                drC = dt1.NewRow
                drC.Item("ClaveConcepto") = dr.Item("ClaveConcepto")
                drC.Item("Descripción") = dr.Item("Descripción")
                dt1.Rows.Add(drC)
            End If
        Next

        dtReporte = New DataTable
        dtReporte.Columns.Add("Clave Concepto", GetType(String))
        dtReporte.Columns.Add("Descripción", GetType(String))
        dtReporte.Columns.Add("Cap1", GetType(Double))
        dtReporte.Columns.Add("Cap2", GetType(Double))
        dtReporte.Columns.Add("Cap3", GetType(Double))
        dtReporte.Columns.Add("Total", GetType(Double))

        Dim Reg As Object
        For Each dr In dt1.Rows
            drC = dtReporte.NewRow
            ' Every listed concept has at least one dt row, so each SUM has rows to add.
            Reg = dt.Compute("SUM(Cap1)", "ClaveConcepto = '" & dr.Item("ClaveConcepto") & "'")
            drC.Item("Cap1") = Reg
            Reg = dt.Compute("SUM(Cap2)", "ClaveConcepto = '" & dr.Item("ClaveConcepto") & "'")
            drC.Item("Cap2") = Reg
            Reg = dt.Compute("SUM(Cap3)", "ClaveConcepto = '" & dr.Item("ClaveConcepto") & "'")
            drC.Item("Cap3") = Reg
            Reg = dt.Compute("SUM(Total)", "ClaveConcepto = '" & dr.Item("ClaveConcepto") & "'")
            drC.Item("Total") = Reg
            drC.Item("Clave Concepto") = dr.Item("ClaveConcepto")
            drC.Item("Descripción") = dr.Item("Descripción")
            dtReporte.Rows.Add(drC)

        Next
        ' Form2 receives the period label text rather than mPERIODO, and the upload mode as its
        ' combo index.
        Dim f2 As New Form2
        f2.dtReporte = dtReporte
        f2.dtConceptos = dt
        f2.Periodo = lblperiodo.Text
        f2.CveEmpresa = FiltroEmpresa.Trim
        f2.TablaDestino = _TablaDestino.Trim
        f2.ArchivoXLS = txtarchivo.Text.Trim
        f2.Subir = cmbSubir.SelectedIndex
        f2.ForzaTrab = chkForzar.Checked
        f2.AplicaRefCruzada = chkRefC.Checked
        f2.ShowDialog()
        f2.Dispose()
        DataGrid1.DataSource = Nothing
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the main form closes it.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Takes the selected company, rebinds the payroll types allowed for the user and that company,
    ''' and then updates the period. Setting index 0 expects at least one payroll type. The lock is
    ''' applied last, so it overrides whatever was enabled before.
    ''' </summary>
    Private Sub FiltraporEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        'Leer Perfiles
        dtTIPOSNOMINA = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)

        cmbNomina.DataSource = dtTIPOSNOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        FiltraPeriodo2()

        TomaBloqueos()

    End Sub

    ''' <summary>
    ''' Reads the first period header for the payroll type and company from the system database,
    ''' then that period's start and end dates. The labels change only when a header exists, and a
    ''' matching dates row is expected.
    ''' </summary>
    Private Sub FiltraPeriodo()
        Dim BD As New CLS_CapaDeDatos(Application.StartupPath & "\Config.xml")
        _tiponomina = cmbNomina.SelectedValue
        Dim Sql As String
        Sql = "SELECT E.NUM_DOC, E.txt61 AS CLAVE_PERIODO FROM " & gCONFIG.DbSystem & ".dbo.dbENC46 E "
        Sql = Sql & " WHERE (E.cve63 = '" & _tiponomina.Trim & "') and (E.clave_empresa = '" & FiltroEmpresa.Trim & "')"

        BD.SetDataAdapter(Sql)
        Dim Ds As New DataSet("ds")
        BD.DataAdapter.Fill(Ds, "Periodo")

        If Ds.Tables("Periodo").Rows.Count > 0 Then
            BD.DataAdapter.SelectCommand.CommandText = "SELECT fha64, fha65 FROM " & gCONFIG.DbSystem & ".dbo.dbDET46 WHERE cve64 = '" & Ds.Tables("Periodo").Rows(0).Item("CLAVE_PERIODO") & "'"
            BD.DataAdapter.Fill(Ds, "PeriodoF")

            lblperiodo.Text = Ds.Tables("Periodo").Rows(0).Item("CLAVE_PERIODO")
            lblfechaini.Text = Ds.Tables("PeriodoF").Rows(0).Item("fha64")
            lblfechafin.Text = Ds.Tables("PeriodoF").Rows(0).Item("fha65")
        End If

    End Sub

    Private Sub FiltraPeriodo2()
        ' Also sets _tiponomina, which the employee queries in btnAceptar_Click filter on.
        _tiponomina = cmbNomina.SelectedValue
        mPERIODO = CLS_PERIODO.GetPeriodoActualEmpresaByEspecial(_tiponomina.Trim, FiltroEmpresa.Trim)

        lblperiodo.Text = mPERIODO.Clave.Trim
        lblfechaini.Text = mPERIODO.FechaInicial.ToShortDateString
        lblfechafin.Text = mPERIODO.FechaFinal.ToShortDateString

    End Sub


    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until Load finishes binding.
        If lcontinua Then
            FiltraporEmpresa()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        ' Only the period is refreshed. The lock depends on the company alone.
        If lcontinua Then
            FiltraPeriodo2()
        End If
    End Sub

    Private Sub cmbCargar_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCargar.SelectedIndexChanged
        ' Maps the load-type index to the destination table passed to Form2.
        If cmbCargar.SelectedIndex = 0 Then
            _TablaDestino = "dbTRABNOMI_ACT"
        ElseIf cmbCargar.SelectedIndex = 1 Then
            _TablaDestino = "dbCONFRONTA"
        ElseIf cmbCargar.SelectedIndex = 2 Then
            _TablaDestino = "dtREVERSA_NOM"
        End If


    End Sub

    ''' <summary>
    ''' Enables or disables every input together. It is used in Load depending on whether the user
    ''' has companies.
    ''' </summary>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        cmbEmpresa.Enabled = Valor
        cmbNomina.Enabled = Valor
        cmbCargar.Enabled = Valor
        cmbSubir.Enabled = Valor
        chkForzar.Enabled = Valor
        chkRefC.Enabled = Valor
        chkActivos.Enabled = Valor

        txtarchivo.Enabled = Valor
        btnbuscar.Enabled = Valor
        btnAceptar.Enabled = Valor
        btnexportar.Enabled = Valor

    End Sub
    Private Sub TomaBloqueos()
        ' The lock is read per company for screen "FORM1". cmbEmpresa stays usable, so the user
        ' can switch to an unlocked company.
        Dim Valor As Boolean = CLS_CATALOGOS.GetBloqueoByPantalla(FiltroEmpresa.Trim, "FORM1")
        cmbNomina.Enabled = Not Valor
        cmbCargar.Enabled = Not Valor
        cmbSubir.Enabled = Not Valor
        chkForzar.Enabled = Not Valor
        chkRefC.Enabled = Not Valor
        chkActivos.Enabled = Not Valor

        txtarchivo.Enabled = Not Valor
        btnbuscar.Enabled = Not Valor
        btnAceptar.Enabled = Not Valor
        ' Export is switched off regardless of the lock, until a new load succeeds.
        btnexportar.Enabled = False
        If Valor Then
            MessageBox.Show("Pantalla Bloqueada por el Administrador.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
End Class
