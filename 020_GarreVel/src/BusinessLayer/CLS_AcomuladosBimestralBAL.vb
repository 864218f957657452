' Builds the field layout and the book structures for the bimestral accumulations book, and passes
' its records and queries to the data layer. GetTemplateFieldCollection is the only source of the
' twelve fields, and each call creates new field objects, so the two book structures never share
' them. Save, GetEntityObject and GetAcum call CLS_AcomuladosBimestralDAL. The instance made in
' the constructor serves Save and GetAcum, while GetEntityObject opens its own. Errors from the
' structure builders keep the original as inner exception; errors from GetEntityObject and Save
' keep only the message text.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
''' <summary>
''' Defines and persists the "Acumulados Bimestral" book. It has two table sets: dbTrabAcum_B, and
''' dbNorberiaAcum_B through GetBookStructureNORBERIA. Both share one field layout and one template
''' version.
''' </summary>
Public Class CLS_AcomuladosBimestralBAL
    Public Const BookName As String = "Acumulados Bimestral"
    Public Const SubSetName As String = "SubSet-Acumulados Bimestral"
    ''' <summary>
    ''' Made in the constructor and shared by Save and GetAcum for the life of this object.
    ''' </summary>
    Private m_EntityObjectDAL As DataLayer.CLS_AcomuladosBimestralDAL
    Public Type As String = "NORBERIA"
    ''' <summary>
    ''' Stamped into the templates of both GetBookStructure and GetBookStructureNORBERIA, which both
    ''' take the same field list from GetTemplateFieldCollection.
    ''' </summary>
    Public Const TemplateVersion = "4.4.7.5"
