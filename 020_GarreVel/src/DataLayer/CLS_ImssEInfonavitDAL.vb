' Reads, inserts and updates one record of the "Imss e Infonavit" book, mapping each property of
' CLS_ImssEInfonavitInfo to a fixed column such as txt106, fha114 or num71. GetEntityObject
' queries the header table by document number and copies the first matching row into a new info
' object. Insert and Update build the same list of column, value and type entries from an info
' object and pass it to the book library's InsertinBook and UpdateinBook. All three use
' CONFIG.SystemConnectionString and the shared BookName constant, through which the library
' locates the book. Each method catches any failure, writes a prefixed message to the console and
' throws a new Exception carrying that message.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
''' <summary>
''' The class holds no instance state besides constants, so one instance can serve any number of
''' calls.
''' </summary>
Public Class CLS_ImssEInfonavitDAL
    ' Constantes para mejor mantenimiento
    Public Const BookName As String = "Imss e Infonavit"

    Public Const SubSetName As String = "SubSet-Imss e Infonavit"
    Public Const HeaderTableName As String = "dbENC70"
    Public Const DetailTableName As String = "dbDET70"

    ' ---------------------------------------------------------
    ' Método para obtener un objeto establecido
    ' ---------------------------------------------------------
    Public Function GetEntityObject(Id As Integer) As CLS_ImssEInfonavitInfo
        Try
            ' The table name is resolved at run time from BookName by the library. This local
            ' hides the HeaderTableName constant inside this method, so the constant's value is
            ' not used in the query.
            Dim HeaderTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(
                                                                        BookName,
                                                                        CONFIG.SystemConnectionString
                                                                        )

            ' Id is formatted straight into the SQL text. For example, Id 25 gives "Select * from
            ' <resolved table> where num_doc = 25".
            Dim Query As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            Dim DT = ExecuteDatatable(Query, CONFIG.SystemConnectionString)

            ' The object is created before the row check. When DT is Nothing or has no rows, the
            ' caller gets an object with the class's default property values rather than Nothing.
            Dim obj As New CLS_ImssEInfonavitInfo

            ' Only the first row is read; any further matching rows are ignored.
            If (Not DT Is Nothing) AndAlso (DT.Rows.Count > 0) Then
                obj.Id = IIf(IsDBNull(DT.Rows(0).Item("Num_Doc")), "", DT.Rows(0).Item("Num_Doc"))

                ' IIf evaluates both of its branches before choosing one. A DBNull column
                ' therefore becomes "", and the property receives whatever conversion its type
                ' applies to that value.
                obj.NumeroAfiliacion = IIf(IsDBNull(DT.Rows(0).Item("txt106")), "", DT.Rows(0).Item("txt106"))
                obj.Curp = IIf(IsDBNull(DT.Rows(0).Item("txt107")), "", DT.Rows(0).Item("txt107"))
                obj.Afore = IIf(IsDBNull(DT.Rows(0).Item("txt108")), "", DT.Rows(0).Item("txt108"))
                obj.UnidadMedicaFam = IIf(IsDBNull(DT.Rows(0).Item("txt109")), "", DT.Rows(0).Item("txt109"))
                obj.TipoTrabajador = IIf(IsDBNull(DT.Rows(0).Item("txt110")), "", DT.Rows(0).Item("txt110"))
                obj.SemanaReducida = IIf(IsDBNull(DT.Rows(0).Item("txt111")), "", DT.Rows(0).Item("txt111"))
                obj.IMSS = IIf(IsDBNull(DT.Rows(0).Item("txt112")), "", DT.Rows(0).Item("txt112"))
                obj.NumeroCredito = IIf(IsDBNull(DT.Rows(0).Item("txt113")), "", DT.Rows(0).Item("txt113"))
                ' The fha columns hold dates, but a null still falls back to "" rather than a date
                ' value.
                obj.FechaInicio = IIf(IsDBNull(DT.Rows(0).Item("fha114")), "", DT.Rows(0).Item("fha114"))
                obj.Otorgamiento = IIf(IsDBNull(DT.Rows(0).Item("fha115")), "", DT.Rows(0).Item("fha115"))
                obj.TipoCredito = IIf(IsDBNull(DT.Rows(0).Item("txt116")), "", DT.Rows(0).Item("txt116"))
                obj.INFONAVIT = IIf(IsDBNull(DT.Rows(0).Item("txt117")), "", DT.Rows(0).Item("txt117"))

                ' The numeric columns also fall back to "" when null, not to zero.
                obj.AportacionAdicional = IIf(IsDBNull(DT.Rows(0).Item("num71")), "", DT.Rows(0).Item("num71"))
                obj.ValorCredito = IIf(IsDBNull(DT.Rows(0).Item("num72")), "", DT.Rows(0).Item("num72"))
                obj.ValorBimestre = IIf(IsDBNull(DT.Rows(0).Item("num73")), "", DT.Rows(0).Item("num73"))
                obj.TipoMovInf = IIf(IsDBNull(DT.Rows(0).Item("tipo_mov_inf")), "", DT.Rows(0).Item("tipo_mov_inf"))
                obj.FechaMovInf = IIf(
                    IsDBNull(DT.Rows(0).Item("fecha_mov_inf")),
                    "",
                    DT.Rows(0).Item("fecha_mov_inf")
                )
                obj.Jornada = IIf(IsDBNull(DT.Rows(0).Item("JORNADA")), "", DT.Rows(0).Item("JORNADA"))
            End If

            Return obj
        Catch ex As Exception
            ' Callers see a plain Exception whose text starts with the class and method name, and
            ' the original exception is attached as its inner exception.
            Dim errMsg = $"CLS_ImssEInfonavitDAL.GetEntityObject: {ex.Message}"

            ' The message is written to the console before the throw, so it appears even if a
            ' caller swallows the exception.
            Console.WriteLine(errMsg)
            Throw New Exception(errMsg, ex)
        End Try
    End Function

    ' ---------------------------------------------------------
    ' Metodo para Insertar 
    ' ---------------------------------------------------------
    Public Function Insert(EntityObject As CLS_ImssEInfonavitInfo) As Integer
        Try
            ' A Nothing argument goes to the Else branch, which throws.
            If (Not EntityObject Is Nothing) Then
                With EntityObject
                    ' Each CLS_FieldValues pairs a column name with a value and a
                    ' ModEnums.FieldType. These column names must match the ones read in
                    ' GetEntityObject, or a saved record will not read back into the same
                    ' properties.
                    Dim ValueList As New List(Of CLS_FieldValues)
                    With EntityObject
                        ValueList.Add(New CLS_FieldValues("txt106", .NumeroAfiliacion, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt107", .Curp, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt108", .Afore, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt109", .UnidadMedicaFam, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt110", .TipoTrabajador, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt111", .SemanaReducida, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt112", .IMSS, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt113", .NumeroCredito, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("fha114", .FechaInicio, ModEnums.FieldType.Date))
                        ValueList.Add(New CLS_FieldValues("fha115", .Otorgamiento, ModEnums.FieldType.Date))
                        ValueList.Add(New CLS_FieldValues("txt116", .TipoCredito, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt117", .INFONAVIT, ModEnums.FieldType.String))

                        ' num71 to num73 and tipo_mov_inf are sent as Num, although
                        ' GetEntityObject reads them back as "" when they are null.
                        ValueList.Add(New CLS_FieldValues("num71", .AportacionAdicional, ModEnums.FieldType.Num))
                        ValueList.Add(New CLS_FieldValues("num72", .ValorCredito, ModEnums.FieldType.Num))
                        ValueList.Add(New CLS_FieldValues("num73", .ValorBimestre, ModEnums.FieldType.Num))
                        ValueList.Add(New CLS_FieldValues("tipo_mov_inf", .TipoMovInf, ModEnums.FieldType.Num))
                        ValueList.Add(
                            New CLS_FieldValues("fecha_mov_inf", .FechaMovInf, ModEnums.FieldType.Date)
                        )

                        ' Unlike the other untyped-looking columns, JORNADA is sent as a String.
                        ValueList.Add(New CLS_FieldValues("JORNADA", .Jornada, ModEnums.FieldType.String))
                    End With

                    ' The method returns whatever Integer InsertinBook returns. No Num_Doc entry
                    ' is in the list, so the document number is not supplied by this method.
                    Return InsertinBook(BookName, ValueList, Nothing, CONFIG.SystemConnectionString)
                End With
            Else
                ' This throw is inside the Try, so the Catch below wraps it. The caller sees
                ' "CLS_ImssEInfonavitDAL.Insert: No recibí el parámetro de ImssEInfonavit."
                Throw New Exception("No recibí el parámetro de ImssEInfonavit.")
            End If

        Catch ex As Exception
            Dim errMsg = $"CLS_ImssEInfonavitDAL.Insert: {ex.Message}"

            Console.WriteLine(errMsg)
            ' Only the message text is carried into the new exception; the original exception is
            ' not attached as an inner exception, unlike in GetEntityObject.
            Throw New Exception(errMsg)
        End Try
    End Function

    ' ---------------------------------------------------------
    ' Método para Actualizar
    ' ---------------------------------------------------------
    Public Function Update(EntityObject As CLS_ImssEInfonavitInfo) As Integer
        Try
            If (Not EntityObject Is Nothing) Then
                With EntityObject
                    ' This list repeats the one in Insert entry for entry. Adding or renaming a
                    ' column means changing both lists and the reads in GetEntityObject.
                    Dim ValueList As New List(Of CLS_FieldValues)
                    With EntityObject
                        ValueList.Add(New CLS_FieldValues("txt106", .NumeroAfiliacion, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt107", .Curp, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt108", .Afore, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt109", .UnidadMedicaFam, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt110", .TipoTrabajador, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt111", .SemanaReducida, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt112", .IMSS, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt113", .NumeroCredito, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("fha114", .FechaInicio, ModEnums.FieldType.Date))
                        ValueList.Add(New CLS_FieldValues("fha115", .Otorgamiento, ModEnums.FieldType.Date))
                        ValueList.Add(New CLS_FieldValues("txt116", .TipoCredito, ModEnums.FieldType.String))
                        ValueList.Add(New CLS_FieldValues("txt117", .INFONAVIT, ModEnums.FieldType.String))

                        ValueList.Add(New CLS_FieldValues("num71", .AportacionAdicional, ModEnums.FieldType.Num))
                        ValueList.Add(New CLS_FieldValues("num72", .ValorCredito, ModEnums.FieldType.Num))
                        ValueList.Add(New CLS_FieldValues("num73", .ValorBimestre, ModEnums.FieldType.Num))
                        ValueList.Add(New CLS_FieldValues("tipo_mov_inf", .TipoMovInf, ModEnums.FieldType.Num))
                        ValueList.Add(
                            New CLS_FieldValues("fecha_mov_inf", .FechaMovInf, ModEnums.FieldType.Date)
                        )

                        ValueList.Add(New CLS_FieldValues("JORNADA", .Jornada, ModEnums.FieldType.String))
                    End With

                    ' This sends the same field list as Insert, for the record whose Num_Doc is Id.
                    Return UpdateinBook(BookName, ValueList, Nothing, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                ' As in Insert, this throw is caught by the Catch below and rethrown with that
                ' Catch's prefix.
                Throw New Exception("No recibí el parámetro de ImssEInfonavit.")
            End If

        Catch ex As Exception
            Dim errMsg = $"CLS_ImssEInfonavitDAL.Insert: {ex.Message}"

            ' As elsewhere, the console line is written before the new exception is thrown, and
            ' only the message text is kept.
            Console.WriteLine(errMsg)
            Throw New Exception(errMsg)
        End Try
    End Function
End Class
End Namespace
