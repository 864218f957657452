' Moves course-scheduling records between the entity CLS_ProgramacionCursosInfo and the storage
' behind the book named by BookName. GetEntityObject resolves the header table from that book name
' and reads one row by num_doc. It then copies each coded column into the matching entity
' property. Insert and Update build the same ordered list of column, value and field-type entries
' and pass it to InsertinBook or UpdateinBook with the system connection string. The same
' column-to-property mapping is written out three times, so a column change has to be made in each
' method. Every method writes failures to the console and rethrows them with the class and method
' name prefixed.
Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace DataLayer
''' <summary>
'''Capa de Acceso a Datos de CLS_PROG_CURSOS
''' </summary>
''' <remarks>Esta clase es "tonta": solo apoya tareas de almacén.</remarks>
Public Class CLS_ProgramacionCursosDAL
    ''' <summary>
    '''Nombre del libro en las tablas del sistema.
    ''' </summary>
    Public Const BookName As String = "Programación de Cursos"

    ''' <summary>
    '''Nombre del Conjunto de datos en tablas de sistema.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-Programación de Cursos"

    ''' <summary>
    '''Nombre de la tabla de encabezado en la base de datos.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC183"

    ''' <summary>
    '''Nombre de la tabla de datos (detalle) en la base de datos.
    ''' </summary>
    Public Const DetailTableName As String = "dbDET183"

    ''' <summary>
    '''Obtiene un objeto de tipo CLS_PROG_CURSOS conteniendo los datos de un solo registro de la base de datos.
    ''' </summary>
    ''' <param name="Id">El identificador (ID) del registro.</param>
    ''' <returns>Un objeto con los datos del registro encontrado, o un objeto vacío si no encuentra el registro</returns>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_ProgramacionCursosInfo

        Try
            ' The physical table name is resolved from BookName through the system connection on
            ' every call, so the query uses whatever table the system tables currently give that
            ' book.
            Dim strTable As String = GetHeaderTableName(BookName, _
                                                        PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            ' Id is an Integer formatted straight into the text; for example, Id 15 and a resolved
            ' table T give "Select * from T where num_doc = 15".
            Dim strSQL As String = String.Format("Select * from {0} where num_doc = {1}", strTable, Id)

            Dim Data As DataTable = _
                PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strSQL, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            ' The entity is created before the row check, so an Id with no matching row returns an
            ' empty object rather than Nothing, as the summary promises.
            Dim X As New GarreVel.EntityObjects.CLS_ProgramacionCursosInfo

            ' Only the first row is read; any further rows that share the same num_doc are
            ' ignored.
            If Not Data Is Nothing AndAlso Data.Rows.Count > 0 Then

                ' Each column is tested for DBNull and replaced by an empty string when null;
                ' otherwise the raw value is assigned. Because IIf returns Object, Visual Basic
                ' converts the value to each property's type on assignment. IIf evaluates both
                ' arguments, so every column is read twice.
                X.Id = IIf(IsDBNull(Data.Rows(0).Item("Num_Doc")), "", Data.Rows(0).Item("Num_Doc"))
                X.ClaveCurso = IIf(IsDBNull(Data.Rows(0).Item("cve230")), "", Data.Rows(0).Item("cve230"))
                X.Descripcion = IIf(IsDBNull(Data.Rows(0).Item("txt451")), "", Data.Rows(0).Item("txt451"))
                X.ClaveInstructor = IIf(IsDBNull(Data.Rows(0).Item("cve231")), "", Data.Rows(0).Item("cve231"))
                X.Nombre = IIf(IsDBNull(Data.Rows(0).Item("txt453")), "", Data.Rows(0).Item("txt453"))
                X.Lugar = IIf(IsDBNull(Data.Rows(0).Item("txt452")), "", Data.Rows(0).Item("txt452"))
                X.CupoMinimo = IIf(IsDBNull(Data.Rows(0).Item("num242")), "", Data.Rows(0).Item("num242"))
                X.CupoMaximo = IIf(IsDBNull(Data.Rows(0).Item("num243")), "", Data.Rows(0).Item("num243"))
                X.FechaInicio = IIf(IsDBNull(Data.Rows(0).Item("fha454")), "", Data.Rows(0).Item("fha454"))
                X.FechaFin = IIf(IsDBNull(Data.Rows(0).Item("fha455")), "", Data.Rows(0).Item("fha455"))
                X.HoraInicial = IIf(IsDBNull(Data.Rows(0).Item("txt456")), "", Data.Rows(0).Item("txt456"))
                X.DuracionDias = IIf(IsDBNull(Data.Rows(0).Item("num244")), "", Data.Rows(0).Item("num244"))
                X.DuracionHoras = IIf(IsDBNull(Data.Rows(0).Item("num245")), "", Data.Rows(0).Item("num245"))
                X.Estado = IIf(IsDBNull(Data.Rows(0).Item("txt457")), "", Data.Rows(0).Item("txt457"))
                X.Trabajadores = IIf(IsDBNull(Data.Rows(0).Item("txt458")), "", Data.Rows(0).Item("txt458"))
                X.CostoInstructor = IIf(IsDBNull(Data.Rows(0).Item("num256")), "", Data.Rows(0).Item("num256"))
                X.Gastos = IIf(IsDBNull(Data.Rows(0).Item("num257")), "", Data.Rows(0).Item("num257"))
                X.CostoporPersona = IIf(IsDBNull(Data.Rows(0).Item("num258")), "", Data.Rows(0).Item("num258"))
                X.RecursosNecesarios = IIf(IsDBNull(Data.Rows(0).Item("num267")), "", Data.Rows(0).Item("num267"))
                X.Evaluaciones = IIf(IsDBNull(Data.Rows(0).Item("num271")), "", Data.Rows(0).Item("num271"))

            End If

            ' A found record and a missing one both leave through this line; only the filled-in
            ' properties tell them apart.
            Return X

        Catch ex As Exception

            Dim msg As String = _
                String.Format("CLS_ProgramacionCursosDAL.GetEntityObject: {0}", ex.Message)

            ' The message goes to the console before the rethrow, and the new exception carries
            ' only the message text, with no inner exception or original stack trace.
            Console.WriteLine(msg)

            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    '''Inserta un nuevo registro con la información contenida en la instancia del objeto.
    ''' </summary>
    ''' <param name="EntityObject">Instancia del objeto a insertar.</param>
    ''' <returns>Inserta un registro y devuelve el resultado del almacén.</returns>
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_ProgramacionCursosInfo) As Integer
        Try
            ' A Nothing argument raises the exception below, which the Catch then wraps, so the
            ' caller sees it prefixed with "CLS_ProgramacionCursosDAL.Insert: ".
            If Not EntityObject Is Nothing Then

                With EntityObject
                    ' Each CLS_FieldValues pairs a column code with an entity value and a
                    ' ModEnums.FieldType. The type follows the column prefix: cve is Catalog, txt
                    ' is Comment, num is Numeric and fha is Date. Id is not in the list, so the
                    ' record number is not supplied by this method.
                    Dim Fields As New List(Of CLS_FieldValues)
                    With EntityObject

                        Fields.Add(New CLS_FieldValues("cve230", .ClaveCurso, ModEnums.FieldType.Catalog))
                        Fields.Add(New CLS_FieldValues("txt451", .Descripcion, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("cve231", .ClaveInstructor, ModEnums.FieldType.Catalog))
                        Fields.Add(New CLS_FieldValues("txt453", .Nombre, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("txt452", .Lugar, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("num242", .CupoMinimo, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num243", .CupoMaximo, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("fha454", .FechaInicio, ModEnums.FieldType.Date))
                        Fields.Add(New CLS_FieldValues("fha455", .FechaFin, ModEnums.FieldType.Date))
                        Fields.Add(New CLS_FieldValues("txt456", .HoraInicial, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("num244", .DuracionDias, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num245", .DuracionHoras, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("txt457", .Estado, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("txt458", .Trabajadores, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("num256", .CostoInstructor, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num257", .Gastos, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num258", .CostoporPersona, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num267", .RecursosNecesarios, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num271", .Evaluaciones, ModEnums.FieldType.Numeric))

                    End With

                    ' The Integer returned by InsertinBook is passed to the caller unchanged; the
                    ' third argument is always Nothing here.
                    Return InsertinBook(BookName, Fields, Nothing, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                End With

            Else

                ' This message text reaches the caller only inside the wrapped message built in
                ' the Catch.
                Throw New Exception("No recibí el parámetro de Programacion de Cursos.")

            End If

        Catch ex As Exception

            Dim msg As String = _
                String.Format("CLS_ProgramacionCursosDAL.Insert: {0}", ex.Message)

            ' The console line and the thrown message share the same prefixed text, so console
            ' output matches what the caller receives.
            Console.WriteLine(msg)

            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    '''Actualiza el registro con la información contenida en la instancia del objeto.
    ''' </summary>
    ''' <param name="EntityObject">Instancia del objeto a actualizar.</param>
    ''' <returns>El resultado del almacén.</returns>
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_ProgramacionCursosInfo) As Integer

        Try

            ' A Nothing entity is rejected just as in Insert, before any field list is built.
            If Not EntityObject Is Nothing Then

                With EntityObject
                    ' This list must stay identical to Insert's, column for column and type for
                    ' type, so both methods write the same columns in the same form. Id is kept
                    ' out of the list and passed to UpdateinBook as a separate argument.
                    Dim Fields As New List(Of CLS_FieldValues)
                    With EntityObject

                        Fields.Add(New CLS_FieldValues("cve230", .ClaveCurso, ModEnums.FieldType.Catalog))
                        Fields.Add(New CLS_FieldValues("txt451", .Descripcion, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("cve231", .ClaveInstructor, ModEnums.FieldType.Catalog))
                        Fields.Add(New CLS_FieldValues("txt453", .Nombre, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("txt452", .Lugar, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("num242", .CupoMinimo, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num243", .CupoMaximo, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("fha454", .FechaInicio, ModEnums.FieldType.Date))
                        Fields.Add(New CLS_FieldValues("fha455", .FechaFin, ModEnums.FieldType.Date))
                        Fields.Add(New CLS_FieldValues("txt456", .HoraInicial, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("num244", .DuracionDias, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num245", .DuracionHoras, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("txt457", .Estado, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("txt458", .Trabajadores, ModEnums.FieldType.Comment))
                        Fields.Add(New CLS_FieldValues("num256", .CostoInstructor, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num257", .Gastos, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num258", .CostoporPersona, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num267", .RecursosNecesarios, ModEnums.FieldType.Numeric))
                        Fields.Add(New CLS_FieldValues("num271", .Evaluaciones, ModEnums.FieldType.Numeric))


                    End With

                    ' Sends the same field list as Insert through UpdateinBook, for the record
                    ' whose Num_Doc is the entity's Id.
                    Return UpdateinBook(BookName, Fields, Nothing, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End With

            Else

                ' The thrown text is wrapped by the Catch below before it reaches the caller.
                Throw New Exception("No recibí el parámetro de Programacion de Cursos.")

            End If

        Catch ex As Exception

            Dim msg As String = _
                String.Format("CLS_ProgramacionCursosDAL.Insert: {0}", ex.Message)

            ' The failure is logged to the console here before the rethrow, as in the other
            ' methods.
            Console.WriteLine(msg)

            ' The rethrown exception keeps only the message, so callers cannot reach the original
            ' exception type or stack trace.
            Throw New Exception(msg)
        End Try

    End Function

End Class
End Namespace
