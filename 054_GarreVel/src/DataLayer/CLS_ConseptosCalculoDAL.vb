' Reads and writes calculation concept rows kept in a header table whose physical name is looked
' up at run time from BookName with GetHeaderTableName on the system connection string. Read
' methods build SQL text, run it through SqlHelper, and copy rows into CLS_ConceptosCalculoInfo
' objects, turning database nulls into "" or 0. Writes hand a typed field list to the book
' functions InsertinBook and UpdateinBook. Most queries filter on num_doc > 0, and Delete hides
' rows by negating num_doc, so those rows drop out of the filtered reads. Orden sequences concepts
' within each TipoCalculo, and GetMaxOrden and ReOrdenar work on that sequence.
Imports LORVAVEX
Imports LORVAVEX.MINETRA
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects
Namespace DataLayer
Public Class CLS_ConseptosCalculoDAL

    ''' <summary>
    ''' Logical book key passed to GetHeaderTableName, InsertinBook and UpdateinBook; the table
    ''' actually queried is whatever name the lookup returns for it.
    ''' </summary>
    Public Const BookName As String = "Nom_ConceptosCalculo"

    ''' <summary>
    ''' Derived by concatenation, giving "SubSet-Nom_ConceptosCalculo", "Nom_ConceptosCalculoENC"
    ''' and "Nom_ConceptosCalculoDET".
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" + BookName
    Public Const HeaderTableName As String = BookName & "ENC"
    Public Const DetailTableName As String = BookName & "DET"

    ''' <summary>
    ''' Finds one active concept by Clave plus TipoCalculo. When nothing matches it returns a fresh,
    ''' unfilled info object rather than Nothing, so callers must inspect its fields to tell a miss
    ''' from a hit. If several rows match, only the first row returned is used.
    ''' </summary>
    Public Function GetEntityObject(ConceptoCalculoInfo As CLS_ConceptosCalculoInfo) As CLS_ConceptosCalculoInfo
        Try
            Dim HeaderTableName As String
            ' This local shadows the class constant of the same name, so the query uses the name
            ' returned by the lookup, not BookName & "ENC".
            HeaderTableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Doubling single quotes keeps the SQL literal closed, e.g. a Clave of O'Neil is sent
            ' as 'O''Neil'.
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC > 0 and clave = '{1}' and TipoCalculo = {2}", HeaderTableName, Replace(ConceptoCalculoInfo.Clave, "'", "''"), ConceptoCalculoInfo.TipoCalculo.ToString), [GLOBAL].CONFIG.SystemConnectionString)
            Dim ConceptosCalculoInfo As New CLS_ConceptosCalculoInfo
            ' A null or empty table skips the copy, leaving the object with its constructor
            ' defaults.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' IIf evaluates both arms, which is harmless here because reading the cell twice
                ' has no side effect; the chosen Object is converted to each property's type at
                ' assignment by late binding.
                ConceptosCalculoInfo.Id = IIf(IsDBNull(dt.Rows(0).Item("num_doc")), "", dt.Rows(0).Item("num_doc"))
                ConceptosCalculoInfo.Clave = IIf(IsDBNull(dt.Rows(0).Item("Clave")), "", dt.Rows(0).Item("Clave"))
                ConceptosCalculoInfo.Descripcion = IIf(IsDBNull(dt.Rows(0).Item("Descripcion")), "", dt.Rows(0).Item("Descripcion"))
                ConceptosCalculoInfo.Orden = IIf(IsDBNull(dt.Rows(0).Item("Orden")), 0, dt.Rows(0).Item("Orden"))
                ConceptosCalculoInfo.TipoCalculo = IIf(IsDBNull(dt.Rows(0).Item("TipoCalculo")), 0, dt.Rows(0).Item("TipoCalculo"))
                ConceptosCalculoInfo.IdProcedimiento = IIf(IsDBNull(dt.Rows(0).Item("IdProcedimiento")), 0, dt.Rows(0).Item("IdProcedimiento"))
                ConceptosCalculoInfo.Cap1 = IIf(IsDBNull(dt.Rows(0).Item("Cap1")), 0, dt.Rows(0).Item("Cap1"))
                ConceptosCalculoInfo.Cap2 = IIf(IsDBNull(dt.Rows(0).Item("Cap2")), 0, dt.Rows(0).Item("Cap2"))
                ConceptosCalculoInfo.Cap3 = IIf(IsDBNull(dt.Rows(0).Item("Cap3")), 0, dt.Rows(0).Item("Cap3"))
                ConceptosCalculoInfo.Total = IIf(IsDBNull(dt.Rows(0).Item("Total")), 0, dt.Rows(0).Item("Total"))
                ConceptosCalculoInfo.Exento = IIf(IsDBNull(dt.Rows(0).Item("Exento")), 0, dt.Rows(0).Item("Exento"))
                ' The stored column is spelled Grabado while the property is Gravado; Insert and
                ' Update use the same column spelling, so renaming one side breaks the round trip.
                ConceptosCalculoInfo.Gravado = IIf(IsDBNull(dt.Rows(0).Item("Grabado")), 0, dt.Rows(0).Item("Grabado"))
            End If
            Return ConceptosCalculoInfo
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

    ''' <summary>
    ''' Loads by NUM_DOC alone, without the num_doc &gt; 0 filter, so passing a negated number
    ''' returns a row the other reads hide. ReOrdenar relies on this overload to get a row's Orden
    ''' and TipoCalculo.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ConceptosCalculoInfo
        Try
            Dim HeaderTableName As String
            HeaderTableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where NUM_DOC = {1}", HeaderTableName, Id), [GLOBAL].CONFIG.SystemConnectionString)
            Dim ConceptosCalculoInfo As New CLS_ConceptosCalculoInfo
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ConceptosCalculoInfo.Id = IIf(IsDBNull(dt.Rows(0).Item("num_doc")), "", dt.Rows(0).Item("num_doc"))
                ConceptosCalculoInfo.Clave = IIf(IsDBNull(dt.Rows(0).Item("Clave")), "", dt.Rows(0).Item("Clave"))
                ConceptosCalculoInfo.Descripcion = IIf(IsDBNull(dt.Rows(0).Item("Descripcion")), "", dt.Rows(0).Item("Descripcion"))
                ConceptosCalculoInfo.Orden = IIf(IsDBNull(dt.Rows(0).Item("Orden")), 0, dt.Rows(0).Item("Orden"))
                ConceptosCalculoInfo.TipoCalculo = IIf(IsDBNull(dt.Rows(0).Item("TipoCalculo")), 0, dt.Rows(0).Item("TipoCalculo"))
                ConceptosCalculoInfo.IdProcedimiento = IIf(IsDBNull(dt.Rows(0).Item("IdProcedimiento")), 0, dt.Rows(0).Item("IdProcedimiento"))
                ConceptosCalculoInfo.Cap1 = IIf(IsDBNull(dt.Rows(0).Item("Cap1")), 0, dt.Rows(0).Item("Cap1"))
                ConceptosCalculoInfo.Cap2 = IIf(IsDBNull(dt.Rows(0).Item("Cap2")), 0, dt.Rows(0).Item("Cap2"))
                ConceptosCalculoInfo.Cap3 = IIf(IsDBNull(dt.Rows(0).Item("Cap3")), 0, dt.Rows(0).Item("Cap3"))
                ConceptosCalculoInfo.Total = IIf(IsDBNull(dt.Rows(0).Item("Total")), 0, dt.Rows(0).Item("Total"))
                ConceptosCalculoInfo.Exento = IIf(IsDBNull(dt.Rows(0).Item("Exento")), 0, dt.Rows(0).Item("Exento"))
                ConceptosCalculoInfo.Gravado = IIf(IsDBNull(dt.Rows(0).Item("Grabado")), 0, dt.Rows(0).Item("Grabado"))
            End If
            Return ConceptosCalculoInfo
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

    ''' <summary>
    ''' Returns active concepts sorted by Orden as a list. A TipoCalculo above zero restricts the
    ''' rows to that type; zero or a negative value returns every type mixed in one Orden sequence.
    ''' </summary>
    Public Function GetConceptosCalculo(TipoCalculo As Double) As List(Of CLS_ConceptosCalculoInfo)
        Try
            Dim HeaderTableName As String
            HeaderTableName = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim sqlSelect As String
            If TipoCalculo > 0 Then
                ' Double.ToString renders whole values without decimals, so 2 becomes "TipoCalculo
                ' = 2".
                sqlSelect = String.Format("Select * from {0} where NUM_DOC > 0 and TipoCalculo = {1} order by orden", HeaderTableName, TipoCalculo.ToString)
            Else
                sqlSelect = String.Format("Select * from {0} where NUM_DOC > 0 order by orden", HeaderTableName)
            End If
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sqlSelect, [GLOBAL].CONFIG.SystemConnectionString)
            Dim ConceptosCalculoInfoCollection As New List(Of CLS_ConceptosCalculoInfo)
            ' With no rows the caller still gets an empty list, never Nothing.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    Dim ConceptosCalculoInfo As New CLS_ConceptosCalculoInfo
                    ConceptosCalculoInfo.Id = IIf(IsDBNull(dr.Item("num_doc")), "", dr.Item("num_doc"))
                    ConceptosCalculoInfo.Clave = IIf(IsDBNull(dr.Item("Clave")), "", dr.Item("Clave"))
                    ConceptosCalculoInfo.Descripcion = IIf(IsDBNull(dr.Item("Descripcion")), "", dr.Item("Descripcion"))
                    ConceptosCalculoInfo.Orden = IIf(IsDBNull(dr.Item("Orden")), 0, dr.Item("Orden"))
                    ConceptosCalculoInfo.TipoCalculo = IIf(IsDBNull(dr.Item("TipoCalculo")), 0, dr.Item("TipoCalculo"))
                    ConceptosCalculoInfo.IdProcedimiento = IIf(IsDBNull(dr.Item("IdProcedimiento")), 0, dr.Item("IdProcedimiento"))
                    ConceptosCalculoInfo.Cap1 = IIf(IsDBNull(dr.Item("Cap1")), 0, dr.Item("Cap1"))
                    ConceptosCalculoInfo.Cap2 = IIf(IsDBNull(dr.Item("Cap2")), 0, dr.Item("Cap2"))
                    ConceptosCalculoInfo.Cap3 = IIf(IsDBNull(dr.Item("Cap3")), 0, dr.Item("Cap3"))
                    ConceptosCalculoInfo.Total = IIf(IsDBNull(dr.Item("Total")), 0, dr.Item("Total"))
                    ConceptosCalculoInfo.Exento = IIf(IsDBNull(dr.Item("Exento")), 0, dr.Item("Exento"))
                    ConceptosCalculoInfo.Gravado = IIf(IsDBNull(dr.Item("Grabado")), 0, dr.Item("Grabado"))
                    ConceptosCalculoInfoCollection.Add(ConceptosCalculoInfo)
                Next
            End If
            Return ConceptosCalculoInfoCollection
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.GetConceptosCalculo: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

    ''' <summary>
    ''' Same filter as GetConceptosCalculo, but returns the raw DataTable joined to the table of the
    ''' "ProceduresDb" book through IdProcedimiento = B.NUM_DOC. The left outer join keeps concepts
    ''' whose procedure is missing, with Code, Name, Description and StoredProcedure null. Rows sort
    ''' by TipoCalculo and then Orden, so types stay grouped when no filter is given.
    ''' </summary>
    Public Function GetConceptosCalculoDT(TipoCalculo As Double) As DataTable
        Try
            Dim HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim HeaderTableNameProcedures As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName("ProceduresDb", [GLOBAL].CONFIG.SystemConnectionString)
            Dim WHERE As String = ""
            If TipoCalculo > 0 Then
                ' The fragment starts with AND because it is appended after the fixed num_doc
                ' test; the empty string leaves that test alone.
                WHERE = String.Format("AND TipoCalculo = {0}", TipoCalculo.ToString.Trim)
            Else
                WHERE = ""
            End If
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT A.Num_Doc,A.Clave, A.Descripcion, A.Orden, A.TipoCalculo, A.IdProcedimiento, B.Code, B.Name, B.Description, B.StoredProcedure FROM {0} A LEFT OUTER JOIN {1} B ON A.IdProcedimiento = B.NUM_DOC where(A.num_doc > 0) {2} order by A.TipoCalculo, A.Orden ", HeaderTableName, HeaderTableNameProcedures, WHERE), [GLOBAL].CONFIG.SystemConnectionString)
            Return dt
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.GetConceptosCalculo: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest Orden among active rows of one TipoCalculo, usable for placing a new
    ''' concept at the end of that type.
    ''' </summary>
    Public Function GetMaxOrden(TipoCalculo As Double) As Integer
        Try
            Dim HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' The inner Try turns any failure of the scalar call or its conversion into 0. For
            ' example, when no row has that type, MAX yields a database null, converting it to
            ' Integer throws, and the method returns 0. The outer handler therefore only sees
            ' failures of the table name lookup.
            Try
                Return PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT max(Orden) FROM {0} A where(A.num_doc > 0) and TipoCalculo = {1} ", HeaderTableName, TipoCalculo.ToString), [GLOBAL].CONFIG.SystemConnectionString)
            Catch ex As Exception
                Return 0
            End Try
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.GetConceptosCalculo: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

    ''' <summary>
    ''' Builds one CLS_FieldValues entry per column, each with its name, value and text or number
    ''' type, then lets InsertinBook write the row. Id is not in the list, and the method returns
    ''' InsertinBook's Integer result unchanged.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_ConceptosCalculoInfo) As Integer
        Try
            ' A Nothing argument fails here with an explicit message, before any property access.
            If EntityObject Is Nothing Then
                Throw New Exception("No recibí el parámetro de .")
            End If
            Dim FieldValues As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
            With EntityObject
                ' The field type tells the book layer how each value is to be treated; Clave and
                ' Descripcion are text, the other nine columns are numbers.
                FieldValues.Add(New CLS_FieldValues("Clave", .Clave, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.text))
                FieldValues.Add(New CLS_FieldValues("Descripcion", .Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.text))
                FieldValues.Add(New CLS_FieldValues("Orden", .Orden, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("TipoCalculo", .TipoCalculo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("IdProcedimiento", .IdProcedimiento, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Cap1", .Cap1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Cap2", .Cap2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Cap3", .Cap3, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Total", .Total, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Exento", .Exento, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Grabado", .Gravado, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
            End With
            Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldValues, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.Insert: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

    ''' <summary>
    ''' Sends the same eleven columns as Insert, plus EntityObject.Id to pick the row. Every listed
    ''' column is passed, so fields left at their defaults on the object are sent as those defaults.
    ''' </summary>
    Public Function Update(EntityObject As CLS_ConceptosCalculoInfo) As Integer
        Try
            If EntityObject Is Nothing Then
                Throw New Exception("No recibí el parámetro de .")
            End If
            Dim FieldValues As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
            With EntityObject
                FieldValues.Add(New CLS_FieldValues("Clave", .Clave, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.text))
                FieldValues.Add(New CLS_FieldValues("Descripcion", .Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.text))
                FieldValues.Add(New CLS_FieldValues("Orden", .Orden, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("TipoCalculo", .TipoCalculo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("IdProcedimiento", .IdProcedimiento, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Cap1", .Cap1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Cap2", .Cap2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Cap3", .Cap3, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Total", .Total, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Exento", .Exento, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
                FieldValues.Add(New CLS_FieldValues("Grabado", .Gravado, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.number))
            End With
            ' The row key comes from the entity itself, so an object loaded with GetEntityObject
            ' carries the right Id forward.
            Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldValues, Nothing, EntityObject.Id, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.Update: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

    ''' <summary>
    ''' Hides rows instead of removing them by negating num_doc, e.g. 15 becomes -15, which the
    ''' num_doc &gt; 0 filters then exclude. The match is on IdProcedimiento, so every active
    ''' concept tied to that procedure number is hidden in one statement.
    ''' </summary>
    Public Function Delete(Id As Integer) As Integer
        Try
            Dim HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' The num_doc > 0 guard means running it again leaves already negated rows alone
            ' instead of flipping them back to positive.
            PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("Update {0} set Num_Doc = Num_Doc * -1 where num_doc > 0 and IdProcedimiento = {1}", HeaderTableName, Id.ToString), [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.Update: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes Cap1, Cap2, Cap3 and Total on every active row of every type in one statement; Orden,
    ''' Exento and Gravado keep their values.
    ''' </summary>
    Public Function ResetCalculo() As Integer
        Try
            Dim HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("Update {0} set Cap1 = 0, Cap2 = 0, Cap3 = 0, Total = 0 where num_doc > 0 ", HeaderTableName), [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim ErrorMessage As String = String.Format("CLS_ConseptosCalculoDAL.ResetCalculo: {0}", ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function


    ''' <summary>
    ''' Makes room at a row's position by moving all other rows of the same TipoCalculo with Orden
    ''' greater than or equal to it one step down. For example, if the target has Orden 3 and others
    ''' hold 3, 4 and 5, those become 4, 5 and 6 while the target keeps 3. It returns
    ''' ExecuteNonQuery's result.
    ''' </summary>
    Public Function ReOrdenar(Id As Integer) As Integer
        Try
            Dim ConceptosCalculoInfo As New CLS_ConceptosCalculoInfo
            ' Reads the target's current Orden and TipoCalculo. If the Id is not found, the blank
            ' object gives 0 and 0, so the update then applies to type 0 rows with Orden 0 or
            ' more.
            ConceptosCalculoInfo = Me.GetEntityObject(Id)
            Dim HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' num_doc <> Id keeps the target out of the shift. There is no num_doc > 0 test here,
            ' so hidden rows of that type are renumbered too.
            Return PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("Update {0} set Orden = Orden + 1 where num_doc <> {1} and Orden >= {2} and TipoCalculo = {3} ", HeaderTableName, Id.ToString, ConceptosCalculoInfo.Orden.ToString, ConceptosCalculoInfo.TipoCalculo.ToString), [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
        End Try
    End Function

End Class
End Namespace
