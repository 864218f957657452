' Reads, inserts and updates single records of the "INPC y Recargos" book, which has header fields
' only. A read asks Functions for the header table's name, selects rows by num_doc and copies the
' first row into a CLS_INPCRecargosInfo. Insert and Update turn the object's properties into
' column, value and type entries and pass them to the Functions book routines with no detail rows.
' Every method adds the class and method name to an error message, writes it to the console and
' throws a new exception.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects

Namespace DataLayer

Public Class CLS_INPCRecargosDAL

#Region "Variables"
    ''' <summary>
    ''' Every call into Functions uses BookName to locate the book's tables and to insert or update
    ''' its records.
    ''' </summary>
    Public Const BookName As String = "INPC y Recargos"
    Public Const SubSetName As String = "SubSet-INPC y Recargos"
    Public Const HeaderTableName As String = "dbENC116"
    Public Const DetailTableName As String = "dbDET116"
#End Region

#Region "Constructor"
#End Region

#Region "Metodos"
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_INPCRecargosInfo
        Try
            ' The table name is looked up at run time from the book's configuration, not taken
            ' from HeaderTableName.
            Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Id is an Integer, so the filter holds only digits, e.g. Id 42 gives "Select * from
            ' <table> where num_doc = 42".
            Dim strSQL As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)

            Dim Obj As New CLS_INPCRecargosInfo 'CREACION DEL OBJETO OBJETO
            ' If no row matches, the method returns an object with default property values instead
            ' of Nothing, so a null check does not detect a missing record. When several rows
            ' match, only the first is read.
            If (Not dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                ' IIf evaluates both arguments, so the column is always read, and "" replaces only
                ' a DBNull value. If a column name is absent from the result, an exception is
                ' thrown and the Catch wraps it.
                Obj.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                Obj.Clave = IIf(IsDBNull(dt.Rows(0)("cve160")), "", dt.Rows(0)("cve160"))
                Obj.Ano = IIf(IsDBNull(dt.Rows(0)("num118")), "", dt.Rows(0)("num118"))
                Obj.Mes = IIf(IsDBNull(dt.Rows(0)("num115")), "", dt.Rows(0)("num115"))
                Obj.Indice = IIf(IsDBNull(dt.Rows(0)("num116")), "", dt.Rows(0)("num116"))
                Obj.Recargos = IIf(IsDBNull(dt.Rows(0)("num117")), "", dt.Rows(0)("num117"))
            End If
            Return Obj
        Catch ex As Exception
            ' The new exception carries only the prefixed text, e.g.
            ' "CLS_INPCRecargosDAL.GetEntityObject: <message>", and the original exception object
            ' is not attached.
            Dim msg As String = String.Format("CLS_INPCRecargosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Insert(ByVal EntityObject As CLS_INPCRecargosInfo) As Integer
        Try
            If EntityObject Is Nothing = False Then
                With EntityObject
                    Dim colFieldValues As New List(Of CLS_FieldValues)

                    With EntityObject
                        ' Column names and type tags must match the book's columns, with cve160 as
                        ' a key and the four numbers as numerics. Update builds the same list, so
                        ' a new column must be added in both places.
                        colFieldValues.Add(New CLS_FieldValues("cve160", .Clave, ModEnums.FieldType.dbKey))
                        colFieldValues.Add(New CLS_FieldValues("num118", .Ano, ModEnums.FieldType.dbNumeric))
                        colFieldValues.Add(New CLS_FieldValues("num115", .Mes, ModEnums.FieldType.dbNumeric))
                        colFieldValues.Add(New CLS_FieldValues("num116", .Indice, ModEnums.FieldType.dbNumeric))
                        colFieldValues.Add(New CLS_FieldValues("num117", .Recargos, ModEnums.FieldType.dbNumeric))
                    End With

                    ' Passing Nothing for the detail argument writes the record without detail
                    ' rows, and InsertinBook's Integer result is returned unchanged.
                    Return Functions.InsertinBook(BookName, colFieldValues, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                ' This throw is caught by the method's own Catch, so the caller sees
                ' "CLS_INPCRecargosDAL.Insert: No recibí el parámetro de INPC Recargos.".
                Throw New Exception("No recibí el parámetro de INPC Recargos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_INPCRecargosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_INPCRecargosInfo) As Integer
        Try
            If EntityObject Is Nothing = False Then
                With EntityObject
                    Dim colFieldValues As New List(Of CLS_FieldValues)

                    With EntityObject
                        colFieldValues.Add(New CLS_FieldValues("cve160", .Clave, ModEnums.FieldType.dbKey))
                        colFieldValues.Add(New CLS_FieldValues("num118", .Ano, ModEnums.FieldType.dbNumeric))
                        colFieldValues.Add(New CLS_FieldValues("num115", .Mes, ModEnums.FieldType.dbNumeric))
                        colFieldValues.Add(New CLS_FieldValues("num116", .Indice, ModEnums.FieldType.dbNumeric))
                        colFieldValues.Add(New CLS_FieldValues("num117", .Recargos, ModEnums.FieldType.dbNumeric))
                    End With

                    ' Unlike Insert, this call passes the object's Id to name the record to
                    ' overwrite, so an object read with GetEntityObject keeps its num_doc here.
                    Return Functions.UpdateinBook(BookName, colFieldValues, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de INPC Recargos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_INPCRecargosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
#End Region


End Class
End Namespace
