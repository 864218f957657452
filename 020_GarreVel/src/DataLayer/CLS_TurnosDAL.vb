' Moves records of the "Turnos" book between the CLS_TurnosInfo entity and the book's header
' table. Each property is stored in a generic column: cve24 holds Clave, txt18 holds Descripcion,
' and txt334 to txt338 hold Entrada1, Entrada2, Salida1, Salida2 and HorasTrabajadas. Reads
' resolve the physical table from the book name and load the row whose num_doc matches the Id.
' Writes build column/value/type triples and pass them, with no detail rows, to the shared book
' routines. Each method writes its errors to the console and rethrows them prefixed with the class
' and method name.
Imports Core = LORVAVEX.MINETRA.CoreFoundation
Imports proc = LORVAVEX.PROCNASA.DataAccess
Imports sc = GarreVel.SharedClass
Imports ef = GarreVel.EntityObjects
Imports db = LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

    Public Class CLS_TurnosDAL
        ''' <summary>
        ''' Key that every method passes to the table-name lookup and the book routines.
        ''' </summary>
        Public Const BookName As String = "Turnos"
        Public Const SubSetName As String = "SubSet-Turnos"
        Public Const HeaderTableName As String = "dbENC133"
        Public Const DetailTableName As String = "dbDET133"

        ''' <summary>
        ''' Always returns a new entity, even when the query returns Nothing or no row matches, so
        ''' callers get default property values rather than Nothing. Only the first matching row is
        ''' read.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As ef.CLS_TurnosInfo
            Try
                ' The table name comes from the book configuration at run time, not from the
                ' HeaderTableName constant.
                Dim hdr As String = Functions.GetHeaderTableName(BookName, db.CONFIG.SystemConnectionString)
                ' The integer Id is formatted straight into the query, so Id 42 gives "... where
                ' num_doc = 42".
                Dim sql As String = String.Format("Select * from {0} where num_doc = {1}", hdr, Id)
                Dim dt As DataTable = proc.SqlHelper.ExecuteDatatable(sql, db.CONFIG.SystemConnectionString)
                Dim itm As New ef.CLS_TurnosInfo
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' IIf evaluates both branches before choosing one, so the row value is
                        ' read in every case. A DBNull column becomes "", which is then converted
                        ' to the property's type on assignment.
                        itm.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                        itm.Clave = IIf(IsDBNull(dt.Rows(0)("cve24")), "", dt.Rows(0)("cve24"))
                        itm.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt18")), "", dt.Rows(0)("txt18"))
                        itm.Entrada1 = IIf(IsDBNull(dt.Rows(0)("txt334")), "", dt.Rows(0)("txt334"))
                        itm.Entrada2 = IIf(IsDBNull(dt.Rows(0)("txt335")), "", dt.Rows(0)("txt335"))
                        itm.Salida1 = IIf(IsDBNull(dt.Rows(0)("txt336")), "", dt.Rows(0)("txt336"))
                        itm.Salida2 = IIf(IsDBNull(dt.Rows(0)("txt337")), "", dt.Rows(0)("txt337"))
                        itm.HorasTrabajadas = IIf(IsDBNull(dt.Rows(0)("txt338")), "", dt.Rows(0)("txt338"))
                    End If
                End If
                Return itm

            Catch ex As Exception
                ' The rethrown exception carries only this prefixed message text.
                Dim msgerr As String = String.Format("CLS_TurnosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msgerr)
                Throw New Exception(msgerr)
            End Try
        End Function

        ''' <summary>
        ''' Returns whatever InsertinBook returns. Id is not one of the fields sent, and the Nothing
        ''' argument means no detail rows are written.
        ''' </summary>
        Public Function Insert(EntityObject As ef.CLS_TurnosInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim Fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' Only cve24 is tagged Combo; the other columns are tagged Texto,
                            ' which tells the book routine how to treat each value. Column names
                            ' and types must match Update and the reads in GetEntityObject.
                            Fields.Add(New CLS_FieldValues("cve24", .Clave, ModEnums.FieldType.Combo))
                            Fields.Add(New CLS_FieldValues("txt18", .Descripcion, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt334", .Entrada1, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt335", .Entrada2, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt336", .Salida1, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt337", .Salida2, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt338", .HorasTrabajadas, ModEnums.FieldType.Texto))
                        End With
                        Return InsertinBook(BookName, Fields, Nothing, db.CONFIG.SystemConnectionString)
                    End With
                Else
                    ' This is thrown inside the Try, so the caller receives "CLS_TurnosDAL.Insert:
                    ' " followed by this text.
                    Throw New Exception("No recibí el parámetro de Turnos.")
                End If
            Catch ex As Exception
                Dim MsgErr As String = String.Format("CLS_TurnosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(MsgErr)
                Throw New Exception(MsgErr)
            End Try
        End Function

        ''' <summary>
        ''' Sends the same field list as Insert, and the book routine locates the record by .Id.
        ''' Returns whatever UpdateinBook returns.
        ''' </summary>
        Public Function Update(EntityObject As ef.CLS_TurnosInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim Fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            Fields.Add(New CLS_FieldValues("cve24", .Clave, ModEnums.FieldType.Combo))
                            Fields.Add(New CLS_FieldValues("txt18", .Descripcion, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt334", .Entrada1, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt335", .Entrada2, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt336", .Salida1, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt337", .Salida2, ModEnums.FieldType.Texto))
                            Fields.Add(New CLS_FieldValues("txt338", .HorasTrabajadas, ModEnums.FieldType.Texto))
                        End With
                        Return UpdateinBook(BookName, Fields, Nothing, .Id, db.CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de Turnos.")
                End If
            Catch ex As Exception
                Dim MsgErr As String = String.Format("CLS_TurnosDAL.Update: {0}", ex.Message)
                Console.WriteLine(MsgErr)
                Throw New Exception(MsgErr)
            End Try
        End Function

    End Class

End Namespace
