' Builds and runs read-only queries over payroll receipt and stamping tables. GetReceipt picks one
' of three query shapes from its type argument: SAT-suffixed columns of the SAT header table for
' "AUDITANET", a UNION ALL over per-book header tables for "RECIBONET", or the plain header table
' otherwise. For "RECIBONET" it first calls GETComprobantesRecibonet once per requested month to
' learn which books and document numbers to read. Satelites stands apart and lists satellite names
' from whichever of two catalog tables the schema lookup finds. The shared CLS_MAESTRA instance
' must be given a connection string before it resolves table names.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace DataLayer
Public Class CLS_gMaestra_DAL
    Public Const BookName As String = "gmaestra"
    ''' <summary>
    ''' Shared by every GetReceipt call; its ConnectionString is overwritten on each call before
    ''' GetHeaderTableName is used.
    ''' </summary>
    Private gMaestra As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA

    ''' <summary>
    ''' Obtiene información Faltante de los recibos para producción.
    ''' </summary>
    ''' <param name="Year">Año del periodo de nómina.</param>
    ''' <param name="Month">Mes del periodo de nómina</param>
    ''' <param name="type">Tipo de recibos clasicos, API o Recibos.net </param>
    Public Function GetReceipt(Year As Integer, Month As String, type As String, ConnectionString As String, Optional _Process As Boolean = False) As DataTable
        Try
            ' Set first because the table-name lookups below use this instance.
            gMaestra.ConnectionString = ConnectionString
            'Defino los nombres de los campos que se hocuparan para trabajar con getreceipt
            Dim _Uuid As String = "UUID"
            Dim _xml As String = "XML"
            Dim _origen As String = "Origen"
            Dim _fechaPago As String = "FechaPago"
            Dim _cancelado As String = "Cancelado"
            Dim _fechaCancelacion As String = "FechaCancelacion"
            Dim TableName As String

            'Valida si la obtencion de información Faltante es SAT
            If type.Equals("AUDITANET") = True Then
                _Uuid = String.Format("{0}SAT", _Uuid)
                _xml = String.Format("{0}SAT", _xml)
                _origen = String.Format("{0}SAT", _origen)
                _fechaPago = String.Format("{0}SAT", _fechaPago)
                _cancelado = String.Format("{0}SAT", _cancelado)
                _fechaCancelacion = String.Format("{0}SAT", _fechaCancelacion)
                TableName = gMaestra.GetHeaderTableName(String.Format("{0}SAT", BookName))
            Else
                TableName = gMaestra.GetHeaderTableName(BookName)
            End If
            Dim Sql As New StringBuilder
            Dim _QueryRecibonet As String
            'Valida si el tipo de producción es para RECIBONET 
            If type.Equals("RECIBONET") = True Then
                _QueryRecibonet = String.Empty
                Dim _book As New List(Of Integer)
                Dim comprobante As DataTable = Nothing
                ' Month may hold several comma-separated months; each one is queried separately
                ' and the results are merged, so "1, 3" produces two calls, with 1 and with 3.
                For Each _m As String In Month.Split(","c)
                    Dim _part As DataTable = GETComprobantesRecibonet(Year, CInt(_m.Trim()), ConnectionString)
                    If comprobante Is Nothing Then comprobante = _part Else comprobante.Merge(_part)
                Next
                If comprobante.Rows.Count > 0 Then
                    ' Each distinct ComprobanteBookId becomes one SELECT against its own DBENC
                    ' table.
                    Dim _Books As DataTable = comprobante.DefaultView.ToTable(True, New String() {"ComprobanteBookId"})
                    For Each item As DataRow In _Books.Rows
                        _book.Add(item("ComprobanteBookId").ToString())
                        ' Collects that book's ComprobanteId values into a comma list such as
                        ' "10,11,15" for the IN clause.
                        Dim _getComprobantes As DataRow() = comprobante.Select(String.Format("ComprobanteBookId={0}", item("ComprobanteBookId").ToString()))
                        For Each Comprobantes As DataRow In _getComprobantes
                            If String.IsNullOrEmpty(_QueryRecibonet) = True Then
                                _QueryRecibonet = _QueryRecibonet & Comprobantes("ComprobanteId")
                            Else
                                _QueryRecibonet = _QueryRecibonet & String.Format(",{0}", Comprobantes("ComprobanteId"))
                            End If
                        Next
                        ' _book already holds the current book, so UNION ALL is written before
                        ' every SELECT except the first.
                        If _book.Count > 1 Then
                            Sql.AppendFormat("UNION ALL ")
                        End If
                        Sql.AppendFormat("SELECT NUM_DOC, ")
                        Sql.AppendFormat("{0} AS NAME,", _Uuid)
                        Sql.AppendFormat("CFDXML AS XML, ")
                        ' Rows whose IsCancelledSAT is '0' report 0, and any other value reports
                        ' 1.
                        Sql.AppendFormat("CASE WHEN IsCancelledSAT = '0' THEN 0 ELSE 1 END  AS CANCELADO ,")
                        Sql.AppendFormat("FechaActualizacionSAT AS FECHACANCELADO, ")
                        Sql.AppendFormat("FechaTimbrado ")
                        Sql.AppendFormat("FROM DBENC{0} ", item("ComprobanteBookId").ToString())
                        Sql.AppendLine("WHERE ")
                        Sql.AppendLine("NUM_DOC > 0 ")
                        Sql.AppendFormat("AND NUM_DOC IN ({0})  ", _QueryRecibonet)
                        ' Cleared so the next book's IN list starts empty.
                        _QueryRecibonet = String.Empty
                    Next
                Else
                    ' When no stamped receipts are found, a query that can never match still
                    ' returns an empty table with the named columns.
                    Sql.Append("SELECT ")
                    Sql.AppendFormat("'' AS NUM_DOC, ")
                    Sql.AppendFormat("'' AS NAME, ")
                    Sql.AppendFormat("'' AS FULLNAME, ")
                    Sql.AppendFormat("'' AS CANCELADO, ")
                    Sql.AppendFormat("'' AS FECHACANCELADO ")
                    Sql.AppendFormat(" FROM eRecibos ")
                    Sql.Append("WHERE ")
                    Sql.AppendLine("1=0")
                End If
            Else
                ' Passes each month through CInt, so " 01, 3" becomes "1,3"; a non-numeric entry
                ' throws and surfaces as a GetReceipt error.
                Dim _months As String = String.Join(",", Month.Split(","c).Select(Function(m) CInt(m.Trim()).ToString()))
                Sql.AppendFormat("select NUM_DOC,")
                Sql.AppendFormat("{0} AS NAME,", _Uuid)
                Sql.AppendFormat("{0} AS XML, '' AS FULLNAME,  ", _xml)
                Sql.AppendFormat("{0} AS CANCELADO, ", _cancelado)
                Sql.AppendFormat("{0} AS FECHACANCELADO ", _fechaCancelacion)
                Sql.AppendFormat("FROM {0} ", TableName)
                Sql.AppendLine("Where ")
                Sql.AppendLine("NUM_DOC > 0 ")
                ' Only rows whose origin column holds 'Recibos de Nómina' and whose payment date
                ' falls in the given year and months are read.
                Sql.AppendFormat("AND {0} = 'Recibos de Nómina' ", _origen)
                Sql.AppendFormat("AND Year({0}) = {1} AND  Month({0}) IN ({2}) ", _fechaPago, Year, _months)
            End If
            ' All three query shapes run on the connection string passed in by the caller.
            Return SqlHelper.ExecuteDatatable(Sql.ToString, ConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("GetReceipt:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Returns one row per distinct name in a column called SATELITE, taken from
    ''' AppExtAssembly_Sist.assemblyname or dbSatellites.ProgramCode, depending on which table the
    ''' schema lookup finds.
    ''' </summary>
    Public Function Satelites(conexion As String)
        Try
            Dim _sql As New StringBuilder
            _sql.AppendFormat(" Declare @TBSATELTE AS NVARCHAR(25) ")
            ' If both tables exist, the variable keeps only one of the names, so only one source
            ' is read.
            _sql.AppendFormat(" Select @TBSATELTE=TABLE_NAME 
                FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME In ('dbSatellites','AppExtAssembly_Sist') ")
            _sql.AppendFormat(" If @TBSATELTE='AppExtAssembly_Sist'
	            BEGIN")
            _sql.AppendFormat(" Select  assemblyname SATELITE FROM AppExtAssembly_Sist group by assemblyname
	            End ")
            _sql.AppendFormat(" If @TBSATELTE='dbSatellites'
	            BEGIN")
            _sql.AppendFormat(" Select ProgramCode SATELITE FROM dbSatellites group by ProgramCode
	            End")
            Return (SqlHelper.ExecuteDatatable(_sql.ToString(), conexion))
        Catch ex As Exception
            Throw New Exception(String.Format("Satelites:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Obtiene los comprobantes timbrado Recibonet para crear consulta para obtener el detalle certificación.
    ''' </summary>
    ''' <param name="Year">Año de pago.</param>
    ''' <param name="Month">Mes de pago</param>
    ''' <param name="ConnectionString">Connectionstring de la base.</param>
    Public Function GETComprobantesRecibonet(Year As Integer, Month As Integer, ConnectionString As String, Optional _Process As Boolean = False) As DataTable
        Try
            ' Selects receipts marked processed with ErrorMessage 'OK' for one year and month;
            ' ContadorRecibo counts the eRecibos rows in each group.
            Dim _Sql As New StringBuilder
            _Sql.Append("SELECT ")
            _Sql.AppendFormat("COUNT(ComprobanteId) AS ContadorRecibo, ComprobanteBookId, ComprobanteId, FechaPago ")
            _Sql.AppendFormat(" FROM eRecibos ")
            _Sql.Append("WHERE ")
            _Sql.AppendFormat("Procesado= 1 AND ErrorMessage ='OK' AND  YEAR(FechaPago)='{0}' AND NUM_DOC>0 ", Year)
            _Sql.AppendFormat("AND MONTH(FechaPago) IN ({0}) ", Month)
            ' Because CLAVENOMINA is part of the grouping, the same ComprobanteId can appear more
            ' than once; GetReceipt then repeats it in its IN list, which matches the same rows.
            _Sql.AppendFormat("group by CLAVENOMINA, comprobanteBookId, ComprobanteId, FechaPago ")
            Return SqlHelper.ExecuteDatatable(_Sql.ToString, ConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("GETComprobantesRecibonet:{0}", ex.Message))
        End Try
    End Function
End Class
End Namespace
