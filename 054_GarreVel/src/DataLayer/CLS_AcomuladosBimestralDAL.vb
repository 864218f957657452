' Loads, saves and queries bimonthly accumulated amounts, each stored as a header (worker key and
' year) plus detail rows holding a concept key and six bimester values. GetEntityObject, Insert
' and Update work through the book named by BookName: reads look up its header and detail table
' names at run time, and writes hand field lists to the library's InsertinBook and UpdateinBook.
' GetAcum builds its own SQL against either the employer or the worker accumulation table, joined
' to the dbENC49 catalog. The detail column names (cve211, num202 to num207) must stay the same in
' the read and the two writes so that a loaded record saves back intact.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Text

Namespace DataLayer
Public Class CLS_AcomuladosBimestralDAL

    ''' <summary>
    ''' Key that the eBOOK library functions use to find the header and detail tables and to perform
    ''' inserts and updates, so it must match the book's registered name.
    ''' </summary>
    Public Const BookName As String = "Acumulados Bimestral"
    Public Const SubSetName As String = "SubSet-Acumulados Bimestral"

    Public Const HeaderTableNameNorberia As String = "dbNorberiaAcum_B"
    Public Const HeaderTableNameTrab As String = "dbTrabAcum_B"

    ''' <summary>
    ''' Built once per instance from the employer header name, giving "dbNorberiaAcum_B_DET"; the
    ''' book methods here use the table names returned by the library instead.
    ''' </summary>
    Public DetailTableName As String = String.Format("{0}_DET", HeaderTableNameNorberia)

    ''' <summary>
    ''' Returns a new object even when no header row matches Id; in that case the header fields keep
    ''' their defaults, and the object holds whatever detail rows the second query returns.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_AcomuladosBimestralInfo
        Try
            Dim NumDocName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DetName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
            Dim dt As DataTable
            Dim myInverAcumB As CLS_AcomuladosBimestralInfo
            Dim myInverAcumBDET As CLS_AcomuladosBimestralDETInfo
            Dim myInverAcumBDETList As List(Of CLS_AcomuladosBimestralDETInfo)
            'ENCABEZADO
            dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", NumDocName, Id), CONFIG.SystemConnectionString)
            myInverAcumB = New CLS_AcomuladosBimestralInfo
            With myInverAcumB
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' IIf evaluates both branches before choosing, so the column is read even when
                    ' it is DBNull; header nulls fall back to an empty string.
                    .Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    .ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("CLAVE_TRABAJADOR")), "", dt.Rows(0)("CLAVE_TRABAJADOR"))
                    .Ano = IIf(IsDBNull(dt.Rows(0)("ANIO")), "", dt.Rows(0)("ANIO"))
                End If
            End With
            'DETALLE
            dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetName, Id), CONFIG.SystemConnectionString)
            myInverAcumBDETList = New List(Of CLS_AcomuladosBimestralDETInfo)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    myInverAcumBDET = New CLS_AcomuladosBimestralDETInfo
                    ' Detail nulls fall back to 0. For example, a row with cve211 = 'X' and num204
                    ' NULL yields Bimestre3 = 0.
                    myInverAcumBDET.ClaveConsepto = IIf(IsDBNull(row.Item("cve211")) = True, 0, row.Item("cve211"))
                    myInverAcumBDET.Bimestre1 = IIf(IsDBNull(row.Item("num202")) = True, 0, row.Item("num202"))
                    myInverAcumBDET.Bimestre2 = IIf(IsDBNull(row.Item("num203")) = True, 0, row.Item("num203"))
                    myInverAcumBDET.Bimestre3 = IIf(IsDBNull(row.Item("num204")) = True, 0, row.Item("num204"))
                    myInverAcumBDET.Bimestre4 = IIf(IsDBNull(row.Item("num205")) = True, 0, row.Item("num205"))
                    myInverAcumBDET.Bimestre5 = IIf(IsDBNull(row.Item("num206")) = True, 0, row.Item("num206"))
                    myInverAcumBDET.Bimestre6 = IIf(IsDBNull(row.Item("num207")) = True, 0, row.Item("num207"))
                    ' Rows are appended to the entity's own Detalle collection in the order the
                    ' query returns them, which no ORDER BY fixes.
                    myInverAcumB.Detalle.Add(myInverAcumBDET)
                Next
            End If
            Return myInverAcumB
        Catch ex As Exception
            ' Any failure, including a database error, is written to the console and rethrown as a
            ' new exception whose message starts with the class and method name.
            Dim exMsg As String = String.Format("CLS_AcomuladosBimestralDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(exMsg)
            Throw New Exception(exMsg)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer InsertinBook produces. The header Id is not sent; only
    ''' CLAVE_TRABAJADOR and ANIO are written to the header.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_AcomuladosBimestralInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                'Encabezado
                Dim headerFieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    ' The FieldType tag tells the library how to write each value: the worker key
                    ' as text and the year as a number.
                    headerFieldValues.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, ModEnums.FieldType.FIELD_STRING))
                    headerFieldValues.Add(New CLS_FieldValues("ANIO", .Ano, ModEnums.FieldType.FIELD_NUMBER))
                End With

                'DETALLE
                Dim detailFieldValuesList As New List(Of List(Of CLS_FieldValues))
                Dim detailFieldValues As List(Of CLS_FieldValues)

                ' Each detail object becomes its own list of seven fields in a fixed column order,
                ' so two details produce a list containing two seven-field lists.
                For Each detalle As CLS_AcomuladosBimestralDETInfo In EntityObject.Detalle
                    detailFieldValues = New List(Of CLS_FieldValues)
                    With detalle
                        detailFieldValues.Add(New CLS_FieldValues("cve211", .ClaveConsepto, ModEnums.FieldType.FIELD_STRING))
                        detailFieldValues.Add(New CLS_FieldValues("num202", .Bimestre1, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num203", .Bimestre2, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num204", .Bimestre3, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num205", .Bimestre4, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num206", .Bimestre5, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num207", .Bimestre6, ModEnums.FieldType.FIELD_NUMBER))
                    End With
                    detailFieldValuesList.Add(detailFieldValues)
                Next

                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, headerFieldValues, detailFieldValuesList, CONFIG.SystemConnectionString)
            Else
                ' This exception is caught by the Catch below and wrapped, so the caller sees
                ' "CLS_AcomuladosBimestralDAL.Insert: No recibí un parámetro valido para
                ' AcomuladosBimestral."
                Throw New Exception("No recibí un parámetro valido para AcomuladosBimestral.")
            End If
        Catch ex As Exception
            Dim exMsg As String = String.Format("CLS_AcomuladosBimestralDAL.Insert: {0}", ex.Message)
            Console.WriteLine(exMsg)
            Throw New Exception(exMsg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail field lists as Insert, and also passes the entity's Id to
    ''' say which document to replace.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_AcomuladosBimestralInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' This is another reference to the same object, not a copy.
                Dim myInverAcumB As CLS_AcomuladosBimestralInfo = EntityObject
                'Encabezado
                Dim headerFieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    headerFieldValues.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, ModEnums.FieldType.FIELD_STRING))
                    headerFieldValues.Add(New CLS_FieldValues("ANIO", .Ano, ModEnums.FieldType.FIELD_NUMBER))
                End With

                'DETALLE
                Dim detailFieldValuesList As New List(Of List(Of CLS_FieldValues))
                Dim detailFieldValues As List(Of CLS_FieldValues)

                For Each detalle As CLS_AcomuladosBimestralDETInfo In EntityObject.Detalle
                    detailFieldValues = New List(Of CLS_FieldValues)
                    With detalle
                        detailFieldValues.Add(New CLS_FieldValues("cve211", .ClaveConsepto, ModEnums.FieldType.FIELD_STRING))
                        detailFieldValues.Add(New CLS_FieldValues("num202", .Bimestre1, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num203", .Bimestre2, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num204", .Bimestre3, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num205", .Bimestre4, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num206", .Bimestre5, ModEnums.FieldType.FIELD_NUMBER))
                        detailFieldValues.Add(New CLS_FieldValues("num207", .Bimestre6, ModEnums.FieldType.FIELD_NUMBER))
                    End With
                    detailFieldValuesList.Add(detailFieldValues)
                Next

                ' The detail lists describe the full set of rows the caller wants for this
                ' document. Rows that are absent from Detalle are not listed in the call.
                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, headerFieldValues, detailFieldValuesList, myInverAcumB.Id, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí un parámetro valido para AcomuladosBimestral.")
            End If
        Catch ex As Exception
            Dim exMsg As String = String.Format("CLS_AcomuladosBimestralDAL.Update: {0}", ex.Message)
            Console.WriteLine(exMsg)
            Throw New Exception(exMsg)
        End Try
    End Function

    ''' <summary>
    ''' Tipo "NORBERIA" (any letter case) reads the employer table dbNorberiaAcum_B. Any other value
    ''' reads the worker table dbTrabAcum_B. Tipo must not be Nothing, because ToUpper is called on
    ''' it.
    ''' </summary>
    Public Function GetAcum(NumEmpleado As String, Empresa As String, Anio As Integer, Tipo As String) As DataTable
        Try
            ' The table name is chosen again on every line. Any change to the NORBERIA test must
            ' be made on all of these lines, or the SELECT, FROM, JOIN and WHERE would refer to
            ' different tables.
            Dim sbSQL As New StringBuilder
            sbSQL.AppendLine("SELECT ")
            sbSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_CONCEPTO")
            sbSQL.AppendFormat("{0}.{1},", "dbENC49", "txt79")
            sbSQL.AppendFormat("{0}.{1},", "dbENC49", "cve94")
            sbSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_1")
            sbSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_2")
            sbSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_3")
            sbSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_4")
            sbSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_5")
            sbSQL.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_6")
            sbSQL.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Tipo")
            ' Adds a computed clave_sat column: rows whose TIPO is 'C' report '000', and all other
            ' rows report their stored clave_sat.
            sbSQL.AppendFormat(" CASE WHEN {0}.TIPO = 'C' then '000' else {0}.{1} end as {1} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "clave_sat")
            sbSQL.AppendFormat("FROM {0} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab))
            ' Each accumulated row is matched to the dbENC49 catalog by concept key (cve93) and
            ' type (cve94), and the catalog supplies the text and type columns selected above.
            sbSQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4} = {2}.{5} ", "dbENC49", "cve93", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_CONCEPTO", "cve94", "Tipo")
            ' The SAT reference must match the same computed value, so a type 'C' row joins only
            ' to a catalog entry whose REFERENCIA_SAT is '000'. Rows with no catalog match are
            ' dropped by the INNER JOIN.
            sbSQL.AppendFormat(" and {0}.{2} = CASE WHEN {1}.TIPO = 'C' then '000' else  {1}.{3} end ", "dbENC49", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "REFERENCIA_SAT", "clave_sat")
            sbSQL.AppendFormat("WHERE ")
            sbSQL.AppendFormat("{0}.{1} > 0 AND ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Num_Doc", 0)
            ' NumEmpleado is placed inside quotes with each single quote doubled, so A'1 becomes
            ' 'A''1'. A Nothing value is treated as an empty string.
            sbSQL.AppendFormat("{0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_TRABAJADOR", If(NumEmpleado, "").Replace("'", "''"))
            ' The year is compared as a quoted literal, so 2023 appears in the SQL as '2023'.
            sbSQL.AppendFormat("AND {0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "ANIO", Anio)

            Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sbSQL.ToString, CONFIG.SystemConnectionString)

            Return dt
        Catch ex As Exception
            ' Errors from this method reach the caller without the class and method prefix that
            ' the other methods add.
            Throw ex
        End Try

    End Function

End Class
End Namespace
