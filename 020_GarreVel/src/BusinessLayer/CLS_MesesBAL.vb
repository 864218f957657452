' Describes the Meses book for the eBOOK framework and passes month records and lookups through to
' CLS_MesesDAL. GetBookStructure joins the module name, the header and detail table names and a
' template. GetTemplateFieldCollection builds that template's fields from comma-separated
' definitions and lays them out top to bottom. GetEntityObject, Save and GetCatalogoMes wrap any
' failure in an exception whose message starts with the class and method name. The two help-id
' methods find or create help entries tied to the MESES and ANIOS books, so their results depend
' on those books already existing.
Imports System

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Namespace BusinessLayer
Public Class CLS_MesesBAL
#Region "Atributtes"
    ''' <summary>
    ''' BookName serves as both the name and the description of the book and of the template built
    ''' in GetBookStructure.
    ''' </summary>
    Public Const BookName As String = "Meses"
    Public Const SubSetName As String = "SubSet-Meses"
    ''' <summary>
    ''' Created once in the constructor and used by Save and GetCatalogoMes; GetEntityObject builds
    ''' its own instance instead.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_MesesDAL
#End Region

#Region "Constructor & Destructor"
    ''' <summary>
    ''' Copied into the template's Version by GetBookStructure.
    ''' </summary>
    Public Const TemplateVersion As String = "4.4.7.2"
    Sub New()
        m_EntityObjectDAL = New CLS_MesesDAL
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds one template field per definition string, in list order. Each string holds six
    ''' comma-separated parts: field name, description, type word, length, base field and section (E
    ''' or D). A description containing a comma would shift every later part.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        Dim l_Field_List As New List(Of String)
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt66", "Mes", "Texto", "50", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "NumeroMes", "NumerodeMes", "Numero", "0", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "NombreMes", "NombredeMes", "Texto", "50", "0", "E"))        ' NUEVAS-MIGRACIÓN A EBOT4.4
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "DIAS_MES", "DIAS_MES", "Numero", "0", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "NUM_MES", "NUM_MES", "Texto", "2", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "NUMEROBIM", "NUMEROBIM", "Numero", "0", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "BIM_MES1", "BIM_MES1", "Texto", "12", "0", "E"))
        l_Field_List.Add(String.Format("{0},{1},{2},{3},{4},{5}", "BIM_MES2", "BIM_MES2", "Texto", "12", "0", "E"))
        Dim l_Template_Field_Collection As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        ' Y starts at 5 and grows by 20 before each field is placed, and the tab index grows by 5.
        ' The first field therefore sits at Y 25 with tab 5, and the eighth at Y 165 with tab 40.
        Dim l_Coord_Y As Double = 5
        Dim i_Incremento_y As Double = 20
        Dim l_interator As Double = 0
        Dim TabI As Double = 5
        For Each str_Field As String In l_Field_List
            Dim l_Template_Field As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            Dim l_Definition() As String = str_Field.Split(",")
            l_Coord_Y += i_Incremento_y
            l_interator += TabI
            l_Template_Field.Coord_X = 5
            l_Template_Field.Coord_Y = l_Coord_Y
            l_Template_Field.TabIndex = l_interator
            l_Template_Field.Hide = False
            l_Template_Field.isMandatory = False
            l_Template_Field.FieldName = l_Definition(0)
            l_Template_Field.Description = l_Definition(1)
            ' Maps the type word to the upper-case FieldType; a word not listed leaves FieldType
            ' unset. Numeric fields also get an empty Letter.
            Select Case l_Definition(2)
                Case "Texto"
                    l_Template_Field.FieldType = "TEXTO"
                Case "Clave"
                    l_Template_Field.FieldType = "CLAVE"
                Case "Numero"
                    l_Template_Field.FieldType = "NUMERO"
                    l_Template_Field.Letter = ""
                Case "Fecha"
                    l_Template_Field.FieldType = "FECHA"
                Case "Archivo"
                    l_Template_Field.FieldType = "ARCHIVO"
                Case "SINO"
                    l_Template_Field.FieldType = "SINO"
            End Select
            ' A "0" in the length or base-field slot leaves that property at its default, so the
            ' numeric fields here carry no Length while txt66 and NombreMes get 50.
            If l_Definition(3) <> "0" Then l_Template_Field.Length = l_Definition(3)
            If l_Definition(4) <> "0" Then l_Template_Field.BaseField = l_Definition(4)
            l_Template_Field.Width = 112
            l_Template_Field.Read_Only = False
            l_Template_Field.DefaultValue = ""

            ' Only "E" and "D" set a section, and both also turn on ActualizaChecka. Every
            ' definition in this list uses E.
            If l_Definition(5) = "E" Then
                l_Template_Field.SectionType = "E"
                l_Template_Field.ActualizaChecka = True
            ElseIf l_Definition(5) = "D" Then
                l_Template_Field.SectionType = "D"
                l_Template_Field.ActualizaChecka = True
            End If
            l_Template_Field_Collection.Add(l_Template_Field)
        Next

        Return l_Template_Field_Collection

    End Function

    ''' <summary>
    ''' Returns the structure that ties AssemblyName, as module, to the header and detail tables and
    ''' the template. Any failure is rethrown with the method name prefixed and the original kept as
    ''' the inner exception.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Dim l_BookStructure As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing
        Try

            Dim l_BookInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            With l_BookInfo
                .Description = BookName
                .HeaderTableName = "dbENC47"
                .DetailTableName = "dbDET47"
                .Name = BookName
                .IsForModule = True
                .ModuleName = AssemblyName
            End With

            Dim l_Template As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
            With l_Template
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With

            l_BookStructure = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, l_BookInfo, "Book para el registro deMeses", l_Template)

        Catch ex As Exception
            Dim msg = String.Format("CLS_MesesBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(msg, ex)
        End Try
        Return l_BookStructure
    End Function


    ''' <summary>
    ''' Reads one record by Id through a fresh DAL instance. On failure the message is written to
    ''' the console and rethrown with the method prefix, without the original exception attached.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_MesesInfo
        Try
            Dim objDAL As New CLS_MesesDAL
            Return objDAL.GetEntityObject(Id)
        Catch ex As System.Exception
            Dim msg As String = String.Format("CLS_MesesBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Id 0 marks a new record: Insert runs and its return value is passed back. Any other Id,
    ''' negative ones included, goes to Update, and that same Id is returned. A Nothing argument
    ''' throws, and the Catch below rewraps that with the method prefix.
    ''' </summary>
    Public Function Save(ByVal EntityObject As CLS_MesesInfo) As Integer
        Dim l_Return As Integer = 0
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    If EntityObject.Id = 0 Then
                        l_Return = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        l_Return = .Id
                    End If
                End With
            Else
                Throw New System.Exception("No recibí el parámetro correcto para guardar los datos.")
            End If
        Catch ex As System.Exception
            Dim msg As String = String.Format("CLS_MesesBAL.Save: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try
        Return l_Return
    End Function



    ''' <summary>
    ''' Passes the DAL's month catalogue table through unchanged; errors are logged and rewrapped
    ''' the same way as in GetEntityObject.
    ''' </summary>
    Public Function GetCatalogoMes() As DataTable
        Try
            Return m_EntityObjectDAL.GetCatalogoMes
        Catch ex As System.Exception
            Dim msg As String = String.Format("CLS_MesesBAL.GetCatalogoMes: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try

    End Function

#Region "METODO Post migracion 4.5.0.0"
    'NUEVO 4.5.0.0
    Public Function GetHelpIdMeses() As Integer
        ' Looks up the MESES book. If it is missing or its Id is not above zero, no Return runs
        ' and the function yields Integer's default 0. Otherwise it searches for help entries
        ' whose Description is "AYUDA-MESES_IN" and returns the first match's Id.
        Try
            Dim l_Book As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
            Dim l_BookInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo = l_Book.GetBook("MESES")
            If Not l_BookInfo Is Nothing AndAlso l_BookInfo.Id > 0 Then
                Dim l_TabEstInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo
                Dim l_Help As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_HELP
                l_TabEstInfo.Description = String.Format("AYUDA-{0}", "MESES_IN")
                Dim list As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo) = l_Help.FindBy(l_TabEstInfo)
                If Not list Is Nothing AndAlso list.Count > 0 Then
                    Return list(0).Id
                Else
                    ' When nothing was found, the same object used for the search is completed and
                    ' saved, so the new entry keeps the searched Description. It points at
                    ' NumeroMes and txt66 of the book's header table. Its Code joins "AF4-" with
                    ' the book Id, so book Id 12 gives "AF4-12". Save's result is returned.
                    l_TabEstInfo.Field1 = "NumeroMes"
                    l_TabEstInfo.Field2 = "txt66"
                    l_TabEstInfo.TableName = l_BookInfo.HeaderTableName
                    l_TabEstInfo.Code = "AF4-" & l_BookInfo.Id.ToString
                    l_TabEstInfo.Status = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo.eStatus.Activo
                    Return l_Help.Save(l_TabEstInfo)
                End If
            End If
        Catch ex As System.Exception
            ' Rethrows the caught exception as is, with no method prefix added, unlike the other
            ' methods here.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Follows the same find-or-create steps as GetHelpIdMeses, but for the ANIOS book and
    ''' "AYUDA-ANIOS_IN". The created entry sets only Field1, to NumeroAnio, and 0 comes back when
    ''' the book is not found.
    ''' </summary>
    Public Function GetHelpIdAnio() As Integer
        Try
            Dim l_Book As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
            Dim l_BookInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo = l_Book.GetBook("ANIOS")
            If Not l_BookInfo Is Nothing AndAlso l_BookInfo.Id > 0 Then
                Dim l_TabEstInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo
                Dim l_Help As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_HELP
                l_TabEstInfo.Description = String.Format("AYUDA-{0}", "ANIOS_IN")
                Dim list As List(Of LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo) = l_Help.FindBy(l_TabEstInfo)
                If Not list Is Nothing AndAlso list.Count > 0 Then
                    Return list(0).Id
                Else
                    l_TabEstInfo.Field1 = "NumeroAnio"
                    l_TabEstInfo.TableName = l_BookInfo.HeaderTableName
                    l_TabEstInfo.Code = "AF4-" & l_BookInfo.Id.ToString
                    l_TabEstInfo.Status = LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_TabEstInfo.eStatus.Activo
                    Return l_Help.Save(l_TabEstInfo)
                End If
            End If
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function
#End Region

#End Region

End Class
End Namespace
