' Reads, inserts and updates records that have one header row and several detail rows, and
' separately queries accumulated amounts for one worker and year. GetEntityObject and both writers
' resolve their tables through BookName. The writers turn an entity into field/value lists in the
' same column order the reader maps back, so a column change must be made in all three. GetAcum
' builds its own join on a table chosen by Tipo. The three book methods log failures to the
' console and rethrow a new Exception whose message starts with the method name.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.Base
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_AcumuladosAnualDAL

#Region "Constantes"

    ''' <summary>
    ''' Key passed to GetHeaderTableName, GetDetailTableName, InsertinBook and UpdateinBook, so the
    ''' tables these methods touch depend on this text rather than on the table-name constants
    ''' below.
    ''' </summary>
    Public Const BookName As String = "Acumulados Anual"
    Public Const SubSetName As String = "SubSet-Acumulados Anual"
    ''' <summary>
    ''' GetAcum reads this table only when Tipo is "NORBERIA", in any letter case. Every other value,
    ''' including an empty one, reads HeaderTableNameTrab.
    ''' </summary>
    Public Const HeaderTableNameNorberia As String = "dbNorberiaAcum_A"
    Public Const HeaderTableNameTrab As String = "dbTrabAcum_A"
    Public Const HeaderTableName As String = "dbENC164"
    Public Const DetailTableName As String = "dbDET164"

#End Region

#Region "Metodos Generador"
    ''' <summary>
    ''' Returns an entity even when no header row matches Id: its header properties keep their
    ''' defaults, and detail rows are still read for the same number. Id is an Integer written
    ''' straight into the SQL, so it needs no quoting.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_AcumuladosAnualInfo
        Try
            ' Both names are looked up on every call through the system connection, before any
            ' data query runs.
            Dim strHeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

            Dim strDetailTable As String = GetDetailTableName(BookName, CONFIG.SystemConnectionString)

            Dim sql As String = String.Format("Select * from {0} where num_doc = {1}", strHeaderTable, Id)
            Dim ReadData As DataTable

            ReadData = DataAccess.SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)

            Dim objEntity As New CLS_AcumuladosAnualInfo

            If ReadData IsNot Nothing AndAlso ReadData.Rows.Count > 0 Then

                ' A null header column becomes an empty string and is then assigned to the
                ' property, so the conversion happens on assignment.
                objEntity.Id = IIf(IsDBNull(ReadData.Rows(0).Item("Num_Doc")), "", ReadData.Rows(0).Item("Num_Doc"))
                objEntity.ClaveTrabajador = IIf(IsDBNull(ReadData.Rows(0).Item("CLAVE_TRABAJADOR")), "", ReadData.Rows(0).Item("CLAVE_TRABAJADOR"))
                objEntity.Ano = IIf(IsDBNull(ReadData.Rows(0).Item("ANIO")), "", ReadData.Rows(0).Item("ANIO"))
            End If

            ' This query also requires num_doc>0, so an Id of zero or below returns no detail
            ' rows, although the header query above has no such filter.
            sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", strDetailTable, Id)
            ReadData = DataAccess.SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)

            Dim DetailList As New List(Of CLS_AcumuladosAnualDETInfo)
            If ReadData IsNot Nothing AndAlso ReadData.Rows.Count > 0 Then
                Dim objDet As CLS_AcumuladosAnualDETInfo
                For Each dRow As DataRow In ReadData.Rows
                    objDet = New CLS_AcumuladosAnualDETInfo
                    ' A null detail column becomes 0, so a missing amount reads back as zero, not
                    ' as absent.
                    objDet.ClaveConcepto = IIf(IsDBNull(dRow("cve213")), 0, dRow("cve213"))
                    objDet.Anual = IIf(IsDBNull(dRow("num209")), 0, dRow("num209"))
                    objDet.PTU = IIf(IsDBNull(dRow("num210")), 0, dRow("num210"))
                    objDet.Aguinaldo = IIf(IsDBNull(dRow("num211")), 0, dRow("num211"))
                    objDet.Finiquito = IIf(IsDBNull(dRow("num212")), 0, dRow("num212"))
                    objDet.Especial = IIf(IsDBNull(dRow("num213")), 0, dRow("num213"))
                    ' Rows are appended to the entity's own Detalle list in the order the table
                    ' returns them.
                    objEntity.Detalle.Add(objDet)
                Next
            End If
            Return objEntity
        Catch ex As Exception
            ' The new exception carries only the prefixed message and not the original one as an
            ' inner exception.
            Dim msg As String = String.Format("CLS_AcumuladosAnualDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' A Nothing entity throws inside the Try, so the caller receives
    ''' "CLS_AcumuladosAnualDAL.Insert: No recibí un parámetro valido para Acumulados Anual." The
    ''' result is whatever Integer InsertinBook returns.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_AcumuladosAnualInfo) As Integer
        Try
            If EntityObject Is Nothing Then
                Throw New Exception("No recibí un parámetro valido para Acumulados Anual.")
            End If

            With EntityObject

                Dim HeaderRow As New List(Of CLS_FieldValues)
                With EntityObject
                    HeaderRow.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", CType(.ClaveTrabajador, String), FieldType.String))
                    ' Every value is passed as text, and the FieldType flag marks how the column
                    ' is typed. Here the year is flagged Numeric and the worker key String.
                    HeaderRow.Add(New CLS_FieldValues("ANIO", CType(.Ano, String), FieldType.Numeric))
                End With

                Dim Detail As New List(Of List(Of CLS_FieldValues))
                ' An empty Detalle gives an empty outer list, and the header fields are still
                ' passed.
                For Each row As CLS_AcumuladosAnualDETInfo In EntityObject.Detalle
                    Dim objrow As New List(Of CLS_FieldValues)
                    With row
                        ' Column names and order match the reads in GetEntityObject, so cve213
                        ' maps to ClaveConcepto and num209 through num213 map to the amounts.
                        objrow.Add(New CLS_FieldValues("cve213", CType(.ClaveConcepto, String), FieldType.String))
                        objrow.Add(New CLS_FieldValues("num209", CType(.Anual, String), FieldType.Numeric))
                        objrow.Add(New CLS_FieldValues("num210", CType(.PTU, String), FieldType.Numeric))
                        objrow.Add(New CLS_FieldValues("num211", CType(.Aguinaldo, String), FieldType.Numeric))
                        objrow.Add(New CLS_FieldValues("num212", CType(.Finiquito, String), FieldType.Numeric))
                        objrow.Add(New CLS_FieldValues("num213", CType(.Especial, String), FieldType.Numeric))
                    End With

                    Detail.Add(objrow)
                Next

                Return InsertinBook(BookName, HeaderRow, Detail, CONFIG.SystemConnectionString)
            End With

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_AcumuladosAnualDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)

        End Try
    End Function

    ''' <summary>
    ''' Builds the same lists as Insert and adds Id, converted to Long, to identify the record to
    ''' change. Keep both field lists in step with Insert.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_AcumuladosAnualInfo) As Integer
        Try
            If EntityObject Is Nothing Then
                Throw New Exception("No recibí un parámetro valido para Acumulados Anual.")
            End If

            With EntityObject

                Dim HeaderRow As New List(Of CLS_FieldValues)
                With EntityObject
                    HeaderRow.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", CType(.ClaveTrabajador, String), FieldType.String))
                    HeaderRow.Add(New CLS_FieldValues("ANIO", CType(.Ano, String), FieldType.Numeric))
                End With


                Dim Detail As New List(Of List(Of CLS_FieldValues))
                For Each row As CLS_AcumuladosAnualDETInfo In EntityObject.Detalle
                    Dim objrow As New List(Of CLS_FieldValues)
                    With row
                        objrow.Add(New CLS_FieldValues("cve213", CType(.ClaveConcepto, String), FieldType.String))
                        objrow.Add(New CLS_FieldValues("num209", CType(.Anual, String), FieldType.Numeric))
                        objrow.Add(New CLS_FieldValues("num210", CType(.PTU, String), FieldType.Numeric))
                        objrow.Add(New CLS_FieldValues("num211", CType(.Aguinaldo, String), FieldType.Numeric))
                        objrow.Add(New CLS_FieldValues("num212", CType(.Finiquito, String), FieldType.Numeric))
                        objrow.Add(New CLS_FieldValues("num213", CType(.Especial, String), FieldType.Numeric))
                    End With

                    Detail.Add(objrow)
                Next

                Return UpdateinBook(BookName, HeaderRow, Detail, CType(.Id, Long), CONFIG.SystemConnectionString)
            End With

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_AcumuladosAnualDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