#Region " Metodos "
    Public Sub New()
        Me.m_EntityObjectDAL = New DataLayer.CLS_AcomuladosBimestralDAL
    End Sub
    ''' <summary>
    ''' Each spec holds name, description, type word, length, base field and section, joined by
    ''' commas and split again below. A comma inside a description would misalign the parts. The
    ''' list holds a worker key, year, concept key, six bimester amounts, company, type and SAT
    ''' reference.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim Campos As New List(Of String)
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_TRABAJADOR", "Clave Trabajador", "Clave", "50", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "ANIO", "Año", "Numero", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO", "Clave Concepto", "Clave", "50", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Bimestre_1", "Bimestre 1", "Numero", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Bimestre_2", "Bimestre 2", "Numero", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Bimestre_3", "Bimestre 3", "Numero", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Bimestre_4", "Bimestre 4", "Numero", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Bimestre_5", "Bimestre 5", "Numero", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Bimestre_6", "Bimestre 6", "Numero", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "clave_empresa", "Empresa", "Texto", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Tipo", "Tipo", "Texto", "0", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "clave_sat", "Referencia SAT", "Texto", "0", "0", "E"))

        Dim Template_Fields As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection()
        ' Both counters grow before use. The first field (CLAVE_TRABAJADOR) lands at Y 25 with
        ' TabIndex 5, and the twelfth (clave_sat) at Y 245 with TabIndex 60. Every field shares X
        ' 5 and width 112.
        Dim y_in As Double = 5
        Dim y_inc As Double = 20
        Dim idx As Double = 0
        Dim idx_inc As Double = 5
        Try
            Dim TemplateField As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            Dim Template_Field As String
            For Each Template_Field In Campos
                TemplateField = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields()
                Dim parts() As String = Template_Field.Split(",")
                y_in += y_inc
                idx += idx_inc
                TemplateField.Coord_X = 5
                TemplateField.Coord_Y = y_in
                TemplateField.TabIndex = idx
                TemplateField.Hide = False
                TemplateField.isMandatory = False
                TemplateField.FieldName = parts(0)
                TemplateField.Description = parts(1)
                ' Type words not matched here leave FieldType at the value the new object started
                ' with. Numeric fields such as ANIO and the Bimestre columns also get an empty
                ' Letter.
                Select Case parts(2)
                    Case "Texto"
                        TemplateField.FieldType = "TEXTO"
                    Case "Clave"
                        TemplateField.FieldType = "CLAVE"
                    Case "Numero"
                        TemplateField.FieldType = "NUMERO"
                        TemplateField.Letter = ""
                    Case "Fecha"
                        TemplateField.FieldType = "FECHA"
                    Case "Archivo"
                        TemplateField.FieldType = "ARCHIVO"
                    Case "SINO"
                        TemplateField.FieldType = "SINO"
                End Select
                ' Only the two key fields give a length of 50. The text fields clave_empresa, Tipo
                ' and clave_sat give "0", so they keep the default Length, and no spec sets a base
                ' field.
                If parts(3) <> "0" Then
                    TemplateField.Length = parts(3)
                End If
                If parts(4) <> "0" Then
                    TemplateField.BaseField = parts(4)
                End If
                TemplateField.Width = 112
                TemplateField.Read_Only = False
                TemplateField.DefaultValue = ""
                ' All twelve specs use section E, so every field here goes to that section with
                ' ActualizaChecka set. The D branch is never taken for this list.
                If parts(5) = "E" Then
                    TemplateField.SectionType = "E"
                    TemplateField.ActualizaChecka = True
                ElseIf parts(5) = "D" Then
                    TemplateField.SectionType = "D"
                    TemplateField.ActualizaChecka = True
                End If
                Template_Fields.Add(TemplateField)
            Next
            Return Template_Fields
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Builds the standard book over header table dbTrabAcum_B. The detail table name is derived by
    ''' appending _DET, giving dbTrabAcum_B_DET. A failure is rethrown with the class and method
    ''' prefix and the original as inner exception, so the final Return runs only on success.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        BookStructure = Nothing
        Try
            Dim clsBookInfo As CLS_BookInfo = New CLS_BookInfo()
            'Propiedades del Book
            With clsBookInfo
                .Description = BookName
                .HeaderTableName = "dbTrabAcum_B"
                .DetailTableName = String.Format("{0}_DET", "dbTrabAcum_B")
                .Name = BookName
                .IsForModule = True
                .ModuleName = AssemblyName
            End With
            'Propiedades del Template
            Dim mTemplate As CLS_Template = New CLS_Template()
            With mTemplate
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With
            BookStructure = New CLS_BookStructure(AssemblyName, clsBookInfo, "Book para el registro de AcomuladosBimestral", mTemplate)
        Catch ex As Exception
            Dim strMsg As String = String.Format("CLS_AcomuladosBimestralBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(strMsg, ex)
        End Try
        Return BookStructure
    End Function
    ''' <summary>
    ''' Uses the same template fields as GetBookStructure, but the name, descriptions and tables
    ''' take an _NORBERIA form. The book becomes "Acumulados Bimestral_NORBERIA" over dbNorberiaAcum_B and
    ''' dbNorberiaAcum_B_DET. It returns a structure or throws with the original exception as inner.
    ''' </summary>
    Public Function GetBookStructureNORBERIA(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        BookStructure = Nothing
        Try
            Dim clsBookInfo As CLS_BookInfo = New CLS_BookInfo()
            'Propiedades del Book
            With clsBookInfo
                .Description = String.Format("{0}_NORBERIA", BookName)
                .HeaderTableName = "dbNorberiaAcum_B"
                .DetailTableName = String.Format("{0}_DET", "dbNorberiaAcum_B")
                .Name = String.Format("{0}_NORBERIA", BookName)
                .IsForModule = True
                .ModuleName = AssemblyName
            End With
            'Propiedades del Template
            Dim mTemplate As CLS_Template = New CLS_Template()
            With mTemplate
                .Description = String.Format("{0}_NORBERIA", BookName)
                ' A second call to GetTemplateFieldCollection, so this template gets its own field
                ' objects, apart from any collection built for GetBookStructure.
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With
            BookStructure = New CLS_BookStructure(AssemblyName, clsBookInfo, "Book para el registro de AcomuladosBimestral Norberia", mTemplate)
        Catch ex As Exception
            Dim strMsg As String = String.Format("CLS_AcomuladosBimestralBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(strMsg, ex)
        End Try
        Return BookStructure
    End Function
    ''' <summary>
    ''' Reads one record by Id through a new data-layer instance rather than the shared field. On
    ''' failure the prefixed message goes to the console, and the thrown exception holds only that
    ''' text, not the original as inner exception.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_AcomuladosBimestralInfo
        Try
            Dim objDAL As DataLayer.CLS_AcomuladosBimestralDAL = New DataLayer.CLS_AcomuladosBimestralDAL()
            Return objDAL.GetEntityObject(Id)
        Catch ex As Exception
            Dim strMsg As String = String.Format("CLS_AcomuladosBimestralBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strMsg)
            Throw New Exception(strMsg)
        End Try
    End Function

    ''' <summary>
    ''' Id 0 means a new record, so Insert runs and its returned Id is the result. Any other Id runs
    ''' Update and echoes that Id back. A Nothing argument throws inside the Try and is rewrapped by
    ''' the same Catch, giving "CLS_AcomuladosBimestralBAL.Save: No recibí el parámetro correcto
    ''' para guardar los datos."
    ''' </summary>
    Public Function Save(ByVal EntityObject As EntityObjects.CLS_AcomuladosBimestralInfo) As Integer
        Dim intId As Integer = 0
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    If EntityObject.Id = 0 Then
                        intId = Me.m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        Me.m_EntityObjectDAL.Update(EntityObject)
                        intId = .Id
                    End If
                End With
                Return intId
            Else
                Dim strMsg As String = "No recibí el parámetro correcto para guardar los datos."
                Throw New Exception(strMsg)
            End If
        Catch ex As Exception
            Dim strMsg As String = String.Format("CLS_AcomuladosBimestralBAL.Save: {0}", ex.Message)
            Console.WriteLine(strMsg)
            Throw New Exception(strMsg)
        End Try
    End Function
    ''' <summary>
    ''' Passes the employee number, company, year and type straight to the shared data layer's
    ''' GetAcum and returns its DataTable as is. The Catch throws the same exception object again,
    ''' so callers see the data layer's own message with no class prefix, unlike the other methods
    ''' here.
    ''' </summary>
    Public Function GetAcum(ByVal NumEmpleado As String, ByVal Empresa As String, ByVal Anio As Integer, ByVal Tipo As String) As DataTable
        Try
            Return Me.m_EntityObjectDAL.GetAcum(NumEmpleado, Empresa, Anio, Tipo)
        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region
End Class
End Namespace
