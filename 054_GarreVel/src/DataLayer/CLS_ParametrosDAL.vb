' Reads, inserts and updates a single parameters record kept in the "parametros" book through the
' shared Functions and SqlHelper routines, using the system connection string from CONFIG.
' GetEntityObject maps columns cve65 to cve73 plus three named columns onto a CLS_ParametrosInfo.
' Insert and Update build a CLS_FieldValues list from the same properties in the same order. Every
' method catches any failure, prefixes the message with its own name, writes it to the console and
' throws a new Exception carrying only that text.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Collections.Generic
Imports System.Data.SqlDbType
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
''' <summary>
''' Has no fields of its own, so calls keep no state between them and each one opens its work from
''' CONFIG.SystemConnectionString.
''' </summary>
Public Class CLS_ParametrosDAL
    '--
    Public Const BookName As String = "parametros"
    ''' <summary>
    ''' BookName is the only one of these constants that the methods below pass to Functions.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-parametros"
    '--
    Public Const HeaderTableName As String = "dbENC45"
    Public Const DetailTableName As String = "dbDET45"
    '--
    Public Function GetEntityObject(ByVal Num_Doc As Integer) As CLS_ParametrosInfo
        ' Failures from the header-table lookup, the query or the column reads all end in the
        ' Catch below.
        Try
            ' The physical header table is looked up on every call from BookName, and that name is
            ' written straight into the SQL text.
            Dim HeaderTableStr As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            '--
            Dim Query As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableStr, Num_Doc)
            '/
            Dim DataTableReturn As DataTable = SqlHelper.ExecuteDatatable(Query, CONFIG.SystemConnectionString)
            '--
            Dim EntityObjectReturn As New EntityObjects.CLS_ParametrosInfo
            '--
            If DataTableReturn IsNot Nothing AndAlso DataTableReturn.Rows.Count > 0 Then
                '--
                With EntityObjectReturn
                    ' Only the first returned row is read, and a DBNull column turns into an empty
                    ' string. For example, a NULL cve65 gives MesInicial = "".
                    .Id = IIf(IsDBNull(DataTableReturn.Rows(0).Item("Num_Doc")), "", DataTableReturn.Rows(0).Item("Num_Doc"))
                    .MesInicial = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve65")), "", DataTableReturn.Rows(0).Item("cve65"))
                    .MesFinal = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve66")), "", DataTableReturn.Rows(0).Item("cve66"))
                    .AnoInicio = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve67")), "", DataTableReturn.Rows(0).Item("cve67"))
                    .AnoFinal = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve68")), "", DataTableReturn.Rows(0).Item("cve68"))
                    .BimestreInicial = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve69")), "", DataTableReturn.Rows(0).Item("cve69"))
                    .BimestreFinal = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve70")), "", DataTableReturn.Rows(0).Item("cve70"))
                    .Especial1 = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve71")), "", DataTableReturn.Rows(0).Item("cve71"))
                    .Especial2 = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve72")), "", DataTableReturn.Rows(0).Item("cve72"))
                    ' The columns cve65 to cve73 map in order to the nine properties from
                    ' MesInicial to MesAcomulacion, and Insert and Update write them back in the
                    ' same order.
                    .MesAcomulacion = IIf(IsDBNull(DataTableReturn.Rows(0).Item("cve73")), "", DataTableReturn.Rows(0).Item("cve73"))
                    .Mes_Contable = IIf(IsDBNull(DataTableReturn.Rows(0).Item("Mes_Contable")), "", DataTableReturn.Rows(0).Item("Mes_Contable"))
                    .Incluye_Bajas = IIf(IsDBNull(DataTableReturn.Rows(0).Item("Incluye_Bajas")), "", DataTableReturn.Rows(0).Item("Incluye_Bajas"))
                    ' When no row matches, the method still returns a new, unfilled
                    ' CLS_ParametrosInfo rather than Nothing.
                    .Incluye_Ingresos = IIf(IsDBNull(DataTableReturn.Rows(0).Item("Incluye_Ingresos")), "", DataTableReturn.Rows(0).Item("Incluye_Ingresos"))
                End With
                '--
            End If
            '--
            Return EntityObjectReturn
            '--
        Catch ex As Exception
            ' Only the message text is passed on. The new Exception carries neither the original
            ' exception type nor its inner exception.
            Dim exMessage As String = String.Format("CLS_ParametrosDAL.GetEntityObject: {0}", ex.Message)
            '--
            Console.WriteLine(exMessage)
            '--
            Throw New Exception(exMessage)
        End Try
    End Function
    '--
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_ParametrosInfo) As Integer
        Try
            ' A Nothing entity is rejected here, and the Catch below then wraps that rejection
            ' like any other failure.
            If EntityObject IsNot Nothing Then
                '--
                Dim FieldValuesList As New List(Of CLS_FieldValues)
                '--
                With EntityObject
                    ' The nine cve columns are sent tagged as FieldType.ALPHANUMERIC.
                    FieldValuesList.Add(New CLS_FieldValues("cve65", .MesInicial, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve66", .MesFinal, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve67", .AnoInicio, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve68", .AnoFinal, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve69", .BimestreInicial, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve70", .BimestreFinal, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve71", .Especial1, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve72", .Especial2, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve73", .MesAcomulacion, FieldType.ALPHANUMERIC))
                    ' The last three fields use the constructor that takes no FieldType, so they
                    ' are sent without an explicit type.
                    FieldValuesList.Add(New CLS_FieldValues("Mes_Contable", .Mes_Contable))
                    FieldValuesList.Add(New CLS_FieldValues("Incluye_Bajas", .Incluye_Bajas))
                    ' Id is not part of the list, so InsertinBook decides the new record's key.
                    FieldValuesList.Add(New CLS_FieldValues("Incluye_Ingresos", .Incluye_Ingresos))
                End With
                '--
                Return Functions.InsertinBook(BookName, FieldValuesList, Nothing, CONFIG.SystemConnectionString)
                '--
            Else : Throw New Exception("No recibí el parámetro de Parametros.")
            End If
        Catch ex As Exception
            ' The value returned on success is whatever Functions.InsertinBook reports for the new
            ' record.
            Dim exMessage As String = String.Format("CLS_ParametrosDAL.Insert: {0}", ex.Message)
            '--
            Console.WriteLine(exMessage)
            '--
            Throw New Exception(exMessage)
        End Try
    End Function
    '--
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_ParametrosInfo) As Integer
        Try
            ' The null check and the wrapping of its exception match Insert.
            If EntityObject IsNot Nothing Then
                '--
                Dim FieldValuesList As New List(Of CLS_FieldValues)
                '--
                With EntityObject
                    ' This list must stay column-for-column in step with Insert and with the reads
                    ' in GetEntityObject, or a field saved by one method will not be read back by
                    ' the other.
                    FieldValuesList.Add(New CLS_FieldValues("cve65", .MesInicial, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve66", .MesFinal, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve67", .AnoInicio, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve68", .AnoFinal, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve69", .BimestreInicial, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve70", .BimestreFinal, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve71", .Especial1, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve72", .Especial2, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("cve73", .MesAcomulacion, FieldType.ALPHANUMERIC))
                    FieldValuesList.Add(New CLS_FieldValues("Mes_Contable", .Mes_Contable))
                    FieldValuesList.Add(New CLS_FieldValues("Incluye_Bajas", .Incluye_Bajas))
                    ' The record is chosen by EntityObject.Id, which goes to UpdateinBook as a
                    ' separate argument and not as a field value.
                    FieldValuesList.Add(New CLS_FieldValues("Incluye_Ingresos", .Incluye_Ingresos))
                End With
                '--
                Return Functions.UpdateinBook(BookName, FieldValuesList, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
                '--
            Else : Throw New Exception("No recibí el parámetro de Parametros.")
            End If
        Catch ex As Exception
            ' A failed update, including a Nothing entity, reaches the caller as a plain Exception
            ' with this prefixed message.
            Dim exMessage As String = String.Format("CLS_ParametrosDAL.Insert: {0}", ex.Message)
            '--
            Console.WriteLine(exMessage)
            '--
            Throw New Exception(exMessage)
        End Try
    End Function
End Class
End Namespace
