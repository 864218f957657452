' Carries out a menu command chosen by a key string: a structure check of the Espirit tables, or
' the create, edit, delete, XML export, XML import and ordering actions on calculation concepts.
' PerformOption normalises the key and routes it to one private handler, reading any record id or
' calculation type from the first entry of the inherited parameter list. Each handler catches its
' own exceptions and reports them in a message box. An exception that reaches the dispatcher ends
' the application. Every call from the dispatcher passes no parent form, so the forms open as
' modal dialogs.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace Classes
	Public Class CLS_MenuOption
        Inherits LORVAVEX.MINETRA.WinForms.Common.BaseMenuOptions


		''' <summary>
		''' The keys go to the base class, which exposes them through OptionKeys for PerformOption
		''' to read later.
		''' </summary>
		Public Sub New(ByVal MenuOptionKeys As String)
			MyBase.New(MenuOptionKeys)
		End Sub

        Public Overrides Sub PerformOption()
            Try
                ' Trimming and upper-casing make the match tolerant, so a key such as " chk "
                ' still selects the CHK branch.
                Dim myOptionKey As String = MyBase.OptionKeys.Trim.ToUpper

                Select Case myOptionKey
                    Case "CHK"
                        ExecuteChk()

                    Case "CONCEPTONUEVO"
                        ConceptoNuevo(Nothing)

                    Case "CONCEPTOEDITAR"
                        ' The first parameter entry is converted to Integer as the record id. If
                        ' the entry is missing or cannot be converted, the exception lands in the
                        ' Catch below.
                        ConceptoEditar(CInt(m_ParameterList(0)))

                    Case "CONCEPTOELIMINAR"
                        ConceptoEliminar(CInt(m_ParameterList(0)))

                    Case "CONCEPTOEXPORTAR"
                        ConceptoExporta()

                    Case "CONCEPTOIMPORTAR"
                        ConceptoImportar()

                    Case "CONCEPTOORDENAR"
                        ' Nothing is passed as the parent, so the ordering form opens modally. The
                        ' first parameter becomes its calculation type.
                        ConceptoOrdenar(Nothing, CInt(m_ParameterList(0)))

                    Case Else
                        MessageBox.Show("PerformOption: Opción seleccionada no existe.", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Select

            Catch ex As Exception
                ' End stops the whole process after the message, so a failed key conversion here
                ' closes the application instead of returning to the menu.
                MessageBox.Show(String.Format("PerformOption: {0}: {1}", ex.Message, MyBase.OptionKeys.Trim.ToUpper))
                End
            End Try

        End Sub

        ''' <summary>
        ''' Asks for confirmation and does work only on Yes. It then runs the structure check
        ''' synchronously while a progress window is open. The result stays 0 if the user declines
        ''' or the run throws.
        ''' </summary>
        Private Function ExecuteChk() As Boolean
            Dim myResult = 0
            Dim myProgress As WinForms.xFrmProgress = Nothing

            Try
                If MessageBox.Show("Con este proceso verificará la estructura de las tablas de Espirit. " & _
                                   "El proceso puede tardar un par de minutos. " & _
                                   "¿Confirma que desea ejecutar el proceso de verificación de tablas?", "Pregunta", MessageBoxButtons.YesNo, _
                                   MessageBoxIcon.Question) =
                        Windows.Forms.DialogResult.Yes Then

                    Dim myChkEspiritBAL = New LORVAVEX.ESPIRIT.Layers.BAL.CLS_CHKEspiritBAL()
                    ' The check is given the executable's startup folder, so its path does not
                    ' depend on the current working directory.
                    myChkEspiritBAL.ApplicationPath = Application.StartupPath
                    ' The progress window is built around the checker's ProgressTable, so the
                    ' checker must exist first.
                    myProgress = New LORVAVEX.MINETRA.WinForms.xFrmProgress(myChkEspiritBAL.ProgressTable)

                    myProgress.Show()
                    myChkEspiritBAL.ExecuteAssemblyBookStructure()
                    ' The window is only hidden here. Disposal happens in the Finally block, so it
                    ' is released even when the check throws.
                    myProgress.Hide()

                    MessageBox.Show("Proceso de verificación terminado correctamente.", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    myResult = True
                End If

                Return myResult
            Catch ex As Exception
                MessageBox.Show(String.Format("ExecuteChk_INVENT: {0}", ex.Message))
                Return myResult
            Finally
                ' myProgress is still Nothing when the user answered No, so the guard avoids
                ' disposing a window that was never created.
                If Not myProgress Is Nothing Then
                    myProgress.Dispose()
                End If
            End Try
        End Function


        ''' <summary>
        ''' With a parent, the form becomes a non-modal MDI child and is not disposed here. Without
        ''' one, it is shown modally and disposed once it closes.
        ''' </summary>
        Private Sub ConceptoNuevo(ByVal Parent As Form)
            Dim myForm As ConceptoNewForm

            Try
                myForm = New ConceptoNewForm()

                If Not Parent Is Nothing Then
                    myForm.MdiParent = Parent
                    myForm.Show()
                Else
                    myForm.ShowDialog()
                    myForm.Dispose()
                End If

            Catch ex As Exception
                MessageBox.Show("ConceptoNuevo: " & ex.Message)
            End Try
        End Sub

        Private Sub ConceptoEditar(ByVal Id As Integer)
            Dim myProceduresDbInfo As CLS_ProceduresDbInfo
            Dim myProceduresDbBAL As CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL

            Dim myProgrammParameterInfo As List(Of CLS_ProgramParametersInfo)
            Dim myProgrammParameterBAL As CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL

            Try
                ' The Using block disposes the edit form in every case, including Id <= 0, where
                ' the form is never shown.
                Using myForm = New WinForms.eBook.Forms.ConceptoEditForm()
                    If Id > 0 Then
                        '-- Inicializa los objetos del ProcedimientoAlmacenado y de sus parametros
                        myProceduresDbInfo = New CLS_ProceduresDbInfo()
                        myProgrammParameterInfo = New List(Of CLS_ProgramParametersInfo)()
                        myProceduresDbBAL = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProceduresDbBAL()
                        myProgrammParameterBAL = New CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_ProgramParametersBAL()

                        '-- Carga los datos del ProcedimientoAlmacenado
                        myProceduresDbInfo = myProceduresDbBAL.GetEntityObjects(Id)

                        '-- Carga los datos de los parametros del ProcedimientoAlmacenado
                        myProgrammParameterInfo = myProgrammParameterBAL.GetEntityObjectsList(Id)

                        '-- Carga los datos al formulario del ProcedimientoAlmacenado y de sus parametros
                        With myForm
                            .ProceduresDbInfo = myProceduresDbInfo
                            .ProgramParametersInfo = myProgrammParameterInfo
                            ' The procedure and its parameter list are assigned before ShowDialog,
                            ' so the form has both when it opens.
                            .ShowDialog()
                        End With
                    End If
                End Using
            Catch ex As Exception
                MessageBox.Show("ConceptoEditar: " & ex.Message)
            End Try
        End Sub

        Private Sub ConceptoEliminar(ByVal Id As Integer)
            Dim myConceptoBAL As CLS_ConceptosCalculoBAL
            Dim myResult As Integer

            Try
                ' An id of zero or less is ignored silently, with no prompt or message.
                If Id > 0 Then
                    If MessageBox.Show(String.Format("Confirma que desea eliminar el registro {0}?", Id), "Informacion", _
                                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                        myConceptoBAL = New CLS_ConceptosCalculoBAL()
                        myResult = myConceptoBAL.Delete(Id)

                        ' Delete returns a count, and the success message appears only when it is
                        ' above zero. A delete that affects no rows gives no feedback.
                        If myResult > 0 Then
                            MessageBox.Show("Eliminado correcta mente..")
                        End If
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("ConceptoEliminar: " & ex.Message)
            End Try
        End Sub

        Private Sub ConceptoExporta()
            Dim myConceptoBAL As CLS_ConceptosCalculoBAL
            Dim mySaveFileDialog As SaveFileDialog

            Try
                mySaveFileDialog = New SaveFileDialog()
                mySaveFileDialog.Filter = "(*.xml)|*.xml"
                mySaveFileDialog.AddExtension = True

                ' If the dialog is cancelled, no business object is created and no file is
                ' written.
                If mySaveFileDialog.ShowDialog() = DialogResult.OK Then
                    myConceptoBAL = New CLS_ConceptosCalculoBAL()
                    myConceptoBAL.ExportaToXML(mySaveFileDialog.FileName)
                End If

            Catch ex As Exception
                MessageBox.Show("ConceptoExporta: " & ex.Message)
            End Try
        End Sub

        Private Sub ConceptoImportar()
            Dim myConceptoBAL As CLS_ConceptosCalculoBAL
            Dim myFileDialog As OpenFileDialog

            Try
                myFileDialog = New OpenFileDialog()
                myFileDialog.Filter = "(*.xml)|*.xml"

                ' The import runs only when the user confirms a file, and that file path goes
                ' straight to the import.
                If myFileDialog.ShowDialog() = DialogResult.OK Then
                    myConceptoBAL = New CLS_ConceptosCalculoBAL()

                    myConceptoBAL.ImportaFromXML(myFileDialog.FileName)
                End If

            Catch ex As Exception
                MessageBox.Show("ConceptoImportar: " & ex.Message)
            End Try
        End Sub

        Private Sub ConceptoOrdenar(ByVal Parent As Form, ByVal TipoCalculo As Integer)
            Dim myForm As xNOP010001
            Try
                myForm = New xNOP010001
                ' The calculation type is set before the form is shown, so it is available when
                ' the form loads.
                myForm.TipoCalculo = TipoCalculo
                If Not Parent Is Nothing Then
                    myForm.MdiParent = Parent
                    myForm.Show()
                Else
                    ' On the modal path, the form is disposed once the dialog closes. On the MDI
                    ' path, its lifetime ends when the child window is closed.
                    myForm.ShowDialog()
                    myForm.Dispose()
                End If
            Catch ex As Exception
                MessageBox.Show("ConceptoOrdenar: " & ex.Message)
            End Try
        End Sub

    End Class
End Namespace
