' Describes the Listado de Contratos book and its entry template, and sends record reads and
' writes to CLS_ListadoContratosDAL. GetTemplateFieldCollection parses hard-coded descriptor
' strings into template fields, placing them one under another with rising tab order.
' GetBookStructure puts those fields into a template, pairs it with book information naming the
' header and detail tables, and wraps both in a CLS_BookStructure. Save inserts or updates
' depending on whether the entity's Id is 0, and GetEntityObject reads one record by Id. Failures
' in any public method come back as a new exception prefixed with the class and method name.
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
Public Class CLS_ListadoContratosBAL

#Region "Book Structure"
    ''' <summary>
    ''' The book name doubles as the description of the book and of its template.
    ''' </summary>
    Public Const BookName As String = "Listado de Contratos"
    Public Const SubSetName As String = "SubSet-Listado de Contratos"

#End Region

#Region "Atributos"
    ''' <summary>
    ''' This data-layer object is shared by the class; Save is the method that uses it.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_ListadoContratosDAL

    Public Const TemplateVersion As String = "4.4.7.1"
#End Region


#Region "Constructores y destructores"
    Public Sub New()
        m_EntityObjectDAL = New CLS_ListadoContratosDAL()
    End Sub
#End Region


#Region "Metodos de la clase"

    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Dim Lista_Campos As New System.Collections.Generic.List(Of String)

        ' The descriptor parts, in order, are field name, description, type word, length, base
        ' field and section letter. The parsing below depends on that order and on there being no
        ' commas inside a part.
        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve237", "Clave Trabajador", "Clave", "50", "0", "E"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt478", "Nombre", "Texto", "50", "0", "E"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt479", "Apellido Paterno", "Texto", "50", "0", "E"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt480", "Apellido Materno", "Texto", "50", "0", "E"))

        ' This entry is typed "Texto" even though its description says clave, so it becomes a
        ' TEXTO field with length 50.
        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt485", "Clave de Contrato", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt482", "Descripcion", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha481", "Fecha Inicial", "Fecha", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num268", "Duracion", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha483", "Fin de Contrato", "Fecha", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt486", "Tipo de Contrato", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num269", "Contrato", "Numero", "0", "0", "D"))

        Dim TemplateFieldCollection As New CLS_Template_Field_Collection()

        ' The position and tab counters are declared outside the loop, so each field builds on the
        ' previous one's values.
        Dim DefaultX As Double = 5
        Dim DefaultDeltaY As Double = 20
        Dim DefaultTabIndex As Double = 0
        Dim DefaultTabDelta As Double = 5

        For Each Field As String In Lista_Campos
            Dim TemplateField As New CLS_Template_Fields()
            Dim Arreglo() As String

            Arreglo = Field.Split(",")

            ' With a start of 5 and a step of 20, the eleven fields get Coord_Y values of 25, 45
            ' and so on up to 225. Coord_X stays at 5 for all of them.
            DefaultX = DefaultX + DefaultDeltaY
            ' la coordenada de X sólo funciona hacia abajo
            TemplateField.Coord_X = 5
            TemplateField.Coord_Y = DefaultX

            ' TabIndex runs 5, 10, 15 and so on up to 55, which leaves gaps of 4 between
            ' neighbouring fields.
            DefaultTabIndex = DefaultTabIndex + DefaultTabDelta
            TemplateField.TabIndex = DefaultTabIndex


            TemplateField.Hide = False
            TemplateField.isMandatory = False
            TemplateField.FieldName = Arreglo(0)
            TemplateField.Description = Arreglo(1)
            ' Turns the descriptor's type word into the upper-case type name. If the word matches
            ' no case, FieldType is not assigned.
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
            ' Only entries whose length part is not "0" get a Length. Here those are the text and
            ' key fields, each with 50.
            If Arreglo(3) <> "0" Then
                TemplateField.Length = Arreglo(3)
            End If
            ' No entry in this list gives a base field, so BaseField is never assigned here.
            If Arreglo(4) <> "0" Then
                TemplateField.BaseField = Arreglo(4)
            End If
            TemplateField.Width = 112
            TemplateField.Read_Only = False
            TemplateField.DefaultValue = ""
            ' Both section letters set ActualizaChecka to True. The first four entries are "E" and
            ' the rest are "D".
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
                ' These two table names are what link this book to its stored data.
                .HeaderTableName = "dbENC189"
                .DetailTableName = "dbDET189"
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
                                                       "Book para el registro de Listado de Contratos",
                                                       Template)

        Catch ex As Exception
            Dim ErrDescription As String =
                     String.Format("CLS_ListadoContratosBAL.GetBookStructure: {0}", ex.Message)
            ' The caught exception is passed along as the inner exception, so its stack trace is
            ' kept.
            Throw New Exception(ErrDescription, ex)
        End Try

        Return BookStructure
    End Function

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ListadoContratosInfo
        Try
            ' A new data-layer object is made for each call, separate from m_EntityObjectDAL.
            Dim EntityObjectDAL As New CLS_ListadoContratosDAL()
            Return EntityObjectDAL.GetEntityObject(Id)

        Catch ex As Exception
            Dim ErrDescription As String =
                    String.Format("CLS_ListadoContratosBAL.GetEntityObject: {0}", ex.Message)

            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try
    End Function

    Public Function Save(ByVal EntityObject As CLS_ListadoContratosInfo) As Integer
        Dim IdReturn As Integer = 0

        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    ' A zero Id sends the entity to Insert, which supplies the returned Id. For an
                    ' existing record, Update runs and the entity's own Id is returned.
                    If EntityObject.Id = 0 Then
                        IdReturn = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        IdReturn = .Id
                    End If
                End With
                Return IdReturn
            Else
                ' A null argument fails here. The Catch below then re-wraps it with the method
                ' prefix.
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If

        Catch ex As Exception
            Dim ErrDescription As String =
                       String.Format("CLS_ListadoContratosBAL.Save: {0}", ex.Message)

            ' The message is written to the console, and the rethrown exception holds only this
            ' text.
            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try
    End Function
    

#End Region

End Class
End Namespace
