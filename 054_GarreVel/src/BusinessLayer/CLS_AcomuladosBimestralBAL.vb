' Describes the bimonthly accumulated-totals book in two variants and saves or queries its
' records. GetBookStructure and GetBookStructureNORBERIA differ only in the book name,
' descriptions and table names. Both take their fields from GetTemplateFieldCollection, which
' turns twelve comma-separated specs into laid-out template fields, and both stamp
' TemplateVersion. Save and GetAcum go through the data-layer object created in the constructor,
' while GetEntityObject builds its own. Save picks insert or update by whether the entity's Id is
' 0.
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace BusinessLayer

    Public Class CLS_AcomuladosBimestralBAL

#Region "Constants"
        Public Const BookName As String = "Acumulados Bimestral"
        ''' <summary>
        ''' Evaluates to "SubSet-Acumulados Bimestral".
        ''' </summary>
        Public Const SubSetName As String = "SubSet-" & BookName

#End Region

#Region "Attributes"
        ''' <summary>
        ''' Created once in the constructor and shared by Save and GetAcum.
        ''' </summary>
        Private m_EntityObjectDAL As DataLayer.CLS_AcomuladosBimestralDAL
        Public Type As String = "NORBERIA"
#End Region

#Region "Constants"
        ''' <summary>
        ''' Assigned as the template version by both book-structure builders.
        ''' </summary>
        Public Const TemplateVersion As String = "4.4.7.5"

#End Region

#Region "Business Functions"
        Public Sub New()
            m_EntityObjectDAL = New DataLayer.CLS_AcomuladosBimestralDAL
        End Sub
        ''' <summary>
        ''' Each spec has six comma-separated parts: field name, caption, type keyword, length, base
        ''' field and section letter. All twelve specs here use section "E". The text fields give
        ''' length 0, so they get no Length.
        ''' </summary>
        Public Function GetTemplateFieldCollection() As eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim tTemplateFieldCol As eBOOK.BusinessLayer.CLS_Template_Field_Collection
            Dim tStrFieldCol As New List(Of String)
            tStrFieldCol.Add($"CLAVE_TRABAJADOR,Clave Trabajador,Clave,50,0,E")
            tStrFieldCol.Add($"ANIO,Año,Numero,0,0,E")
            tStrFieldCol.Add($"CLAVE_CONCEPTO,Clave Concepto,Clave,50,0,E")
            tStrFieldCol.Add($"Bimestre_1,Bimestre 1,Numero,0,0,E")
            tStrFieldCol.Add($"Bimestre_2,Bimestre 2,Numero,0,0,E")
            tStrFieldCol.Add($"Bimestre_3,Bimestre 3,Numero,0,0,E")
            tStrFieldCol.Add($"Bimestre_4,Bimestre 4,Numero,0,0,E")
            tStrFieldCol.Add($"Bimestre_5,Bimestre 5,Numero,0,0,E")
            tStrFieldCol.Add($"Bimestre_6,Bimestre 6,Numero,0,0,E")
            tStrFieldCol.Add($"clave_empresa,Empresa,Texto,0,0,E")
            tStrFieldCol.Add($"Tipo,Tipo,Texto,0,0,E")
            tStrFieldCol.Add($"clave_sat,Referencia SAT,Texto,0,0,E")
            tTemplateFieldCol = New eBOOK.BusinessLayer.CLS_Template_Field_Collection
            ' Top and tab index grow before each use, so the first field lands at Y = 25 with tab
            ' index 5. The twelfth lands at Y = 245 with tab index 60, all at X = 5.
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
                ' Translates the spec keyword to the uppercase type name. Unlisted keywords leave
                ' FieldType as the new field object has it.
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
                ' "0" means leave Length or BaseField unset, and other parts pass through CInt,
                ' which throws on non-numeric text.
                If tFieldArr(3) <> "0" Then tTemplateField.Length = CInt(tFieldArr(3))
                If tFieldArr(4) <> "0" Then tTemplateField.BaseField = CInt(tFieldArr(4))
                tTemplateField.Width = 112
                tTemplateField.Read_Only = False
                tTemplateField.DefaultValue = ""
                ' Only "E" or "D" assigns a section, and either one turns on ActualizaChecka.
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
                ' The standard variant keeps its data in this table pair, while
                ' GetBookStructureNORBERIA points at its own pair.
                tBookInfo.HeaderTableName = "dbTrabAcum_B"
                tBookInfo.DetailTableName = "dbTrabAcum_B_DET"
                tBookInfo.Name = BookName
                tBookInfo.IsForModule = True
                tBookInfo.ModuleName = AssemblyName
                Dim tTemplateInfo As New eBook.BusinessLayer.CLS_Template
                tTemplateInfo.Description = BookName
                tTemplateInfo.Fields = GetTemplateFieldCollection()
                tTemplateInfo.Version = TemplateVersion
                tBookStructure = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, tBookInfo, "Book para el registro de AcomuladosBimestral", tTemplateInfo)
            Catch ex As Exception
                ' Wraps any build failure with a class and method prefix, keeping the original as
                ' the inner exception.
                Throw New Exception($"CLS_AcomuladosBimestralBAL.GetBookStructure: {ex.Message}", ex)
            End Try
            Return tBookStructure
        End Function
        ''' <summary>
        ''' Uses the same field template and version as GetBookStructure but different tables. The
        ''' name gets a suffix, giving "Acumulados Bimestral_NORBERIA", so both books can be
        ''' registered side by side.
        ''' </summary>
        Public Function GetBookStructureNORBERIA(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim tBookStructure As eBook.BusinessLayer.CLS_BookStructure = Nothing
            Try
                Dim tBookInfo As New eBook.EntityObjects.CLS_BookInfo
                tBookInfo.Description = $"{BookName}_NORBERIA"
                tBookInfo.HeaderTableName = "dbNorberiaAcum_B"
                tBookInfo.DetailTableName = "dbNorberiaAcum_B_DET"
                tBookInfo.Name = $"{BookName}_NORBERIA"
                tBookInfo.IsForModule = True
                tBookInfo.ModuleName = AssemblyName
                Dim tTemplateInfo As New eBook.BusinessLayer.CLS_Template
                tTemplateInfo.Description = $"{BookName}_NORBERIA"
                ' Calling GetTemplateFieldCollection again gives this book its own new field
                ' objects rather than those of another structure.
                tTemplateInfo.Fields = GetTemplateFieldCollection()
                tTemplateInfo.Version = TemplateVersion
                tBookStructure = New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, tBookInfo, "Book para el registro de AcomuladosBimestral Norberia", tTemplateInfo)
            Catch ex As Exception
                Throw New Exception($"CLS_AcomuladosBimestralBAL.GetBookStructure: {ex.Message}", ex)
            End Try
            Return tBookStructure
        End Function
#End Region

#Region "CRUD Functions"
        ''' <summary>
        ''' Creates a separate data-layer object for each lookup. On failure the prefixed message
        ''' goes to the console and into a new exception.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_AcomuladosBimestralInfo
            Try
                Dim tDAL As New GarreVel.DataLayer.CLS_AcomuladosBimestralDAL
                Return tDAL.GetEntityObject(Id)
            Catch ex As Exception
                Dim tMsg As String = $"CLS_AcomuladosBimestralBAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(tMsg)
                Throw New Exception(tMsg)
            End Try
        End Function
        ''' <summary>
        ''' Id 0 means insert, and the data layer's Insert supplies the returned Id. Any other Id
        ''' runs Update and returns that same Id. A null argument throws inside the Try and surfaces
        ''' as "CLS_AcomuladosBimestralBAL.Save: No recibí el parámetro correcto para guardar los
        ''' datos."
        ''' </summary>
        Public Function Save(ByVal EntityObject As GarreVel.EntityObjects.CLS_AcomuladosBimestralInfo) As Int32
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
                Dim tMsg As String = $"CLS_AcomuladosBimestralBAL.Save: {ex.Message}"
                Console.WriteLine(tMsg)
                Throw New Exception(tMsg)
            End Try
        End Function
        ''' <summary>
        ''' Passes the employee, company, year and type filters unchanged to the shared data-layer
        ''' object and returns its table. Exceptions are rethrown without a prefix.
        ''' </summary>
        Public Function GetAcum(ByVal NumEmpleado As String, ByVal Empresa As String, ByVal Anio As Integer, ByVal Tipo As String) As DataTable
            Try
                Return m_EntityObjectDAL.GetAcum(NumEmpleado, Empresa, Anio, Tipo)
            Catch ex As Exception
                Throw ex
            End Try
        End Function
#End Region

    End Class

End Namespace
