' Reads, inserts and updates records of the "instructores" book, each made of one header row and
' any number of detail rows. A read asks Functions for the header and detail table names and runs
' two queries keyed on num_doc. The first query fills the properties of a CLS_InstructoresInfo,
' and the second adds one CLS_InstructoresDETInfo per row to its Detalle list. Insert and Update
' build a flat list of header fields and a list of detail field lists, then pass both to the
' Functions book routines. Errors are prefixed with the class and method name, written to the
' console and thrown again.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects

Namespace DataLayer

Public Class CLS_InstructoresDAL

#Region "Variables"
    ''' <summary>
    ''' This book name is the key Functions uses to find the header and detail tables and to write
    ''' both levels of a record.
    ''' </summary>
    Public Const BookName As String = "instructores"
    Public Const SubSetName As String = "SubSet-instructores"
    Public Const HeaderTableName As String = "dbENC35"
    Public Const DetailTableName As String = "dbDET35"
#End Region

#Region "Constructor"
#End Region

#Region "Metodos"
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_InstructoresInfo
        Try
            Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Both table names are looked up before any query, and the detail name is used only by
            ' the second query.
            Dim DetailTable As String = Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim strSQL As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)

            Dim Obj As New CLS_InstructoresInfo 'CREACION DEL OBJETO OBJETO
            ' Only the first header row is used. If no row matches, the header properties keep
            ' their defaults, and the detail query still runs.
            If (Not dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                Obj.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                Obj.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt45")), "", dt.Rows(0)("txt45"))
                Obj.Direccion = IIf(IsDBNull(dt.Rows(0)("txt46")), "", dt.Rows(0)("txt46"))
                Obj.Telefono = IIf(IsDBNull(dt.Rows(0)("txt47")), "", dt.Rows(0)("txt47"))
                Obj.NivelAcademico = IIf(IsDBNull(dt.Rows(0)("txt48")), "", dt.Rows(0)("txt48"))
                Obj.RegistroSTYPS = IIf(IsDBNull(dt.Rows(0)("txt49")), "", dt.Rows(0)("txt49"))
                Obj.Tipo = IIf(IsDBNull(dt.Rows(0)("cve55")), "", dt.Rows(0)("cve55"))
                Obj.Clave = IIf(IsDBNull(dt.Rows(0)("cve54")), "", dt.Rows(0)("cve54"))
                ' Tarifa is read from the same num46 column that Insert and Update write as a
                ' numeric field.
                Obj.Tarifa = IIf(IsDBNull(dt.Rows(0)("num46")), "", dt.Rows(0)("num46"))
            End If

            'CARGAR DETALLE
            strSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTable, Id)
            ' The query built above also requires num_doc>0, so an Id of 0 or less returns no
            ' detail rows. When no header row matched, any detail rows found are still attached to
            ' the default header object.
            dt = SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)
            Dim colDetalle As New List(Of CLS_InstructoresDETInfo)
            If (Not dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    Dim x As New CLS_InstructoresDETInfo
                    ' In detail rows a DBNull becomes 0 rather than "", including text columns
                    ' such as txt45 and txt450.
                    x.Id = IIf(IsDBNull(dr("Num_Doc")), 0, dr("Num_Doc"))
                    ' Detail items keep txt45 and cve54 under their column names, while txt450 and
                    ' cve229 become Descripcion and Clave. The header maps Descripcion and Clave
                    ' to txt45 and cve54 instead, so the same property name refers to different
                    ' columns at the two levels.
                    x.txt45 = IIf(IsDBNull(dr("txt45")), 0, dr("txt45"))
                    x.cve54 = IIf(IsDBNull(dr("cve54")), 0, dr("cve54"))
                    x.Descripcion = IIf(IsDBNull(dr("txt450")), 0, dr("txt450"))
                    x.Clave = IIf(IsDBNull(dr("cve229")), 0, dr("cve229"))

                    ' Rows are added in the order the query returns them, because the SQL has no
                    ' ORDER BY.
                    Obj.Detalle.Add(x)
                Next
            End If

            Return Obj
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_InstructoresDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Insert(ByVal EntityObject As CLS_InstructoresInfo) As Integer
        Try
            If EntityObject Is Nothing = False Then
                With EntityObject
                    Dim colFieldValues As New List(Of CLS_FieldValues)

                    With EntityObject
                        ' The order and type tags here match Update's list. Columns named txt are
                        ' sent as text, cve as keys and num46 as a numeric.
                        colFieldValues.Add(New CLS_FieldValues("txt45", .Descripcion, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("txt46", .Direccion, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("txt47", .Telefono, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("txt48", .NivelAcademico, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("txt49", .RegistroSTYPS, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("cve54", .Clave, ModEnums.FieldType.dbKey))
                        colFieldValues.Add(New CLS_FieldValues("cve55", .Tipo, ModEnums.FieldType.dbKey))
                        colFieldValues.Add(New CLS_FieldValues("num46", .Tarifa, ModEnums.FieldType.dbNumeric))
                    End With

                    'DETALLE
                    Dim colDetail As New List(Of List(Of CLS_FieldValues))
                    ' Each detail item becomes its own list of four field values. An empty Detalle
                    ' passes an empty list, not Nothing, to InsertinBook.
                    For Each dt As CLS_InstructoresDETInfo In EntityObject.Detalle
                        Dim colItem As New List(Of CLS_FieldValues)
                        With dt
                            colItem.Add(New CLS_FieldValues("txt45", .txt45, ModEnums.FieldType.dbText))
                            colItem.Add(New CLS_FieldValues("cve54", .cve54, ModEnums.FieldType.dbKey))
                            colItem.Add(New CLS_FieldValues("txt450", .Descripcion, ModEnums.FieldType.dbText))
                            colItem.Add(New CLS_FieldValues("cve229", .Clave, ModEnums.FieldType.dbKey))
                        End With
                        colDetail.Add(colItem)
                    Next

                    ' The header list and the list of detail lists go to InsertinBook together,
                    ' and its Integer result is returned unchanged.
                    Return Functions.InsertinBook(BookName, colFieldValues, colDetail, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                ' The surrounding Catch wraps this message, so the caller sees
                ' "CLS_InstructoresDAL.Insert: No recibí parámetros validos para Instructores.".
                Throw New Exception("No recibí parámetros validos para Instructores.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_InstructoresDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_InstructoresInfo) As Integer
        Try
            If EntityObject Is Nothing = False Then
                With EntityObject
                    Dim colFieldValues As New List(Of CLS_FieldValues)

                    With EntityObject
                        colFieldValues.Add(New CLS_FieldValues("txt45", .Descripcion, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("txt46", .Direccion, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("txt47", .Telefono, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("txt48", .NivelAcademico, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("txt49", .RegistroSTYPS, ModEnums.FieldType.dbText))
                        colFieldValues.Add(New CLS_FieldValues("cve54", .Clave, ModEnums.FieldType.dbKey))
                        colFieldValues.Add(New CLS_FieldValues("cve55", .Tipo, ModEnums.FieldType.dbKey))
                        colFieldValues.Add(New CLS_FieldValues("num46", .Tarifa, ModEnums.FieldType.dbNumeric))
                    End With

                    'DETALLE
                    Dim colDetail As New List(Of List(Of CLS_FieldValues))
                    ' The whole Detalle collection is sent again, not only changed items, so the
                    ' detail lists sent always match the object's current list.
                    For Each dt As CLS_InstructoresDETInfo In EntityObject.Detalle
                        Dim colItem As New List(Of CLS_FieldValues)
                        With dt
                            colItem.Add(New CLS_FieldValues("txt45", .txt45, ModEnums.FieldType.dbText))
                            colItem.Add(New CLS_FieldValues("cve54", .cve54, ModEnums.FieldType.dbKey))
                            colItem.Add(New CLS_FieldValues("txt450", .Descripcion, ModEnums.FieldType.dbText))
                            colItem.Add(New CLS_FieldValues("cve229", .Clave, ModEnums.FieldType.dbKey))
                        End With
                        colDetail.Add(colItem)
                    Next

                    ' The Id read from Num_Doc chooses the record, and UpdateinBook decides what
                    ' happens to detail rows already stored for it.
                    Return Functions.UpdateinBook(BookName, colFieldValues, colDetail, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                ' This text differs from Insert's null-parameter message, so the two cases can be
                ' told apart in the console output.
                Throw New Exception("No recibí el parámetro de Instructores.")
            End If
        Catch ex As Exception
            ' A null EntityObject ends up here as "CLS_InstructoresDAL.Update: No recibí el
            ' parámetro de Instructores.", and only the message text is kept.
            Dim msg As String = String.Format("CLS_InstructoresDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
#End Region
End Class

End Namespace
