' Reads, writes, soft-deletes and reorders the calculation-concept records kept in the header
' table of the "Nom_ConceptosCalculo" book, building SQL as strings and running it through
' SqlHelper. Each method resolves the physical header table name at call time with
' GetHeaderTableName, so no table name is held between calls. A row counts as live only while
' NUM_DOC is positive: Delete negates NUM_DOC, and every read filters on NUM_DOC > 0 except the
' lookup by Id. Reads map database nulls to empty text or zero, while Insert and Update hand typed
' field lists to the book functions. Most methods log the error to the console and rethrow it
' prefixed with the method name.
Imports LORVAVEX.EVRERA.DataAccess
Imports GarreVel.EntityObjects
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK

Namespace DataLayer
	Public Class CLS_ConseptosCalculoDAL

		''' <summary>
		''' The other names are built by concatenation, so SubSetName is
		''' "SubSet-Nom_ConceptosCalculo", HeaderTableName is "Nom_ConceptosCalculoENC" and
		''' DetailTableName is "Nom_ConceptosCalculoDET"; within this class the queries resolve the
		''' table through GetHeaderTableName instead.
		''' </summary>
		Public Const BookName As String = "Nom_ConceptosCalculo"
		Public Const SubSetName As String = "SubSet-" + BookName
		Public Const HeaderTableName As String = BookName + "ENC"
		Public Const DetailTableName As String = BookName + "DET"

        ''' <summary>
        ''' Finds the live concept that matches both Clave and TipoCalculo and maps only the first
        ''' row if several match; when nothing matches it returns a freshly constructed entity
        ''' rather than Nothing.
        ''' </summary>
        Public Function GetEntityObject(ConceptoCalculoInfo As CLS_ConceptosCalculoInfo) As CLS_ConceptosCalculoInfo
            Try

                Dim HeadTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Clave is quoted with single quotes doubled, so O'Neil becomes 'O''Neil';
                ' TipoCalculo goes in unquoted as a number.
                Dim SQL As String = String.Format("Select * from {0} where NUM_DOC > 0 and clave = '{1}' and TipoCalculo = {2}", HeadTab, Replace(ConceptoCalculoInfo.Clave, "'", "''"), ConceptoCalculoInfo.TipoCalculo.ToString)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)

                Dim entidad As New CLS_ConceptosCalculoInfo
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' IIf evaluates both branches and returns Object, which is then converted
                        ' implicitly to each property's type; null text columns become "" and null
                        ' numeric columns become 0.
                        entidad.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                        entidad.Clave = IIf(IsDBNull(dt.Rows(0)("Clave")), "", dt.Rows(0)("Clave"))
                        entidad.Descripcion = IIf(IsDBNull(dt.Rows(0)("Descripcion")), "", dt.Rows(0)("Descripcion"))
                        entidad.Orden = IIf(IsDBNull(dt.Rows(0)("Orden")), 0, dt.Rows(0)("Orden"))
                        entidad.TipoCalculo = IIf(IsDBNull(dt.Rows(0)("TipoCalculo")), 0, dt.Rows(0)("TipoCalculo"))
                        entidad.IdProcedimiento = IIf(IsDBNull(dt.Rows(0)("IdProcedimiento")), 0, dt.Rows(0)("IdProcedimiento"))
                        entidad.Cap1 = IIf(IsDBNull(dt.Rows(0)("Cap1")), 0, dt.Rows(0)("Cap1"))
                        entidad.Cap2 = IIf(IsDBNull(dt.Rows(0)("Cap2")), 0, dt.Rows(0)("Cap2"))
                        entidad.Cap3 = IIf(IsDBNull(dt.Rows(0)("Cap3")), 0, dt.Rows(0)("Cap3"))
                        entidad.Total = IIf(IsDBNull(dt.Rows(0)("Total")), 0, dt.Rows(0)("Total"))
                        entidad.Exento = IIf(IsDBNull(dt.Rows(0)("Exento")), 0, dt.Rows(0)("Exento"))
                        ' The table column is spelled Grabado while the property is Gravado; every
                        ' read and write in this class keeps that pairing.
                        entidad.Gravado = IIf(IsDBNull(dt.Rows(0)("Grabado")), 0, dt.Rows(0)("Grabado"))
                    End If
                End If
                Return entidad

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Matches NUM_DOC exactly with no positive filter, so a negated Id such as -7 still finds
        ''' a soft-deleted row; ReOrdenar relies on this lookup to learn a row's current Orden and
        ''' TipoCalculo.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_ConceptosCalculoInfo
            Try

                Dim HeadTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim SQL As String = String.Format("Select * from {0} where NUM_DOC = {1}", HeadTab, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)

                Dim entidad As New CLS_ConceptosCalculoInfo
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        entidad.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                        entidad.Clave = IIf(IsDBNull(dt.Rows(0)("Clave")), "", dt.Rows(0)("Clave"))
                        entidad.Descripcion = IIf(IsDBNull(dt.Rows(0)("Descripcion")), "", dt.Rows(0)("Descripcion"))
                        entidad.Orden = IIf(IsDBNull(dt.Rows(0)("Orden")), 0, dt.Rows(0)("Orden"))
                        entidad.TipoCalculo = IIf(IsDBNull(dt.Rows(0)("TipoCalculo")), 0, dt.Rows(0)("TipoCalculo"))
                        entidad.IdProcedimiento = IIf(IsDBNull(dt.Rows(0)("IdProcedimiento")), 0, dt.Rows(0)("IdProcedimiento"))
                        entidad.Cap1 = IIf(IsDBNull(dt.Rows(0)("Cap1")), 0, dt.Rows(0)("Cap1"))
                        entidad.Cap2 = IIf(IsDBNull(dt.Rows(0)("Cap2")), 0, dt.Rows(0)("Cap2"))
                        entidad.Cap3 = IIf(IsDBNull(dt.Rows(0)("Cap3")), 0, dt.Rows(0)("Cap3"))
                        entidad.Total = IIf(IsDBNull(dt.Rows(0)("Total")), 0, dt.Rows(0)("Total"))
                        entidad.Exento = IIf(IsDBNull(dt.Rows(0)("Exento")), 0, dt.Rows(0)("Exento"))
                        entidad.Gravado = IIf(IsDBNull(dt.Rows(0)("Grabado")), 0, dt.Rows(0)("Grabado"))
                    End If
                End If
                Return entidad

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' With TipoCalculo above zero only that type is returned; zero or a negative value returns
        ''' live concepts of every type, all sorted by Orden, and no rows gives an empty list.
        ''' </summary>
        Public Function GetConceptosCalculo(TipoCalculo As Double) As List(Of CLS_ConceptosCalculoInfo)
            Try

                Dim HeadTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim SQL As String
                If TipoCalculo > 0 Then
                    SQL = String.Format("Select * from {0} where NUM_DOC > 0 and TipoCalculo = {1} order by orden", HeadTab, TipoCalculo.ToString)
                Else
                    SQL = String.Format("Select * from {0} where NUM_DOC > 0 order by orden", HeadTab)
                End If
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)

                Dim entidades As New List(Of CLS_ConceptosCalculoInfo)
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        For Each Item As DataRow In dt.Rows
                            ' A new entity is created per row so each list element is independent;
                            ' the field mapping mirrors the single-row lookups above.
                            Dim entidad As New CLS_ConceptosCalculoInfo
                            entidad.Id = IIf(IsDBNull(Item("num_doc")), "", Item("num_doc"))
                            entidad.Clave = IIf(IsDBNull(Item("Clave")), "", Item("Clave"))
                            entidad.Descripcion = IIf(IsDBNull(Item("Descripcion")), "", Item("Descripcion"))
                            entidad.Orden = IIf(IsDBNull(Item("Orden")), 0, Item("Orden"))
                            entidad.TipoCalculo = IIf(IsDBNull(Item("TipoCalculo")), 0, Item("TipoCalculo"))
                            entidad.IdProcedimiento = IIf(IsDBNull(Item("IdProcedimiento")), 0, Item("IdProcedimiento"))
                            entidad.Cap1 = IIf(IsDBNull(Item("Cap1")), 0, Item("Cap1"))
                            entidad.Cap2 = IIf(IsDBNull(Item("Cap2")), 0, Item("Cap2"))
                            entidad.Cap3 = IIf(IsDBNull(Item("Cap3")), 0, Item("Cap3"))
                            entidad.Total = IIf(IsDBNull(Item("Total")), 0, Item("Total"))
                            entidad.Exento = IIf(IsDBNull(Item("Exento")), 0, Item("Exento"))
                            entidad.Gravado = IIf(IsDBNull(Item("Grabado")), 0, Item("Grabado"))

                            entidades.Add(entidad)
                        Next
                    End If
                End If
                Return entidades

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.GetConceptosCalculo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns the raw DataTable instead of entities, adding the procedure's Code, Name,
        ''' Description and StoredProcedure from the ProceduresDb header table.
        ''' </summary>
        Public Function GetConceptosCalculoDT(TipoCalculo As Double) As DataTable
            Try

                Dim HeadTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim ProcedureTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName("ProceduresDb", CONFIG.SystemConnectionString)
                Dim SQL As String
                Dim wTipoCalculo As String = ""
                If TipoCalculo > 0 Then
                    ' The fragment starts with AND because it is appended after the fixed
                    ' where(A.num_doc > 0) condition; for TipoCalculo 3 it reads "AND TipoCalculo
                    ' = 3".
                    wTipoCalculo = String.Format("AND TipoCalculo = {0}", (TipoCalculo.ToString.Trim))
                Else
                    wTipoCalculo = ""
                End If
                ' The LEFT OUTER JOIN keeps concepts whose IdProcedimiento has no matching
                ' procedure, leaving the B columns null; rows sort by TipoCalculo first, then
                ' Orden.
                SQL = String.Format("SELECT A.Num_Doc,A.Clave, A.Descripcion, A.Orden, A.TipoCalculo, A.IdProcedimiento, B.Code, B.Name, B.Description, B.StoredProcedure " +
                                    "FROM {0} A LEFT OUTER JOIN {1} B ON A.IdProcedimiento = B.NUM_DOC where(A.num_doc > 0) {2} " +
                                    "order by A.TipoCalculo, A.Orden ", HeadTab, ProcedureTab, wTipoCalculo)

                Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)

                Return dt

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.GetConceptosCalculo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns the highest Orden among live concepts of one calculation type, counting only
        ''' rows with NUM_DOC above zero.
        ''' </summary>
        Public Function GetMaxOrden(TipoCalculo As Double) As Integer
            Try

                Dim HeadTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Any failure while running the query or converting its scalar result to Integer
                ' is caught here and returns 0, so the outer handler only sees errors from
                ' resolving the table name.
                Try
                    Dim SQL As String = String.Format("SELECT max(Orden) FROM {0} A where(A.num_doc > 0) and TipoCalculo = {1} ", HeadTab, TipoCalculo)

                    Dim max As Integer = SqlHelper.ExecuteScalar(SQL, CONFIG.SystemConnectionString)
                    Return max
                Catch ex As Exception
                    Return 0
                End Try


            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.GetConceptosCalculo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function


        ''' <summary>
        ''' Sends every stored column except the document number and returns whatever InsertinBook
        ''' returns; a Nothing argument is rejected before any field is read.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_ConceptosCalculoInfo) As Integer
			Try
				If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")
				With EntityObject
					Dim Campos As New List(Of CLS_FieldValues)
					With EntityObject
					    ' Text and numeric fields are tagged by FieldType, which the book
					    ' functions use to format each value; Grabado is written from the Gravado
					    ' property.
					    Campos.Add(New CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.ftText))
					    Campos.Add(New CLS_FieldValues("Descripcion", .Descripcion, ModEnums.FieldType.ftText))
					    Campos.Add(New CLS_FieldValues("Orden", .Orden, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("TipoCalculo", .TipoCalculo, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("IdProcedimiento", .IdProcedimiento, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Cap1", .Cap1, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Cap2", .Cap2, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Cap3", .Cap3, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Total", .Total, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Exento", .Exento, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Grabado", .Gravado, ModEnums.FieldType.ftNumeric))


					End With
                    Return Functions.InsertinBook(BookName, Campos, Nothing, CONFIG.SystemConnectionString)
				End With
			Catch ex As Exception
				Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.Insert: {0}", ex.Message)
				Console.WriteLine(msg)
				Throw New Exception(msg)
			End Try
		End Function

		''' <summary>
		''' Writes the same eleven columns as Insert, so both field lists must change together when
		''' a column is added.
		''' </summary>
		Public Function Update(EntityObject As CLS_ConceptosCalculoInfo) As Integer
			Try
				If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")
				With EntityObject
					Dim Campos As New List(Of CLS_FieldValues)
					With EntityObject
					    Campos.Add(New CLS_FieldValues("Clave", .Clave, ModEnums.FieldType.ftText))
					    Campos.Add(New CLS_FieldValues("Descripcion", .Descripcion, ModEnums.FieldType.ftText))
					    Campos.Add(New CLS_FieldValues("Orden", .Orden, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("TipoCalculo", .TipoCalculo, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("IdProcedimiento", .IdProcedimiento, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Cap1", .Cap1, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Cap2", .Cap2, ModEnums.FieldType.ftNumeric))
					    Campos.Add(New CLS_FieldValues("Cap3", .Cap3, ModEnums.FieldType.ftNumeric))

                        Campos.Add(New CLS_FieldValues("Total", .Total, ModEnums.FieldType.ftNumeric))
                        Campos.Add(New CLS_FieldValues("Exento", .Exento, ModEnums.FieldType.ftNumeric))
                        Campos.Add(New CLS_FieldValues("Grabado", .Gravado, ModEnums.FieldType.ftNumeric))
					End With
                    ' The row to change is identified by the entity's Id, passed separately from
                    ' the field list.
                    Return Functions.UpdateinBook(BookName, Campos, Nothing, .Id, CONFIG.SystemConnectionString)
				End With
			Catch ex As Exception
				Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.Update: {0}", ex.Message)
				Console.WriteLine(msg)
				Throw New Exception(msg)
			End Try
		End Function

        ''' <summary>
        ''' Soft-deletes by negating Num_Doc, so a row with 7 becomes -7 and drops out of every
        ''' NUM_DOC &gt; 0 filter; the num_doc &gt; 0 condition keeps already deleted rows from
        ''' being flipped back to positive.
        ''' </summary>
        Public Function Delete(Id As Integer) As Integer
            Try

                Dim HeadTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

                ' The match is on IdProcedimiento equal to Id, so every live concept linked to
                ' that procedure is marked deleted in one statement.
                Dim SQL As String = String.Format("Update {0} set Num_Doc = Num_Doc * -1 where num_doc > 0 and IdProcedimiento = {1}", HeadTab, Id.ToString)
                Dim ra As Integer = SqlHelper.ExecuteNonQuery(SQL, CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Clears Cap1, Cap2, Cap3 and Total on every live concept across all calculation types;
        ''' Exento and Grabado are left as they are.
        ''' </summary>
        Public Function ResetCalculo() As Integer
            Try

                Dim HeadTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

                Dim SQL As String = String.Format("Update {0} set Cap1 = 0, Cap2 = 0, Cap3 = 0, Total = 0 where num_doc > 0 ", HeadTab)
                Dim ra As Integer = SqlHelper.ExecuteNonQuery(SQL, CONFIG.SystemConnectionString)

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ConseptosCalculoDAL.ResetCalculo: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Opens room at a concept's position by moving every other row of the same TipoCalculo
        ''' whose Orden is at least its own down one place, and returns the affected row count.
        ''' </summary>
        Public Function ReOrdenar(Id As Integer) As Integer
            Try
                Dim ConceptoCalculoActual As New CLS_ConceptosCalculoInfo
                ' The concept's current Orden and TipoCalculo, loaded here, decide which rows the
                ' update below shifts.
                ConceptoCalculoActual = GetEntityObject(Id)

                Dim HeadTab As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Excluding the concept itself keeps its own position fixed; for example, with the
                ' concept at Orden 3 and others at 3, 4 and 5, the others become 4, 5 and 6.
                Dim SQL As String = String.Format("Update {0} set Orden = Orden + 1 where num_doc <> {1} and Orden >= {2} and TipoCalculo = {3} ", HeadTab, Id.ToString, ConceptoCalculoActual.Orden.ToString, ConceptoCalculoActual.TipoCalculo.ToString)
                Dim ra As Integer = SqlHelper.ExecuteNonQuery(SQL, CONFIG.SystemConnectionString)
                Return ra
            Catch ex As Exception

            End Try
        End Function

	End Class
End Namespace
