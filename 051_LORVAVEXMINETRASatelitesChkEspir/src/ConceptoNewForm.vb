' Lets the user add a calculation concept to a calculation type, or change its order if that pair
' already exists. On load, both lookups are filled with key/description lists and the order is
' proposed from the type's highest order. On save, the pair is looked up first. An existing record
' only gets its order updated. A new one is created together with an initial SQL script text.
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.Zalbeno.BusinessLayer

Public Class ConceptoNewForm

    Private Sub xNOC010001_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim oBL As New CLS_TipoCalculoBAL
        ' Each lookup's Text shows the key ("Clave"), and its EditValue carries the description
        ' ("Descripcion"). Later code relies on this split.
        Me.TipoCalculoLookUpEdit.Properties.DataSource = oBL.GetEntityObject()
        Me.TipoCalculoLookUpEdit.Properties.DisplayMember = "Clave"
        Me.TipoCalculoLookUpEdit.Properties.ValueMember = "Descripcion"

        Dim oBL2 As New CLS_ConceptosBAL
        Me.ConceptosLookUpEdit.Properties.DataSource = oBL2.GetEntityObject()
        Me.ConceptosLookUpEdit.Properties.DisplayMember = "Clave"
        Me.ConceptosLookUpEdit.Properties.ValueMember = "Descripcion"

        Dim oBL3 As New CLS_ConceptosCalculoBAL
        ' With no type chosen yet the order keeps its default; EditValueChanged sets it once a type is picked.
        If IsNumeric(TipoCalculoLookUpEdit.Text) Then Me.OrdenSpinEdit.Value = oBL3.GetMaxOrden(TipoCalculoLookUpEdit.Text) + 1
    End Sub
    Private Sub BarButtonItemGuardar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemGuardar.ItemClick
        ' The flag is cleared for the whole save and restored in Finally, so a second click while
        ' saving does nothing.
        If bEnableEvents = True Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Try

                Me.SetProgramMessage("Guardando la configuración del procedimiento...")

                Dim oBL As New CLS_ConceptosCalculoBAL
                Dim xCLS As New CLS_ConceptosCalculoInfo
                xCLS.TipoCalculo = TipoCalculoLookUpEdit.Text
                xCLS.Clave = ConceptosLookUpEdit.Text.ToString().Trim()

                ' The lookup returns the stored record for this type and key. An Id above zero
                ' means the pair already exists.
                xCLS = oBL.GetEntityObject(xCLS)
                If xCLS.Id > 0 Then
                    'Actualizar
                    xCLS.Orden = OrdenSpinEdit.Value

                    oBL.Save(xCLS)
                    MessageBox.Show("Configuración guardada correctamente", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Close()

                Else

                    ' Type and key are set again because xCLS was replaced by the looked-up
                    ' object.
                    xCLS.TipoCalculo = TipoCalculoLookUpEdit.Text
                    xCLS.Clave = ConceptosLookUpEdit.Text.ToString().Trim()
                    xCLS.Descripcion = ConceptosLookUpEdit.EditValue.ToString().Trim()
                    xCLS.Orden = OrdenSpinEdit.Value

                    Dim EncRet As String = ""
                    ' The script header fills @CAP1 and @TOTAL from DBTRABNOMI_ACT for the worker,
                    ' concept and period when @ISCAP is '1', and sets both to 0 otherwise.
                    EncRet = EncRet & "IF @ISCAP = '1' " + vbCrLf
                    EncRet = EncRet & "BEGIN" + vbCrLf
                    EncRet = EncRet & "  SELECT @CAP1 = CAP1, @TOTAL = TOTAL FROM DBTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @T AND CLAVE_CONCEPTO = @E AND CLAVE_PERIODO = @P " + vbCrLf
                    EncRet = EncRet & "End " + vbCrLf
                    EncRet = EncRet & "ELSE BEGIN " + vbCrLf
                    EncRet = EncRet & "  SET @CAP1 = 0 " + vbCrLf
                    EncRet = EncRet & "  SET @TOTAL = 0 " + vbCrLf
                    EncRet = EncRet & "End " + vbCrLf

                    Dim caleco As String = ""
                    ' For concept "A1"/"Sueldo" and type "1"/"Semanal", the first line is
                    ' "--Calculo del Concepto: A1_Sueldo TN: 1_Semanal", followed by the header
                    ' block.
                    caleco = String.Format("--Calculo del Concepto: {0}_{1} TN: {2}_{3} {4}{5}", ConceptosLookUpEdit.Text.ToString().Trim(), ConceptosLookUpEdit.EditValue.ToString().Trim(), TipoCalculoLookUpEdit.Text.ToString().Trim(), TipoCalculoLookUpEdit.EditValue.ToString().Trim(), vbCrLf, EncRet)

                    ' If this returns False, the form stays open with no message.
                    If oBL.NewConceptoCalculo(xCLS, caleco) Then
                        MessageBox.Show("Configuración guardada correctamente", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Me.Close()
                    End If

                End If

            Catch err As Exception
                MessageBox.Show(err.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Me.SetProgramMessage("")
                Me.Cursor = Cursors.Default
            End Try

        End If
    End Sub

    Private Sub TipoCalculoLookUpEdit_EditValueChanged(sender As Object, e As EventArgs) Handles TipoCalculoLookUpEdit.EditValueChanged
        Dim oBL3 As New CLS_ConceptosCalculoBAL
        ' If type "1" has a highest order of 7, the proposed order is 8.
        Me.OrdenSpinEdit.Value = oBL3.GetMaxOrden(TipoCalculoLookUpEdit.Text.ToString()) + 1
    End Sub
End Class
