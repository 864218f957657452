' Reads and writes yearly accumulated records for a worker, stored as a header-plus-detail book
' named by BookName, and runs a separate joined query over fixed accumulation tables.
' GetEntityObject, Insert and Update share one column mapping: header columns CLAVE_TRABAJADOR and
' ANIO, and detail columns cve213 and num209 through num213. A change to that mapping in one
' method must be mirrored in the other two. Book table names are resolved at run time through
' Functions, while GetAcum builds its SQL from the two header table constants and dbENC49.
Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports GarreVel.EntityObjects
Imports System.Text


Namespace DataLayer
  Public Class CLS_AcumuladosAnualDAL
    ''' <summary>
    ''' Book identifier used for the table-name lookup and passed to InsertinBook and UpdateinBook,
    ''' so all three entity methods depend on it.
    ''' </summary>
    Public Const BookName As String = "Acumulados Anual"
    Public Const SubSetName As String = "SubSet-Acumulados Anual"
    ''' <summary>
    ''' Read only by GetAcum, which picks this table when Tipo upper-cases to NORBERIA and
    ''' HeaderTableNameTrab otherwise.
    ''' </summary>
    Public Const HeaderTableNameNorberia As String = "dbNorberiaAcum_A"
    Public Const HeaderTableNameTrab As String = "dbTrabAcum_A"

    ''' <summary>
    '''   Obtiene Un objeto 
    ''' </summary>
    ''' <param name="Id">Id del objeto que se desea obtener</param>
    ''' <returns>Objeto Un objeto </returns>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_AcumuladosAnualInfo
      Try
        ' Header and detail table names are looked up from the book rather than hard-coded, so
        ' both queries follow whatever tables the book is mapped to.
        Dim NameHead As String = Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.Config.SystemConnectionString)
        Dim namedetail As String = Functions.GetDetailTableName(BookName, PROCNASA.GLOBAL.Config.SystemConnectionString)

        ' Only the first returned header row is used; Id is an Integer, so it is formatted into
        ' the SQL as a bare number.
        Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", NameHead, Id), PROCNASA.GLOBAL.Config.SystemConnectionString)
        Dim AcumuladosAnualInfo As New CLS_AcumuladosAnualInfo


        ' With no header row, the object keeps its default header values but the detail query
        ' still runs, so details can come back without a header.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
          AcumuladosAnualInfo.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
          AcumuladosAnualInfo.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0).Item("CLAVE_TRABAJADOR")), "", dt.Rows(0).Item("CLAVE_TRABAJADOR"))
          AcumuladosAnualInfo.Ano = IIf(IsDBNull(dt.Rows(0).Item("ANIO")), "", dt.Rows(0).Item("ANIO"))
        End If

        ' The num_doc>0 test means an Id of zero or below finds no detail rows; for example, Id 0
        ' leaves Detalle empty.
        dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", namedetail, Id), PROCNASA.GLOBAL.Config.SystemConnectionString)
        Dim DetailInfo As New List(Of CLS_AcumuladosAnualDETInfo)
        Dim detinfo As CLS_AcumuladosAnualDETInfo

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
          For Each Row As DataRow In dt.Rows
            detinfo = New CLS_AcumuladosAnualDETInfo
            ' A NULL in any detail column becomes 0; these column names must match the ones
            ' written by Insert and Update.
            detinfo.ClaveConcepto = IIf(IsDBNull(Row("cve213")), 0, Row("cve213"))

            detinfo.Anual = IIf(IsDBNull(Row("num209")), 0, Row("num209"))
            detinfo.PTU = IIf(IsDBNull(Row("num210")), 0, Row("num210"))
            detinfo.Aguinaldo = IIf(IsDBNull(Row("num211")), 0, Row("num211"))
            detinfo.Finiquito = IIf(IsDBNull(Row("num212")), 0, Row("num212"))
            detinfo.Especial = IIf(IsDBNull(Row("num213")), 0, Row("num213"))

            ' Rows are added in whatever order the DataTable returns them, since the query has no
            ' ORDER BY.
            AcumuladosAnualInfo.Detalle.Add(detinfo)
          Next
        End If

        Return AcumuladosAnualInfo

      Catch ex As Exception
        ' Errors are wrapped in a new exception that carries only the prefixed message text, for
        ' example 'CLS_AcumuladosAnualDAL.GetEntityObject: ' followed by the original message.
        Dim sMsg As String = String.Format("CLS_AcumuladosAnualDAL.GetEntityObject: {0}", ex.Message)
        Console.WriteLine(sMsg)
        Throw New Exception(sMsg)
      End Try
    End Function

    ''' <summary>
    '''   Inserta una Un objeto  en la base de datos
    ''' </summary>
    ''' <param name="EntityObject">Objeto que se desea insertar</param>
    ''' <returns>Integer</returns>
    Public Function Insert(ByVal EntityObject As CLS_AcumuladosAnualInfo) As Integer
      Try
        ' A Nothing argument throws inside the Try, so the catch wraps it and the caller sees
        ' 'CLS_AcumuladosAnualDAL.Insert: No recibí un parámetro valido para Acumulados Anual.'
        If EntityObject IsNot Nothing Then
          'GUARDANDO EL ENCABEZADO 
          Dim fvalues As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
          With EntityObject
            ' CLAVE_TRABAJADOR is flagged ReadWrite, while ANIO and every numeric detail field use
            ' ReadWrite_NoEvaluate; keep these flags the same as in Update.
            fvalues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, FieldType.ReadWrite))
            fvalues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("ANIO", .Ano, FieldType.ReadWrite_NoEvaluate))
          End With

          'GUARDANDO EL DETALLE 
          Dim dblist As New List(Of List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues))
          ' Each detail item becomes its own field list, so dblist holds one entry per item in
          ' Detalle order; an empty Detalle passes an empty list.
          For Each detinfo In EntityObject.Detalle
            Dim detval As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
            With detinfo
              detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve213", .ClaveConcepto, FieldType.ReadWrite))

              detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num209", .Anual, FieldType.ReadWrite_NoEvaluate))
              detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num210", .PTU, FieldType.ReadWrite_NoEvaluate))
              detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num211", .Aguinaldo, FieldType.ReadWrite_NoEvaluate))
              detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num212", .Finiquito, FieldType.ReadWrite_NoEvaluate))
              detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num213", .Especial, FieldType.ReadWrite_NoEvaluate))
            End With
            dblist.Add(detval)
          Next
          ' The Integer result is whatever InsertinBook returns for the book, the header values
          ' and the detail lists.
          Return Functions.InsertinBook(BookName, fvalues, dblist, PROCNASA.GLOBAL.Config.SystemConnectionString)
        Else
          Throw New Exception("No recibí un parámetro valido para Acumulados Anual.")
        End If

      Catch ex As Exception
        Dim sMsg As String = String.Format("CLS_AcumuladosAnualDAL.Insert: {0}", ex.Message)
        Console.WriteLine(sMsg)
        Throw New Exception(sMsg)
      End Try
    End Function

    ''' <summary>
    '''   Actualiza un Objeto 
    ''' </summary>
    ''' <param name="EntityObject">Objeto que se desea actualizar</param>
    ''' <returns>Integer</returns>
    Public Function Update(ByVal EntityObject As CLS_AcumuladosAnualInfo) As Integer
      Try
        If EntityObject IsNot Nothing Then
          'GUARDANDO EL ENCABEZADO 
          With EntityObject
            Dim fvalues As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
            fvalues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, FieldType.ReadWrite))
            fvalues.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("ANIO", .Ano, FieldType.ReadWrite_NoEvaluate))

            'GUARDANDO EL DETALLE 
            Dim dblist As New List(Of List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues))
            For Each detinfo In EntityObject.Detalle
              Dim detval As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
              With detinfo
                detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve213", .ClaveConcepto, FieldType.ReadWrite))

                detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num209", .Anual, FieldType.ReadWrite_NoEvaluate))
                detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num210", .PTU, FieldType.ReadWrite_NoEvaluate))
                detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num211", .Aguinaldo, FieldType.ReadWrite_NoEvaluate))
                detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num212", .Finiquito, FieldType.ReadWrite_NoEvaluate))
                detval.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num213", .Especial, FieldType.ReadWrite_NoEvaluate))
              End With
              dblist.Add(detval)
            Next
            ' Uses the same header and detail mapping as Insert; the record to change is
            ' identified by the entity's Id, so Id must hold the num_doc that GetEntityObject
            ' read.
            Return Functions.UpdateinBook(BookName, fvalues, dblist, .Id, PROCNASA.GLOBAL.Config.SystemConnectionString)
          End With
        Else
          Throw New Exception("No recibí un parámetro valido para Acumulados Anual.")
        End If

      Catch ex As Exception
        Dim sMsg As String = String.Format("CLS_AcumuladosAnualDAL.Update: {0}", ex.Message)
        Console.WriteLine(sMsg)
        Throw New Exception(sMsg)
      End Try
    End Function


    ''' <summary>
    ''' Tipo is compared to "NORBERIA" ignoring case; any other value, including Nothing-safe strings
    ''' like "trab", reads dbTrabAcum_A, while Nothing itself fails on ToUpper.
    ''' </summary>
    Public Function GetAcum(ByVal NumEmpleado As String, ByVal Empresa As String, ByVal Anio As Integer, Tipo As String) As DataTable
      Try
        Dim st As New StringBuilder()

        st.AppendLine("SELECT ")
        ' The table choice is recomputed on every line, and every occurrence uses the same test so
        ' that SELECT, FROM, JOIN and WHERE all name one table.
        st.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_CONCEPTO")
        st.AppendFormat("{0}.{1},", "dbENC49", "txt79")
        st.AppendFormat("{0}.{1},", "dbENC49", "cve94")
        st.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "ANIO")
        st.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Anual")
        st.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Ptu")
        st.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Finiquito")
        st.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Aguinaldo")
        st.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "FondoAhorro")
        st.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Tipo")
        st.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "ESPECIAL")
        ' Rows whose TIPO is 'C' report clave_sat as '000'; any other TIPO keeps its stored
        ' clave_sat.
        st.AppendFormat(" CASE WHEN {0}.TIPO = 'C' then '000' else {0}.{1} end as {1} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "clave_sat")
        st.AppendFormat("FROM {0} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab))
        ' dbENC49 is matched on cve93 = CLAVE_CONCEPTO and cve94 = Tipo, plus REFERENCIA_SAT
        ' against the same CASE expression, so a 'C' row joins only where REFERENCIA_SAT is '000'.
        st.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4} = {2}.{5} ", "dbENC49", "cve93", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_CONCEPTO", "cve94", "Tipo")
        st.AppendFormat(" and {0}.{2} = CASE WHEN {1}.TIPO = 'C' then '000' else  {1}.{3} end ", "dbENC49", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "REFERENCIA_SAT", "clave_sat")

        st.AppendFormat("WHERE ")
        ' Only rows with a positive Num_Doc are returned.
        st.AppendFormat("{0}.{1} > 0 AND ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "Num_Doc", 0)
        ' Single quotes in NumEmpleado are doubled before it is quoted; for example, A'1 becomes
        ' 'A''1'.
        st.AppendFormat("{0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "CLAVE_TRABAJADOR", Replace(NumEmpleado, "'", "''"))
        ' Anio is written inside quotes; for example, 7 becomes '7'.
        st.AppendFormat("AND {0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameTrab), "ANIO", Anio)

        Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(st.ToString(), PROCNASA.GLOBAL.Config.SystemConnectionString)

      Catch ex As Exception
        ' Unlike the other methods, this one rethrows errors without a prefixed message and
        ' without writing to the console.
        Throw ex
      End Try
    End Function
  End Class
End Namespace
