' Shows one level at a time of a folder hierarchy held in dtOpciones, which CargaTablasPrincipales
' fills from CLS_TABLEROCONTROL.getAllTablerosandFolders on the form's first activation.
' CargaOpciones lists the rows whose MENU20 equals ActualFolder. Rows with FORREP20 "M" are
' containers whose ID other rows point to through MENU20, and rows with "R" are leaf items that
' other forms open. Edit descends into an "M" row and pushes the folder it leaves into
' dtHistorial, the Back button pops the newest history row, and Home jumps to RootFolder. Modo_ 0
' enables creating, deleting, copying and configuring, while Modo_ 1 hides those buttons and opens
' "R" items in EC340020.
#Region " Imports "

Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.General

#End Region

Namespace eBook.Forms
Public Class xEBC360011

#Region " Routines "

    ''' <summary>
    ''' Limpiar must run after InitializeComponent. It sets Inicio_ so the first Activated event
    ''' loads data, and it leaves ActualFolder and RootFolder at 0, so this overload lists the rows
    ''' whose MENU20 is 0.
    ''' </summary>
    Public Sub New(ByVal Modo As Integer)
        MyBase.New()

        InitializeComponent()
        Limpiar()

        Modo_ = Modo
    End Sub

    ''' <summary>
    ''' Works like the one-argument overload but starts the listing and Home at FolderActual. The
    ''' folder assignments come after Limpiar because Limpiar resets both folders to 0.
    ''' </summary>
    Public Sub New(ByVal Modo As Integer, ByVal FolderActual As Integer)
        MyBase.New()

        InitializeComponent()
        Limpiar()

        Modo_ = Modo
        ActualFolder = FolderActual
        RootFolder = FolderActual
    End Sub

    Public WriteOnly Property Tablero() As Integer
        Set(ByVal value As Integer)
            Tablero_ = value
        End Set
    End Property

    ''' <summary>
    ''' Passed on to the dialogs opened for new "R" items, levels, data and editing, so it must be
    ''' set before the user opens any of them.
    ''' </summary>
    Public Property AdvancedMode() As Boolean
        Get
            Return m_AdvancedMode
        End Get
        Set(ByVal value As Boolean)
            m_AdvancedMode = value
        End Set
    End Property

#End Region

#Region " Events "

    Private Sub HomeBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles HomeBarButtonItem.ItemClick
        Try
            BackFolder = 0
            BackFolderName = ""
            ' Home leaves dtHistorial untouched, so pressing Back afterwards still walks through
            ' the folders visited before.
            ActualFolder = RootFolder
            ActualFolderName = RootFolderName
            CargaOpciones()
        Catch ex As Exception
            MessageBox.Show("Error en la función btnHome_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Activated fires every time the form regains focus. Inicio_ limits the full load to the first
    ''' time, or to the next time after TreeBarButtonItem calls Limpiar.
    ''' </summary>
    Private Sub xEBC360011_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        Try

            FormNameBarStaticItem.Caption = Me.Name

            If Inicio_ Then
                Inicio_ = False
                Dim bTablas As Boolean
                bContinua = True
                lblEspera.BringToFront()
                lblEspera.Visible = True
                DeshabilitaBotones()

                ' If the load fails, the method exits with every button still disabled and the
                ' wait label still showing.
                bTablas = CargaTablasPrincipales()

                If bTablas = False Then
                    Exit Sub
                End If
                CargaOpciones()
                HabilitaBotones()
            End If

        Catch ex As Exception
            MessageBox.Show("Error en la función CargaOpciones(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Inicio_ is cleared even when loading throws, so a failed first load is not retried
            ' on later activations.
            Inicio_ = False
        End Try

    End Sub

    Private Sub NuevoFolderBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles NuevoFolderBarButtonItem.ItemClick
        Try
            Dim itmNuevo As DataRow
            Dim xForm As xEBC370011
            ' Opens xEBC370011 with "M" and the current folder. NuevoRenglon is read after the
            ' modal dialog closes and before Dispose.
            xForm = New xEBC370011("M", ActualFolder)
            xForm.ShowDialog()
            itmNuevo = xForm.NuevoRenglon
            xForm.Dispose()
            ' A returned row is copied into dtOpciones, so the listing can show it without
            ' reloading the whole table from the source.
            If Not itmNuevo Is Nothing Then
                dtOpciones.ImportRow(itmNuevo)
            End If
            ' The list is rebuilt even when the dialog returned no row.
            CargaOpciones()

        Catch ex As Exception
            MessageBox.Show("Error en la función btnNewFolder_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lsvTableros_DoubleClick_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvTableros.DoubleClick
        Edit()
    End Sub

    Private Sub BackBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BackBarButtonItem.ItemClick
        Try
            Dim itmRow() As DataRow
            ' Sorting by the auto-increment ID in descending order puts the most recently pushed
            ' folder first, which makes dtHistorial a stack. For example, starting at folder 0,
            ' entering folder 5 and then folder 9 pushes row ID 0 (RUTA 0) and row ID 1 (RUTA 5).
            ' Back then returns to 5, and a second Back returns to 0.
            itmRow = dtHistorial.Select("", "ID DESC", DataViewRowState.CurrentRows)
            ' With an empty history, the current folder is simply reloaded.
            If itmRow.Length > 0 Then
                Dim itmActual As DataRow
                itmActual = itmRow(0)
                BackFolder = 0
                BackFolderName = ""
                ActualFolder = CInt(itmActual("RUTA"))
                ActualFolderName = itmActual("NOMBRE").ToString.Trim
                ' These rows were added and never accepted, so Delete removes them outright and
                ' they are never popped again.
                itmActual.Delete()
            End If
            CargaOpciones()
        Catch ex As Exception
            MessageBox.Show("Error en la función btnAnterior_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub NuevoTableroBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles NuevoTableroBarButtonItem.ItemClick
        Try
            ' New "R" items can only be created in mode 0; any other mode does nothing.
            Select Case Modo_
                Case 0
                    Dim itmNuevo As DataRow
                    Dim xForm As xEBC370011
                    xForm = New xEBC370011("R", ActualFolder)
                    xForm.AdvancedMode = m_AdvancedMode
                    xForm.ShowDialog()
                    itmNuevo = xForm.NuevoRenglon
                    xForm.Dispose()
                    If Not itmNuevo Is Nothing Then
                        dtOpciones.ImportRow(itmNuevo)
                    End If
                    CargaOpciones()
                Case Else
            End Select

        Catch ex As Exception
            MessageBox.Show("Error en la función btnNuevoTablero_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub NivelesBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles NivelesBarButtonItem.ItemClick
        Try
            If Not lsvTableros.FocusedItem Is Nothing Then
                ' Column 2 holds FORREP20 and column 1 holds the ID, in the order CargaOpciones
                ' builds them. The IsNumeric check keeps CInt from throwing on a non-numeric ID.
                If lsvTableros.FocusedItem.SubItems(2).Text.Trim = "R" AndAlso IsNumeric(lsvTableros.FocusedItem.SubItems(1).Text.Trim) Then
                    Dim xForm As xEBC310012
                    ' The argument 1 here, like the 2 in DatosBarButtonItem_ItemClick, is the only
                    ' difference between the two dialogs these handlers open.
                    xForm = New xEBC310012(1)
                    xForm.IdTablero = CInt(lsvTableros.FocusedItem.SubItems(1).Text.Trim)
                    xForm.AdvancedMode = m_AdvancedMode
                    xForm.ShowDialog()
                    xForm.Dispose()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Error en la función btnConfigNivel_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Focus returns to the list whether the dialog succeeded or threw, so keyboard
            ' navigation continues.
            lsvTableros.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' The per-item buttons are enabled only while the focused row is "R". When nothing is focused
    ''' they keep their previous state.
    ''' </summary>
    Private Sub lsvTableros_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lsvTableros.SelectedIndexChanged
        If Not lsvTableros.FocusedItem Is Nothing Then
            If lsvTableros.FocusedItem.SubItems(2).Text.Trim = "R" Then
                NivelesBarButtonItem.Enabled = True
                DatosBarButtonItem.Enabled = True
                GeneralBarButtonItem.Enabled = True
                EditBarButtonItem.Enabled = True
                CopyBarButtonItem.Enabled = True
            Else
                NivelesBarButtonItem.Enabled = False
                DatosBarButtonItem.Enabled = False
                GeneralBarButtonItem.Enabled = False
                EditBarButtonItem.Enabled = False
                CopyBarButtonItem.Enabled = False
            End If
        End If
    End Sub

    Private Sub DatosBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles DatosBarButtonItem.ItemClick
        Try
            If Not lsvTableros.FocusedItem Is Nothing Then
                If lsvTableros.FocusedItem.SubItems(2).Text.Trim = "R" AndAlso IsNumeric(lsvTableros.FocusedItem.SubItems(1).Text.Trim) Then
                    Dim xForm As xEBC310012
                    xForm = New xEBC310012(2)
                    xForm.IdTablero = CInt(lsvTableros.FocusedItem.SubItems(1).Text.Trim)
                    xForm.AdvancedMode = m_AdvancedMode
                    xForm.ShowDialog()
                    xForm.Dispose()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Error en la función btnDatos_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            lsvTableros.Focus()
        End Try
    End Sub

    Private Sub GeneralBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles GeneralBarButtonItem.ItemClick
        Try
            If Not lsvTableros.FocusedItem Is Nothing Then
                If lsvTableros.FocusedItem.SubItems(2).Text.Trim = "R" AndAlso IsNumeric(lsvTableros.FocusedItem.SubItems(1).Text.Trim) Then
                    Select Case Modo_
                        Case 0
                            Dim xForm As xEBC370011
                            ' Uses the one-argument constructor with the focused item's ID, unlike
                            ' the two-argument form used for new items.
                            xForm = New xEBC370011(CInt(lsvTableros.FocusedItem.SubItems(1).Text.Trim))
                            xForm.ShowDialog()
                            xForm.Dispose()
                        Case Else
                    End Select
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Error en la función btnConfigGral_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            lsvTableros.Focus()
        End Try
    End Sub

    Private Sub DeleteBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles DeleteBarButtonItem.ItemClick
        Try
            Cursor = Cursors.WaitCursor

            ' Deletion works only in mode 0; other modes leave the wait cursor on briefly and do
            ' nothing.
            Select Case Modo_
                Case 0
                    If Not lsvTableros.FocusedItem Is Nothing Then
                        If lsvTableros.FocusedItem.SubItems(2).Text.Trim = "M" AndAlso IsNumeric(lsvTableros.FocusedItem.SubItems(1).Text.Trim) Then
                            Dim itmRow() As DataRow
                            ' An "M" row can be deleted only when no current row in dtOpciones has
                            ' it as its MENU20 parent. For example, folder 12 holding one row with
                            ' MENU20 = 12 is refused with a message. Rows already deleted locally
                            ' do not count because of the CurrentRows filter.
                            itmRow = dtOpciones.Select("MENU20 = " & lsvTableros.FocusedItem.SubItems(1).Text.Trim, "", DataViewRowState.CurrentRows)
                            If itmRow.Length > 0 Then
                                MessageBox.Show("La carpeta " & lsvTableros.FocusedItem.Text.Trim & " no puede ser eliminada debido a que contiene otros elementos", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Else
                                EliminaElemento(False)
                            End If
                        ElseIf lsvTableros.FocusedItem.SubItems(2).Text.Trim = "R" AndAlso IsNumeric(lsvTableros.FocusedItem.SubItems(1).Text.Trim) Then
                            EliminaElemento(True)
                        End If
                    End If

                Case Else
            End Select


        Catch ex As Exception
            MessageBox.Show("Error en la función btnAceptar_Click" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub TreeBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles TreeBarButtonItem.ItemClick
        Dim xForm As xEBC420011
        xForm = New xEBC420011
        Try
            Cursor = Cursors.WaitCursor

            ' xEBC420011 receives the same DataTable instance as this form.
            xForm.TABLEROS = dtOpciones
            xForm.ShowDialog()
            ' After the tree dialog closes, Limpiar resets both folders to 0, empties the history
            ' and sets Inicio_. Calling Activated directly then reloads dtOpciones from the source
            ' and lists folder 0, even when the form was opened at another folder.
            Limpiar()
            xEBC360011_Activated(Me, e)
        Catch ex As Exception
            MessageBox.Show("Error en la función btnArbol_Click(" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Dispose sits in Finally because the dialog is created before the Try block.
            xForm.Dispose()
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub CopyBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles CopyBarButtonItem.ItemClick
        Try

            ' bContinua blocks re-entry: the DoEvents calls inside CargaOpciones could let a
            ' second click through while a copy is in progress.
            If bContinua Then
                bContinua = False
                Cursor = Cursors.WaitCursor
                If Not lsvTableros.FocusedItem Is Nothing Then
                    If lsvTableros.FocusedItem.SubItems(2).Text.Trim = "R" AndAlso IsNumeric(lsvTableros.FocusedItem.SubItems(1).Text.Trim) Then
                        Dim itmTablero As CLS_TABLEROCONTROL
                        Dim iTablero As Integer
                        iTablero = CInt(lsvTableros.FocusedItem.SubItems(1).Text.Trim)
                        ' Only positive IDs are copied.
                        If iTablero > 0 Then
                            itmTablero = New CLS_TABLEROCONTROL(iTablero, True)
                            itmTablero.SaveaCopy()
                            ' The whole table is reloaded from the source so the new copy appears
                            ' in the listing.
                            dtOpciones = CLS_TABLEROCONTROL.getAllTablerosandFolders
                            ' bContinua must be set back to True before CargaOpciones, because
                            ' CargaOpciones does nothing while it is False.
                            bContinua = True
                            CargaOpciones()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Error en la función btnCopiar_Click(" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
            ' Resetting in Finally keeps an exception from leaving copying, and CargaOpciones,
            ' permanently blocked.
            bContinua = True
        End Try
    End Sub

    Private Sub EditBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles EditBarButtonItem.ItemClick
        Edit()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Returns False when the source yields Nothing. On an exception it shows the error, clears
    ''' bContinua and reaches End Function, which returns the Boolean default, False. If bContinua
    ''' is already False it returns True without loading anything.
    ''' </summary>
    Private Function CargaTablasPrincipales() As Boolean
        Try

            If bContinua Then
                lblEspera.Text = "Cargando Tablas Principales..."
                ' DoEvents lets the label repaint before the blocking data call.
                Application.DoEvents()

                dtOpciones = CLS_TABLEROCONTROL.getAllTablerosandFolders

                If dtOpciones Is Nothing Then
                    MessageBox.Show("No fue posible obtener la información de tableros.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    bContinua = False
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception
            MessageBox.Show("Error en la función CargaTablasPrincipales(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            bContinua = False

        Finally
            Inicio_ = False

        End Try

    End Function

    Private Sub CargaOpciones()
        Try
            ' Does nothing while bContinua is False, so the list keeps whatever it showed before.
            If bContinua Then
                Cursor = Cursors.WaitCursor
                lblEspera.Text = "Obteniendo Books Opciones..."
                Application.DoEvents()

                LimpiaListView()

                Dim itmRow() As DataRow
                Dim itmActual As DataRow
                Dim itmList As ListViewItem

                ' The ActualFolder number is concatenated into the filter expression. Sorting by
                ' FORREP20 and then NOMBRE20 puts "M" rows before "R" rows, each group in name
                ' order. This overload of Select returns only current rows, so locally deleted
                ' rows disappear.
                itmRow = dtOpciones.Select("MENU20 = " & ActualFolder, "FORREP20, NOMBRE20")

                If itmRow.Length > 0 Then
                    lblEspera.Text = "Preparando información a desplegar..."
                    Application.DoEvents()
                    For Each itmActual In itmRow

                        ' Image 0 is the default, and it is switched to 1 below for "R" rows.
                        itmList = New ListViewItem(itmActual("NOMBRE20").ToString.Trim, 0)
                        ' In mode 0, an "R" row named A with NOMREP20 B is shown as "A (B)".
                        If Modo_ = 0 Then
                            If itmActual("FORREP20").ToString.Trim = "R" Then
                                itmList.Text &= " (" & itmActual("NOMREP20").ToString.Trim & ")"
                            End If
                        End If
                        ' The order of the subitems matters: every handler reads the ID from index
                        ' 1 and FORREP20 from index 2.
                        itmList.SubItems.Add("" & itmActual("ID"))
                        itmList.SubItems.Add(itmActual("FORREP20").ToString.Trim)
                        If itmActual("FORREP20").ToString.Trim = "R" Then
                            itmList.ImageIndex = 1
                        End If

                        lsvTableros.Items.Add(itmList)
                        ' DoEvents runs for each item, so other clicks can be handled while the
                        ' list is only partly filled.
                        Application.DoEvents()
                    Next

                    lsvTableros.Focus()
                    ' The wait label is hidden only when rows exist. For an empty folder it stays
                    ' visible and shows the message below.
                    lblEspera.Visible = False
                    Application.DoEvents()
                Else
                    lblEspera.Text = "No hay elementos para desplegar."
                    Application.DoEvents()
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("Error en la función CargaOpciones(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Inicio_ = False
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub LimpiaListView()
        Try
            lsvTableros.Items.Clear()

        Catch ex As Exception
            MessageBox.Show("Error en la función LimpiaListView(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub DeshabilitaBotones()
        Try
            ' Sets the wait cursor that HabilitaBotones restores.
            Cursor = Cursors.WaitCursor

            HomeBarButtonItem.Enabled = False
            NuevoFolderBarButtonItem.Enabled = False
            NuevoTableroBarButtonItem.Enabled = False
            NivelesBarButtonItem.Enabled = False
            DatosBarButtonItem.Enabled = False
            GeneralBarButtonItem.Enabled = False
            BackBarButtonItem.Enabled = False
            DeleteBarButtonItem.Enabled = False
            EditBarButtonItem.Enabled = False
            TreeBarButtonItem.Enabled = False
            CopyBarButtonItem.Enabled = False

        Catch ex As Exception
            MessageBox.Show("Error en la función btnNuevoTablero_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves Niveles, Datos, General, Edit and Copy disabled; lsvTableros_SelectedIndexChanged
    ''' enables them once an "R" item is focused.
    ''' </summary>
    Private Sub HabilitaBotones()
        Try
            HomeBarButtonItem.Enabled = True
            BackBarButtonItem.Enabled = True
            NuevoFolderBarButtonItem.Enabled = True
            NuevoTableroBarButtonItem.Enabled = True
            DeleteBarButtonItem.Enabled = True
            TreeBarButtonItem.Enabled = True

            ' In mode 1 only Home and Back remain visible.
            If Modo_ = 1 Then
                NuevoFolderBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                NuevoTableroBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                NivelesBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                DatosBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                GeneralBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                DeleteBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                EditBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                TreeBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                CopyBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
            End If

            Cursor = Cursors.Default
        Catch ex As Exception
            MessageBox.Show("Error en la función btnNuevoTablero_Click(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub MouseDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lsvTableros.MouseDown
        ' The context menu exists only in mode 0. A right-click first selects the item under the
        ' pointer, and the menu appears only for "R" items.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Modo_ = 0 Then
            Dim itmListView As ListView
            itmListView = CType(sender, ListView)
            Dim itmPoint As ListViewItem
            itmPoint = itmListView.GetItemAt(e.X, e.Y)
            If Not itmPoint Is Nothing Then
                itmListView.SelectedItems.Clear()
                itmPoint.Selected = True
                If itmPoint.SubItems(2).Text.Trim = "R" Then
                    ' The menu is placed at the cursor, converted into the list's client
                    ' coordinates.
                    ContextMenu1.Show(CType(sender, Control), sender.PointToClient(MousePosition))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' bTablero only changes the wording of the messages; the deletion path is the same for "M" and
    ''' "R" rows.
    ''' </summary>
    Private Sub EliminaElemento(ByVal bTablero As Boolean)
        Dim itmTablero As CLS_TABLEROCONTROL = Nothing
        Dim itmRow() As DataRow

        Try
            Cursor = Cursors.WaitCursor

            If MessageBox.Show("¿Esta seguro de querer eliminar " & IIf(bTablero = True, "el tablero ", " la carpeta ") & lsvTableros.FocusedItem.Text.Trim & "?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' The deletion runs through deletelogic on a CLS_TABLEROCONTROL built from the
                ' focused ID. Only when it returns True are the local rows and the list item
                ' removed, which keeps dtOpciones in line with the source.
                itmTablero = New CLS_TABLEROCONTROL(CType(lsvTableros.FocusedItem.SubItems(1).Text.Trim, Integer))

                If itmTablero.deletelogic Then
                    ' Every current row with that ID is marked deleted, so later CurrentRows
                    ' filters, including the child check for folders, skip it.
                    itmRow = dtOpciones.Select("ID = " & lsvTableros.FocusedItem.SubItems(1).Text.Trim, "", DataViewRowState.CurrentRows)
                    For Each Row As DataRow In itmRow
                        Row.Delete()
                    Next
                    lsvTableros.Items.Remove(lsvTableros.FocusedItem)

                    MsgBox("Registro eliminado correctamente")
                Else
                    MessageBox.Show("No fue posible eliminar " & IIf(bTablero = True, "el tablero ", " la carpeta "), "Importante", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("Error en la función EliminaElemento(" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub Limpiar()
        Try
            Inicio_ = True
            ActualFolder = 0
            ActualFolderName = ""
            RootFolder = 0
            RootFolderName = ""

            ' Replacing the table drops the entire history, so Back has nothing to pop after a
            ' reset.
            dtHistorial = New DataTable("HISTORIAL")
            Dim key As New DataColumn()
            key.ColumnName = "ID"
            ' IDs increase with each push, which is what lets the Back button find the newest
            ' entry by sorting on ID.
            key.DataType = GetType(Double)
            key.AutoIncrement = True
            dtHistorial.Columns.Add(key)

            dtHistorial.Columns.Add("NOMBRE", GetType(String))
            dtHistorial.Columns.Add("RUTA", GetType(Double))

        Catch ex As Exception
            MessageBox.Show("Error en la función Limpiar(" & ex.TargetSite.Name & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub Edit()
        Dim itmRow As DataRow
        Try
            If Not lsvTableros.FocusedItem Is Nothing Then
                If lsvTableros.FocusedItem.SubItems(2).Text.Trim = "M" AndAlso IsNumeric(lsvTableros.FocusedItem.SubItems(1).Text.Trim) Then
                    ' The folder being left is stored and pushed into dtHistorial before
                    ' ActualFolder changes, so Back can return to it.
                    BackFolder = ActualFolder
                    BackFolderName = ActualFolderName
                    ActualFolder = CInt(lsvTableros.FocusedItem.SubItems(1).Text.Trim)
                    ActualFolderName = lsvTableros.FocusedItem.Text.Trim

                    itmRow = dtHistorial.NewRow
                    itmRow("NOMBRE") = BackFolderName
                    itmRow("RUTA") = BackFolder
                    dtHistorial.Rows.Add(itmRow)

                    CargaOpciones()
                ElseIf lsvTableros.FocusedItem.SubItems(2).Text.Trim = "R" AndAlso IsNumeric(lsvTableros.FocusedItem.SubItems(1).Text.Trim) Then
                    ' Mode 0 opens xEBC320011 and then reloads the list. Mode 1 opens EC340020,
                    ' which the Using block disposes. Any other mode does nothing.
                    Select Case Modo_
                        Case 0
                            Dim xForm As xEBC320011
                            xForm = New xEBC320011
                            xForm.IdTablero = CInt(lsvTableros.FocusedItem.SubItems(1).Text.Trim)
                            xForm.AdvancedMode = m_AdvancedMode
                            xForm.ShowDialog()
                            xForm.Dispose()

                            CargaOpciones()
                        Case 1
                            Using item As EC340020 = New EC340020()
                                With item
                                    .DashBoardId = CInt(lsvTableros.FocusedItem.SubItems(1).Text.Trim)
                                    .ShowDialog()
                                End With
                            End Using

                    End Select

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Error en la función lsvTableros_DoubleClick(" & ex.TargetSite.Name.Trim & "): " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Context-menu entries reuse the toolbar handlers. Passing Nothing as the event args works
    ''' because none of these handlers reads sender or e.
    ''' </summary>
    Private Sub MnuA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuA.Click
        EditBarButtonItem_ItemClick(lsvTableros, Nothing)
    End Sub

    Private Sub mnuB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuB.Click
        DeleteBarButtonItem_ItemClick(sender, Nothing)
    End Sub

    Private Sub MnuC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuC.Click
        GeneralBarButtonItem_ItemClick(sender, Nothing)
    End Sub

    Private Sub mnuD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuD.Click
        NivelesBarButtonItem_ItemClick(sender, Nothing)
    End Sub

    Private Sub mnuE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuE.Click
        DatosBarButtonItem_ItemClick(sender, Nothing)
    End Sub

#End Region

#Region " Fields "

    ''' <summary>
    ''' Set by Limpiar and cleared after the first load attempt; it gates the load inside the
    ''' Activated handler.
    ''' </summary>
    Private Inicio_ As Boolean
    ''' <summary>
    ''' Holds the whole hierarchy. The columns used here are ID, MENU20 (the parent folder),
    ''' FORREP20 ("M" or "R"), NOMBRE20 and NOMREP20.
    ''' </summary>
    Private dtOpciones As DataTable
    ''' <summary>
    ''' ActualFolder is the MENU20 value being listed; RootFolder is where Home returns.
    ''' </summary>
    Private ActualFolder As Integer, ActualFolderName As String, RootFolder As Integer, RootFolderName As String
    ''' <summary>
    ''' Staging values that Edit copies into a history row before descending.
    ''' </summary>
    Private BackFolder As Integer, BackFolderName As String
    ''' <summary>
    ''' Code branches here on 0 and 1; any other value disables most actions.
    ''' </summary>
    Private Modo_ As Integer
    ''' <summary>
    ''' Must be True for CargaTablasPrincipales, CargaOpciones and copying to run. It is cleared
    ''' when loading fails and while a copy is in progress.
    ''' </summary>
    Private bContinua As Boolean
    ''' <summary>
    ''' A stack of folders visited before each descent, with columns ID, NOMBRE and RUTA.
    ''' </summary>
    Private dtHistorial As DataTable
    Private Tablero_ As Integer
    Private m_AdvancedMode As Boolean

#End Region

End Class
End Namespace
