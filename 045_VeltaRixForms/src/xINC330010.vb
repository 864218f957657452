' Edits one rule-concept record. On load it fills the parent and dependency pickers from every
' stored concept, and when ClaveConcepto is already set it reads that record into the controls.
' Setting the class text refills the condition checklist, and this must happen before the stored
' conditions are ticked. Saving copies the controls back into the same ReglasInfo object, joins
' checked values into comma-separated strings and hands the object to the business layer.
Imports LORVAVEX.MINETRA.WinForms
Imports GarreVel.EntityObjects
Imports GarreVel.BusinessLayer
Imports DevExpress.XtraEditors.Controls
Imports System.ComponentModel
Public Class xINC330010
    Dim ReglasBAL As ReglasConceptosVisor_BAL
    Dim ConceptosSATBAL As CLS_dbPERCDEDUSATBAL
    ''' <summary>
    ''' Key of the record to edit; it is read only during Load, so it must be set before the form is
    ''' shown.
    ''' </summary>
    Property ClaveConcepto As String
    ''' <summary>
    ''' LoadEntiy fills this record, and the save handler later changes and saves the same instance.
    ''' </summary>
    Dim ReglasInfo As ReglasConceptosVisor_INFO



    Public Sub LoadEntiy()

        ReglasInfo = ReglasBAL.GetEntity(_ClaveConcepto)

        If ReglasInfo IsNot Nothing Then
            TextEditclave.Text = ReglasInfo.Clave
            TextEditConcepto.Text = ReglasInfo.Concepto

            ' The counter follows the loop position so that the matching item's index can be
            ' selected; if no value matches, the selection is left unchanged.
            Dim ryg As Integer = 0
            For Each tm As CheckedListBoxItem In ComboBoxEditPadre.Properties.Items
                If tm.Value = ReglasInfo.Branch Then
                    ComboBoxEditPadre.SelectedIndex = ryg
                    Exit For
                End If
                ryg += 1
            Next


            Dim rys As Integer = 0
            For Each tm As CheckedListBoxItem In ComboBoxEditDependencia.Properties.Items
                If tm.Value = ReglasInfo.DEPENDENCIAIMPORTE Then
                    ComboBoxEditDependencia.SelectedIndex = rys
                    Exit For
                End If
                rys += 1
            Next

            ' Assigning this text raises TextEditClase_TextChanged, which refills the condition
            ' checklist for this class; LoadMarkconceptos depends on that list being filled first.
            TextEditClase.Text = ReglasInfo.Clase
            ComboBoxEditTitulo.SelectedItem = ReglasInfo.Titulo
            ComboBoxEditActivo.SelectedItem = ReglasInfo.Activo
            ComboBoxEditTipo.SelectedItem = ReglasInfo.Tipo
            ' Index 0 is the default, a stored "G" selects index 1 and an "E" selects index 2.
            ComboBoxEditImporte.SelectedIndex = 0

            If ReglasInfo.Importe = "E" Then
                ComboBoxEditImporte.SelectedIndex = 2
            End If
            If ReglasInfo.Importe = "G" Then
                ComboBoxEditImporte.SelectedIndex = 1
            End If

            ' An item is checked when its value equals any piece of TipoRegimen, so "02,05" ticks
            ' the items valued "02" and "05"; other items keep their state.
            For Each itm As CheckedListBoxItem In CheckedComboBoxEditRegimen.Properties.Items

                For Each str As String In ReglasInfo.TipoRegimen.Split(",")
                    If itm.Value.Equals(str) Then
                        itm.CheckState = CheckState.Checked
                    End If
                Next

            Next
            CheckedComboBoxEditRegimen.Refresh()
            LoadMarkconceptos()
        End If
    End Sub
    Public Sub LoadPadre()
        Dim itmrvis As CheckedListBoxItem
        Dim dt As DataTable
        ' Each item object is added to both combos, so both list every stored concept; items are
        ' appended, so a second call would duplicate them.
        dt = ReglasBAL.All
        For Each dr As DataRow In dt.Rows
            itmrvis = New CheckedListBoxItem
            itmrvis.Description = dr("Concepto")
            itmrvis.Value = dr("Clave")
            ComboBoxEditPadre.Properties.Items.Add(itmrvis)
            ComboBoxEditDependencia.Properties.Items.Add(itmrvis)
        Next
    End Sub
    Private Sub LoadConceptos(ByVal Tipo As String)
        Dim itmrvis As CheckedListBoxItem
        Dim dt As DataTable
        dt = ConceptosSATBAL.GetConcetpOfType(Tipo)
        ' Clearing first makes each class change replace the list; a Nothing table leaves the list
        ' empty.
        CheckedListBoxControlLisa.Items.Clear()
        If dt IsNot Nothing Then
            For Each dr As DataRow In dt.Rows
                itmrvis = New CheckedListBoxItem
                itmrvis.Description = dr("clave_nombre")
                itmrvis.Value = dr("CLAVE_CONCEPTO")
                CheckedListBoxControlLisa.Items.Add(itmrvis)
            Next
        End If

    End Sub
    Private Sub LoadMarkconceptos()

        CheckedListBoxControlLisa.BeginUpdate()
        For Each itm As CheckedListBoxItem In CheckedListBoxControlLisa.Items

            ' Exit For stops at the first matching key, because one match is enough to check the
            ' item.
            For Each str As String In ReglasInfo.Condicion.Split(",")
                If itm.Value.Equals(str) Then
                    itm.CheckState = CheckState.Checked
                    Exit For
                End If
            Next

        Next
        CheckedListBoxControlLisa.EndUpdate()
    End Sub

    Private Sub xINC330010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.WindowState = FormWindowState.Maximized
            ReglasBAL = New ReglasConceptosVisor_BAL
            ConceptosSATBAL = New CLS_dbPERCDEDUSATBAL

            LoadPadre()
            ' Without a key, only the pickers are filled and no record is read.
            If Not String.IsNullOrWhiteSpace(_ClaveConcepto) Then
                LoadEntiy()
            End If

        Catch ex As Exception
            MessageBox.Show("Cargar: " & ex.Message)
        End Try
    End Sub

    Private Sub BarButtonItemGuardar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemGuardar.ItemClick
        Try

            ReglasInfo.Clave = TextEditclave.Text
            ReglasInfo.Concepto = TextEditConcepto.Text
            Dim itemnm As CheckedListBoxItem

            ' When no parent is chosen, Branch is stored as 0; the dependency below follows the
            ' same rule.
            itemnm = ComboBoxEditPadre.SelectedItem
            If itemnm IsNot Nothing Then
                ReglasInfo.Branch = itemnm.Value

            Else
                ReglasInfo.Branch = 0

            End If
            ReglasInfo.Activo = ComboBoxEditActivo.EditValue
            ReglasInfo.Clase = TextEditClase.Text
            itemnm = ComboBoxEditDependencia.SelectedItem
            If itemnm IsNot Nothing Then
                ReglasInfo.DEPENDENCIAIMPORTE = itemnm.Value

            Else
                ReglasInfo.DEPENDENCIAIMPORTE = 0

            End If
            ReglasInfo.Tipo = ComboBoxEditTipo.EditValue
            ReglasInfo.Titulo = ComboBoxEditTitulo.EditValue
            ' Only the first character of the chosen text is kept, to match the single-letter
            ' codes that LoadEntiy reads back.
            ReglasInfo.Importe = Strings.Left(CStr(ComboBoxEditImporte.EditValue), 1)

            Dim selectedItems As String = String.Empty
            For Each itm As CheckedListBoxItem In CheckedComboBoxEditRegimen.Properties.Items
                If itm.CheckState = CheckState.Checked Then
                    ' A comma goes in only before the second and later values, so checked "02" and
                    ' "05" give "02,05", the format LoadEntiy splits.
                    selectedItems += IIf(selectedItems.Length > 0, ",", "")
                    selectedItems += itm.Value
                End If

            Next

            ReglasInfo.TipoRegimen = selectedItems

            selectedItems = String.Empty
            ' CheckedItems already holds only ticked entries, so no state test is needed here.
            For Each itm As CheckedListBoxItem In CheckedListBoxControlLisa.CheckedItems
                selectedItems += IIf(selectedItems.Length > 0, ",", "")
                selectedItems += itm.Value
            Next

            ReglasInfo.Condicion = selectedItems


            ReglasBAL.SAve(ReglasInfo)
            MessageBox.Show("Guardado")
        Catch ex As Exception
            MessageBox.Show("Guardar: " & ex.Message)

        End Try
    End Sub

    Private Sub ComboBoxEditTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxEditTipo.SelectedIndexChanged

    End Sub

    Private Sub TextEditClase_TextChanged(sender As Object, e As EventArgs) Handles TextEditClase.TextChanged
        Dim txtb As DevExpress.XtraEditors.TextEdit = sender
        ' Blank text leaves the condition list as it is instead of clearing it.
        If Not String.IsNullOrWhiteSpace(txtb.Text) Then
            LoadConceptos(txtb.Text)
        End If

    End Sub
End Class
