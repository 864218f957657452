' Reads, inserts and updates monthly accumulated records kept in book-based storage, and prepares
' and queries a temporary "_TMP" copy of that book for an import. Every method looks up its
' physical table names at run time from a book name, through Functions or CLS_MAESTRA, using the
' instance's ConnectionString. GetEntityObject maps the first header row found for a document
' number into a CLS_Acum_M_Espirit_INFO. Insert and Update flatten the same entity into an ordered
' list of CLS_FieldValues and hand it to the book routines. TrucateBookTmpAcum empties the
' temporary book and resets its counter, and GetAcumEspirit fills a query template with the
' resolved names and filters.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Misc
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports System.Data.SqlClient

Namespace DataLayer
    Public Class CLS_Acum_M_Espirit_DAL
        ''' <summary>
        ''' Book key that the methods pass to the table-name lookups; appending "_TMP" gives the
        ''' temporary book, so "Acumulados Mensual" becomes "Acumulados Mensual_TMP".
        ''' </summary>
        Public Const BookName As String = "Acumulados Mensual"
        Public Const BookNameNomina As String = "Acumulados Mensual TMP Nomina"
        Public Const SubSetName As String = "SubSet-Acumulados Mensual"

        Public Const HeaderTableNameNomina As String = "dbTrabAcum_M_TMP"
        Public Const DetailTableNameNomina As String = "dbTrabAcum_M_det_TMP"

        Private m_ConnectionString As String
        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' The backing field is still Nothing when this runs, so the check always passes and every
        ''' instance built this way uses CONFIG.SystemConnectionString.
        ''' </summary>
        Public Sub New()
            If String.IsNullOrWhiteSpace(Me.ConnectionString) Then
                Me.ConnectionString = CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' The given string is stored as is, with no fallback, so an empty value is kept and only
        ''' fails when a query runs.
        ''' </summary>
        Public Sub New(ByVal Connection As String)
            Me.ConnectionString = Connection
        End Sub

        ''' <summary>
        ''' Returns a new entity in every non-failing case, never Nothing; when no row matches,
        ''' every property keeps the default of CLS_Acum_M_Espirit_INFO, and only the first matching
        ''' row is read.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_Acum_M_Espirit_INFO
            Try
                Dim TableNameHead As String = Functions.GetHeaderTableName(BookName, Me.ConnectionString)
                Dim TableNameDet As String = Functions.GetDetailTableName(BookName, Me.ConnectionString)
                ' Id is an Integer, so it is formatted as plain digits, for example 57 gives
                ' "where num_doc = 57" against the resolved header table.
                Dim SQlstring As String = String.Format("Select * from {0} where num_doc = {1}", TableNameHead, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQlstring, Me.ConnectionString)
                Dim dr As New CLS_Acum_M_Espirit_INFO()
                ' A Nothing or empty DataTable skips all mapping and falls through to return the
                ' default entity.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Each column read turns DBNull into an empty string, and the resulting Object
                    ' is assigned through implicit late-bound conversion into the property's own
                    ' type.
                    dr.Id = CInt(IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc")))
                    dr.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0).Item("CLAVE_TRABAJADOR")), "", dt.Rows(0).Item("CLAVE_TRABAJADOR"))
                    dr.ClaveConcepto = IIf(IsDBNull(dt.Rows(0).Item("CLAVE_CONCEPTO")), "", dt.Rows(0).Item("CLAVE_CONCEPTO"))
                    dr.ANIO = IIf(IsDBNull(dt.Rows(0).Item("ANIO")), "", dt.Rows(0).Item("ANIO"))
                    dr.Enero = IIf(IsDBNull(dt.Rows(0).Item("Enero")), "", dt.Rows(0).Item("Enero"))
                    dr.Febrero = IIf(IsDBNull(dt.Rows(0).Item("Febrero")), "", dt.Rows(0).Item("Febrero"))
                    dr.Marzo = IIf(IsDBNull(dt.Rows(0).Item("Marzo")), "", dt.Rows(0).Item("Marzo"))
                    dr.Abril = IIf(IsDBNull(dt.Rows(0).Item("Abril")), "", dt.Rows(0).Item("Abril"))
                    dr.Mayo = IIf(IsDBNull(dt.Rows(0).Item("Mayo")), "", dt.Rows(0).Item("Mayo"))
                    dr.Junio = IIf(IsDBNull(dt.Rows(0).Item("Junio")), "", dt.Rows(0).Item("Junio"))
                    dr.Julio = IIf(IsDBNull(dt.Rows(0).Item("Julio")), "", dt.Rows(0).Item("Julio"))
                    dr.Agosto = IIf(IsDBNull(dt.Rows(0).Item("Agosto")), "", dt.Rows(0).Item("Agosto"))
                    dr.Septiembre = IIf(IsDBNull(dt.Rows(0).Item("Septiembre")), "", dt.Rows(0).Item("Septiembre"))
                    dr.Octubre = IIf(IsDBNull(dt.Rows(0).Item("Octubre")), "", dt.Rows(0).Item("Octubre"))
                    dr.Noviembre = IIf(IsDBNull(dt.Rows(0).Item("Noviembre")), "", dt.Rows(0).Item("Noviembre"))
                    dr.Diciembre = IIf(IsDBNull(dt.Rows(0).Item("Diciembre")), "", dt.Rows(0).Item("Diciembre"))

                    ' The company, description, type, RFC and SAT reference columns follow the
                    ' same DBNull-to-empty-string rule as the month columns above.
                    dr.clave_empresa = IIf(IsDBNull(dt.Rows(0).Item("clave_empresa")), "", dt.Rows(0).Item("clave_empresa"))
                    dr.DESCRIPCION = IIf(IsDBNull(dt.Rows(0).Item("DESCRIPCION")), "", dt.Rows(0).Item("DESCRIPCION"))
                    dr.TIPO = IIf(IsDBNull(dt.Rows(0).Item("TIPO")), "", dt.Rows(0).Item("TIPO"))
                    dr.RFC_EMPRESA = IIf(IsDBNull(dt.Rows(0).Item("RFC_EMPRESA")), "", dt.Rows(0).Item("RFC_EMPRESA"))
                    dr.RFC_TRABAJADOR = IIf(IsDBNull(dt.Rows(0).Item("RFC_TRABAJADOR")), "", dt.Rows(0).Item("RFC_TRABAJADOR"))
                    dr.REFERENCIA_SAT = IIf(IsDBNull(dt.Rows(0).Item("REFERENCIA_SAT")), "", dt.Rows(0).Item("REFERENCIA_SAT"))

                End If
                Return dr
            Catch ex As Exception
                Dim sMsg As String = String.Format("CLS_AcumuladosMensualActualizadoDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function
        ''' <summary>
        ''' Returns whatever InsertinBook returns for the new record; the entity's Id is not sent,
        ''' only the column values listed below.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_Acum_M_Espirit_INFO) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        ' The order and the FieldType tags here match the list built in Update, so
                        ' a column added to one should be added to the other in the same position.
                        Dim oCollectionValue As New List(Of CLS_FieldValues)

                        With EntityObject
                            ' CLAVE_TRABAJADOR is tagged Catalogo, the year and the twelve months
                            ' Numerico, and the rest Texto; each tag travels with its value to the
                            ' book routine.
                            oCollectionValue.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, ModEnums.FieldType.Catalogo))
                            oCollectionValue.Add(New CLS_FieldValues("CLAVE_CONCEPTO", .ClaveConcepto, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("ANIO", .ANIO, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Enero", .Enero, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Febrero", .Febrero, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Marzo", .Marzo, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Abril", .Abril, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Mayo", .Mayo, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Junio", .Junio, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Julio", .Julio, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Agosto", .Agosto, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Septiembre", .Septiembre, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Octubre", .Octubre, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Noviembre", .Noviembre, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Diciembre", .Diciembre, ModEnums.FieldType.Numerico))

                            oCollectionValue.Add(New CLS_FieldValues("clave_empresa", .clave_empresa, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("DESCRIPCION", .DESCRIPCION, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("TIPO", .TIPO, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("RFC_EMPRESA", .RFC_EMPRESA, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("RFC_TRABAJADOR", .RFC_TRABAJADOR, ModEnums.FieldType.Texto))

                            oCollectionValue.Add(New CLS_FieldValues("REFERENCIA_SAT", .REFERENCIA_SAT, ModEnums.FieldType.Texto))
                        End With
                        ' The third argument is passed as Nothing, so only this field list goes
                        ' into the book.
                        Return Functions.InsertinBook(BookName, oCollectionValue, Nothing, Me.ConnectionString)
                    End With
                End If
                ' Reached only when EntityObject is Nothing; the catch below then wraps it, so the
                ' caller sees "CLS_AcumuladosMensualActualizadoINFO.Insert: No recibí un parámetro
                ' valido para Acumulados Mensual TMP."
                Throw New Exception("No recibí un parámetro valido para Acumulados Mensual TMP.")
            Catch ex As Exception
                Dim sMsg As String = String.Format("CLS_AcumuladosMensualActualizadoINFO.Insert: {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

        ''' <summary>
        ''' Sends the same field list as Insert and uses the entity's Id only to choose which record
        ''' UpdateinBook changes; returns that routine's result.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_Acum_M_Espirit_INFO) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim oCollectionValue As New List(Of CLS_FieldValues)

                        With EntityObject
                            oCollectionValue.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, ModEnums.FieldType.Catalogo))
                            oCollectionValue.Add(New CLS_FieldValues("CLAVE_CONCEPTO", .ClaveConcepto, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("ANIO", .ANIO, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Enero", .Enero, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Febrero", .Febrero, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Marzo", .Marzo, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Abril", .Abril, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Mayo", .Mayo, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Junio", .Junio, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Julio", .Julio, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Agosto", .Agosto, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Septiembre", .Septiembre, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Octubre", .Octubre, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Noviembre", .Noviembre, ModEnums.FieldType.Numerico))
                            oCollectionValue.Add(New CLS_FieldValues("Diciembre", .Diciembre, ModEnums.FieldType.Numerico))

                            oCollectionValue.Add(New CLS_FieldValues("clave_empresa", .clave_empresa, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("DESCRIPCION", .DESCRIPCION, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("TIPO", .TIPO, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("RFC_EMPRESA", .RFC_EMPRESA, ModEnums.FieldType.Texto))
                            oCollectionValue.Add(New CLS_FieldValues("RFC_TRABAJADOR", .RFC_TRABAJADOR, ModEnums.FieldType.Texto))

                            oCollectionValue.Add(New CLS_FieldValues("REFERENCIA_SAT", .REFERENCIA_SAT, ModEnums.FieldType.Texto))
                        End With
                        ' .Id comes from the outer With block on EntityObject, which is the same
                        ' object as the inner one.
                        Return Functions.UpdateinBook(BookName, oCollectionValue, Nothing, .Id, Me.ConnectionString)
                    End With
                End If
                ' A Nothing entity ends here and reaches the caller prefixed with
                ' "CLS_AcumuladosMensualActualizadoDAL.Update: ".
                Throw New Exception("No recibí un parámetro valido para Acumulados Mensual TMP.")
            Catch ex As Exception
                Dim sMsg As String = String.Format("CLS_AcumuladosMensualActualizadoDAL.Update: {0}", ex.Message)
                Console.WriteLine(sMsg)
                Throw New Exception(sMsg)
            End Try
        End Function

        ''' <summary>
        ''' Empties the header table of the "_TMP" book and sets FOL_ACT back to 1 for the
        ''' DBCONF_BLOQ row whose DES_BLOQ is that book's name, sending both statements to the
        ''' server in a single batch.
        ''' </summary>
        Public Sub TrucateBookTmpAcum()
            Try
                ' CLS_MAESTRA is given this instance's connection string before its
                ' GetHeaderTableName is called for the temporary book.
                Dim oBook As New CLS_MAESTRA() With {.ConnectionString = Me.ConnectionString}
                Dim SqlString As String = String.Empty
                ' The trailing space keeps the TRUNCATE statement apart from the UPDATE that is
                ' appended right after it.
                SqlString += String.Format("TRUNCATE TABLE {0} ", oBook.GetHeaderTableName(String.Format("{0}_TMP", BookName)))
                SqlString += String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", String.Format("{0}_TMP", BookName))
                SqlHelper.ExecuteNonQuery(SqlString, Me.ConnectionString)
            Catch ex As Exception
                ' Unlike the methods above, nothing is written to the console; the failure is only
                ' rethrown with a "TrucateBookAcum:" prefix.
                Throw New Exception(String.Format("TrucateBookAcum:{0}", ex.Message))
            End Try
        End Sub
        ''' <summary>
        ''' Builds the query by plain text substitution into a resource template; TypeImport is
        ''' trimmed and upper-cased first, so " catalogoSat " still selects the SAT-concepts
        ''' template.
        ''' </summary>
        Public Function GetAcumEspirit(ByVal RFC As String, ByVal Year As Integer, ByVal Meses As String, ByVal TypeImport As String) As DataTable
            Try
                ' The temporary book, the conditions book and the concept-rules book are each
                ' resolved to real table names, which replace fixed placeholder names in the
                ' template.
                Dim TableName As String = Functions.GetHeaderTableName(String.Format("{0}_TMP", BookName),
                                                                       Me.ConnectionString)
                Dim TableNameCond As String = Functions.GetHeaderTableName("Condicionales para consultar",
                                                                       Me.ConnectionString)

                Dim TableNameHead As String = Functions.GetHeaderTableName("Reglas conceptos",
                                                                       Me.ConnectionString)
                Dim TableNameDet As String = Functions.GetDetailTableName("Reglas conceptos",
                                                                       Me.ConnectionString)

                Dim sqlString As String = String.Empty
                If TypeImport.Trim().ToUpper() <> "CATALOGOSAT" Then

                    ' RFC is trimmed and has its single quotes doubled, so "AB'C " becomes
                    ' "AB''C"; Year is inserted as its digits and Meses verbatim.
                    ' "dbRulesConceptsDet" must be replaced before "dbRulesConcepts", because the
                    ' shorter name is a prefix of the longer one and would otherwise leave the
                    ' header name followed by "Det".
                    sqlString = My.Resources.Acum_Mensual_Migracion_Espirit.ToString.Replace("@CLAVE_EMPRESA", RFC.Trim().Replace("'", "''")).Replace("@YEAR", Year).Replace("dbRulesConceptsDet", TableNameDet).Replace("dbRulesConcepts", TableNameHead).Replace("dbAcum_M_Espirit", TableName).Replace("TRABACUM_M_CONSULT", TableNameCond).Replace("@MESES", Meses)
                Else
                    ' The SAT-concepts template gets no rule-table substitution; only the company,
                    ' year, temporary table, conditions table and months placeholders are filled.
                    sqlString = My.Resources.Acum_Mensual_Migracion_Espirit_ConceptosSAT.ToString.Replace("@CLAVE_EMPRESA", RFC.Trim().Replace("'", "''")).Replace("@YEAR", Year).Replace("dbAcum_M_Espirit", TableName).Replace("TRABACUM_M_CONSULT", TableNameCond).Replace("@MESES", Meses)
                End If
                ' The finished text runs as one command, and its result set is returned to the
                ' caller as a DataTable.
                Return SqlHelper.ExecuteDatatable(sqlString.ToString(), Me.ConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("GetAcumEspirit:{0}", ex.Message))
            End Try
        End Function

    End Class
End Namespace
