' Loads and saves one record of the "Datos Extras" book, which maps entity properties to fixed
' column names. GetEntityObject looks up the book's header table and selects the row whose num_doc
' equals the Id. It copies that row into a CLS_DatosExtrasInfo, using an empty string wherever the
' column is DBNull. Insert and Update turn the entity back into a list of column name, value and
' field type entries, and pass it to the book helpers in Functions with the same book name and
' system connection string. Each method writes any failure to the console, then throws a new
' Exception whose message starts with the class and method name.
Imports System.Collections.Generic
Imports System.Data
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG

Namespace DataLayer
Public Class CLS_DatosExtrasDAL

#Region "Struct"
    ''' <summary>
    ''' BookName is the key that Functions uses to find this book's tables and to insert or update
    ''' its rows, so every method here depends on it.
    ''' </summary>
    Public Const BookName As String = "Datos Extras"
    Public Const SubSetName As String = "SubSet-Datos Extras"
    Public Const HeaderTableName As String = "dbENC78"
    Public Const DetailTableName As String = "dbDET78"

#End Region

#Region "Methods GET"

    'Genera el objeto de la información para ser enviado a la capa de la lógica del negocio
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_DatosExtrasInfo
        Try

            ' The header table name is looked up from BookName each time the method is called, so
            ' the query goes to whatever table the book is currently mapped to.
            Dim _headertbName As String = Functions.GetHeaderTableName(CLS_DatosExtrasDAL.BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            ' Id is an Integer, so it is formatted into the SQL as a bare number. For example, Id
            ' 42 against a header table T gives "Select * from T where num_doc = 42".
            Dim dtTable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", _headertbName, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' The entity is created before the row check. A query that returns Nothing or no rows
            ' still gives the caller an object, with every property left at its default, rather
            ' than Nothing.
            Dim BussProcess As New EntityObjects.CLS_DatosExtrasInfo

            If Not dtTable Is Nothing Then
                If dtTable.Rows.Count > 0 Then
                    ' Only the first row is read, so any further rows matching num_doc are
                    ' ignored. For each column, DBNull is replaced with an empty string before the
                    ' value is assigned to the property.
                    BussProcess.Id = IIf(IsDBNull(dtTable.Rows(0)("Num_Doc")), "", dtTable.Rows(0)("Num_Doc"))
                    BussProcess.TarjetaSalud = IIf(IsDBNull(dtTable.Rows(0)("fha153")), "", dtTable.Rows(0)("fha153"))
                    BussProcess.Induccion = IIf(IsDBNull(dtTable.Rows(0)("txt155")), "", dtTable.Rows(0)("txt155"))
                    BussProcess.Locker = IIf(IsDBNull(dtTable.Rows(0)("txt156")), "", dtTable.Rows(0)("txt156"))
                    BussProcess.Referencia = IIf(IsDBNull(dtTable.Rows(0)("txt157")), "", dtTable.Rows(0)("txt157"))
                    BussProcess.CalcularNomina = IIf(IsDBNull(dtTable.Rows(0)("cve121")), "", dtTable.Rows(0)("cve121"))
                    BussProcess.VencimientoFM3 = IIf(IsDBNull(dtTable.Rows(0)("fha535")), "", dtTable.Rows(0)("fha535"))
                    BussProcess.LlamarAccidente = IIf(IsDBNull(dtTable.Rows(0)("txt536")), "", dtTable.Rows(0)("txt536"))
                    BussProcess.TelefonoAccidente = IIf(IsDBNull(dtTable.Rows(0)("txt537")), "", dtTable.Rows(0)("txt537"))
                    BussProcess.txt538 = IIf(IsDBNull(dtTable.Rows(0)("txt538")), "", dtTable.Rows(0)("txt538"))
                    BussProcess.txt588 = IIf(IsDBNull(dtTable.Rows(0)("txt588")), "", dtTable.Rows(0)("txt588"))
                    BussProcess.txt590 = IIf(IsDBNull(dtTable.Rows(0)("txt590")), "", dtTable.Rows(0)("txt590"))
                    BussProcess.txt592 = IIf(IsDBNull(dtTable.Rows(0)("txt592")), "", dtTable.Rows(0)("txt592"))
                    BussProcess.txt594 = IIf(IsDBNull(dtTable.Rows(0)("txt594")), "", dtTable.Rows(0)("txt594"))
                    BussProcess.txt596 = IIf(IsDBNull(dtTable.Rows(0)("txt596")), "", dtTable.Rows(0)("txt596"))
                    BussProcess.num341 = IIf(IsDBNull(dtTable.Rows(0)("num341")), "", dtTable.Rows(0)("num341"))
                    BussProcess.num342 = IIf(IsDBNull(dtTable.Rows(0)("num342")), "", dtTable.Rows(0)("num342"))
                    BussProcess.num343 = IIf(IsDBNull(dtTable.Rows(0)("num343")), "", dtTable.Rows(0)("num343"))
                    BussProcess.num344 = IIf(IsDBNull(dtTable.Rows(0)("num344")), "", dtTable.Rows(0)("num344"))
                    BussProcess.fha598 = IIf(IsDBNull(dtTable.Rows(0)("fha598")), "", dtTable.Rows(0)("fha598"))
                    BussProcess.num346 = IIf(IsDBNull(dtTable.Rows(0)("num346")), "", dtTable.Rows(0)("num346"))
                    BussProcess.OmiteCalculo = IIf(IsDBNull(dtTable.Rows(0)("OMITE_CALCULO")), "", dtTable.Rows(0)("OMITE_CALCULO"))
                    BussProcess.VigTarjeta = IIf(IsDBNull(dtTable.Rows(0)("vig_tarjeta")), "", dtTable.Rows(0)("vig_tarjeta"))
                    BussProcess.CorreoElectronico = IIf(IsDBNull(dtTable.Rows(0)("correo_electronico")), "", dtTable.Rows(0)("correo_electronico"))
                Else
                    'No trajo ningún registro no hacemos nada
                End If
            End If

            ' The same return serves the found and not-found cases, so callers must inspect the
            ' object's contents to tell them apart.
            Return BussProcess

        Catch ex As Exception
            ' The new Exception carries only the text "CLS_DatosExtrasDAL.GetEntityObject: "
            ' followed by the original message. Callers therefore receive a plain Exception rather
            ' than the original exception type.
            Dim Err As String = String.Format("CLS_DatosExtrasDAL.GetEntityObject: {0}", ex.Message)
            System.Console.WriteLine(Err)
            Throw New Exception(Err)
        End Try
    End Function

#End Region

#Region "Methods INSERT, UPDATE"

    ''' <summary>
    ''' Writes a new record from the entity. Id is not placed in the field list, and the Integer
    ''' returned is passed through unchanged from Functions.InsertinBook.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_DatosExtrasInfo) As Integer
        Try

            ' A Nothing argument reaches the Throw below, and the Catch then wraps it. The caller
            ' sees "CLS_DatosExtrasDAL.Insert: No recibí el parámetro de DatosExtras."
            If Not EntityObject Is Nothing Then
                Dim FieldList As New List(Of CLS_FieldValues)
                With EntityObject
                    ' Each entry pairs a column with an entity value and a ModEnums.FieldType that
                    ' tells the helper how to treat the value. The column names match the ones
                    ' GetEntityObject reads, so TarjetaSalud is read from and written to fha153 as
                    ' a Date.
                    FieldList.Add(New CLS_FieldValues("fha153", .TarjetaSalud, ModEnums.FieldType.Date))
                    FieldList.Add(New CLS_FieldValues("txt155", .Induccion, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt156", .Locker, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt157", .Referencia, ModEnums.FieldType.String))
                    ' CalcularNomina is the only value sent as Integer. The other non-text,
                    ' non-date columns are sent as Double.
                    FieldList.Add(New CLS_FieldValues("cve121", .CalcularNomina, ModEnums.FieldType.Integer))
                    FieldList.Add(New CLS_FieldValues("fha535", .VencimientoFM3, ModEnums.FieldType.Date))
                    FieldList.Add(New CLS_FieldValues("txt536", .LlamarAccidente, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt537", .TelefonoAccidente, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt538", .txt538, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt588", .txt588, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt590", .txt590, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt592", .txt592, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt594", .txt594, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt596", .txt596, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("num341", .num341, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("num342", .num342, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("num343", .num343, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("num344", .num344, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("fha598", .fha598, ModEnums.FieldType.Date))
                    FieldList.Add(New CLS_FieldValues("num346", .num346, ModEnums.FieldType.Double))
                    ' OMITE_CALCULO and vig_tarjeta are sent as Double, the same type as the num
                    ' columns, so their entity values must be usable as numbers.
                    FieldList.Add(New CLS_FieldValues("OMITE_CALCULO", .OmiteCalculo, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("vig_tarjeta", .VigTarjeta, ModEnums.FieldType.Double))
                    ' correo_electronico is the last entry. Update builds an identical list, so
                    ' the two lists stay in the same order and use the same types.
                    FieldList.Add(New CLS_FieldValues("correo_electronico", .CorreoElectronico, ModEnums.FieldType.String))
                End With
                ' The book name, the field list, Nothing and the system connection string go to
                ' InsertinBook together, and its result is the method's return value.
                Return Functions.InsertinBook(CLS_DatosExtrasDAL.BookName, FieldList, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de DatosExtras.")
            End If

        Catch ex As Exception
            ' A failure inside InsertinBook and the missing-argument error both end here. Both are
            ' rethrown with the "CLS_DatosExtrasDAL.Insert: " prefix.
            Dim ErrMessage As String = String.Format("CLS_DatosExtrasDAL.Insert: {0}", ex.Message)
            System.Console.WriteLine(ErrMessage)
            Throw New Exception(ErrMessage)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same field list as Insert and hands it to UpdateinBook for the record Id. Any
    ''' column added or removed must change both methods and GetEntityObject.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_DatosExtrasInfo) As Integer
        Try
            ' A Nothing argument is rejected with the same message text as in Insert before any
            ' field is read. That check matters because EntityObject.Id is read later.
            If Not EntityObject Is Nothing Then
                Dim FieldList As New List(Of CLS_FieldValues)
                With EntityObject
                    FieldList.Add(New CLS_FieldValues("fha153", .TarjetaSalud, ModEnums.FieldType.Date))
                    FieldList.Add(New CLS_FieldValues("txt155", .Induccion, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt156", .Locker, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt157", .Referencia, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("cve121", .CalcularNomina, ModEnums.FieldType.Integer))
                    FieldList.Add(New CLS_FieldValues("fha535", .VencimientoFM3, ModEnums.FieldType.Date))
                    FieldList.Add(New CLS_FieldValues("txt536", .LlamarAccidente, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt537", .TelefonoAccidente, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt538", .txt538, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt588", .txt588, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt590", .txt590, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt592", .txt592, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt594", .txt594, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("txt596", .txt596, ModEnums.FieldType.String))
                    FieldList.Add(New CLS_FieldValues("num341", .num341, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("num342", .num342, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("num343", .num343, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("num344", .num344, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("fha598", .fha598, ModEnums.FieldType.Date))
                    FieldList.Add(New CLS_FieldValues("num346", .num346, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("OMITE_CALCULO", .OmiteCalculo, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("vig_tarjeta", .VigTarjeta, ModEnums.FieldType.Double))
                    FieldList.Add(New CLS_FieldValues("correo_electronico", .CorreoElectronico, ModEnums.FieldType.String))
                End With
                ' EntityObject.Id chooses the record to overwrite. Every column in the list is
                ' written, so properties the caller never set are also sent with their current
                ' values.
                Return Functions.UpdateinBook(CLS_DatosExtrasDAL.BookName, FieldList, Nothing, EntityObject.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de DatosExtras.")
            End If
        Catch ex As Exception
            Dim ErrMessage As String = String.Format("CLS_DatosExtrasDAL.Insert: {0}", ex.Message)
            System.Console.WriteLine(ErrMessage)
            Throw New Exception(ErrMessage)
        End Try
    End Function

#End Region

End Class
End Namespace
