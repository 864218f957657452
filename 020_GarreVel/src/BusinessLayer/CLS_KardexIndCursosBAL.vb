' Defines the book and the form template for Kardex Ind Cursos records, and passes the loading and
' saving of those records to CLS_KardexIndCursosDAL. GetBookStructure fills the book information
' from the class constants and two table names. It then calls GetTemplateFieldCollection, which
' turns a fixed list of field descriptors into laid-out template fields. GetEntityObject and Save
' hand their work straight to the data layer, and Save picks insert or update from the entity's
' Id. Each public method catches any failure and throws a new exception whose message starts with
' the class and method name.
Imports GarreVel.EntityObjects
Imports GarreVel.DataLayer

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
Public Class CLS_KardexIndCursosBAL

#Region "Book Structure"
    ''' <summary>
    ''' GetBookStructure uses this as the name and the description of both the book and its
    ''' template.
    ''' </summary>
    Public Const BookName As String = "Kardex Ind Cursos"
    Public Const SubSetName As String = "SubSet-Kardex Ind Cursos"

#End Region

#Region "Atributos"
    ''' <summary>
    ''' The constructor creates this once, and Save uses it for both inserts and updates.
    ''' </summary>
    Private m_EntityObjectDAL As CLS_KardexIndCursosDAL

    Public Const TemplateVersion As String = "4.4.7.1"
#End Region


#Region "Constructores y destructores"
    Public Sub New()
        m_EntityObjectDAL = New CLS_KardexIndCursosDAL()
    End Sub
#End Region


#Region "Metodos de la clase"

    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        ' Each entry has six comma-separated parts in this order: field name, description, type
        ' word, length, base field and section letter. The loop reads the parts by position, so a
        ' comma inside a description would shift every later part.
        Dim Lista_Campos As New System.Collections.Generic.List(Of String)

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve218", "Clave Trabajador", "Clave", "50", "0", "E"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt405", "Apellido Paterno", "Texto", "50", "0", "E"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt406", "Apellido Materno", "Texto", "50", "0", "E"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt407", "Nombre", "Texto", "50", "0", "E"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt408", "Estado", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve219", "Clave Curso", "Clave", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt409", "Descripcion", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "fha410", "Fecha1", "Fecha", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt411", "Aprobado", "Texto", "50", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num218", "Calificacion", "Numero", "0", "0", "D"))

        Lista_Campos.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt412", "Nota", "Texto", "0", "0", "D"))

        Dim TemplateFieldCollection As New CLS_Template_Field_Collection()

        ' These counters keep their values from one loop pass to the next. DefaultX holds the
        ' running vertical position.
        Dim DefaultX As Double = 5
        Dim DefaultDeltaY As Double = 20
        Dim DefaultTabIndex As Double = 0
        Dim DefaultTabDelta As Double = 5

        For Each Field As String In Lista_Campos
            Dim TemplateField As New CLS_Template_Fields()
            Dim Arreglo() As String

            Arreglo = Field.Split(",")

            ' Each field sits 20 units below the one before it. The first field gets Coord_Y 25,
            ' the second 45, and the eleventh and last gets 225.
            DefaultX = DefaultX + DefaultDeltaY
            ' la coordenada de X sólo funciona hacia abajo
            TemplateField.Coord_X = 5
            TemplateField.Coord_Y = DefaultX

            ' The tab order goes up by 5 for each field, giving 5, 10 and so on up to 55 over the
            ' eleven entries.
            DefaultTabIndex = DefaultTabIndex + DefaultTabDelta
            TemplateField.TabIndex = DefaultTabIndex


            TemplateField.Hide = False
            TemplateField.isMandatory = False
            TemplateField.FieldName = Arreglo(0)
            TemplateField.Description = Arreglo(1)
            ' A type word that is not in this list leaves FieldType untouched. Numeric fields also
            ' get an empty Letter.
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
            ' "0" means no value, so the date, number and note entries keep the default Length of
            ' the template field.
            If Arreglo(3) <> "0" Then
                TemplateField.Length = Arreglo(3)
            End If
            If Arreglo(4) <> "0" Then
                TemplateField.BaseField = Arreglo(4)
            End If
            TemplateField.Width = 112
            TemplateField.Read_Only = False
            TemplateField.DefaultValue = ""
            ' Only "E" and "D" set SectionType and ActualizaChecka. Any other letter leaves both
            ' unset.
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
                .HeaderTableName = "dbENC168"
                .DetailTableName = "dbDET168"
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
                                                       "Book para el registro de Kardex Ind Cursos",
                                                       Template)

        Catch ex As Exception
            Dim ErrDescription As String =
                     String.Format("CLS_KardexIndCursosBAL.GetBookStructure: {0}", ex.Message)
            ' The original exception stays as InnerException, so the caller can still reach its
            ' details.
            Throw New Exception(ErrDescription, ex)
        End Try

        Return BookStructure
    End Function

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_KardexIndCursosInfo
        Try
            ' This method builds its own data-layer object and does not use m_EntityObjectDAL.
            Dim EntityObjectDAL As New CLS_KardexIndCursosDAL()
            Return EntityObjectDAL.GetEntityObject(Id)

        Catch ex As Exception
            Dim ErrDescription As String =
                    String.Format("CLS_KardexIndCursosBAL.GetEntityObject: {0}", ex.Message)

            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try
    End Function

    Public Function Save(ByVal EntityObject As CLS_KardexIndCursosInfo) As Integer
        Dim IdReturn As Integer = 0

        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    ' An Id of 0 means the record has not been stored yet, so Insert runs and its
                    ' return value becomes the result. Any other Id updates the record and returns
                    ' that same Id.
                    If EntityObject.Id = 0 Then
                        IdReturn = m_EntityObjectDAL.Insert(EntityObject)
                    Else
                        m_EntityObjectDAL.Update(EntityObject)
                        IdReturn = .Id
                    End If
                End With
                Return IdReturn
            Else
                ' This is thrown inside the Try, so it goes to the Catch below and reaches the
                ' caller as "CLS_KardexIndCursosBAL.Save: " followed by this text.
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If

        Catch ex As Exception
            Dim ErrDescription As String =
                       String.Format("CLS_KardexIndCursosBAL.Save: {0}", ex.Message)

            ' The message goes to the console first. The exception that follows carries only this
            ' text, with no inner exception.
            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try
    End Function
    

#End Region

End Class
End Namespace