#Region "Metodos Especiales"

    ''' <summary>
    ''' Tipo decides the source table. A Nothing Tipo fails at ToUpper, and that exception is
    ''' rethrown unchanged.
    ''' </summary>
    Public Function GetAcum(ByVal NumEmpleado As String, ByVal Empresa As String, ByVal Anio As Integer, ByVal Tipo As String) As DataTable
        Try

            Dim strSQL As New System.Text.StringBuilder
            strSQL.AppendLine("SELECT ")
            strSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_CONCEPTO")
            strSQL.AppendFormat("{0}.{1},", "dbENC49", "txt79")
            strSQL.AppendFormat("{0}.{1},", "dbENC49", "cve94")
            strSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "ANIO")
            strSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Anual")
            strSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Ptu")
            strSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Finiquito")
            strSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Aguinaldo")
            strSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "FondoAhorro")
            strSQL.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Tipo")
            ' This trailing comma leads into the computed clave_sat column on the next line.
            strSQL.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "ESPECIAL")
            ' Type 'C' rows always report clave_sat as '000'. For example, TIPO 'C' with stored
            ' clave_sat '045' returns '000'.
            strSQL.AppendFormat(" CASE WHEN {0}.TIPO = 'C' then '000' else {0}.{1} end as {1} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "clave_sat")
            strSQL.AppendFormat("FROM {0} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab))
            ' This is an inner join on concept key and type, so a row with no matching dbENC49
            ' entry is left out of the result.
            strSQL.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4} = {2}.{5} ", "dbENC49", "cve93", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_CONCEPTO", "cve94", "Tipo")
            ' The join repeats the CASE from the select list, so a type 'C' row only matches a
            ' dbENC49 entry whose REFERENCIA_SAT is '000'. Any other type must match its own
            ' clave_sat.
            strSQL.AppendFormat(" and {0}.{2} = CASE WHEN {1}.TIPO = 'C' then '000' else  {1}.{3} end ", "dbENC49", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "REFERENCIA_SAT", "clave_sat")
            strSQL.AppendFormat("WHERE ")
            ' This condition excludes rows whose Num_Doc is zero or below.
            strSQL.AppendFormat("{0}.{1} > 0 AND ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Num_Doc", 0)
            ' A Nothing NumEmpleado becomes an empty string, and single quotes are doubled, so O'N
            ' is sent as 'O''N'.
            strSQL.AppendFormat("{0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_TRABAJADOR", If(NumEmpleado, "").Replace("'", "''"))
            ' The integer year is written inside quotes, so Anio 7 produces ANIO = '7' and relies
            ' on the database to compare it.
            strSQL.AppendFormat("AND {0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "ANIO", Anio)

            ' The table from ExecuteDatatable is returned as is, with columns in the order
            ' selected above.
            Return DataAccess.SqlHelper.ExecuteDatatable(strSQL.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

End Class
End Namespace
