' Lo que las pantallas de FINIQUITOS (026) piden a CLS_FINIQUITO: fechas de pago y
' timbrado, folio fiscal, validaciones de cierre/timbrado/conceptos de saldo, finiquitos definitivos por
' empresa y saldos del trabajador. Cada consulta llama al procedimiento sp_CLS_FINIQUITO_<Nombre>_.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_FINIQUITO

    ' NC620010_01 / NC650010 la capturan (dtpFechaPago); el selector no acepta la fecha vacía.
    Property Fecha_Pago() As Date = Date.Today
    ' NC620010_01 la muestra con Trim; NC650010 la deja vacía al crear el finiquito.
    Property FolioUUID() As String = ""
    ' Vacía (Date por omisión) mientras el finiquito no se timbra; NC620010_01 la muestra en blanco.
    Property Fecha_Timbrado() As Date

    ''' <summary>
    ''' Una fila con la columna CERRADO ("SI"/"NO"); NC620010_01 cierra solo con "NO".
    ''' </summary>
    Shared Function ValidaCierreFiniquito(ByVal IdFin As Integer) As DataTable
        Return EjecutaConsulta_("sp_CLS_FINIQUITO_ValidaCierreFiniquito_", "ValidaCierreFiniquito", New SqlParameter("@ID_FINIQUITO", IdFin))
    End Function

    ''' <summary>
    ''' True cuando el finiquito no está timbrado (columna TIMBRADO distinta de "SI") y puede desacumularse.
    ''' </summary>
    Shared Function ValidaTimbradoFiniquito(ByVal IdFin As Integer) As Boolean
        Dim dt As DataTable = EjecutaConsulta_("sp_CLS_FINIQUITO_ValidaTimbradoFiniquito_", "ValidaTimbradoFiniquito", New SqlParameter("@ID_FINIQUITO", IdFin))
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return False
        Return Not (CStr(dt.Rows(0).Item("TIMBRADO")).Trim.ToUpper = "SI")
    End Function

    ''' <summary>
    ''' True cuando el finiquito tiene conceptos de tipo saldo (columna EXISTE = "SI").
    ''' </summary>
    Shared Function ValidaConceptosFiniquitos(ByVal IdFin As Integer) As Boolean
        Dim dt As DataTable = EjecutaConsulta_("sp_CLS_FINIQUITO_ValidaConceptosFiniquitos_", "ValidaConceptosFiniquitos", New SqlParameter("@ID_FINIQUITO", IdFin))
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return False
        Return CStr(dt.Rows(0).Item("EXISTE")).Trim.ToUpper = "SI"
    End Function

    ''' <summary>
    ''' Finiquitos cerrados de la empresa: ID, CLAVE_TRABAJADOR, nombre, rfc, fecha_baja, fecha_pago,
    ''' TOTAL_PAGO, MODO (columnas del listado de NC640010).
    ''' </summary>
    Shared Function GetFiniquitosDefinitivosPorEmpresa(ByVal CveEmpresa As String, ByVal Filtro As String) As DataTable
        Return EjecutaConsulta_("sp_CLS_FINIQUITO_GetFiniquitosDefinitivosPorEmpresa_", "GetFiniquitosDefinitivosPorEmpresa",
                                New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim), New SqlParameter("@FILTRO", Filtro.Trim))
    End Function

    ''' <summary>
    ''' Saldos abiertos del trabajador en la empresa, para la pestaña de saldos de NC620010_01.
    ''' </summary>
    Function GetSaldosByTrabajador(ByVal CveEmpresa As String, ByVal ClaveTrabajador As String) As DataTable
        Return EjecutaConsulta_("sp_CLS_FINIQUITO_GetSaldosByTrabajador_", "GetSaldosByTrabajador",
                                New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim), New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim))
    End Function

    Private Shared Function EjecutaConsulta_(ByVal Procedimiento As String, ByVal Metodo As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim sqlConn As SqlConnection
        Dim SQLcmd As SqlCommand
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = Procedimiento
            SQLcmd.Parameters.AddRange(Parametros)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO." & Metodo & " : " & ex.Message)
            Return Nothing

        Finally
            sqlConn?.Close()
            SQLcmd?.Dispose()
            SQLda?.Dispose()
            sqlConn?.Dispose()

        End Try
    End Function

End Class
End Namespace
