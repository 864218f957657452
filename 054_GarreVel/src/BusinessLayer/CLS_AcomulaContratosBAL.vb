' Describes a record book for accumulated contract data and saves its records. GetBookStructure
' builds book metadata that names a header table and a detail table. It attaches the field
' template that GetTemplateFieldCollection expands from compact comma-separated specs, and stamps
' it with TemplateVersion. Save sends entity objects to the data-layer object created in the
' constructor, using the Id to choose insert or update. GetEntityObject instead creates its own
' data-layer object on each call.
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace BusinessLayer

    Public Class CLS_AcomulaContratosBAL

#Region "Constants"
        Public Const BookName As String = "Acumula Contratos"
        ''' <summary>
        ''' Evaluates to "SubSet-Acumula Contratos", so changing BookName also changes this name. It
        ''' also changes the book name and the two descriptions built in GetBookStructure.
        ''' </summary>
        Public Const SubSetName As String = "SubSet-" & BookName

#End Region

#Region "Attributes"
        ''' <summary>
        ''' Created once in the constructor and reused by every Save call on this instance.
        ''' </summary>
        Private m_EntityObjectDAL As DataLayer.CLS_AcomulaContratosDAL
#End Region

#Region "Constants"
        ''' <summary>
        ''' Assigned to the template's Version in GetBookStructure.
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.7.1"

#End Region
#Region "Business Functions"
        Public Sub New()
            m_EntityObjectDAL = New DataLayer.CLS_AcomulaContratosDAL
        End Sub
        ''' <summary>
        ''' Each spec string holds six comma-separated parts: field name, caption, type keyword,
        ''' length, base field and section letter. A caption containing a comma would shift every
        ''' later part.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim tTemplateFieldCol As eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim tStrFieldCol As New List(Of String)
            tStrFieldCol.Add($"txt390,Descripcion,Texto,50,0,E")
            tStrFieldCol.Add($"cve214,Clave,Clave,50,0,D")
            tStrFieldCol.Add($"txt391,Paterno,Texto,50,0,D")
            tStrFieldCol.Add($"txt392,Materno,Texto,50,0,D")
            tStrFieldCol.Add($"txt393,Nombre,Texto,50,0,D")
            tStrFieldCol.Add($"fha394,UltimoContrato,Fecha,0,0,D")
            tStrFieldCol.Add($"num214,Duracion,Numero,0,0,D")
            tStrFieldCol.Add($"fha395,FechaFin,Fecha,0,0,D")
            tStrFieldCol.Add($"txt396,Estado,Texto,50,0,D")
            tStrFieldCol.Add($"num215,DiasAcomulados,Numero,0,0,D")
            tStrFieldCol.Add($"fha397,FechaUltimoContrato,Fecha,0,0,D")
            tTemplateFieldCol = New eBOOK.BusinessLayer.CLS_Template_Field_Collection
            ' Fields are stacked in one column at X = 5. Top and tab index are increased before
            ' each use, so the first field sits at Y = 25 with tab index 5, the second at 45 and
            ' 10, and the eleventh at 225 and 55.
            Dim tTop As Double = 5
            Dim tIncTop As Double = 20
            Dim tTabIndex As Double = 0
            Dim tIncTabIndex As Double = 5
            For Each tStrField As String In tStrFieldCol
                Dim tTemplateField As New eBook.BusinessLayer.CLS_Template_Fields
                Dim tFieldArr As String() = tStrField.Split(CChar(","))
                tTop += tIncTop
                tTabIndex += tIncTabIndex
                tTemplateField.Coord_X = 5
                tTemplateField.Coord_Y = tTop
                tTemplateField.TabIndex = tTabIndex
                tTemplateField.Hide = False
                tTemplateField.isMandatory = False
                tTemplateField.FieldName = tFieldArr(0)
                tTemplateField.Description = tFieldArr(1)
                ' Maps the spec keyword to the uppercase type name. A keyword not listed here
                ' leaves FieldType at whatever value a new field object starts with.
                Select Case tFieldArr(2)
                    Case "Texto" : tTemplateField.FieldType = "TEXTO"
                    Case "Clave" : tTemplateField.FieldType = "CLAVE"
                    Case "Numero"
                        tTemplateField.FieldType = "NUMERO"
                        tTemplateField.Letter = ""
                    Case "Fecha" : tTemplateField.FieldType = "FECHA"
                    Case "Archivo" : tTemplateField.FieldType = "ARCHIVO"
                    Case "SINO" : tTemplateField.FieldType = "SINO"
                End Select
                ' A part of "0" leaves Length or BaseField unset, while "50" gives Length 50. A
                ' non-numeric part makes CInt throw.
                If tFieldArr(3) <> "0" Then tTemplateField.Length = CInt(tFieldArr(3))
                If tFieldArr(4) <> "0" Then tTemplateField.BaseField = CInt(tFieldArr(4))
                tTemplateField.Width = 112
                tTemplateField.Read_Only = False
                tTemplateField.DefaultValue = ""
                ' Only "E" and "D" set a section, and both turn on ActualizaChecka. Any other
                ' letter leaves both properties untouched.
                If tFieldArr(5) = "E" Then
                    tTemplateField.SectionType = "E"
                    tTemplateField.ActualizaChecka = True
                ElseIf tFieldArr(5) = "D" Then
                    tTemplateField.SectionType = "D"
                    tTemplateField.ActualizaChecka = True
                End If
                tTemplateFieldCol.Add(tTemplateField)
            Next
            Return tTemplateFieldCol
        End Function
        Public Function GetBookStructure(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim tBookStructure As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                Dim tBookInfo As New eBook.EntityObjects.CLS_BookInfo
                tBookInfo.Description = BookName
                tBookInfo.HeaderTableName = "dbENC165"
                tBookInfo.DetailTableName = "dbDET165"
                tBookInfo.Name = BookName
                tBookInfo.IsForModule = True
                tBookInfo.ModuleName = AssemblyName
                Dim tTemplateInfo As New eBook.BusinessLayer.CLS_Template
                tTemplateInfo.Description = BookName
                tTemplateInfo.Fields = GetTemplateFieldCollection()
                tTemplateInfo.Version = TemplateVersion
                ' Any failure while building is rethrown with the class and method name prefixed,
                ' keeping the original as the inner exception.
                tBookStructure = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, tBookInfo, "Book para el registro de AcomulaContratos", tTemplateInfo)
            Catch ex As Exception
                Throw New Exception($"CLS_AcomulaContratosBAL.GetBookStructure: {ex.Message}", ex)
            End Try
            Return tBookStructure
        End Function
#End Region
#Region "CRUD Functions"
        ''' <summary>
        ''' Uses a fresh data-layer object rather than the shared field. On failure the prefixed
        ''' message is written to the console and thrown in a new exception.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_AcomulaContratosInfo
            Try
                Dim tDAL As New GarreVel.DataLayer.CLS_AcomulaContratosDAL
                Return tDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim tMsg As String = $"CLS_AcomulaContratosBAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(tMsg)
                Throw New Exception(tMsg)
            End Try
        End Function
        ''' <summary>
        ''' An Id of 0 marks a new record, and the Id returned by the data layer's Insert becomes
        ''' the result. Otherwise Update runs and the object's own Id is returned. A null argument
        ''' throws inside the Try, so the caller sees "CLS_AcomulaContratosBAL.Save: No recibí el
        ''' parámetro correcto para guardar los datos."
        ''' </summary>
        Public Function Save(ByVal EntityObject As GarreVel.EntityObjects.CLS_AcomulaContratosInfo) As Int32
            Dim tId As Int32 = 0
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        If EntityObject.Id = 0 Then
                            tId = m_EntityObjectDAL.Insert(EntityObject)
                        Else
                            m_EntityObjectDAL.Update(EntityObject)
                            tId = .Id
                        End If
                        Return tId
                    End With
                Else
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Dim tMsg As String = $"CLS_AcomulaContratosBAL.Save: {ex.Message}"
                Console.WriteLine(tMsg)
                Throw New Exception(tMsg)
            End Try
        End Function
#End Region

    End Class

End Namespace
