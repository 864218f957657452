' Reads and writes contract catalog records held in a book through the CoreFoundation eBOOK
' helpers. GetEntityObject resolves the book's header table, selects the row whose num_doc matches
' the id and copies its columns onto a CLS_CatalogoContratosInfo; Insert and Update turn that
' object into a list of column, value and field type entries for InsertinBook or UpdateinBook. The
' column-to-property mapping appears in all three methods and must stay identical, or a value
' written under one column would be read back from another. Every method prints failures to the
' console and rethrows them with a prefix.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA
Namespace DataLayer
Public Class CLS_CatalogoContratosDAL

#Region "Book constants"

    ''' <summary>
    ''' BookName is the key every helper call uses to locate the book, so changing it points all
    ''' reads and writes at a different book.
    ''' </summary>
    Public Const BookName As String = "Catalogo Contratos"
    Public Const SubSetName As String = "SubSet-Catalogo Contratos"
    Public Const HeaderTableName As String = "dbENC23"
    Public Const DetailTableName As String = "dbDET23"

#End Region

#Region "Read methods"

    ''' <summary>
    ''' Returns a new, empty object rather than Nothing when no row matches, so callers must inspect
    ''' its fields to detect a missing record; if several rows share the num_doc, only the first is
    ''' used.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_CatalogoContratosInfo
        Try

            ' The header table name is looked up from BookName on each call and placed directly in
            ' the SELECT, and the integer Id needs no quoting; Id 15 gives Select * from <table>
            ' where num_doc = 15.
            Dim _ENC As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

            'Se crea un objeto de tipo datatable y se llena con los valores recuperados en la consulta
            Dim _Dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", _ENC, Id), CONFIG.SystemConnectionString)

            'Se crea un objeto de tipo CustomEntityObject
            Dim _EntityObject As New CLS_CatalogoContratosInfo

            'Se pregunta que si la consulta a la base de datos trajo algún registro,
            'es decir, si contiene información
            If _Dt IsNot Nothing Then
                'Si la consulta trajo información se recupera solo el primer registro
                'para asignárselo al objeto CustomEntityObject previamente creado
                If _Dt.Rows.Count > 0 Then

                    ''info principal
                    _EntityObject.Id = IIf(IsDBNull(_Dt.Rows(0)("Num_Doc")), "", _Dt.Rows(0)("Num_Doc"))
                    ' Each column maps to one property and a DBNull becomes an empty string;
                    ' txt29, txt30 and cve40 hold Descripcion, Archivo and Clave, the same names
                    ' Insert and Update write.
                    _EntityObject.Descripcion = IIf(IsDBNull(_Dt.Rows(0)("txt29")), "", _Dt.Rows(0)("txt29"))
                    _EntityObject.Archivo = IIf(IsDBNull(_Dt.Rows(0)("txt30")), "", _Dt.Rows(0)("txt30"))
                    _EntityObject.Clave = IIf(IsDBNull(_Dt.Rows(0)("cve40")), "", _Dt.Rows(0)("cve40"))
                    _EntityObject.Categoria = IIf(IsDBNull(_Dt.Rows(0)("Categoria")), "", _Dt.Rows(0)("Categoria"))
                    _EntityObject.Testigo1 = IIf(IsDBNull(_Dt.Rows(0)("Testigo1")), "", _Dt.Rows(0)("Testigo1"))
                    _EntityObject.Direccion1 = IIf(IsDBNull(_Dt.Rows(0)("Direccion1")), "", _Dt.Rows(0)("Direccion1"))
                    _EntityObject.Testigo2 = IIf(IsDBNull(_Dt.Rows(0)("Testigo2")), "", _Dt.Rows(0)("Testigo2"))
                    _EntityObject.Direccion2 = IIf(IsDBNull(_Dt.Rows(0)("Direccion2")), "", _Dt.Rows(0)("Direccion2"))
                    _EntityObject.Informacion = IIf(IsDBNull(_Dt.Rows(0)("Informacion")), "", _Dt.Rows(0)("Informacion"))
                    _EntityObject.Contrato_Sat = IIf(IsDBNull(_Dt.Rows(0)("Contrato_Sat")), "", _Dt.Rows(0)("Contrato_Sat"))


                End If
            End If

            'Se retorna el objeto CustomEntityObject
            Return _EntityObject
        Catch ex As Exception
            Dim _Description As String = String.Format("CLS_CatalogoContratosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(_Description)
            Throw New Exception(_Description)
        End Try
    End Function

#End Region

#Region "Write methods"

    ''' <summary>
    ''' Builds one entry per column from the entity and passes the list to InsertinBook, returning
    ''' the integer it gives back; Num_Doc is not in the list, so the entity's Id is not sent on
    ''' insert.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_CatalogoContratosInfo) As Integer
        Try

            If EntityObject IsNot Nothing Then
                Dim _Fields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                With EntityObject

                    ' The third argument tags each value: cve40 is ClaveType, Categoria and
                    ' Informacion are ListType, and every other column is StringType; a new column
                    ' needs a name matching the read mapping and the right type.
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt29", .Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt30", .Archivo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve40", .Clave, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ClaveType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Categoria", .Categoria, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ListType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Testigo1", .Testigo1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Direccion1", .Direccion1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Testigo2", .Testigo2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Direccion2", .Direccion2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Informacion", .Informacion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ListType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Contrato_Sat", .Contrato_Sat, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))

                End With

                ' Nothing fills the third argument of InsertinBook, and its integer result is
                ' returned unchanged.
                Dim _Id As Integer = CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, _Fields, Nothing, CONFIG.SystemConnectionString)

                Return _Id

            Else
                ' This exception is caught by the handler below and prefixed, so the caller sees
                ' CLS_CatalogoContratosDAL.Insert: No recibí el parámetro de CatalogoContratos.
                Throw New Exception("No recibí el parámetro de CatalogoContratos.")
            End If

        Catch ex As Exception
            Dim _Description As String = String.Format("CLS_CatalogoContratosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(_Description)
            Throw New Exception(_Description)
        End Try
    End Function


    ''' <summary>
    ''' Sends the same ten columns as Insert to UpdateinBook, naming the record to change by
    ''' EntityObject.Id, and returns the integer that call gives back.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_CatalogoContratosInfo) As Integer
        Try

            If EntityObject IsNot Nothing Then
                Dim _Fields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                With EntityObject

                    ' This list must match Insert entry for entry, or an update would write
                    ' columns an insert leaves out or give a column a different field type.
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt29", .Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt30", .Archivo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve40", .Clave, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ClaveType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Categoria", .Categoria, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ListType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Testigo1", .Testigo1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Direccion1", .Direccion1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Testigo2", .Testigo2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Direccion2", .Direccion2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Informacion", .Informacion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ListType))
                    _Fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("Contrato_Sat", .Contrato_Sat, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringType))

                End With

                ' Id alone selects the record, so an entity loaded by GetEntityObject carries its
                ' Num_Doc here; Nothing again fills the third argument.
                Dim _Id As Integer = CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, _Fields, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)

                Return _Id

            Else
                Throw New Exception("No recibí el parámetro de CatalogoContratos.")
            End If

        Catch ex As Exception
            Dim _Description As String = String.Format("CLS_CatalogoContratosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(_Description)
            Throw New Exception(_Description)
        End Try
    End Function

#End Region

End Class
End Namespace
