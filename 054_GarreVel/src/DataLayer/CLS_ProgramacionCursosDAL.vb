' Reads, inserts and updates course-schedule records kept in a book that is reached through the
' shared Functions helpers, mapping CLS_ProgramacionCursosInfo properties to coded column names.
' GetEntityObject looks up the book's header table, selects by document number and copies the
' first row into a new entity. Insert and Update go the other way: they build a list of column,
' value and type entries and hand it to the book helpers with the book name. All three methods use
' CONFIG.SystemConnectionString and share one column-to-property mapping, so a column change has
' to be made in all three. Each failure is written to the console and rethrown as a new exception
' whose message starts with a class and method label.
Imports System.Data.SqlClient
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
    Public Class CLS_ProgramacionCursosDAL
        ''' <summary>
        ''' Book name passed to every Functions call in this class; the helpers locate the book by
        ''' this exact text, accents included.
        ''' </summary>
        Public Const BookName As String = "Programación de Cursos"
        Public Const SubSetName As String = "SubSet-Programación de Cursos"
        Public Const HeaderTableName As String = "dbENC183"
        Public Const DetailTableName As String = "dbDET183"

        ''' <summary>
        ''' Returns an entity filled from the header row whose num_doc equals Id, or a fresh default
        ''' entity when no row matches; it never returns Nothing.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_ProgramacionCursosInfo
            Try
                ' The table name is looked up for the book at run time rather than taken from a
                ' constant.
                Dim myTableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so the formatted text holds only digits; for Id 42 the query
                ' reads "Select * from <table> where num_doc = 42".
                Dim dtTmp As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", myTableName, Id), CONFIG.SystemConnectionString)

                Dim oResult As New CLS_ProgramacionCursosInfo
                ' A null table or zero rows skips the mapping, so callers get an entity with
                ' default property values and must check Id themselves to detect a missing record.
                If dtTmp IsNot Nothing AndAlso dtTmp.Rows.Count > 0 Then

                    ' Only row 0 is read; if num_doc matched several rows, the rest are ignored.
                    ' For each column, DBNull becomes an empty string and any other value is
                    ' assigned as is. IIf evaluates both branches before choosing, and its Object
                    ' result is converted implicitly to each property's type.
                    oResult.Id = IIf(IsDBNull(dtTmp.Rows(0)("Num_Doc")), "", dtTmp.Rows(0)("Num_Doc"))
                    oResult.ClaveCurso = IIf(IsDBNull(dtTmp.Rows(0)("cve230")), "", dtTmp.Rows(0)("cve230"))
                    oResult.Descripcion = IIf(IsDBNull(dtTmp.Rows(0)("txt451")), "", dtTmp.Rows(0)("txt451"))
                    oResult.ClaveInstructor = IIf(IsDBNull(dtTmp.Rows(0)("cve231")), "", dtTmp.Rows(0)("cve231"))
                    oResult.Nombre = IIf(IsDBNull(dtTmp.Rows(0)("txt453")), "", dtTmp.Rows(0)("txt453"))
                    oResult.Lugar = IIf(IsDBNull(dtTmp.Rows(0)("txt452")), "", dtTmp.Rows(0)("txt452"))
                    oResult.CupoMinimo = IIf(IsDBNull(dtTmp.Rows(0)("num242")), "", dtTmp.Rows(0)("num242"))
                    oResult.CupoMaximo = IIf(IsDBNull(dtTmp.Rows(0)("num243")), "", dtTmp.Rows(0)("num243"))
                    oResult.FechaInicio = IIf(IsDBNull(dtTmp.Rows(0)("fha454")), "", dtTmp.Rows(0)("fha454"))
                    oResult.FechaFin = IIf(IsDBNull(dtTmp.Rows(0)("fha455")), "", dtTmp.Rows(0)("fha455"))
                    oResult.HoraInicial = IIf(IsDBNull(dtTmp.Rows(0)("txt456")), "", dtTmp.Rows(0)("txt456"))
                    oResult.DuracionDias = IIf(IsDBNull(dtTmp.Rows(0)("num244")), "", dtTmp.Rows(0)("num244"))
                    oResult.DuracionHoras = IIf(IsDBNull(dtTmp.Rows(0)("num245")), "", dtTmp.Rows(0)("num245"))
                    oResult.Estado = IIf(IsDBNull(dtTmp.Rows(0)("txt457")), "", dtTmp.Rows(0)("txt457"))
                    oResult.Trabajadores = IIf(IsDBNull(dtTmp.Rows(0)("txt458")), "", dtTmp.Rows(0)("txt458"))
                    oResult.CostoInstructor = IIf(IsDBNull(dtTmp.Rows(0)("num256")), "", dtTmp.Rows(0)("num256"))
                    oResult.Gastos = IIf(IsDBNull(dtTmp.Rows(0)("num257")), "", dtTmp.Rows(0)("num257"))
                    oResult.CostoporPersona = IIf(IsDBNull(dtTmp.Rows(0)("num258")), "", dtTmp.Rows(0)("num258"))
                    oResult.RecursosNecesarios = IIf(IsDBNull(dtTmp.Rows(0)("num267")), "", dtTmp.Rows(0)("num267"))
                    oResult.Evaluaciones = IIf(IsDBNull(dtTmp.Rows(0)("num271")), "", dtTmp.Rows(0)("num271"))
                End If
                Return oResult
            Catch ex As Exception
                ' Only the message text is carried into the new exception; the caught exception is
                ' not attached as an inner exception.
                Dim msg = String.Format("CLS_ProgramacionCursosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns the Integer produced by Functions.InsertinBook for the new record; the entity's
        ''' own Id is not sent.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_ProgramacionCursosInfo) As Integer
            Try
                ' A Nothing argument throws inside the Try, so the Catch below rewraps it, and the
                ' caller sees "CLS_ProgramacionCursosDAL.Insert: No recibí el parámetro de
                ' Programacion de Cursos."
                If EntityObject IsNot Nothing Then
                    Dim mCollFields As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' The column names and FieldType values here match the columns read in
                        ' GetEntityObject, with Num_Doc left out; a column added or renamed must
                        ' be changed in all three methods.
                        mCollFields.Add(New CLS_FieldValues("cve230", .ClaveCurso, FieldType.String))
                        mCollFields.Add(New CLS_FieldValues("txt451", .Descripcion, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("cve231", .ClaveInstructor, FieldType.String))
                        mCollFields.Add(New CLS_FieldValues("txt453", .Nombre, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("txt452", .Lugar, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("num242", .CupoMinimo, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num243", .CupoMaximo, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("fha454", .FechaInicio, FieldType.Date))
                        mCollFields.Add(New CLS_FieldValues("fha455", .FechaFin, FieldType.Date))
                        mCollFields.Add(New CLS_FieldValues("txt456", .HoraInicial, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("num244", .DuracionDias, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num245", .DuracionHoras, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("txt457", .Estado, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("txt458", .Trabajadores, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("num256", .CostoInstructor, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num257", .Gastos, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num258", .CostoporPersona, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num267", .RecursosNecesarios, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num271", .Evaluaciones, FieldType.Number))
                    End With

                    ' The third argument is passed as Nothing in both Insert and Update.
                    Return Functions.InsertinBook(BookName, mCollFields, Nothing, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de Programacion de Cursos.")
                End If
            Catch ex As Exception
                Dim msg = String.Format("CLS_ProgramacionCursosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Writes the same nineteen columns as Insert to the existing record chosen by
        ''' EntityObject.Id, and returns the Integer that Functions.UpdateinBook gives back.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_ProgramacionCursosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim mCollFields As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' This list must stay identical to the one in Insert, so the same
                        ' properties reach the same columns on create and on change.
                        mCollFields.Add(New CLS_FieldValues("cve230", .ClaveCurso, FieldType.String))
                        mCollFields.Add(New CLS_FieldValues("txt451", .Descripcion, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("cve231", .ClaveInstructor, FieldType.String))
                        mCollFields.Add(New CLS_FieldValues("txt453", .Nombre, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("txt452", .Lugar, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("num242", .CupoMinimo, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num243", .CupoMaximo, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("fha454", .FechaInicio, FieldType.Date))
                        mCollFields.Add(New CLS_FieldValues("fha455", .FechaFin, FieldType.Date))
                        mCollFields.Add(New CLS_FieldValues("txt456", .HoraInicial, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("num244", .DuracionDias, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num245", .DuracionHoras, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("txt457", .Estado, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("txt458", .Trabajadores, FieldType.Text))
                        mCollFields.Add(New CLS_FieldValues("num256", .CostoInstructor, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num257", .Gastos, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num258", .CostoporPersona, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num267", .RecursosNecesarios, FieldType.Number))
                        mCollFields.Add(New CLS_FieldValues("num271", .Evaluaciones, FieldType.Number))
                    End With

                    ' EntityObject.Id selects the row to change. An entity from GetEntityObject
                    ' that found no row still has its default Id, so the row to change is chosen
                    ' by that default value.
                    Return Functions.UpdateinBook(BookName, mCollFields, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de Programacion de Cursos.")
                End If
            Catch ex As Exception
                ' The caught message is prefixed and logged to the console, as in the other
                ' methods, before a new exception is thrown.
                Dim msg = String.Format("CLS_ProgramacionCursosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
    End Class
End Namespace
