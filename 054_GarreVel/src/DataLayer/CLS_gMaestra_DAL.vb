' Builds and runs SQL that lists payroll receipt documents for a year and a set of months, taking
' them from a source chosen by the type argument. RECIBONET first collects processed entries from
' eRecibos month by month. It then queries each referenced document table for its receipts and
' joins the blocks with UNION ALL. Every other type queries the gmaestra book's header table, and
' AUDITANET switches to the SAT-suffixed book and columns. Month text is normalized by ToMonthList
' before use, and the generated script is appended to a log file. Satelites separately lists
' program names from whichever registry table exists.
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
Public Class CLS_gMaestra_DAL
    Public Const BookName As String = "gmaestra"

    ''' <summary>
    ''' Helper used to look up header table names; GetReceipt sets its connection string on every
    ''' call before the lookup.
    ''' </summary>
    Private gMaestra As New CLS_MAESTRA

    Public Function GetReceipt(Year As Integer, Month As String,
                               type As String,
                               ConnectionString As String, Optional _Process As Boolean = False) As DataTable
        Try
            gMaestra.ConnectionString = ConnectionString
            Dim Uuid As String = "UUID"
            Dim xml As String = "XML"
            Dim tipoComprobante As String = "Origen"
            Dim fechaTimbrado As String = "FechaPago"
            Dim txtCancelado As String = "Cancelado"
            Dim txtFechaCancelado As String = "FechaCancelacion"

            Dim fromTable As String

            ' type is compared case-sensitively. For AUDITANET each column name gains a SAT
            ' suffix, so UUID becomes UUIDSAT, and the table comes from the gmaestraSAT book.
            If type.Equals("AUDITANET") Then
                Uuid = String.Format("{0}SAT", Uuid)
                xml = String.Format("{0}SAT", xml)
                tipoComprobante = String.Format("{0}SAT", tipoComprobante)
                fechaTimbrado = String.Format("{0}SAT", fechaTimbrado)
                txtCancelado = String.Format("{0}SAT", txtCancelado)
                txtFechaCancelado = String.Format("{0}SAT", txtFechaCancelado)
                fromTable = gMaestra.GetHeaderTableName(String.Format("{0}SAT", BookName))

                ' The log file sits under the process's current directory as logs\f, so its
                ' location follows the working directory.
                CLS_EventLog.AppendToLogFile(String.Format("ORIGEN DE DATOS AUDITANET Y BOOK DE CONSULTA: {0}", fromTable),
                                     IO.Path.Combine(Environment.CurrentDirectory, String.Concat("logs\f")))
            Else
                fromTable = gMaestra.GetHeaderTableName(BookName)
            End If

            Dim script As New StringBuilder
            If type.Equals("RECIBONET") Then
                Dim comprobantes As String = String.Empty
                Dim recibos As New List(Of Integer)
                Dim comprobantesrecibos As DataTable = Nothing
                ' eRecibos is queried once per month and the partial tables are merged; for
                ' example, Month "3,4" runs two queries, for months 3 and 4, and combines their
                ' rows.
                For Each mes As String In ToMonthList(Month).Split(","c)
                    Dim parcial As DataTable = GETComprobantesRecibonet(Year, Integer.Parse(mes, Globalization.CultureInfo.InvariantCulture), ConnectionString, False)
                    If comprobantesrecibos Is Nothing Then comprobantesrecibos = parcial Else comprobantesrecibos.Merge(parcial)
                Next
                If comprobantesrecibos.Rows.Count > 0 Then

                    ' The distinct ComprobanteBookId values decide how many SELECT blocks are
                    ' built, one per document table.
                    Dim ObtenrListadoRecibo = comprobantesrecibos.DefaultView.ToTable(True, "ComprobanteBookId")

                    For Each dr As DataRow In ObtenrListadoRecibo.Rows

                        recibos.Add(dr("ComprobanteBookId").ToString)

                        ' Collects every ComprobanteId of this book into a comma list such as
                        ' "101,102". comprobantes is cleared after each block so lists don't carry
                        ' over between books.
                        For Each row In comprobantesrecibos.Select(String.Format("ComprobanteBookId={0}", dr("ComprobanteBookId").ToString))
                            If String.IsNullOrEmpty(comprobantes) Then
                                comprobantes &= row("ComprobanteId")
                            Else
                                comprobantes += String.Format(",{0}", row("ComprobanteId"))
                            End If
                        Next

                        ' recibos grows by one per book, so UNION ALL is placed before every block
                        ' except the first. With books 12 and 15 the script reads SELECT ... FROM
                        ' DBENC12 ... IN (101,102) UNION ALL SELECT ... FROM DBENC15 ....
                        If recibos.Count > 1 Then
                            script.AppendFormat("UNION ALL ")
                        End If
                        'Comprobantes comprobantes de nómina
                        script.AppendFormat("SELECT NUM_DOC, ")
                        script.AppendFormat("{0} AS NAME,", Uuid)
                        script.AppendFormat("CFDXML AS XML, ")
                        ' Cancellation state and date come from the document table's SAT columns,
                        ' and any IsCancelledSAT value other than '0' maps to 1.
                        script.AppendFormat("CASE WHEN IsCancelledSAT = '0' THEN 0 ELSE 1 END  AS CANCELADO ,")
                        script.AppendFormat("FechaActualizacionSAT AS FECHACANCELADO, ")
                        script.AppendFormat("FechaTimbrado ")
                        script.AppendFormat("FROM DBENC{0} ", dr("ComprobanteBookId").ToString)
                        script.AppendLine("WHERE ")
                        script.AppendLine("NUM_DOC > 0 ")
                        script.AppendFormat("AND NUM_DOC IN ({0})  ", comprobantes)

                        comprobantes = String.Empty

                    Next

                Else

                    ' With no processed entries, a WHERE 1=0 query runs so the caller still gets a
                    ' table with named columns but no rows.
                    script.Append("SELECT ")
                    script.AppendFormat("'' AS NUM_DOC, ")
                    script.AppendFormat("'' AS NAME, ")
                    script.AppendFormat("'' AS FULLNAME, ")
                    script.AppendFormat("'' AS CANCELADO, ")
                    script.AppendFormat("'' AS FECHACANCELADO ")

                    script.AppendFormat(" FROM eRecibos ")
                    script.Append("WHERE ")
                    script.AppendLine("1=0")

                End If

            Else
                ' For types other than RECIBONET, the filter keeps rows marked 'Recibos de Nómina'
                ' for the given year whose month is in the normalized list, and only those whose
                ' UUID column is exactly 36 characters long.
                script.AppendFormat("select NUM_DOC,")
                script.AppendFormat("{0} AS NAME,", Uuid)
                script.AppendFormat("{0} AS XML, '' AS FULLNAME,  ", xml)
                script.AppendFormat("{0} AS CANCELADO, ", txtCancelado)
                script.AppendFormat("{0} AS FECHACANCELADO ", txtFechaCancelado)
                script.AppendFormat("FROM {0} ", fromTable)
                script.AppendLine("Where ")
                script.AppendLine("NUM_DOC > 0 ")
                script.AppendFormat("AND {0} = 'Recibos de Nómina' ", tipoComprobante)
                ' A Month of "3, 04" becomes IN (3,4) here.
                script.AppendFormat("AND Year({0}) = {1} AND  Month({0}) IN ({2}) ", fechaTimbrado, Year, ToMonthList(Month))
                script.AppendLine(String.Format("AND LEN({0})=36", Uuid))
            End If


            CLS_EventLog.AppendToLogFile(String.Format("Script paa obtener comprobantes de nomina: {0}", script.ToString),
                                         IO.Path.Combine(Environment.CurrentDirectory, String.Concat("logs\f")))

            Return SqlHelper.ExecuteDatatable(script.ToString, ConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("GetReceipt:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Trims each comma-separated part, parses it with the invariant culture and rejoins the parts,
    ''' so " 3, 04" yields "3,4". An empty or non-numeric part, including an empty Month, throws
    ''' ArgumentException, which GetReceipt rewraps with its own prefix.
    ''' </summary>
    Private Shared Function ToMonthList(Month As String) As String
        Dim values As New List(Of String)
        For Each part As String In Month.Split(","c)
            Dim value As Integer
            If Not Integer.TryParse(part.Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value) Then
                Throw New ArgumentException("Mes no válido.", "Month")
            End If
            values.Add(value.ToString(Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", values)
    End Function

    ''' <summary>
    ''' Runs a batch that picks whichever of dbSatellites or AppExtAssembly_Sist exists and returns
    ''' its distinct program or assembly names under the column SATELITE.
    ''' </summary>
    Public Function Satelites(conexion As String)
        Try
            Dim scriptSATELITE As New StringBuilder

            scriptSATELITE.AppendFormat(" Declare @TBSATELTE AS NVARCHAR(25) ")

            ' If both tables exist, the variable holds one of the two names depending on the order
            ' the rows come back. If neither exists, no IF branch runs and the batch returns no
            ' result set.
            scriptSATELITE.AppendFormat(" Select @TBSATELTE=TABLE_NAME 
                FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME In ('dbSatellites','AppExtAssembly_Sist') ")

            scriptSATELITE.AppendFormat(" If @TBSATELTE='AppExtAssembly_Sist'
	            BEGIN")
            scriptSATELITE.AppendFormat(" Select  assemblyname SATELITE FROM AppExtAssembly_Sist group by assemblyname
	            End ")

            scriptSATELITE.AppendFormat(" If @TBSATELTE='dbSatellites'
	            BEGIN")
            scriptSATELITE.AppendFormat(" Select ProgramCode SATELITE FROM dbSatellites group by ProgramCode
	            End")

            Return SqlHelper.ExecuteDatatable(scriptSATELITE.ToString(), conexion)
        Catch ex As Exception
            Throw New Exception(String.Format("Satelites:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns processed eRecibos entries (Procesado = 1, ErrorMessage 'OK', NUM_DOC &gt; 0) paid
    ''' in the given year and month. There is one row per payroll key, book, document and payment
    ''' date, with a count of matches.
    ''' </summary>
    Public Function GETComprobantesRecibonet(Year As Integer, Month As Integer, ConnectionString As String, Optional _Process As Boolean = False) As DataTable
        Try
            Dim sql As New StringBuilder
            sql.Append("SELECT ")
            sql.AppendFormat("COUNT(ComprobanteId) AS ContadorRecibo, ComprobanteBookId, ComprobanteId, FechaPago ")
            sql.AppendFormat(" FROM eRecibos ")
            sql.Append("WHERE ")
            sql.AppendFormat("Procesado= 1 AND ErrorMessage ='OK' AND  YEAR(FechaPago)='{0}' AND NUM_DOC>0 ", Year)
            sql.AppendFormat("AND MONTH(FechaPago) IN ({0}) ", Month)
            ' Because CLAVENOMINA is part of the grouping, one ComprobanteId can appear in several
            ' rows; GetReceipt then repeats it in its IN list, which doesn't change the match.
            sql.AppendFormat("group by CLAVENOMINA, comprobanteBookId, ComprobanteId, FechaPago ")
            Return SqlHelper.ExecuteDatatable(sql.ToString, ConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("GETComprobantesRecibonet:{0}", ex.Message))
        End Try

    End Function

End Class
End Namespace
