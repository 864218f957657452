' Reads, inserts and updates one record of the book named by BookName, mapping
' CLS_PrestamoMaterialesInfo properties to that book's columns. GetEntityObject looks up the
' book's header table at run time and fills a new entity from the first matching row. Insert and
' Update build the same fifteen column-value pairs in the same order and pass them to
' Functions.InsertinBook or Functions.UpdateinBook. Each method writes its error text to the
' console and rethrows a plain Exception whose message has a class and method prefix, so callers
' get only the message, not the original exception.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Namespace DataLayer
Public Class CLS_PrestamoMaterialesDAL
    ''' <summary>
    ''' Every Functions call in this class is keyed by this book name. GetEntityObject asks
    ''' Functions.GetHeaderTableName for the table instead of using HeaderTableName.
    ''' </summary>
    Public Const BookName As String = "Prestamo Materiales"
    Public Const SubSetName As String = "SubSet-Prestamo Materiales"
    Public Const HeaderTableName As String = "dbENC150"
    Public Const DetailTableName As String = "dbDET150"

    ''' <summary>
    ''' When no row has num_doc equal to Id, the method still returns a new entity with its
    ''' properties at their defaults, not Nothing.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_PrestamoMaterialesInfo
        Try
            ' The table name is resolved from the book's configuration on each call, so the query
            ' follows whatever table the book is mapped to.
            Dim str_Header As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

            ' Id is an Integer, so only digits are formatted into the SQL text. For example, Id 42
            ' gives "Select * from <table> where num_doc = 42".
            Dim str_X As String = String.Format("Select * from {0} where num_doc = {1}", str_Header, Id)

            Dim dts_Source As DataTable = SqlHelper.ExecuteDatatable(str_X, CONFIG.SystemConnectionString)
            Dim Result As New CLS_PrestamoMaterialesInfo
            ' Only row 0 is read. Any further rows that share the same num_doc are ignored.
            If dts_Source IsNot Nothing AndAlso dts_Source.Rows.Count > 0 Then
                ' A DBNull column is replaced with an empty string before it is assigned. IIf
                ' evaluates both branches, so each Item lookup runs even for null values. A column
                ' name that is missing from the table throws, and the Catch reports it.
                Result.Id = IIf(IsDBNull(dts_Source.Rows(0).Item("Num_Doc")), "", dts_Source.Rows(0).Item("Num_Doc"))
                Result.ClaveTrabajador = IIf(IsDBNull(dts_Source.Rows(0).Item("cve187")), "", dts_Source.Rows(0).Item("cve187"))
                Result.ApPaterno = IIf(IsDBNull(dts_Source.Rows(0).Item("txt349")), "", dts_Source.Rows(0).Item("txt349"))
                Result.ApMaterno = IIf(IsDBNull(dts_Source.Rows(0).Item("txt350")), "", dts_Source.Rows(0).Item("txt350"))
                Result.Nombre = IIf(IsDBNull(dts_Source.Rows(0).Item("txt351")), "", dts_Source.Rows(0).Item("txt351"))
                Result.FechaEntrega = IIf(IsDBNull(dts_Source.Rows(0).Item("fha343")), "", dts_Source.Rows(0).Item("fha343"))
                Result.ClaveMaterial = IIf(IsDBNull(dts_Source.Rows(0).Item("cve188")), "", dts_Source.Rows(0).Item("cve188"))
                Result.Material = IIf(IsDBNull(dts_Source.Rows(0).Item("txt344")), "", dts_Source.Rows(0).Item("txt344"))
                Result.Cantidad = IIf(IsDBNull(dts_Source.Rows(0).Item("num159")), "", dts_Source.Rows(0).Item("num159"))
                Result.Medida = IIf(IsDBNull(dts_Source.Rows(0).Item("txt345")), "", dts_Source.Rows(0).Item("txt345"))
                Result.Costo = IIf(IsDBNull(dts_Source.Rows(0).Item("num160")), "", dts_Source.Rows(0).Item("num160"))
                Result.NoSerie = IIf(IsDBNull(dts_Source.Rows(0).Item("txt346")), "", dts_Source.Rows(0).Item("txt346"))
                Result.Devolver = IIf(IsDBNull(dts_Source.Rows(0).Item("fha347")), "", dts_Source.Rows(0).Item("fha347"))
                Result.Entregado = IIf(IsDBNull(dts_Source.Rows(0).Item("txt348")), "", dts_Source.Rows(0).Item("txt348"))
                Result.Saldo = IIf(IsDBNull(dts_Source.Rows(0).Item("num161")), "", dts_Source.Rows(0).Item("num161"))
                Result.Recibio = IIf(IsDBNull(dts_Source.Rows(0).Item("txt353")), "", dts_Source.Rows(0).Item("txt353"))
            End If
            Return Result
        Catch ex As Exception
            ' The new Exception carries only the prefixed message text. The caught exception is
            ' not attached as an inner exception.
            Dim str_Error As String = String.Format("CLS_PrestamoMaterialesDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(str_Error)
            Throw New Exception(str_Error)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Functions.InsertinBook returns. The entity's Id is not among the fields
    ''' sent.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_PrestamoMaterialesInfo) As Integer
        Try

            ' A Nothing entity throws here and is re-wrapped by the Catch. The caller then sees
            ' "CLS_PrestamoMaterialesDAL.Insert: No recibí el parámetro de PrestamoMateriales."
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim MyfieldList As New List(Of CLS_FieldValues)

                    With EntityObject
                        ' These column names match the ones GetEntityObject reads. Each value is
                        ' tagged with a ModEnums.FieldType that travels with it. Keep this list in
                        ' step with Update's list so both write the same columns with the same
                        ' types.
                        MyfieldList.Add(New CLS_FieldValues("cve187", .ClaveTrabajador, ModEnums.FieldType.Number))
                        MyfieldList.Add(New CLS_FieldValues("txt349", .ApPaterno, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("txt350", .ApMaterno, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("txt351", .Nombre, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("fha343", .FechaEntrega, ModEnums.FieldType.Fecha))
                        MyfieldList.Add(New CLS_FieldValues("cve188", .ClaveMaterial, ModEnums.FieldType.Number))
                        MyfieldList.Add(New CLS_FieldValues("txt344", .Material, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("num159", .Cantidad, ModEnums.FieldType.Moneda))
                        MyfieldList.Add(New CLS_FieldValues("txt345", .Medida, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("num160", .Costo, ModEnums.FieldType.Moneda))
                        MyfieldList.Add(New CLS_FieldValues("txt346", .NoSerie, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("fha347", .Devolver, ModEnums.FieldType.Fecha))
                        MyfieldList.Add(New CLS_FieldValues("txt348", .Entregado, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("num161", .Saldo, ModEnums.FieldType.Moneda))
                        MyfieldList.Add(New CLS_FieldValues("txt353", .Recibio, ModEnums.FieldType.Text))

                    End With

                    Return Functions.InsertinBook(BookName, MyfieldList, Nothing, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de PrestamoMateriales.")
            End If

        Catch ex As Exception
            Dim str_Error As String = String.Format("CLS_PrestamoMaterialesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(str_Error)
            Throw New Exception(str_Error)

        End Try
    End Function

    ''' <summary>
    ''' Sends the same fifteen fields as Insert through Functions.UpdateinBook, for the record
    ''' whose Num_Doc is EntityObject.Id.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_PrestamoMaterialesInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim MyfieldList As New List(Of CLS_FieldValues)

                    With EntityObject
                        MyfieldList.Add(New CLS_FieldValues("cve187", .ClaveTrabajador, ModEnums.FieldType.Number))
                        MyfieldList.Add(New CLS_FieldValues("txt349", .ApPaterno, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("txt350", .ApMaterno, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("txt351", .Nombre, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("fha343", .FechaEntrega, ModEnums.FieldType.Fecha))
                        MyfieldList.Add(New CLS_FieldValues("cve188", .ClaveMaterial, ModEnums.FieldType.Number))
                        MyfieldList.Add(New CLS_FieldValues("txt344", .Material, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("num159", .Cantidad, ModEnums.FieldType.Moneda))
                        MyfieldList.Add(New CLS_FieldValues("txt345", .Medida, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("num160", .Costo, ModEnums.FieldType.Moneda))
                        MyfieldList.Add(New CLS_FieldValues("txt346", .NoSerie, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("fha347", .Devolver, ModEnums.FieldType.Fecha))
                        MyfieldList.Add(New CLS_FieldValues("txt348", .Entregado, ModEnums.FieldType.Text))
                        MyfieldList.Add(New CLS_FieldValues("num161", .Saldo, ModEnums.FieldType.Moneda))
                        MyfieldList.Add(New CLS_FieldValues("txt353", .Recibio, ModEnums.FieldType.Text))

                    End With

                    ' Id identifies the record to change. It is passed apart from the field list,
                    ' which never includes it.
                    Return Functions.UpdateinBook(BookName, MyfieldList, Nothing, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de PrestamoMateriales.")
            End If

        Catch ex As Exception
            Dim str_Error As String = String.Format("CLS_PrestamoMaterialesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(str_Error)
            Throw New Exception(str_Error)

        End Try
    End Function


End Class
End Namespace
