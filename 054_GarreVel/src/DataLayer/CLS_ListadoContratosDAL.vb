' Maps a contracts-listing record between a header table, a detail table and the
' CLS_ListadoContratosInfo entity, which holds its detail lines in Detalle. GetEntityObject looks
' up both table names by BookName, reads the header row and the detail rows that share the same
' num_doc, and builds the entity. Insert and Update go the other way. They turn the header
' properties into one list of CLS_FieldValues and each detail item into its own list, then pass
' these to InsertinBook or UpdateinBook under BookName. All three methods use the same column
' names, so a mapping change must be made in every method. Each method catches any failure, writes
' a message prefixed with its own name to the console, and throws a new Exception that carries
' only that text.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA
Namespace DataLayer
Public Class CLS_ListadoContratosDAL
    ''' <summary>
    ''' BookName is the key passed to GetHeaderTableName, GetDetailTableName, InsertinBook and
    ''' UpdateinBook, so changing it points every method at a different book.
    ''' </summary>
    Public Const BookName As String = "Listado de Contratos"
    Public Const SubSetName As String = "SubSet-Listado de Contratos"
    Public Const HeaderTableName As String = "dbENC189"
    Public Const DetailTableName As String = "dbDET189"


    ''' <summary>
    ''' Este método regresa una entidad de tipo ListadoContratos
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ListadoContratosInfo
        Try
            ' Both table names are looked up on every call, so the queries target whatever tables
            ' the book is mapped to at that moment.
            Dim HeaderTabla As String = GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim DetailTabla As String = GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim Ds As DataTable
            ' Id is an Integer, so it goes into the SQL as a plain number; for example, Id 15
            ' gives "where num_doc = 15". Only the first returned header row is read.
            Ds = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTabla, Id), [GLOBAL].CONFIG.SystemConnectionString)
            Dim EntityObject As New CLS_ListadoContratosInfo
            ' With no header row, the entity keeps its default values, but the detail query still
            ' runs, so details can come back without header data.
            If Ds IsNot Nothing AndAlso Ds.Rows.Count > 0 Then
                ' A null header column is replaced by an empty string. IIf evaluates both
                ' arguments and returns Object, which is converted to the property's type on
                ' assignment.
                EntityObject.Id = IIf(IsDBNull(Ds.Rows(0).Item("Num_Doc")), "", Ds.Rows(0).Item("Num_Doc"))
                EntityObject.ClaveTrabajador = IIf(IsDBNull(Ds.Rows(0).Item("cve237")), "", Ds.Rows(0).Item("cve237"))
                EntityObject.Nombre = IIf(IsDBNull(Ds.Rows(0).Item("txt478")), "", Ds.Rows(0).Item("txt478"))
                EntityObject.ApellidoPaterno = IIf(IsDBNull(Ds.Rows(0).Item("txt479")), "", Ds.Rows(0).Item("txt479"))
                EntityObject.ApellidoMaterno = IIf(IsDBNull(Ds.Rows(0).Item("txt480")), "", Ds.Rows(0).Item("txt480"))
            End If
            ' The extra num_doc>0 condition means an Id of zero or less returns no detail rows.
            Ds = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTabla, Id), [GLOBAL].CONFIG.SystemConnectionString)
            Dim DETListadoContratos As New List(Of CLS_ListadoContratosDETInfo)

            If Ds IsNot Nothing AndAlso Ds.Rows.Count > 0 Then
                ' Each row becomes one detail object, added in the order the database returns the
                ' rows, since the query has no ORDER BY.
                For Each Dr As DataRow In Ds.Rows
                    Dim ObjDET As New CLS_ListadoContratosDETInfo
                    ' A null detail column is replaced by 0, and this holds for the text and date
                    ' columns as well as the numeric ones.
                    ObjDET.ClavedeContrato = IIf(IsDBNull(Dr("txt485")), 0, Dr("txt485"))
                    ObjDET.Descripcion = IIf(IsDBNull(Dr("txt482")), 0, Dr("txt482"))
                    ObjDET.FechaInicial = IIf(IsDBNull(Dr("fha481")), 0, Dr("fha481"))
                    ObjDET.Duracion = IIf(IsDBNull(Dr("num268")), 0, Dr("num268"))
                    ObjDET.FindeContrato = IIf(IsDBNull(Dr("fha483")), 0, Dr("fha483"))
                    ObjDET.TipodeContrato = IIf(IsDBNull(Dr("txt486")), 0, Dr("txt486"))
                    ObjDET.Contrato = IIf(IsDBNull(Dr("num269")), 0, Dr("num269"))
                    ' Detalle is not created here, so the entity must supply a ready list.
                    ' Otherwise this line fails and the failure is reported through the catch
                    ' block.
                    EntityObject.Detalle.Add(ObjDET)
                Next
            End If

            Return EntityObject
        Catch ex As Exception
            ' The failure from any step, including the table-name lookup, ends up here. The new
            ' exception does not wrap the original one.
            Dim Mensaje = "CLS_ListadoContratosDAL.GetEntityObject: " & ex.Message
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Este método el resultado lo almacena en la tabla temporal 'tmpBook'
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ListadoContratosInfo) As Integer
        Try
            ' A Nothing entity throws inside the Try, so the caller sees
            ' "CLS_ListadoContratosDAL.Insert: " followed by the Spanish message below.
            If EntityObject IsNot Nothing Then
                Dim HeaderFields As New List(Of CLS_FieldValues)
                With EntityObject
                    ' Each entry pairs a column name with the entity value and a FieldType. Here
                    ' cve237 uses tabla and the name columns use texto. The header list carries no
                    ' Id or num_doc.
                    HeaderFields.Add(New CLS_FieldValues("cve237", .ClaveTrabajador, FieldType.tabla))
                    HeaderFields.Add(New CLS_FieldValues("txt478", .Nombre, FieldType.texto))
                    HeaderFields.Add(New CLS_FieldValues("txt479", .ApellidoPaterno, FieldType.texto))
                    HeaderFields.Add(New CLS_FieldValues("txt480", .ApellidoMaterno, FieldType.texto))
                End With
                ' The outer list holds one inner list per detail item, each with the same seven
                ' columns in the same order. An empty Detalle gives an empty outer list.
                Dim DetailFields As New List(Of List(Of CLS_FieldValues))
                Dim FieldsValor As List(Of CLS_FieldValues)
                For Each itemDetail As CLS_ListadoContratosDETInfo In EntityObject.Detalle
                    FieldsValor = New List(Of CLS_FieldValues)
                    With itemDetail
                        FieldsValor.Add(New CLS_FieldValues("txt485", .ClavedeContrato, FieldType.texto))
                        FieldsValor.Add(New CLS_FieldValues("txt482", .Descripcion, FieldType.texto))
                        FieldsValor.Add(New CLS_FieldValues("fha481", .FechaInicial, FieldType.fecha)) ''texto, fecha, tabla, numerico, memo, hora, catalogo
                        FieldsValor.Add(New CLS_FieldValues("num268", .Duracion, FieldType.numerico))
                        FieldsValor.Add(New CLS_FieldValues("fha483", .FindeContrato, FieldType.fecha))
                        FieldsValor.Add(New CLS_FieldValues("txt486", .TipodeContrato, FieldType.texto))
                        FieldsValor.Add(New CLS_FieldValues("num269", .Contrato, FieldType.numerico))
                    End With
                    DetailFields.Add(FieldsValor)
                Next
                ' The Integer result is whatever InsertinBook returns for this book.
                Return InsertinBook(BookName, HeaderFields, DetailFields, [GLOBAL].CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí un parámetro valido para ListadoContratos.")
            End If
        Catch ex As Exception
            Dim Mensaje = "CLS_ListadoContratosDAL.Insert: " & ex.Message
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Este método almacena un registro dentro de la Base de Datos modificando el encontrado con el Id proporcionado
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ListadoContratosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' This builds the same header and detail lists as Insert, so any column change has
                ' to be copied into both methods.
                With EntityObject
                    Dim HeaderFields As New List(Of CLS_FieldValues)

                    With EntityObject
                        HeaderFields.Add(New CLS_FieldValues("cve237", .ClaveTrabajador, FieldType.tabla))
                        HeaderFields.Add(New CLS_FieldValues("txt478", .Nombre, FieldType.texto))
                        HeaderFields.Add(New CLS_FieldValues("txt479", .ApellidoPaterno, FieldType.texto))
                        HeaderFields.Add(New CLS_FieldValues("txt480", .ApellidoMaterno, FieldType.texto))
                    End With

                    Dim DetailFields As New List(Of List(Of CLS_FieldValues))
                    Dim FieldsValor As List(Of CLS_FieldValues)

                    For Each itemDetail As CLS_ListadoContratosDETInfo In EntityObject.Detalle
                        FieldsValor = New List(Of CLS_FieldValues)
                        With itemDetail
                            FieldsValor.Add(New CLS_FieldValues("txt485", .ClavedeContrato, FieldType.texto))
                            FieldsValor.Add(New CLS_FieldValues("txt482", .Descripcion, FieldType.texto))
                            FieldsValor.Add(New CLS_FieldValues("fha481", .FechaInicial, FieldType.fecha))
                            FieldsValor.Add(New CLS_FieldValues("num268", .Duracion, FieldType.numerico))
                            FieldsValor.Add(New CLS_FieldValues("fha483", .FindeContrato, FieldType.fecha))
                            FieldsValor.Add(New CLS_FieldValues("txt486", .TipodeContrato, FieldType.texto))
                            FieldsValor.Add(New CLS_FieldValues("num269", .Contrato, FieldType.numerico))
                        End With
                        DetailFields.Add(FieldsValor)
                    Next

                    ' .Id comes from the outer With and selects the record to modify. It is passed
                    ' apart from the field lists, which do not contain it.
                    Return UpdateinBook(BookName, HeaderFields, DetailFields, .Id, [GLOBAL].CONFIG.SystemConnectionString)

                End With
            Else
                Throw New Exception("No recibí un parámetro valido para ListadoContratos.")
            End If
        Catch ex As Exception
            ' Like the other methods, the message names the method, so a Nothing entity shows up
            ' as "CLS_ListadoContratosDAL.Update: No recibí…".
            Dim Mensaje = "CLS_ListadoContratosDAL.Update: " & ex.Message
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

End Class
End Namespace
