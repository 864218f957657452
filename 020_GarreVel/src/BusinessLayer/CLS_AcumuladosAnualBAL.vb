' Builds the definition of the yearly accumulated-amounts book and hands record access to the data
' layer. GetTemplateFieldCollection turns a fixed list of comma-separated column specs into
' positioned template fields. GetBookStructure and GetBookStructureNORBERIA each call it to get
' fresh field objects, then attach their own table names. The constructor's data-layer object is
' reused by Save and GetAcum, while GetEntityObject makes its own. GetBookStructure,
' GetBookStructureNORBERIA, GetEntityObject and Save rethrow errors as new exceptions prefixed
' with the class and method name, while GetAcum rethrows the original.
Imports CoreFramework.BusinessLayer
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Namespace BusinessLayer
''' <summary>
''' Defines the "Acumulados Anual" book. Its twelve-field template is shared by a regular book and
''' an NORBERIA book, and reading, saving and annual totals go through CLS_AcumuladosAnualDAL.
''' </summary>
Public Class CLS_AcumuladosAnualBAL


    ''' <summary>
    ''' Serves as the name and description of the regular book and as the base of the NORBERIA
    ''' names, so changing it renames both books.
    ''' </summary>
    Public Const BookName As String = "Acumulados Anual"
    Public Const SubSetName As String = "SubSet-Acumulados Anual"
    ''' <summary>
    ''' Created once in the constructor and reused by Save and GetAcum; GetEntityObject does not
    ''' touch it.
    ''' </summary>
    Private m_EntityObjectDAL As GarreVel.DataLayer.CLS_AcumuladosAnualDAL
    ''' <summary>
    ''' GetBookStructure and GetBookStructureNORBERIA both stamp this same version on their templates.
    ''' </summary>
    Public Const TemplateVersion As String = "4.4.7.4"


    Public Sub New()

        Me.m_EntityObjectDAL = New GarreVel.DataLayer.CLS_AcumuladosAnualDAL()

    End Sub


    ''' <summary>
    ''' Este método esta diseñado para regresar el arreglo de campos que va a formar
    ''' el template de un objeto.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection


        ' Each entry holds six comma-separated values that the loop reads back by position: field
        ' name, caption, type keyword, length, base field and section letter. A caption containing
        ' a comma would shift every later value and break the parse.
        Dim ArrFields As New List(Of String)
        'bastante con que pongas el nombre exacto del campo
        'filas tambien mayor a 30 caracteres tecnicamente topadas
        'filas tambien mayor a 30 caracteres tecnicamente topadas
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_TRABAJADOR", "Clave Trabajador", "Clave", "50", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "ANIO", "Año", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "CLAVE_CONCEPTO", "Clave Concepto", "Clave", "50", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Anual", "Anual", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Ptu", "PTU", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Aguinaldo", "Aguinaldo", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Finiquito", "Finiquito", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "ESPECIAL", "Especial", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "FondoAhorro", "fondoahorro", "Numero", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "clave_empresa", "clave_empresa", "Texto", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "Tipo", "Tipo", "Texto", "0", "0", "E"))
        ArrFields.Add(String.Format("{0},{1},{2},{3},{4},{5}", "clave_sat", "Refencia SAT", "Texto", "0", "0", "E"))
        Dim TemplateFieldCollection As New CLS_Template_Field_Collection()
        ' Y and tab index are raised before each field is placed, so the first field lands at Y 25
        ' with tab index 5, and field n at Y 5+20n with tab 5n. The twelfth and last field here
        ' sits at Y 245, tab 60.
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

            ' Maps the spec keyword to the upper-case type name; an unknown keyword falls into the
            ' empty Case Else and leaves FieldType as the new field starts. Only numeric fields
            ' get an empty Letter.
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

            ' A length of "0" means no length is set, so only the two Clave fields here get Length
            ' 50. A non-numeric value would make CInt throw, and since this method has no Try, the
            ' error goes straight to its caller.
            If ColumnDefs(3) <> "0" Then
                TemplateField.Length = CInt(ColumnDefs(3))
            End If

            ' Every row in this list uses "0", so BaseField is never set here.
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


        ' The fields are built inside this Try, so a bad column spec also surfaces as an exception
        ' prefixed with this method's name, with the original kept as InnerException.
        Try

            Dim BookInfo As New CLS_BookInfo()

            With BookInfo

                .Description = BookName
                .HeaderTableName = "dbTrabAcum_A"
                ' Yields "dbTrabAcum_A_DET".
                .DetailTableName = String.Format("{0}_DET", "dbTrabAcum_A")
                .Name = BookName
                .IsForModule = True
                .ModuleName = AssemblyName

            End With

            Dim Template As New CLS_Template

            With Template
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .Version = CLS_AcumuladosAnualBAL.TemplateVersion
            End With


            BookStructure = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Acumulados Anual", Template)


        Catch ex As Exception
            Dim ErrDescription As String = String.Format("CLS_AcumuladosAnualBAL.GetBookStructure: {0}", ex.Message)

            Throw New Exception(ErrDescription, ex)
        End Try

        ' Reached only when construction succeeded, because every failure is rethrown; the Nothing
        ' set at the top is therefore never returned.
        Return BookStructure

    End Function

    ''' <summary>
    ''' Uses the same fields and version as GetBookStructure. The name and description gain an
    ''' "_NORBERIA" suffix, and the tables are dbNorberiaAcum_A and dbNorberiaAcum_A_DET.
    ''' </summary>
    Public Function GetBookStructureNORBERIA(ByVal AssemblyName As String) As CLS_BookStructure

        Dim BookStructure As CLS_BookStructure = Nothing

        Try

            Dim BookInfo As New CLS_BookInfo()

            With BookInfo

                .Description = String.Format("{0}_NORBERIA", BookName)
                .HeaderTableName = "dbNorberiaAcum_A"
                .DetailTableName = String.Format("{0}_DET", "dbNorberiaAcum_A")
                .Name = String.Format("{0}_NORBERIA", BookName)
                .IsForModule = True
                .ModuleName = AssemblyName

            End With

            Dim Template As New CLS_Template

            With Template
                .Description = String.Format("{0}_NORBERIA", BookName)
                ' Each call to the builder creates new field objects, so this template does not
                ' share field instances with the regular book's template.
                .Fields = GetTemplateFieldCollection()
                .Version = CLS_AcumuladosAnualBAL.TemplateVersion
            End With


            BookStructure = New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Acumulados Anual", Template)


        Catch ex As Exception
            Dim ErrDescription As String = String.Format("CLS_AcumuladosAnualBAL.GetBookStructure: {0}", ex.Message)

            Throw New Exception(ErrDescription, ex)
        End Try

        Return BookStructure

    End Function
    ''' <summary>
    ''' Descripción: Este metodo me permite obtener un objeto de Acumulados
    ''' </summary>
    ''' <param name="Id">Id del Acumulados</param>
    ''' <returns>Objeto de Acumulados(CLS_AcumuladosAnualInfo)</returns>
    ''' <remarks></remarks>
    Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_AcumuladosAnualInfo
        Try

            ' A fresh data-layer object is made for each call instead of using m_EntityObjectDAL.
            Dim objDAL As New GarreVel.DataLayer.CLS_AcumuladosAnualDAL
            Return objDAL.GetEntityObject(Id)

        Catch ex As Exception
            ' The message is written to the console, and the new exception carries only the
            ' original message behind the method name, with no InnerException.
            Dim ErrDescription As String = String.Format("CLS_AcumuladosAnualBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try

    End Function
    ''' <summary>
    ''' Descripción: Este método me permite guardar un objeto de Acumulados
    ''' </summary>
    ''' <returns>Entero</returns>
    ''' <remarks></remarks>
    Public Function Save(ByVal EntityObject As GarreVel.EntityObjects.CLS_AcumuladosAnualInfo) As Integer
        Dim lRes As Integer = 0
        Try
            ' An Id of 0 marks a new record, and Insert's return value becomes the result. Any
            ' other Id, negative ones included, goes to Update and returns the Id already on the
            ' object. For example, an object with Id 42 is updated and Save returns 42.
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
                ' This throw is caught by the Catch below, so the caller sees
                ' "CLS_AcumuladosAnualBAL.Save: " followed by this text.
                Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            End If

        Catch ex As Exception
            Dim ErrDescription As String = String.Format("CLS_AcumuladosAnualBAL.Save: {0}", ex.Message)
            Console.WriteLine(ErrDescription)
            Throw New Exception(ErrDescription)
        End Try

    End Function


    Public Function GetAcum(ByVal NumEmpleado As String, ByVal Empresa As String, Anio As Integer, ByVal Tipo As String) As DataTable
        Try
            ' Passes the worker key, company key, year and type straight to the data layer and
            ' returns its table unchanged. Any exception is rethrown as is, without a method-name
            ' prefix.
            Return m_EntityObjectDAL.GetAcum(NumEmpleado, Empresa, Anio, Tipo)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


End Class
End Namespace
