' Provides the book definition and the form template for Listado Programación Cursos, and routes
' the loading and saving of those records to CLS_ListadoProgramacionCursosDAL. A fixed list of
' seventeen descriptor strings is parsed in GetTemplateFieldCollection into template fields that
' are stacked vertically and given a rising tab order. GetBookStructure joins that field
' collection with book information that names the header and detail tables, under a shared version
' constant. GetEntityObject fetches one record by Id, and Save inserts when the Id is 0 and
' updates otherwise. Errors from each public method are rethrown with a message that names the
' class and method.
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
Public Class CLS_ListadoProgramacionCursosBAL

#Region "Book Structure"
    ''' <summary>
    ''' This name is also used as the description of the book and of the template built in
    ''' GetBookStructure.
    ''' </summary>
    Public Const BookName As String = "Listado Programación Cursos"
    Public Const SubSetName As String = "SubSet-Listado Programación Cursos"

#End Region

#Region "Atributos"
    ''' <summary>
    ''' This is assigned once in the constructor, and Save uses it for both inserts and updates.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_ListadoProgramacionCursosDAL

    Public Const TemplateVersion As String = "4.4.7.1"
#End Region


#Region "Constructores y destructores"
    Public Sub New()
        m_EntityObjectDAL = New CLS_ListadoProgramacionCursosDAL()
    End Sub
#End Region


#Region "Metodos de la clase"

    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        ' Each string holds, in order, a field name, a description, a type word, a length, a base
        ' field and a section letter. The loop reads these by index after splitting on commas, so
        ' no part may contain a comma.
        Dim Lista_Campos As New System.Collections.Generic.List(Of String)

        ' This is the only entry marked "E". All the following entries are "D".
        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt468", "Descripcion 0", "Texto", "50", "0", "E"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve233", "Clave de Curso", "Clave", "50", "0", "D"))

        ' Number and date entries give a length of "0", so the loop leaves their Length unset. The
        ' text and key entries get 50.
        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num248", "Curso", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha469", "Fecha Inicio", "Fecha", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt475", "Estatus", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt470", "Descripcion", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve234", "Clave Instructor", "Clave", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt471", "Nombre", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha472", "Fecha Termino", "Fecha", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num249", "Dur Horas", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num250", "Dur Dias", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num251", "Cupo Minimo", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num252", "Cupo Maximo", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num253", "Costo Instructor", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num254", "Costo x Persona", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt474", "Lugar", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num255", "Gastos", "Numero", "0", "0", "D"))

        Dim TemplateFieldCollection As New CLS_Template_Field_Collection()

        ' The vertical position and the tab index carry across loop passes, so each field's values
        ' depend on how many fields came before it.
        Dim DefaultX As Double = 5
        Dim DefaultDeltaY As Double = 20
        Dim DefaultTabIndex As Double = 0
        Dim DefaultTabDelta As Double = 5

        For Each Field As String In Lista_Campos
            Dim TemplateField As New CLS_Template_Fields()
            Dim Arreglo() As String

            Arreglo = Field.Split(",")

            ' The seventeen fields get Coord_Y values of 25, 45, 65 and so on up to 345, all at
            ' Coord_X 5.
            DefaultX = DefaultX + DefaultDeltaY
            ' la coordenada de X sólo funciona hacia abajo
            TemplateField.Coord_X = 5
            TemplateField.Coord_Y = DefaultX

            ' The tab index steps by 5, from 5 for the first field to 85 for the seventeenth.
            DefaultTabIndex = DefaultTabIndex + DefaultTabDelta
            TemplateField.TabIndex = DefaultTabIndex


            TemplateField.Hide = False
            TemplateField.isMandatory = False
            TemplateField.FieldName = Arreglo(0)
            TemplateField.Description = Arreglo(1)
            ' Type words are matched exactly and are case-sensitive, since Select Case compares
            ' strings with Option Compare Binary by default. A word outside these cases leaves
            ' FieldType unassigned. "Numero" also clears Letter.
            Select Case Arreglo(2)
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
            ' A length of "0" is read as no value, so the template field keeps its default length.
            If Arreglo(3) <> "0" Then
                TemplateField.Length = Arreglo(3)
            End If
            ' Every descriptor here uses "0" for the base field, so this branch never runs for
            ' this list.
            If Arreglo(4) <> "0" Then
                TemplateField.BaseField = Arreglo(4)
            End If
            TemplateField.Width = 112
            TemplateField.Read_Only = False
            TemplateField.DefaultValue = ""
            ' Both known section letters mark the field with ActualizaChecka. Any other letter
            ' would leave SectionType and ActualizaChecka unset.
            If Arreglo(5) = "E" Then
                TemplateField.SectionType = "E"c
                TemplateField.ActualizaChecka = True
            ElseIf Arreglo(5) = "D" Then
                TemplateField.SectionType = "D"c
                TemplateField.ActualizaChecka = True
            End If
            TemplateFieldCollection.Add(TemplateField)
        Next

        Return TemplateFieldCollection
    End Function

    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
        Dim BookStructure As CLS_BookStructure = Nothing

        Try
            Dim BookInfo As CLS_BookInfo
            Dim Template As CLS_Template

            BookInfo = New CLS_BookInfo()
            With BookInfo
                .Description = BookName
                ' The header and detail table names set here are what connect this book to its
                ' stored records.
                .HeaderTableName = "dbENC187"
                .DetailTableName = "dbDET187"
                .Name = BookName

                .IsForModule = True
                .ModuleName = AssemblyName
            End With

            ' preparar el Template
            Template = New CLS_Template()
            With Template
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With

            BookStructure = New CLS_BookStructure(AssemblyName, BookInfo,
                                                       "Book para el registro de Listado Programacion Cursos",
                                                       Template)

        Catch ex As Exception
            Dim ErrDescription As String =
                     String.Format("CLS_ListadoProgramacionCursosBAL.GetBookStructure: {0}", ex.Message)
            ' The original exception is attached as InnerException, so the caller keeps its full
            ' details.
            Throw New Exception(ErrDescription, ex)
        End Try

        Return BookStructure
    End Function

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ListadoProgramacionCursosInfo
        Try
            ' This method makes a new data-layer object for each read instead of reusing
            ' m_EntityObjectDAL.
            Dim EntityObjectDAL As New CLS_ListadoProgramacionCursosDAL()
            Return EntityObjectDAL.GetEntityObject(Id)

        Catch ex As Exception
            Dim ErrDescription As String =
                    String.Format("CLS_ListadoProgramacionCursosBAL.GetEntityObject: {0}", ex.Message)

            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try
    End Function

    Public Function Save(ByVal EntityObject As CLS_ListadoProgramacionCursosInfo) As Integer
        Dim IdReturn As Integer = 0

        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    ' An Id of 0 means a new record: Insert runs, and the value it returns is
                    ' passed back to the caller. Otherwise Update runs and the same Id comes back,
                    ' so the caller gets a usable Id on either path.
                    If EntityObject.Id = 0 Then
                        IdReturn = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        IdReturn = .Id
                    End If
                End With
                Return IdReturn
            Else
                ' Passing Nothing triggers this exception. The Catch below then rethrows it with
                ' the "CLS_ListadoProgramacionCursosBAL.Save: " prefix.
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If

        Catch ex As Exception
            Dim ErrDescription As String =
                       String.Format("CLS_ListadoProgramacionCursosBAL.Save: {0}", ex.Message)

            ' The error text goes to the console, and the new exception carries only that text,
            ' with no inner exception attached.
            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try
    End Function
    

#End Region

End Class
End Namespace
