' Reads, inserts and updates bimonthly accumulation records kept as one header row plus detail
' rows, and queries accumulated concept amounts for one employee and year. GetEntityObject looks
' up the book's header and detail table names at run time and maps their columns into a
' CLS_AcomuladosBimestralInfo with a Detalle list. Insert and Update turn that same object back
' into field/value lists and pass them to the eBOOK InsertinBook and UpdateinBook functions under
' BookName. The detail column mapping (cve211 and num202 through num207) appears three times and
' must stay identical in all three places. GetAcum does not use the book; it builds its own SQL
' join between one of two accumulation tables and dbENC49.
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports GarreVel.EntityObjects
Imports LORVAVEX.EVRERA.DataAccess
Imports System.Text

Namespace DataLayer
    Public Class CLS_AcomuladosBimestralDAL

        ''' <summary>
        ''' Key passed to the eBOOK functions, both to resolve table names and to insert or update
        ''' records.
        ''' </summary>
        Public Const BookName As String = "Acumulados Bimestral"
        Public Const SubSetName As String = "SubSet-Acumulados Bimestral"
        ''' <summary>
        ''' GetAcum reads this table when Tipo is "NORBERIA" and HeaderTableNameTrab for any other
        ''' Tipo.
        ''' </summary>
        Public Const HeaderTableNameNorberia As String = "dbNorberiaAcum_B"
        Public Const HeaderTableNameTrab As String = "dbTrabAcum_B"
        ''' <summary>
        ''' GetEntityObject declares a local with the same name, so inside that method the looked-up
        ''' name is used, not this constant.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC163"
        ''' <summary>
        ''' Declared as an instance field rather than a Const because String.Format is not a
        ''' constant expression; it evaluates to "dbNorberiaAcum_B_DET". GetEntityObject shadows it
        ''' with a local of the same name.
        ''' </summary>
        Public DetailTableName As String = String.Format("{0}_DET", HeaderTableNameNorberia)

        ''' <summary>
        ''' Always returns a new object, even when no header row matches Id. In that case the header
        ''' properties keep their defaults, but Detalle is still filled from any detail rows that
        ''' carry that num_doc.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_AcomuladosBimestralInfo
            Try
                ' Table names come from the book's configuration through the system connection,
                ' not from the constants above.
                Dim HeaderTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim DetailTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                ' Id is an Integer, so it is formatted into the SQL as a bare number.
                Dim Query As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(Query, CONFIG.SystemConnectionString)

                Dim EntityObject As New CLS_AcomuladosBimestralInfo

                ' Only the first matching header row is read; any further rows are ignored.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    'Asigna Propiedades del encabezado

                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    ' IIf evaluates both branches and returns Object, which is then converted to
                    ' the property's type on assignment. DBNull becomes an empty string here.
                    EntityObject.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("CLAVE_TRABAJADOR")), "", dt.Rows(0)("CLAVE_TRABAJADOR"))
                    EntityObject.Ano = IIf(IsDBNull(dt.Rows(0)("ANIO")), "", dt.Rows(0)("ANIO"))
                End If

                'Recupera los detalles del libro
                Query = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
                ' The num_doc>0 condition means an Id of 0 or less never returns detail rows.
                dt = SqlHelper.ExecuteDatatable(Query, CONFIG.SystemConnectionString)

                Dim det As New List(Of CLS_AcomuladosBimestralDETInfo)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Dim val As CLS_AcomuladosBimestralDETInfo

                    For Each row As DataRow In dt.Rows
                        val = New CLS_AcomuladosBimestralDETInfo
                        ' DBNull becomes 0 for every detail column. num202 through num207 map in
                        ' order to Bimestre1 through Bimestre6, the same mapping Insert and Update
                        ' write back.
                        val.ClaveConsepto = IIf(IsDBNull(row.Item("cve211")), 0, row.Item("cve211"))
                        val.Bimestre1 = IIf(IsDBNull(row.Item("num202")), 0, row.Item("num202"))
                        val.Bimestre2 = IIf(IsDBNull(row.Item("num203")), 0, row.Item("num203"))
                        val.Bimestre3 = IIf(IsDBNull(row.Item("num204")), 0, row.Item("num204"))
                        val.Bimestre4 = IIf(IsDBNull(row.Item("num205")), 0, row.Item("num205"))
                        val.Bimestre5 = IIf(IsDBNull(row.Item("num206")), 0, row.Item("num206"))
                        val.Bimestre6 = IIf(IsDBNull(row.Item("num207")), 0, row.Item("num207"))

                        ' Rows are added in the order the query returns them; the query has no
                        ' ORDER BY.
                        EntityObject.Detalle.Add(val)
                    Next
                End If

                Return EntityObject

            Catch ex As Exception
                Dim str As String = String.Format("CLS_AcomuladosBimestralDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(str)
                Throw New Exception(str)
            End Try
        End Function

        ''' <summary>
        ''' Only CLAVE_TRABAJADOR (text) and ANIO (numeric) are sent as header fields. Id is not
        ''' sent, and the method returns whatever InsertinBook returns.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_AcomuladosBimestralInfo) As Integer
            Try
                Dim headerInfo As CLS_AcomuladosBimestralInfo
                Dim headerfv As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                Dim dtl As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                Dim detfv As List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))

                If EntityObject IsNot Nothing Then
                    headerInfo = EntityObject
                    headerfv = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With headerInfo
                        headerfv.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Text))
                        headerfv.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("ANIO", .Ano, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                    End With

                    detfv = New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                    ' Builds one inner field list per Detalle item, so an empty Detalle produces
                    ' an empty detfv that is still passed on.
                    For Each val As CLS_AcomuladosBimestralDETInfo In EntityObject.Detalle
                        dtl = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With val
                            ' The concept key is sent as text, although GetEntityObject defaults
                            ' it to the number 0 when the column is null.
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve211", .ClaveConsepto, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Text))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num202", .Bimestre1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num203", .Bimestre2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num204", .Bimestre3, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num205", .Bimestre4, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num206", .Bimestre5, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num207", .Bimestre6, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                        End With
                        detfv.Add(dtl)
                    Next
                    Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, headerfv, detfv, CONFIG.SystemConnectionString)
                End If
                ' Reached only when EntityObject is Nothing. The Catch below rewraps the error, so
                ' the caller sees the message prefixed with "CLS_AcomuladosBimestralDAL.Insert: ".
                Throw New Exception("No recibí un parámetro valido para AcomuladosBimestral.")
            Catch ex As Exception
                ' Every failure, including those raised inside InsertinBook, is written to the
                ' console and rethrown as a new Exception that carries only the prefixed message.
                Dim str As String = String.Format("CLS_AcomuladosBimestralDAL.Insert: {0}", ex.Message)
                Console.WriteLine(str)
                Throw New Exception(str)
            End Try
        End Function

        ''' <summary>
        ''' Sends the same field lists as Insert. UpdateinBook also receives headerInfo.Id to
        ''' identify which record to replace.
        ''' </summary>
        Public Function Update(EntityObject As CLS_AcomuladosBimestralInfo) As Integer
            Try
                Dim headerInfo As CLS_AcomuladosBimestralInfo
                Dim headerfv As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                Dim dtl As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                Dim detfv As List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))

                If EntityObject IsNot Nothing Then
                    headerInfo = EntityObject
                    headerfv = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With headerInfo
                        headerfv.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Text))
                        headerfv.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("ANIO", .Ano, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                    End With

                    detfv = New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                    For Each val As CLS_AcomuladosBimestralDETInfo In EntityObject.Detalle
                        dtl = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With val
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve211", .ClaveConsepto, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Text))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num202", .Bimestre1, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num203", .Bimestre2, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num204", .Bimestre3, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num205", .Bimestre4, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num206", .Bimestre5, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                            dtl.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num207", .Bimestre6, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Field_Numeric))
                        End With
                        detfv.Add(dtl)
                    Next
                    ' The header Id travels as a separate argument, not as a field value, so the
                    ' header field lists match Insert exactly.
                    Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, headerfv, detfv, headerInfo.Id, CONFIG.SystemConnectionString)
                End If
                ' As in Insert, only a Nothing argument reaches this line, and its message gets
                ' the Update prefix.
                Throw New Exception("No recibí un parámetro valido para AcomuladosBimestral.")
            Catch ex As Exception
                Dim str As String = String.Format("CLS_AcomuladosBimestralDAL.Update: {0}", ex.Message)
                Console.WriteLine(str)
                Throw New Exception(str)
            End Try
        End Function

        ''' <summary>
        ''' A Tipo equal to "NORBERIA", in any letter case, reads dbNorberiaAcum_B. Any other value
        ''' reads dbTrabAcum_B. Tipo must not be Nothing, because ToUpper would throw.
        ''' </summary>
        Public Function GetAcum(NumEmpleado As String, Empresa As String, Anio As Integer, Tipo As String) As DataTable
            Try
                Dim str As New StringBuilder
                str.AppendLine("SELECT ")
                ' Every table reference repeats the same IIf on Tipo, so the whole query
                ' consistently uses a single accumulation table.
                str.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_CONCEPTO")
                str.AppendFormat("{0}.{1},", "dbENC49", "txt79")
                str.AppendFormat("{0}.{1},", "dbENC49", "cve94")
                str.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_1")
                str.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_2")
                str.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_3")
                str.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_4")
                str.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_5")
                str.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Bimestre_6")
                str.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Tipo")
                ' A row whose TIPO is 'C' reports clave_sat as '000'; any other row reports its
                ' own clave_sat value.
                str.AppendFormat(" CASE WHEN {0}.TIPO = 'C' then '000' else {0}.{1} end as {1} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "clave_sat")

                str.AppendFormat("FROM {0} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab))

                ' Each accumulation row is matched to its dbENC49 catalogue row by concept key
                ' (cve93) and type (cve94).
                str.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4} = {2}.{5} ", "dbENC49", "cve93", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_CONCEPTO", "cve94", "Tipo")
                ' The join also requires REFERENCIA_SAT to equal the same CASE result. For
                ' example, a row with TIPO 'C' matches only catalogue rows whose REFERENCIA_SAT is
                ' '000', whatever its own clave_sat holds.
                str.AppendFormat(" and {0}.{2} = CASE WHEN {1}.TIPO = 'C' then '000' else  {1}.{3} end ", "dbENC49", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "REFERENCIA_SAT", "clave_sat")

                str.AppendFormat("WHERE ")
                ' Excludes rows whose Num_Doc is 0 or less, the same filter GetEntityObject
                ' applies to detail rows.
                str.AppendFormat("{0}.{1} > 0 AND ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Num_Doc", 0)
                ' A Nothing NumEmpleado becomes an empty string. Single quotes are doubled so the
                ' value stays inside the literal; for example, AB'C becomes AB''C.
                str.AppendFormat("{0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_TRABAJADOR", If(NumEmpleado, String.Empty).Replace("'", "''"))
                ' Anio is written as quoted text, so an Anio of 7 produces ANIO = '7', and the
                ' comparison depends on the database converting it.
                str.AppendFormat("AND {0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "ANIO", Anio)

                ' Returns whatever SqlHelper produces, with one row per matched accumulation and
                ' catalogue pair.
                Return SqlHelper.ExecuteDatatable(str.ToString(), CONFIG.SystemConnectionString)

            Catch ex As Exception
                ' Rethrows the caught exception without the class and method prefix that the other
                ' three methods add.
                Throw ex
            End Try
        End Function

    End Class
End Namespace
