' Builds a report dialog. On load, a checked list is filled with the concept catalog rows whose
' Tipo_Concepto is 'P', and every item is checked. The two period text boxes open a help picker on
' F4 or double-click; it lists each CLAVE_PERIODO found in dbTRABNOMI_HIST and writes the chosen
' one back. The select button switches all list items on or off together. Accept turns the checked
' concept keys into two SQL IN fragments and passes them, with both period texts, as parameters to
' the PAGOPROPIEDAD_Q1 report, which is shown modally in CR_VISOR.
Imports LORVAVEX.PROCNASA
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace ESPIRIT.REPORTES
Public Class NR130010
    Inherits System.Windows.Forms.Form
    Private da As DataHelper
    ''' <summary>
    ''' Shared by the four period help handlers; each one replaces it with a new query result.
    ''' </summary>
    Private dt As DataTable
    Private mPREFILTRO As CTRL_PREFILTRO2
    ''' <summary>
    ''' Row returned by the last period help call; the handlers only use it when it is not Nothing.
    ''' </summary>
    Private renglon As DataRow
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtTIPOTRABAJADOR As DataTable

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public cmbOpcionSeleccionada As String = ""

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim finiquitos As String
        Dim quincenas As String = ""


        ' Both fragments come from the same list and differ only in the leading AND. With no
        ' checked items, or a disabled list, each one is a single space.
        quincenas = armaCadenaSQL(clbquincenas, " AND (E.CLAVE_CONCEPTO")
        finiquitos = armaCadenaSQL(clbquincenas, " (E.CLAVE_CONCEPTO")

        Try
            ' The buttons stay disabled until the viewer closes, because ShowDialog blocks.
            ' Finally restores them and the cursor even when the report throws.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor


            Dim Report As New LORVAVEX.PAGOPROPIEDAD_Q1
            Dim visor As New CR_VISOR
            visor.ReporteLogon(Report)

            'parametros del reporte...
            Report.SetParameterValue("@P_quincena1", txtquin1.Text)
            Report.SetParameterValue("@P_quincena2", txtquin2.Text)
            Report.SetParameterValue("@quincenas", quincenas)
            Report.SetParameterValue("@finiquitos", finiquitos)

            visor.crvVisor.ReportSource = Report
            visor.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub
    Private Sub NR130010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        ' The catalog must be bound before this call, or Items is empty and nothing gets checked.
        ' Every concept starts checked, so the report covers all listed concepts unless the user
        ' unchecks some.
        CheckCLB_(clbquincenas)
    End Sub

    Private Sub NR130010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, the same way Tab does.
            ProcessTabKey(True)
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Returns the key code when it is backspace (8) or when its character occurs in ano; otherwise
    ''' returns 0. For example, with ano "0123456789", "7" comes back as its code and "A" gives 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short
        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
            Exit Function
        End If

        If InStr(ano, Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = KeyAscii
        End If

    End Function
    ''' <summary>
    ''' Builds campo &amp; " IN ('v1','v2'))" from the checked items. Each value is trimmed and
    ''' quoted, and the two closing parentheses end both the IN list and the one opened inside
    ''' campo. With campo " AND (E.CLAVE_CONCEPTO" and checked values P01 and P02, the result is "
    ''' AND (E.CLAVE_CONCEPTO IN ('P01','P02'))".
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim cadena As String
        cadena = " "
        Dim i As Integer
        If clb.CheckedItems.Count > 0 And clb.Enabled Then
            cadena = campo & " IN ("
            With clb.CheckedItems
                For i = 0 To .Count - 1
                    ' The value is read through SelectedValue, so each checked item is made the
                    ' selected one first. As a result, the list's selection ends on the last
                    ' checked item.
                    clb.SelectedItem = .Item(i)
                    cadena = cadena & "'" & clb.SelectedValue.ToString.Trim & "'" & ","
                Next i
            End With
            ' Drops only the final comma left by the loop.
            cadena = Mid(cadena, 1, Len(cadena) - 1)
            cadena = cadena & "))"
        End If
        Return cadena
    End Function
    Private Function SetCatalogosGenerales_()

        'call ala funcion 
        Dim dt As DataTable = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
        ' Binding a DataTable goes through its DefaultView, so this filter limits the list to 'P'
        ' rows.
        dt.DefaultView.RowFilter = "Tipo_Concepto = 'P'"
        Me.clbquincenas.DataSource = dt
        Me.clbquincenas.DisplayMember = "clave_nombre"
        ' ValueMember is what armaCadenaSQL reads back through SelectedValue to build the SQL
        ' fragments.
        Me.clbquincenas.ValueMember = "CLAVE_CONCEPTO"

    End Function

    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click

        ' Only btnSeleccionar1 is wired to this handler, and it drives the single concept list.
        If sender Is btnSeleccionar1 Then selecdeselec(sender, clbquincenas, btnSeleccionar1, e, 0)


    End Sub
    Private Sub selecdeselec(ByVal sender As Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)

        Dim InfoBoton As String = Mid(boton.Text, 1, 1)

        ' Checks everything when nothing is checked or the caption starts with "S"; otherwise it
        ' clears everything. Replace swaps every uppercase "S" in the caption, so "Seleccionar"
        ' becomes "Deseleccionar" and back again, and the first letter tracks the next action.
        If clb.CheckedItems.Count = 0 Or InfoBoton = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            ' Both the check state and the checked flag are set for each index. CheckedItems,
            ' which armaCadenaSQL reads, reflects the result.
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)

        Next
    End Sub
    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)

        Next
    End Sub
    Private Sub txtquin1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtquin1.DoubleClick

        ' GROUP BY yields each period key once for the help list. An empty history ends the
        ' handler with a message and leaves the box unchanged.
        dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", gCONFIG.CONN_STRING_BOOK)

        If dt.Rows.Count = 0 Then
            MessageBox.Show("El periodo no esta disponible para consultar")
            Exit Sub

        End If

        ' The current box text is passed along with the table. When a row comes back, its trimmed
        ' key replaces the text and focus moves to Accept.
        renglon = Funciones.ayudaF4x_(dt, Me.txtquin1.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")

        If renglon IsNot Nothing Then
            Me.txtquin1.Text = renglon("CLAVE_PERIODO").trim
            btnAceptar.Focus()
        End If
    End Sub
    Private Sub txtquin1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtquin1.KeyDown
        If e.KeyCode = Keys.F4 Then
            ' Same lookup as the double-click handler, but triggered by F4.
            dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", gCONFIG.CONN_STRING_BOOK)

            If dt.Rows.Count = 0 Then
                MessageBox.Show("El periodo no esta disponible para consultar")
                Exit Sub

            End If

            renglon = Funciones.ayudaF4x_(dt, Me.txtquin1.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")

            If renglon IsNot Nothing Then
                Me.txtquin1.Text = renglon("CLAVE_PERIODO").trim
                btnAceptar.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same help flow as for txtquin1, but writing into the second period box.
    ''' </summary>
    Private Sub txtquin2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtquin2.DoubleClick
        dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", gCONFIG.CONN_STRING_BOOK)

        If dt.Rows.Count = 0 Then
            MessageBox.Show("El periodo no esta disponible para consultar")
            Exit Sub

        End If

        renglon = Funciones.ayudaF4x_(dt, Me.txtquin2.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")

        If renglon IsNot Nothing Then
            Me.txtquin2.Text = renglon("CLAVE_PERIODO").trim
            btnAceptar.Focus()
        End If
    End Sub

    Private Sub txtquin2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtquin2.KeyDown
        If e.KeyCode = Keys.F4 Then

            ' F4 variant of the second box's lookup.
            dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", gCONFIG.CONN_STRING_BOOK)

            If dt.Rows.Count = 0 Then
                MessageBox.Show("El periodo no esta disponible para consultar")
                Exit Sub

            End If

            renglon = Funciones.ayudaF4x_(dt, Me.txtquin2.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")

            If renglon IsNot Nothing Then
                Me.txtquin2.Text = renglon("CLAVE_PERIODO").trim
                btnAceptar.Focus()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Binds any table to a checked list with the given display and value columns, the same binding
    ''' SetCatalogosGenerales_ applies to the concept list.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function
    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next

    End Sub
    ''' <summary>
    ''' Same switching rule and caption swap as the five-argument overload. The CheckListItems_ and
    ''' UnCheckListItems_ helpers it calls set the same states as CheckCLB_ and UnCheckCLB_.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)

        Dim InfoBoton As String = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or InfoBoton = "S" Then       '' en caso que el user quiera inverso
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub
    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        'las quincenas se checan por default
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)

        Next
    End Sub

End Class
End Namespace
