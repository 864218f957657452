' Reads, inserts and updates records of the "Acumulados Mensual" book, and prepares its "_TMP"
' table and queries against it. Every method uses the instance's ConnectionString, which the
' constructors set. Physical table names are looked up from logical book names on each call rather
' than stored. GetEntityObject copies one header row into a CLS_Acum_M_Espirit_INFO. Insert and
' Update send the same ordered name/value/type list to the book functions. TrucateBookTmpAcum
' empties the "_TMP" table, and GetAcumEspirit fills an embedded SQL template with table names and
' parameters and runs it.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_Acum_M_Espirit_DAL
    ''' <summary>
    ''' Logical book name. GetEntityObject, Insert and Update resolve it directly;
    ''' TrucateBookTmpAcum and GetAcumEspirit append "_TMP" to it, giving "Acumulados Mensual_TMP".
    ''' </summary>
    Public Const BookName As String = "Acumulados Mensual"
    Public Const BookNameNomina As String = "Acumulados Mensual TMP Nomina"
    Public Const SubSetName As String = "SubSet-Acumulados Mensual"
    Public Const HeaderTableNameNomina As String = "dbTrabAcum_M_TMP"
    Public Const DetailTableNameNomina As String = "dbTrabAcum_M_det_TMP"

    ''' <summary>
    ''' Every query and book call in this class runs against this value, so changing it after
    ''' construction redirects all later calls.
    ''' </summary>
    Public Property ConnectionString As String
    Public Sub New()
        ' On a new instance nothing has assigned the property yet, so this check passes and the
        ' configured system connection string is used.
        If String.IsNullOrWhiteSpace(Me.ConnectionString) Then
            Me.ConnectionString = CONFIG.SystemConnectionString
        End If
    End Sub

    ''' <summary>
    ''' The given value is stored as is, with no fallback to the configured connection when it is
    ''' empty or Nothing.
    ''' </summary>
    Public Sub New(Connection As String)
        Me.ConnectionString = Connection
    End Sub

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_Acum_M_Espirit_INFO
        Try
            Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, Me.ConnectionString)
            Dim DetailTable As String = Functions.GetDetailTableName(BookName, Me.ConnectionString)
            Dim dt As DataTable

            ' Id is an Integer, so it is written into the SQL as plain digits; for example, Id 15
            ' against table T gives "Select * from T where num_doc = 15".
            dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id), Me.ConnectionString)

            ' When no row matches, the method returns this empty entity rather than Nothing, so
            ' callers cannot rely on a null check to detect a missing record.
            Dim resultEnt As New CLS_Acum_M_Espirit_INFO

            If (dt IsNot Nothing) Then
                If dt.Rows.Count > 0 Then
                    With resultEnt
                        ' Only the first row is read. Each column that holds DBNull is replaced by
                        ' an empty string before it is assigned to the matching property.
                        .Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                        .ClaveTrabajador = IIf(IsDBNull(dt.Rows(0).Item("CLAVE_TRABAJADOR")), "", dt.Rows(0).Item("CLAVE_TRABAJADOR"))
                        .ClaveConcepto = IIf(IsDBNull(dt.Rows(0).Item("CLAVE_CONCEPTO")), "", dt.Rows(0).Item("CLAVE_CONCEPTO"))
                        .ANIO = IIf(IsDBNull(dt.Rows(0).Item("ANIO")), "", dt.Rows(0).Item("ANIO"))
                        .Enero = IIf(IsDBNull(dt.Rows(0).Item("Enero")), "", dt.Rows(0).Item("Enero"))
                        .Febrero = IIf(IsDBNull(dt.Rows(0).Item("Febrero")), "", dt.Rows(0).Item("Febrero"))
                        .Marzo = IIf(IsDBNull(dt.Rows(0).Item("Marzo")), "", dt.Rows(0).Item("Marzo"))
                        .Abril = IIf(IsDBNull(dt.Rows(0).Item("Abril")), "", dt.Rows(0).Item("Abril"))
                        .Mayo = IIf(IsDBNull(dt.Rows(0).Item("Mayo")), "", dt.Rows(0).Item("Mayo"))
                        .Junio = IIf(IsDBNull(dt.Rows(0).Item("Junio")), "", dt.Rows(0).Item("Junio"))
                        .Julio = IIf(IsDBNull(dt.Rows(0).Item("Julio")), "", dt.Rows(0).Item("Julio"))
                        .Agosto = IIf(IsDBNull(dt.Rows(0).Item("Agosto")), "", dt.Rows(0).Item("Agosto"))
                        .Septiembre = IIf(IsDBNull(dt.Rows(0).Item("Septiembre")), "", dt.Rows(0).Item("Septiembre"))
                        .Octubre = IIf(IsDBNull(dt.Rows(0).Item("Octubre")), "", dt.Rows(0).Item("Octubre"))
                        .Noviembre = IIf(IsDBNull(dt.Rows(0).Item("Noviembre")), "", dt.Rows(0).Item("Noviembre"))
                        .Diciembre = IIf(IsDBNull(dt.Rows(0).Item("Diciembre")), "", dt.Rows(0).Item("Diciembre"))
                        .clave_empresa = IIf(IsDBNull(dt.Rows(0).Item("clave_empresa")), "", dt.Rows(0).Item("clave_empresa"))
                        .DESCRIPCION = IIf(IsDBNull(dt.Rows(0).Item("DESCRIPCION")), "", dt.Rows(0).Item("DESCRIPCION"))
                        .TIPO = IIf(IsDBNull(dt.Rows(0).Item("TIPO")), "", dt.Rows(0).Item("TIPO"))
                        .RFC_EMPRESA = IIf(IsDBNull(dt.Rows(0).Item("RFC_EMPRESA")), "", dt.Rows(0).Item("RFC_EMPRESA"))
                        .RFC_TRABAJADOR = IIf(IsDBNull(dt.Rows(0).Item("RFC_TRABAJADOR")), "", dt.Rows(0).Item("RFC_TRABAJADOR"))
                        .REFERENCIA_SAT = IIf(IsDBNull(dt.Rows(0).Item("REFERENCIA_SAT")), "", dt.Rows(0).Item("REFERENCIA_SAT"))
                    End With
                End If
            End If

            Return resultEnt

        Catch ex As Exception
            ' The failure is written to the console and rethrown as a new exception that carries
            ' only the prefixed message; the original exception and its stack trace are not kept.
            Dim message As String = String.Format("CLS_AcumuladosMensualActualizadoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    ''' <summary>
    ''' The entity's Id is not placed in the field list. The method returns whatever Integer
    ''' Functions.InsertinBook returns.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_Acum_M_Espirit_INFO) As Integer
        Try
            If (EntityObject IsNot Nothing) Then
                Dim FieldList As New List(Of CLS_FieldValues)

                With EntityObject
                    ' Each entry pairs a column name with a value and a FieldType, which tells the
                    ' book layer how to format that value. The month columns and ANIO are sent as
                    ' Numeric.
                    FieldList.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, FieldType.Text))
                    FieldList.Add(New CLS_FieldValues("CLAVE_CONCEPTO", .ClaveConcepto, FieldType.VarChar))
                    FieldList.Add(New CLS_FieldValues("ANIO", .ANIO, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Enero", .Enero, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Febrero", .Febrero, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Marzo", .Marzo, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Abril", .Abril, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Mayo", .Mayo, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Junio", .Junio, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Julio", .Julio, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Agosto", .Agosto, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Septiembre", .Septiembre, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Octubre", .Octubre, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Noviembre", .Noviembre, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("Diciembre", .Diciembre, FieldType.Numeric))
                    FieldList.Add(New CLS_FieldValues("clave_empresa", .clave_empresa, FieldType.VarChar))
                    FieldList.Add(New CLS_FieldValues("DESCRIPCION", .DESCRIPCION, FieldType.VarChar))
                    FieldList.Add(New CLS_FieldValues("TIPO", .TIPO, FieldType.VarChar))
                    FieldList.Add(New CLS_FieldValues("RFC_EMPRESA", .RFC_EMPRESA, FieldType.VarChar))
                    FieldList.Add(New CLS_FieldValues("RFC_TRABAJADOR", .RFC_TRABAJADOR, FieldType.VarChar))
                    FieldList.Add(New CLS_FieldValues("REFERENCIA_SAT", .REFERENCIA_SAT, FieldType.VarChar))
                End With

                Return Functions.InsertinBook(BookName, FieldList, Nothing, Me.ConnectionString)
            Else
                ' A Nothing argument lands in the Catch below, so the caller receives this text
                ' with the "Insert:" prefix.
                Throw New Exception("No recibí un parámetro valido para Acumulados Mensual TMP.")
            End If
        Catch ex As Exception
            Dim message As String = String.Format("CLS_AcumuladosMensualActualizadoINFO.Insert: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    ''' <summary>
    ''' Sends the same column list as Insert, but the target row is identified by the entity's Id.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_Acum_M_Espirit_INFO) As Integer
        Try
            If (EntityObject IsNot Nothing) Then
                With EntityObject
                    Dim FieldList As List(Of CLS_FieldValues)
                    FieldList = New List(Of CLS_FieldValues)
                    With EntityObject
                        FieldList.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, FieldType.Text))
                        FieldList.Add(New CLS_FieldValues("CLAVE_CONCEPTO", .ClaveConcepto, FieldType.VarChar))
                        FieldList.Add(New CLS_FieldValues("ANIO", .ANIO, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Enero", .Enero, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Febrero", .Febrero, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Marzo", .Marzo, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Abril", .Abril, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Mayo", .Mayo, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Junio", .Junio, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Julio", .Julio, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Agosto", .Agosto, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Septiembre", .Septiembre, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Octubre", .Octubre, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Noviembre", .Noviembre, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("Diciembre", .Diciembre, FieldType.Numeric))
                        FieldList.Add(New CLS_FieldValues("clave_empresa", .clave_empresa, FieldType.VarChar))
                        FieldList.Add(New CLS_FieldValues("DESCRIPCION", .DESCRIPCION, FieldType.VarChar))
                        FieldList.Add(New CLS_FieldValues("TIPO", .TIPO, FieldType.VarChar))
                        FieldList.Add(New CLS_FieldValues("RFC_EMPRESA", .RFC_EMPRESA, FieldType.VarChar))
                        FieldList.Add(New CLS_FieldValues("RFC_TRABAJADOR", .RFC_TRABAJADOR, FieldType.VarChar))
                        FieldList.Add(New CLS_FieldValues("REFERENCIA_SAT", .REFERENCIA_SAT, FieldType.VarChar))
                    End With

                    ' .Id binds to EntityObject.Id through the enclosing With block, and it is the
                    ' key passed to UpdateinBook.
                    Return Functions.UpdateinBook(BookName, FieldList, Nothing, .Id, Me.ConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para Acumulados Mensual TMP.")
            End If
        Catch ex As Exception
            Dim message As String = String.Format("CLS_AcumuladosMensualActualizadoDAL.Update: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    ''' <summary>
    ''' Empties the header table of the "_TMP" book and sets FOL_ACT back to 1 for that book's
    ''' DBCONF_BLOQ row, sending both statements in one command.
    ''' </summary>
    Public Sub TrucateBookTmpAcum()
        Try
            Dim LogErr As String = String.Empty
            ' The header table name here comes from CLS_MAESTRA, which receives this instance's
            ' connection string so that the lookup uses the same database.
            Dim dMaes = New CLS_MAESTRA With {.ConnectionString = Me.ConnectionString}
            ' The trailing space keeps this statement separate from the UPDATE that is appended to
            ' the same string next.
            LogErr = LogErr & String.Format("TRUNCATE TABLE {0} ", dMaes.GetHeaderTableName($"{BookName}_TMP"))
            ' The DES_BLOQ match uses the same "_TMP" book name as the truncated table, so the
            ' folio row that is reset belongs to that table.
            LogErr = LogErr & String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", $"{BookName}_TMP")
            SqlHelper.ExecuteNonQuery(LogErr, Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception($"TrucateBookAcum:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses one of two embedded SQL templates and fills its placeholders by plain text
    ''' replacement; Meses and the resolved table names are inserted without quoting or escaping.
    ''' </summary>
    Public Function GetAcumEspirit(ByVal RFC As String, ByVal Year As Integer, ByVal Meses As String, ByVal TypeImport As String) As DataTable
        Try
            Dim TableAcumMensual As String = Functions.GetHeaderTableName($"{BookName}_TMP", Me.ConnectionString)
            Dim TableConsult As String = Functions.GetHeaderTableName("Condicionales para consultar", Me.ConnectionString)
            Dim Table_RulesConcepts As String = Functions.GetHeaderTableName("Reglas conceptos", Me.ConnectionString)
            Dim TableDet_RulesConcepts As String = Functions.GetDetailTableName("Reglas conceptos", Me.ConnectionString)
            Dim SQLString As String = String.Empty
            ' The test trims and upper-cases TypeImport, so " catalogoSat " picks the SAT-concepts
            ' template and any other value picks the default one. A Nothing value throws here and
            ' is rewrapped below.
            If TypeImport.Trim.ToUpper <> "CATALOGOSAT" Then
                ' Order matters: "dbRulesConceptsDet" is replaced before "dbRulesConcepts" because
                ' the shorter name is a prefix of the longer one. Done the other way round, the
                ' detail placeholder would become the header table name followed by "Det". Single
                ' quotes in RFC are doubled, so "O'X" becomes "O''X".
                SQLString = My.Resources.Acum_Mensual_Migracion_Espirit.ToString.Replace("@CLAVE_EMPRESA", RFC.Trim.Replace("'", "''")).Replace("@YEAR", Year).Replace("dbRulesConceptsDet", TableDet_RulesConcepts).Replace("dbRulesConcepts", Table_RulesConcepts).Replace("dbAcum_M_Espirit", TableAcumMensual).Replace("TRABACUM_M_CONSULT", TableConsult).Replace("@MESES", Meses)
            Else
                ' This template takes no rules-concept tables, so the two names resolved above go
                ' unused on this branch.
                SQLString = My.Resources.Acum_Mensual_Migracion_Espirit_ConceptosSAT.ToString.Replace("@CLAVE_EMPRESA", RFC.Trim.Replace("'", "''")).Replace("@YEAR", Year).Replace("dbAcum_M_Espirit", TableAcumMensual).Replace("TRABACUM_M_CONSULT", TableConsult).Replace("@MESES", Meses)
            End If
            Return SqlHelper.ExecuteDatatable(SQLString.ToString(), Me.ConnectionString, 9999)
        Catch ex As Exception
            ' Errors are rethrown with only the method name prefixed to the message; the original
            ' exception is not attached.
            Throw New Exception($"GetAcumEspirit:{ex.Message}")
        End Try
    End Function

End Class
End Namespace
