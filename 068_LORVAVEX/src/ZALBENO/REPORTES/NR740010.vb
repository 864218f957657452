' Prints a net-pay report through Crystal Reports from a form hosting a prefilter control. On
' accept it picks one of two report classes depending on whether the prefilter's payroll is
' "Actual", points the prefilter's field names at that report's view, joins a fixed selection term
' with the prefilter's Filtro text, and shows the report in a modal viewer. The prefilter is
' created in Load, so the accept handler relies on Load having run first.
Imports System.Windows.Forms
Imports System.Data
Imports Crystaldecisions.CrystalReports.Engine
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ZALBENO.REPORTES
Public Class NR740010
    Inherits System.Windows.Forms.Form
    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Private Sql As String
    ''' <summary>
    ''' Created and placed in pnlPrefiltro during Load; Nothing before that.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO_TN

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' Nothing runs unless the prefilter lists validate, but Finally still re-enables the
            ' buttons.
            If mPREFILTRO.validaListas() Then
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                Dim rdoReporte As CrystalDecisions.CrystalReports.Engine.ReportDocument
                Dim filtroSeleccion As String = ""
                Dim session_filtro As String = ""

                If mPREFILTRO.campoNominaActual = "Actual" Then

                    rdoReporte = New NR750010_R
                    ' The field names are assigned before Filtro is read below, so they must stay
                    ' ahead of that concatenation.
                    mPREFILTRO.campoCia = "{NVNETOS_A_PAGAR_ACTUAL.CEMPRESA}"
                    mPREFILTRO.campoSuc = "{NVNETOS_A_PAGAR_ACTUAL.CSucursal}"
                    mPREFILTRO.campoDepto = "{NVNETOS_A_PAGAR_ACTUAL.CDepto}"
                    mPREFILTRO.campoTipoNomina = ""

                    Dim tiponomina_filtro As String
                    ' Index 0 gives "A" and selects empty estatus, index 1 gives "C" and selects
                    ' estatus 'C', and any other index gives "T" with no status term, leaving the
                    ' formula as just the prefilter text.
                    If cmbTipo.SelectedIndex = 0 Then
                        tiponomina_filtro = "A"
                        filtroSeleccion = "{NVNETOS_A_PAGAR_ACTUAL.estatus} = '' AND "
                    ElseIf cmbTipo.SelectedIndex = 1 Then
                        tiponomina_filtro = "C"
                        filtroSeleccion = "{NVNETOS_A_PAGAR_ACTUAL.estatus} = 'C' AND "
                    Else
                        tiponomina_filtro = "T"
                    End If
                    ' The parameter is set in all three cases, including "T".
                    rdoReporte.SetParameterValue("@FILTRO_CANCELADO", tiponomina_filtro)
                Else

                    rdoReporte = New NR740010_R
                    mPREFILTRO.campoCia = "{NVNETOS_A_PAGAR.CLAVE_COMPANIA}"
                    mPREFILTRO.campoSuc = "{NVNETOS_A_PAGAR.CLAVE_SUCURSAL}"
                    mPREFILTRO.campoDepto = "{NVNETOS_A_PAGAR.CLAVE_DEPTO}"
                    mPREFILTRO.campoTipoNomina = "{NVNETOS_A_PAGAR.TipoNomina}"
                    ' The period is quoted into the formula and the trailing " AND " joins it to
                    ' Filtro; period "05" yields "{NVNETOS_A_PAGAR.CLAVE_PERIODO} = '05' AND "
                    ' followed by the prefilter text.
                    filtroSeleccion = "{NVNETOS_A_PAGAR.CLAVE_PERIODO} = '" & mPREFILTRO.campoPeriodo & "' AND "

                End If

                Dim mRep As New CR_VISOR
                ' Logon is done on the report before its formula and viewer source are set.
                mRep.ReporteLogon(rdoReporte)

                filtroSeleccion &= mPREFILTRO.Filtro

                rdoReporte.RecordSelectionFormula = filtroSeleccion
                mRep.crvVisor.ReportSource = rdoReporte

                ' ShowDialog blocks until the viewer closes; only then are the viewer and report
                ' document released.
                mRep.ShowDialog()
                mRep.Dispose()
                rdoReporte.Close()
                rdoReporte.Dispose()

            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs on success, failed validation or error, so the cursor and buttons are always
            ' restored.
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR740010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mPREFILTRO = New CTRL_PREFILTRO_TN
        pnlPrefiltro.Controls.Add(mPREFILTRO)

        ' The prefilter starts with every item checked.
        mPREFILTRO.CheckAllItems()

    End Sub

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub NR740010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control like Tab.
            ProcessTabKey(True)
        End If
    End Sub


    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles pnlPrefiltro.GotFocus
        sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
    End Sub

    Private Sub txtPeriodo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        sbpMensaje.Text = "<F4> Ayuda de Periodo"

    End Sub

    Private Sub btnAceptar_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.GotFocus
        sbpMensaje.Text = ""
    End Sub

    Private Sub txtPeriodo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))
        KeyAscii = SoloNumeros(KeyAscii, CType(sender, TextBox).Text)
        If KeyAscii = 0 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Returns the key code for backspace (8) or a digit and 0 otherwise; '7' (55) passes, 'x'
    ''' returns 0 and the KeyPress handler marks it handled.
    ''' </summary>
    Function SoloNumeros(ByVal Keyascii As Short, ByVal texto As String) As Short
        If Keyascii = 8 Then
            SoloNumeros = Keyascii
            Exit Function
        End If
        If InStr("1234567890", Chr(Keyascii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = Keyascii
        End If
    End Function

    Function cadena()

        ' Builds the query into the Sql field from the selected company value.
        Sql = "select CLAVE_PERIODO from " & _
                "dbTRABAJAD_HIST " & _
                "where CLAVE_COMPANIA = '" & mPREFILTRO.chklCompanias.SelectedValue.TRIM & "'"

        ' A branch filter is appended only when some branches are unchecked; with all checked no
        ' term is added.
        If Not (mPREFILTRO.chklSucursales.CheckedItems.Count = mPREFILTRO.chklSucursales.Items.Count) Then    'EVALUANDO SUCURSALES NO SELECCIONADAS
            Sql &= " And " & mPREFILTRO.armaCadenaSQL(mPREFILTRO.chklSucursales, "CLAVE_SUCURSAL", "(", ")")
            ' Drops the final five characters of the string after armaCadenaSQL's text was
            ' appended.
            Sql = Mid(Sql, 1, Len(Sql) - 5)
        End If

        If Not (mPREFILTRO.chklDeptos.CheckedItems.Count = mPREFILTRO.chklDeptos.Items.Count) Then    'EVALUANDO DEPARTAMENTOS NO SELECCIONADOS
            Sql &= " And " & mPREFILTRO.armaCadenaSQL(mPREFILTRO.chklDeptos, "CLAVE_DEPTO", "(", ")")
            Sql = Mid(Sql, 1, Len(Sql) - 5)
        End If

    End Function
End Class
End Namespace
