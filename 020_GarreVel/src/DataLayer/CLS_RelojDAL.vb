' Reads and writes one header record of the "Reloj" book, mapping a row's txt161 and cve122–cve127
' columns onto a CLS_RelojInfo and back. GetEntityObject looks up the physical header table from
' BookName at run time, queries it by num_doc and copies the first row into a new entity. Insert
' and Update each turn the entity into an ordered list of column, value and type entries and pass
' it to InsertinBook under the same BookName on the system connection. On any failure, each method
' writes a message prefixed with the class and method name to the console and throws it as a new
' Exception.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Namespace DataLayer
Public Class CLS_RelojDAL
    ''' <summary>
    ''' BookName is the key passed to both GetHeaderTableName and InsertinBook, so changing it moves
    ''' reads and writes together.
    ''' </summary>
    Public Const BookName As String = "Reloj"
    Public Const SubSetName As String = "SubSet-Reloj"
    Public Const HeaderTableName As String = "dbENC80"
    Public Const DetailTableName As String = "dbDET80"

    Public Function GetEntityObject(Id As Integer) As CLS_RelojInfo
        Try
            Dim SQL As String
            ' The table name comes from the book lookup, not from HeaderTableName.
            Dim HeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted as plain digits: Id 42 gives "Select * from
            ' <table> where num_doc = 42".
            SQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            Dim ent As New CLS_RelojInfo()
            ' With no matching row the method still returns a new, unfilled CLS_RelojInfo rather
            ' than Nothing, so a caller cannot tell a miss from a hit by a null check; when
            ' several rows match, only the first is read.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' IIf evaluates both branches, so every Item lookup runs even when the value is
                ' DBNull, and a missing column throws; a DBNull value is replaced with an empty
                ' string before it is assigned to the property.
                ent.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")) = True, "", dt.Rows(0).Item("Num_Doc"))
                ent.JefeDelTrabajador = IIf(IsDBNull(dt.Rows(0).Item("txt161")) = True, "", dt.Rows(0).Item("txt161"))
                ent.PermitirChecar = IIf(IsDBNull(dt.Rows(0).Item("cve122")) = True, "", dt.Rows(0).Item("cve122"))
                ent.RequiereChecar = IIf(IsDBNull(dt.Rows(0).Item("cve123")) = True, "", dt.Rows(0).Item("cve123"))
                ent.PagoHorasExtras = IIf(IsDBNull(dt.Rows(0).Item("cve124")) = True, "", dt.Rows(0).Item("cve124"))
                ent.HorarioFlexible = IIf(IsDBNull(dt.Rows(0).Item("cve125")) = True, "", dt.Rows(0).Item("cve125"))
                ent.PrimaDominical = IIf(IsDBNull(dt.Rows(0).Item("cve126")) = True, "", dt.Rows(0).Item("cve126"))
                ent.FestivosTrabajados = IIf(IsDBNull(dt.Rows(0).Item("cve127")) = True, "", dt.Rows(0).Item("cve127"))
            End If

            Return ent
        Catch ex As Exception
            ' The new exception carries only this prefixed message and does not wrap the original
            ' as its inner exception, so the caller loses the original type and stack trace.
            Dim itmName As String = String.Format("CLS_RelojDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(itmName)
            Throw New Exception(itmName)
        End Try
    End Function

    Public Function Insert(EntityObject As CLS_RelojInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    ' These column names must match the ones GetEntityObject reads back; txt161 is
                    ' tagged as a string, and the six cve columns are tagged as integers.
                    Dim ls_FVH As New List(Of CLS_FieldValues)
                    With EntityObject
                        ls_FVH.Add(New CLS_FieldValues("txt161", .JefeDelTrabajador, ModEnums.FieldType._string))
                        ls_FVH.Add(New CLS_FieldValues("cve122", .PermitirChecar, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve123", .RequiereChecar, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve124", .PagoHorasExtras, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve125", .HorarioFlexible, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve126", .PrimaDominical, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve127", .FestivosTrabajados, ModEnums.FieldType._integer))

                    End With
                    ' The integer from InsertinBook is returned to the caller unchanged.
                    Return InsertinBook(CLS_RelojDAL.BookName, ls_FVH, Nothing, CONFIG.SystemConnectionString)
                End With
            Else
                ' This is thrown inside the Try, so the caller receives "CLS_RelojDAL.Insert: No
                ' recibí el parámetro de Reloj."
                Throw New Exception("No recibí el parámetro de Reloj.")
            End If
        Catch ex As Exception
            Dim itmName As String = String.Format("CLS_RelojDAL.Insert: {0}", ex.Message)
            Console.WriteLine(itmName)
            Throw New Exception(itmName)
        End Try
    End Function
    Public Function Update(EntityObject As CLS_RelojInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim ls_FVH As New List(Of CLS_FieldValues)
                    With EntityObject
                        ls_FVH.Add(New CLS_FieldValues("txt161", .JefeDelTrabajador, ModEnums.FieldType._string))
                        ls_FVH.Add(New CLS_FieldValues("cve122", .PermitirChecar, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve123", .RequiereChecar, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve124", .PagoHorasExtras, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve125", .HorarioFlexible, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve126", .PrimaDominical, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve127", .FestivosTrabajados, ModEnums.FieldType._integer))

                    End With
                    ' Update builds the same seven entries as Insert and hands them to
                    ' InsertinBook with Nothing as the third argument, returning its integer
                    ' result.
                    Return InsertinBook(CLS_RelojDAL.BookName, ls_FVH, Nothing, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de Reloj.")
            End If
        Catch ex As Exception
            ' Failures here also carry the "CLS_RelojDAL.Insert:" prefix, so a null argument
            ' surfaces as "CLS_RelojDAL.Insert: No recibí el parámetro de ReqContratacion" style
            ' text naming Insert, not Update.
            Dim itmName As String = String.Format("CLS_RelojDAL.Insert: {0}", ex.Message)
            Console.WriteLine(itmName)
            Throw New Exception(itmName)
        End Try
    End Function
End Class
End Namespace
