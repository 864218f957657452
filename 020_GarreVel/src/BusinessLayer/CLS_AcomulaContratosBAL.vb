' Describes and stores the "Acumula Contratos" book. GetTemplateFieldCollection turns a fixed list
' of comma-joined field specs into template fields stacked in one column. GetBookStructure wraps
' those fields, the template version and the header and detail table names into a book structure
' for the calling assembly. GetEntityObject and Save pass records to the data layer, and Save
' picks insert or update from the record's Id. Failures are rethrown with the class and method
' name put in front of the message.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
Public Class CLS_AcomulaContratosBAL
    Public Const BookName As String = "Acumula Contratos"
    Public Const SubSetName As String = "SubSet-Acumula Contratos"
    ''' <summary>
    ''' Created once in the constructor and reused by Save. GetEntityObject does not use it and
    ''' builds its own instance on each call.
    ''' </summary>
    Private m_EntityObjectDAL As DataLayer.CLS_AcomulaContratosDAL
    Public Const TemplateVersion = "4.4.7.1"
#Region " Metodos "
    Public Sub New()
        Me.m_EntityObjectDAL = New DataLayer.CLS_AcomulaContratosDAL
    End Sub
    ''' <summary>
    ''' Each spec string has six comma-separated parts: field name, description, type word, length,
    ''' base field and section letter. The string is split on commas, so a description that
    ''' contained a comma would shift every later part.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim Campos As New List(Of String)
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt390", "Descripcion", "Texto", "50", "0", "E"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve214", "Clave", "Clave", "50", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt391", "Paterno", "Texto", "50", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt392", "Materno", "Texto", "50", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt393", "Nombre", "Texto", "50", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha394", "UltimoContrato", "Fecha", "0", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num214", "Duracion", "Numero", "0", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha395", "FechaFin", "Fecha", "0", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt396", "Estado", "Texto", "50", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num215", "DiasAcomulados", "Numero", "0", "0", "D"))
        Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha397", "FechaUltimoContrato", "Fecha", "0", "0", "D"))
        Dim Template_Fields As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection()
        ' Both counters grow before they are used. The first field lands at Y 25 with TabIndex 5,
        ' and each later field sits 20 units lower and 5 tab stops later. The eleventh field here
        ' ends at Y 225 with TabIndex 55.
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
                ' The spec's type word maps to an upper-case FieldType. A word not listed leaves
                ' FieldType as the new object set it, and numeric fields also get an empty Letter.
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
                ' "0" means the value was not given, so the property keeps its default. Here only
                ' text and key fields carry a length of 50, and no spec sets a base field.
                If parts(3) <> "0" Then
                    TemplateField.Length = parts(3)
                End If
                If parts(4) <> "0" Then
                    TemplateField.BaseField = parts(4)
                End If
                TemplateField.Width = 112
                TemplateField.Read_Only = False
                TemplateField.DefaultValue = ""
                ' The first spec (Descripcion) is placed in section E and the other ten in section
                ' D. Both letters set ActualizaChecka, and any other letter would leave both
                ' properties untouched.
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
    ''' Fills the book info (name, tables dbENC165 and dbDET165, owning module) and a template with
    ''' a new field collection and TemplateVersion, then builds the structure. A failure is rethrown
    ''' with a "CLS_AcomulaContratosBAL.GetBookStructure:" prefix and the original as inner
    ''' exception, so the final Return runs only on success.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        BookStructure = Nothing
        Try
            Dim clsBookInfo As CLS_BookInfo = New CLS_BookInfo()
            'Propiedades del Book
            With clsBookInfo
                .Description = BookName
                .HeaderTableName = "dbENC165"
                .DetailTableName = "dbDET165"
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
            BookStructure = New CLS_BookStructure(AssemblyName, clsBookInfo, "Book para el registro de AcomulaContratos", mTemplate)
        Catch ex As Exception
            Dim strMsg As String = String.Format("CLS_AcomulaContratosBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(strMsg, ex)
        End Try
        Return BookStructure
    End Function

    ''' <summary>
    ''' On failure the prefixed message is written to the console, and a new exception carrying only
    ''' that text is thrown, without the original as inner exception.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_AcomulaContratosInfo
        Try
            Dim objDAL As DataLayer.CLS_AcomulaContratosDAL = New DataLayer.CLS_AcomulaContratosDAL()
            Return objDAL.GetEntityObject(Id)
        Catch ex As Exception
            Dim strMsg As String = String.Format("CLS_AcomulaContratosBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strMsg)
            Throw New Exception(strMsg)
        End Try
    End Function

    ''' <summary>
    ''' An Id of 0 marks a new record, and Insert's return value becomes the result. Any other Id is
    ''' updated and returned unchanged. A Nothing argument throws inside the Try, so the method's
    ''' own Catch rewraps it as "CLS_AcomulaContratosBAL.Save: No recibí el parámetro correcto para
    ''' guardar los datos."
    ''' </summary>
    Public Function Save(ByVal EntityObject As EntityObjects.CLS_AcomulaContratosInfo) As Integer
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
            Dim strMsg As String = String.Format("CLS_AcomulaContratosBAL.Save: {0}", ex.Message)
            Console.WriteLine(strMsg)
            Throw New Exception(strMsg)
        End Try
    End Function

#End Region
End Class
End Namespace
