' Defines the monthly accumulated-amounts book and hands record loading and saving to its
' data-layer class. GetTemplateFieldCollection expands a fixed list of comma-separated specs into
' twenty-two positioned template fields. GetBookStructure combines those fields with table names
' and the template version into one book structure. The constructor's data-layer object is reused
' by Save, whereas GetEntityObject creates its own. GetBookStructure, GetEntityObject and Save
' report errors as new exceptions prefixed with the class and method name.
Imports CoreFramework.BusinessLayer
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Namespace BusinessLayer
Public Class CLS_AcumuladosBAL


    ''' <summary>
    ''' Used as the name of the book and as the description of both the book and its template.
    ''' </summary>
    Public Const BookName As String = "Acumulados"
    Public Const SubSetName As String = "SubSet-Acumulados"
    Private m_EntityObjectDAL As GarreVel.DataLayer.CLS_AcumuladosDAL
    ''' <summary>
    ''' Stamped on the template by GetBookStructure. It is kept apart from the annual book's
    ''' version, so each template version can change on its own.
    ''' </summary>
    Public Const TemplateVersion As String = "4.4.7.1"


    Public Sub New()

        Me.m_EntityObjectDAL = New GarreVel.DataLayer.CLS_AcumuladosDAL()

    End Sub


    ''' <summary>
    ''' Este método esta diseñado para regresar el arreglo de campos que va a formar
    ''' el template de un objeto.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection


        ' Values are positional (name, caption, type keyword, length, base field, section letter)
        ' and are split on commas in the loop, so no caption may contain a comma.
        Dim ArrFields As New List(Of String)
        'bastante con que pongas el nombre exacto del campo
        'filas tambien mayor a 30 caracteres tecnicamente topadas
        'filas tambien mayor a 30 caracteres tecnicamente topadas
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "cve189", "Clave Trabajador", "Clave", "50", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt354", "Clave Concepto", "Texto", "50", "0", "E"))
        ' The year is a text field of length 50 here, whereas the annual book stores its year as a
        ' number.
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "txt355", "Año", "Texto", "50", "0", "E"))
        ' Twelve monthly fields, six bimester fields and one annual field follow, all numeric with
        ' length "0".
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num162", "Acum. Enero", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num163", "Acum. Febreo", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num164", "Acum. Marzo", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num165", "Acum. Abril", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num166", "Acum. Mayo", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num167", "Acum. Junio", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num168", "Acum. Julio", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num169", "Acum. Agosto", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num170", "AcumSeptiembre", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num171", "Acum. Octubre", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num172", "Acum. Noviembre", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num173", "Acum. Diciembre", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num174", "Bimestre 1", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num175", "Bimestre 2", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num176", "Bimestre 3", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num177", "Bimestre 4", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num178", "Bimestre 5", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num179", "Bimestre 6", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "num180", "Anual", "Numero", "0", "0", "E"))

        Dim TemplateFieldCollection As New CLS_Template_Field_Collection()
        ' Each field is placed 20 units lower and 5 tab stops later than the one before, starting
        ' from Y 25 and tab 5. The twenty-second and last field ends at Y 445 with tab index 110.
        Dim YInit As Double = 5
        Dim DeltaY As Double = 20
        Dim TabIndex As Double = 0
        Dim DeltaTab As Double = 5

        For Each ColumnDef As String In ArrFields

            Dim TemplateField As New CLS_Template_Fields()
            Dim ColumnDefs() As String = ColumnDef.Split(","c)

            YInit = YInit + DeltaY
            TabIndex = TabIndex + DeltaTab

            'ubicacion del control
            TemplateField.Coord_X = 5
            TemplateField.Coord_Y = CInt(YInit)
            TemplateField.TabIndex = CInt(TabIndex)
            'las propiedades del campo
            TemplateField.Hide = False
            TemplateField.isMandatory = False
            TemplateField.FieldName = ColumnDefs(0)
            TemplateField.Description = ColumnDefs(1)

            ' Unknown keywords fall into the empty Case Else and leave FieldType unset by this
            ' loop; Letter is cleared only for numeric fields.
            Select Case ColumnDefs(2)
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

                Case Else

            End Select

            ' Only the three key and text fields carry "50"; the numeric fields keep whatever
            ' Length a new field starts with.
            If ColumnDefs(3) <> "0" Then
                TemplateField.Length = CInt(ColumnDefs(3))
            End If

            If ColumnDefs(4) <> "0" Then
                TemplateField.BaseField = CInt(ColumnDefs(4))
            End If

            TemplateField.Width = 112
            TemplateField.Read_Only = False
            TemplateField.DefaultValue = ""
            'Se establece el Tipo de Sección
            If ColumnDefs(5) = "E" Then
                TemplateField.SectionType = "E"c
                TemplateField.ActualizaChecka = True
            ElseIf ColumnDefs(5) = "D" Then
                TemplateField.SectionType = "D"c
                TemplateField.ActualizaChecka = True
            End If
            'agregar los campos
            TemplateFieldCollection.Add(TemplateField)

        Next


        Return TemplateFieldCollection

    End Function


    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure


        Dim BookStructure As CLS_BookStructure = Nothing


        Try

            Dim BookInfo As New CLS_BookInfo()

            With BookInfo

                .Description = BookName
                ' Unlike the annual book, the detail table is a fixed name rather than the header
                ' name with a _DET suffix.
                .HeaderTableName = "dbENC152"
                .DetailTableName = "dbDET152"
                .Name = BookName
                .IsForModule = True
                .ModuleName = AssemblyName

            End With

            Dim Template As New CLS_Template

            With Template
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .Version = CLS_AcumuladosBAL.TemplateVersion
            End With


            ' Field list, version and book info are assembled before this call. Any failure along
            ' the way, including a bad spec inside GetTemplateFieldCollection, is rethrown with
            ' this method's name and the original as InnerException.
            BookStructure = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Acumulados", Template)


        Catch ex As Exception
            Dim ErrDescription As String = String.Format("CLS_AcumuladosBAL.GetBookStructure: {0}", ex.Message)

            Throw New Exception(ErrDescription, ex)
        End Try

        Return BookStructure

    End Function


    ''' <summary>
    ''' Descripción: Este metodo me permite obtener un objeto de Acumulados
    ''' </summary>
    ''' <param name="Id">Id del Acumulados</param>
    ''' <returns>Objeto de Acumulados(CLS_AcumuladosInfo)</returns>
    ''' <remarks></remarks>
    Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_AcumuladosInfo
        Try

            ' Builds a new data-layer object per call instead of using m_EntityObjectDAL. Errors
            ' are logged to the console and rethrown without the original exception attached.
            Dim objDAL As New GarreVel.DataLayer.CLS_AcumuladosDAL
            Return objDAL.GetEntityObject(Id)

        Catch ex As Exception
            Dim ErrDescription As String = String.Format("CLS_AcumuladosBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try

    End Function
    ''' <summary>
    ''' Descripción: Este método me permite guardar un objeto de Acumulados
    ''' </summary>
    ''' <returns>Entero</returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal EntityObject As GarreVel.EntityObjects.CLS_AcumuladosInfo) As Integer
        Dim lRes As Integer = 0
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    'Si la propiedad Id es igual a cero es nuevo de lo contrario es existente
                    If EntityObject.Id = 0 Then
                        lRes = Me.m_EntityObjectDAL.Insert(EntityObject)
                        'actualiza la propiedad Id del objeto
                    Else
                        Me.m_EntityObjectDAL.Update(EntityObject)
                        lRes = .Id
                    End If
                End With
                Return lRes
            Else
                ' Caught by the surrounding Catch, so a null argument surfaces as
                ' "CLS_AcumuladosBAL.Save: " followed by this text.
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If

        Catch ex As Exception
            Dim ErrDescription As String = String.Format("CLS_AcumuladosBAL.Save: {0}", ex.Message)
            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try

    End Function

End Class
End Namespace
