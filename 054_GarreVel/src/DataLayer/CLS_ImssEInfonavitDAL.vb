' Maps one record of the "Imss e Infonavit" book to and from a CLS_ImssEInfonavitInfo entity.
' GetEntityObject asks Functions for the book's header table, reads the row whose num_doc matches
' the Id and copies each column into a property. Insert and Update go the other way: they build an
' ordered list of column, value and FieldType entries and hand it to Functions with BookName.
' Every method uses CONFIG.SystemConnectionString. Each catches any exception, writes a message
' prefixed with a class and method label to the console, and rethrows a new Exception carrying
' that message.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL


Namespace DataLayer
Public Class CLS_ImssEInfonavitDAL

    ''' <summary>
    ''' Key passed to Functions in all three methods, both to resolve the header table and to insert
    ''' or update records of this book.
    ''' </summary>
    Public Const BookName As String = "Imss e Infonavit"
    Public Const SubSetName As String = "SubSet-Imss e Infonavit"
    Public Const HeaderTableName As String = "dbENC70"
    Public Const DetailTableName As String = "dbDET70"

    ''' <summary>
    ''' Always returns a new entity. When no row matches, or the query yields no table, the
    ''' properties keep their defaults, so callers get an empty object rather than Nothing.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ImssEInfonavitInfo
        Try
            Dim Table As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted as plain digits. For example, Id 42 gives
            ' "Select * from <table> where num_doc = 42", with the table name supplied by
            ' GetHeaderTableName.
            Dim dtbValues As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", Table, Id), CONFIG.SystemConnectionString)
            Dim objEntityObject As CLS_ImssEInfonavitInfo = New CLS_ImssEInfonavitInfo
            If Not (dtbValues Is Nothing) Then
                ' Only the first returned row is read; any further rows with the same num_doc are
                ' ignored.
                If dtbValues.Rows.Count > 0 Then
                    With objEntityObject
                        ' For each column, DBNull becomes an empty string and any other value is
                        ' passed through as read. Converting that object to the property's type is
                        ' left to the assignment itself.
                        .Id = IIf(IsDBNull(dtbValues.Rows(0).Item("Num_Doc")), "", dtbValues.Rows(0).Item("Num_Doc"))
                        .NumeroAfiliacion = IIf(IsDBNull(dtbValues.Rows(0).Item("txt106")), "", dtbValues.Rows(0).Item("txt106"))
                        .Curp = IIf(IsDBNull(dtbValues.Rows(0).Item("txt107")), "", dtbValues.Rows(0).Item("txt107"))
                        .Afore = IIf(IsDBNull(dtbValues.Rows(0).Item("txt108")), "", dtbValues.Rows(0).Item("txt108"))
                        .UnidadMedicaFam = IIf(IsDBNull(dtbValues.Rows(0).Item("txt109")), "", dtbValues.Rows(0).Item("txt109"))
                        .TipoTrabajador = IIf(IsDBNull(dtbValues.Rows(0).Item("txt110")), "", dtbValues.Rows(0).Item("txt110"))
                        .SemanaReducida = IIf(IsDBNull(dtbValues.Rows(0).Item("txt111")), "", dtbValues.Rows(0).Item("txt111"))
                        .IMSS = IIf(IsDBNull(dtbValues.Rows(0).Item("txt112")), "", dtbValues.Rows(0).Item("txt112"))
                        .NumeroCredito = IIf(IsDBNull(dtbValues.Rows(0).Item("txt113")), "", dtbValues.Rows(0).Item("txt113"))
                        ' The date columns fha114 and fha115 get the same DBNull-to-empty-string
                        ' treatment as the text columns.
                        .FechaInicio = IIf(IsDBNull(dtbValues.Rows(0).Item("fha114")), "", dtbValues.Rows(0).Item("fha114"))
                        .Otorgamiento = IIf(IsDBNull(dtbValues.Rows(0).Item("fha115")), "", dtbValues.Rows(0).Item("fha115"))
                        .TipoCredito = IIf(IsDBNull(dtbValues.Rows(0).Item("txt116")), "", dtbValues.Rows(0).Item("txt116"))
                        .INFONAVIT = IIf(IsDBNull(dtbValues.Rows(0).Item("txt117")), "", dtbValues.Rows(0).Item("txt117"))
                        ' The numeric columns num71 to num73 also map DBNull to an empty string,
                        ' not to zero.
                        .AportacionAdicional = IIf(IsDBNull(dtbValues.Rows(0).Item("num71")), "", dtbValues.Rows(0).Item("num71"))
                        .ValorCredito = IIf(IsDBNull(dtbValues.Rows(0).Item("num72")), "", dtbValues.Rows(0).Item("num72"))
                        .ValorBimestre = IIf(IsDBNull(dtbValues.Rows(0).Item("num73")), "", dtbValues.Rows(0).Item("num73"))
                        .TipoMovInf = IIf(IsDBNull(dtbValues.Rows(0).Item("tipo_mov_inf")), "", dtbValues.Rows(0).Item("tipo_mov_inf"))
                        .FechaMovInf = IIf(IsDBNull(dtbValues.Rows(0).Item("fecha_mov_inf")), "", dtbValues.Rows(0).Item("fecha_mov_inf"))
                        .Jornada = IIf(IsDBNull(dtbValues.Rows(0).Item("JORNADA")), "", dtbValues.Rows(0).Item("JORNADA"))

                    End With
                End If
            End If
            ' Reached both when a row was copied and when nothing matched.
            Return objEntityObject
        Catch ex As Exception
            ' Callers see a plain Exception whose message starts with this label, and the same
            ' text is printed to the console first.
            Dim msg As String = String.Format("CLS_ImssEInfonavitDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by Functions.InsertinBook. The entity's Id is not placed in the
    ''' field list.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ImssEInfonavitInfo) As Integer
        Try
            If Not (EntityObject Is Nothing) Then
                Dim listaValores As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                With EntityObject
                    ' Each entry pairs a column name with a property value and a FieldType tag.
                    ' The tags used here are _varchar for text, _date for the fha and fecha
                    ' columns, and _numerico for the num columns and tipo_mov_inf. These columns
                    ' and tags mirror the ones GetEntityObject reads and the list built in Update,
                    ' so a change to one column needs matching edits in all three places.
                    listaValores.Add(New CLS_FieldValues("txt106", .NumeroAfiliacion, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt107", .Curp, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt108", .Afore, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt109", .UnidadMedicaFam, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt110", .TipoTrabajador, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt111", .SemanaReducida, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt112", .IMSS, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt113", .NumeroCredito, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("fha114", .FechaInicio, FieldType._date))
                    listaValores.Add(New CLS_FieldValues("fha115", .Otorgamiento, FieldType._date))
                    listaValores.Add(New CLS_FieldValues("txt116", .TipoCredito, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt117", .INFONAVIT, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("num71", .AportacionAdicional, FieldType._numerico))
                    listaValores.Add(New CLS_FieldValues("num72", .ValorCredito, FieldType._numerico))
                    listaValores.Add(New CLS_FieldValues("num73", .ValorBimestre, FieldType._numerico))
                    ' tipo_mov_inf is tagged numeric even though GetEntityObject turns a DBNull
                    ' there into an empty string.
                    listaValores.Add(New CLS_FieldValues("tipo_mov_inf", .TipoMovInf, FieldType._numerico))
                    listaValores.Add(New CLS_FieldValues("fecha_mov_inf", .FechaMovInf, FieldType._date))
                    listaValores.Add(New CLS_FieldValues("JORNADA", .Jornada, FieldType._varchar))
                End With
                Dim Id As Integer

                Id = Functions.InsertinBook(BookName, listaValores, Nothing, CONFIG.SystemConnectionString)

                Return Id
            Else
                ' Thrown inside the Try block, so the catch below rewraps it and the caller
                ' receives "CLS_ImssEInfonavitDAL.Insert: No recibí el parámetro de
                ' ImssEInfonavit."
                Throw New Exception("No recibí el parámetro de ImssEInfonavit.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ImssEInfonavitDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Sends the same eighteen columns as Insert and returns whatever integer
    ''' Functions.UpdateinBook gives back.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ImssEInfonavitInfo) As Integer
        Try
            If Not (EntityObject Is Nothing) Then
                Dim listaValores As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                With EntityObject
                    listaValores.Add(New CLS_FieldValues("txt106", .NumeroAfiliacion, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt107", .Curp, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt108", .Afore, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt109", .UnidadMedicaFam, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt110", .TipoTrabajador, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt111", .SemanaReducida, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt112", .IMSS, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt113", .NumeroCredito, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("fha114", .FechaInicio, FieldType._date))
                    listaValores.Add(New CLS_FieldValues("fha115", .Otorgamiento, FieldType._date))
                    listaValores.Add(New CLS_FieldValues("txt116", .TipoCredito, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("txt117", .INFONAVIT, FieldType._varchar))
                    listaValores.Add(New CLS_FieldValues("num71", .AportacionAdicional, FieldType._numerico))
                    listaValores.Add(New CLS_FieldValues("num72", .ValorCredito, FieldType._numerico))
                    listaValores.Add(New CLS_FieldValues("num73", .ValorBimestre, FieldType._numerico))
                    listaValores.Add(New CLS_FieldValues("tipo_mov_inf", .TipoMovInf, FieldType._numerico))
                    listaValores.Add(New CLS_FieldValues("fecha_mov_inf", .FechaMovInf, FieldType._date))
                    listaValores.Add(New CLS_FieldValues("JORNADA", .Jornada, FieldType._varchar))
                End With
                Dim Id As Integer

                ' EntityObject.Id selects the record to change. An entity returned by
                ' GetEntityObject for a missing row still has its default Id.
                Id = Functions.UpdateinBook(BookName, listaValores, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)

                Return Id
            Else
                ' A Nothing entity is rejected the same way as in Insert, and the catch below
                ' wraps the message.
                Throw New Exception("No recibí el parámetro de ImssEInfonavit.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ImssEInfonavitDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
