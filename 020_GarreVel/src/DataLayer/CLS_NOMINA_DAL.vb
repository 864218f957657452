Imports System.Data.SqlClient
Imports System.Text

Namespace DataLayer
''' <summary>
''' Consultas de los recibos de nómina importados que usa CLS_ReciboNomina_BAL (pantallas de recibos, duplicados,
''' impuestos y visor). Los recibos viven en los libros ReciboNomina / ComplementoNomina / DeduccionesNomina /
''' OtrosPagosNomina: Origen 1 lee los ya importados (las tablas _INV, como CLS_VisorSatNomina_DAL y
''' CLS_ReporteNominaDAL) y Origen 0 los de la importación en curso (las tablas sin _INV, sin filtro de empresa en la
''' pantalla). Los valores van como parámetros.
''' </summary>
Public Class CLS_NOMINA_DAL

    ''' <summary>Nombre de la tabla del libro según el origen: "ReciboNomina" o "ReciboNomina_INV".</summary>
    Private Shared Function Libro(ByVal Nombre As String, ByVal Origen As Integer) As String
        Return If(Origen = 0, Nombre, Nombre & "_INV")
    End Function

    Private Shared Function Consulta(ByVal Sql As String, ByVal ParamArray Parametros() As Object) As DataTable
        Using Cn As New SqlConnection(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Using Cmd As New SqlCommand(Sql, Cn)
                Cmd.CommandTimeout = 9999
                For i As Integer = 0 To Parametros.Length - 2 Step 2
                    Cmd.Parameters.AddWithValue(CStr(Parametros(i)), If(Parametros(i + 1), DBNull.Value))
                Next
                Dim Tabla As New DataTable
                Using Da As New SqlDataAdapter(Cmd)
                    Da.Fill(Tabla)
                End Using
                Return Tabla
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Los recibos del mes: Tipo 0 por fecha de pago, 1 por fecha de timbrado; de la empresa (su clave o su RFC emisor) si se da una;
    ''' los cancelados sólo si MostrarCancelados. Columnas de la pantalla xINC170010 (Estatus va vacío: lo llena la
    ''' consulta al SAT).
    ''' </summary>
    Public Function GetRecibosFecha(ByVal Anio As Integer, ByVal Mes As Integer, ByVal Tipo As Integer, ByVal Empresa As String,
                                    ByVal MostrarCancelados As Boolean, ByVal Origen As Integer) As DataTable
        Try
            Dim Fecha As String = If(Tipo = 1, "RECIBO.FechaTimbrado", "COMPLEMENTO.FechaPago")
            Dim Sql As New StringBuilder
            Sql.AppendLine("SELECT COMPLEMENTO.FechaPago, RECIBO.Fecha, RECIBO.FechaTimbrado, COMPLEMENTO.PeriodicidadPago, COMPLEMENTO.NumEmpleado, ")
            Sql.AppendLine("RECIBO.Nombre, RECIBO.Serie, RECIBO.Folio, COMPLEMENTO.TipoNomina, RECIBO.Total, RECIBO.UUID, RECIBO.Cancelado, ")
            Sql.AppendLine("RECIBO.ReceptorRFC, '' AS Estatus ")
            Sql.AppendFormat("FROM {0} AS RECIBO ", Libro("ReciboNomina", Origen))
            Sql.AppendFormat("INNER JOIN {0} AS COMPLEMENTO ON COMPLEMENTO.IdReciboNomina = RECIBO.Num_Doc ", Libro("ComplementoNomina", Origen))
            Sql.AppendFormat("WHERE RECIBO.Num_Doc > 0 AND YEAR({0}) = @ANIO AND MONTH({0}) = @MES ", Fecha)
            If Not String.IsNullOrWhiteSpace(Empresa) Then
                ' La pantalla manda la clave de la empresa (cve153 de "Datos de Empresas"); su RFC es el del emisor.
                Dim Empresas As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_DatosEmpresasDAL.BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Sql.AppendFormat("AND (RECIBO.EmisorRFC = @RFC OR RECIBO.EmisorRFC IN (SELECT {1} FROM {0} WHERE {2} = @RFC AND NUM_DOC > 0)) ",
                                 Empresas, GarreVel.EntityObjects.CLS_DatosEmpresasInfo.FieldNames.RFC, GarreVel.EntityObjects.CLS_DatosEmpresasInfo.FieldNames.Clave)
            End If
            If Not MostrarCancelados Then Sql.AppendLine("AND RECIBO.Cancelado = 0 ")
            Sql.AppendFormat("ORDER BY {0}, COMPLEMENTO.NumEmpleado", Fecha)
            Return Consulta(Sql.ToString, "@ANIO", Anio, "@MES", Mes, "@RFC", If(Empresa, "").Trim)
        Catch ex As Exception
            Throw New Exception(String.Format("GetRecibosFecha:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' UUID y XmlSat de los recibos dados. Uuids es la lista que arman las pantallas: 'A','B' (comillas dobladas
    ''' dentro de cada valor).
    ''' </summary>
    Public Function GetXMLRecibo(ByVal Uuids As String, ByVal Origen As Integer) As DataTable
        Try
            Dim Parametros As New List(Of Object)
            Dim Nombres As New List(Of String)
            For Each Parte As String In If(Uuids, "").Split(","c)
                Dim Valor As String = Parte.Trim()
                If Valor.Length >= 2 AndAlso Valor.StartsWith("'") AndAlso Valor.EndsWith("'") Then Valor = Valor.Substring(1, Valor.Length - 2).Replace("''", "'")
                If Valor = String.Empty Then Continue For
                Nombres.Add("@U" & Nombres.Count)
                Parametros.Add(Nombres(Nombres.Count - 1))
                Parametros.Add(Valor)
            Next
            If Nombres.Count = 0 Then Nombres.Add("NULL")
            Dim Sql As String = String.Format("SELECT UUID, XmlSat FROM {0} WHERE Num_Doc > 0 AND UUID IN ({1})", Libro("ReciboNomina", Origen), String.Join(", ", Nombres))
            Return Consulta(Sql, Parametros.ToArray())
        Catch ex As Exception
            Throw New Exception(String.Format("GetXMLRecibo:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>Los años (columna Anio) con recibos importados de la empresa, por fecha de pago, del más reciente.</summary>
    Public Function GetYears(ByVal RFC As String) As DataTable
        Return GetYears(RFC, 0)
    End Function

    ''' <summary>Como GetYears(RFC); Tipo 1 cuenta los años por fecha de timbrado.</summary>
    Public Function GetYears(ByVal RFC As String, ByVal Tipo As Integer) As DataTable
        Try
            Dim Fecha As String = If(Tipo = 1, "RECIBO.FechaTimbrado", "COMPLEMENTO.FechaPago")
            Dim Sql As String = String.Format("SELECT YEAR({0}) AS Anio FROM ReciboNomina_INV AS RECIBO " &
                                              "INNER JOIN ComplementoNomina_INV AS COMPLEMENTO ON COMPLEMENTO.IdReciboNomina = RECIBO.Num_Doc " &
                                              "WHERE RECIBO.Num_Doc > 0 AND RECIBO.EmisorRFC = @RFC GROUP BY YEAR({0}) ORDER BY YEAR({0}) DESC", Fecha)
            Return Consulta(Sql, "@RFC", If(RFC, "").Trim)
        Catch ex As Exception
            Throw New Exception(String.Format("GetYears:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Los recibos vigentes del año de la empresa que repiten empleado, tipo de nómina y fechas de pago (pago, inicial y
    ''' final): cada uno de los recibos repetidos, con las columnas de la pantalla xINC340010.
    ''' </summary>
    Public Function Duplicadosv2(ByVal Anio As Integer, ByVal RFC As String) As DataTable
        Try
            Dim Sql As New StringBuilder
            Sql.AppendLine("SELECT COMPLEMENTO.NumEmpleado, COMPLEMENTO.FechaPago, COMPLEMENTO.FechaInicialPago, COMPLEMENTO.FechaFinalPago, ")
            Sql.AppendLine("RECIBO.FechaTimbrado, RECIBO.Nombre, RECIBO.Serie, RECIBO.UUID, '' AS ESTATUS, RECIBO.ReceptorRFC, RECIBO.Cancelado, ")
            Sql.AppendLine("COMPLEMENTO.TotalPercepciones, COMPLEMENTO.TotalDeducciones, COMPLEMENTO.TotalOtrosPagos, COMPLEMENTO.TipoNomina ")
            Sql.AppendLine("FROM ReciboNomina_INV AS RECIBO ")
            Sql.AppendLine("INNER JOIN ComplementoNomina_INV AS COMPLEMENTO ON COMPLEMENTO.IdReciboNomina = RECIBO.Num_Doc ")
            Sql.AppendLine("WHERE RECIBO.Num_Doc > 0 AND RECIBO.Cancelado = 0 AND RECIBO.EmisorRFC = @RFC AND YEAR(COMPLEMENTO.FechaPago) = @ANIO ")
            Sql.AppendLine("AND EXISTS (SELECT 1 FROM ReciboNomina_INV AS OTRO ")
            Sql.AppendLine("INNER JOIN ComplementoNomina_INV AS COMP2 ON COMP2.IdReciboNomina = OTRO.Num_Doc ")
            Sql.AppendLine("WHERE OTRO.Num_Doc > 0 AND OTRO.Cancelado = 0 AND OTRO.EmisorRFC = RECIBO.EmisorRFC AND OTRO.UUID <> RECIBO.UUID ")
            Sql.AppendLine("AND COMP2.NumEmpleado = COMPLEMENTO.NumEmpleado AND COMP2.TipoNomina = COMPLEMENTO.TipoNomina ")
            Sql.AppendLine("AND COMP2.FechaPago = COMPLEMENTO.FechaPago AND COMP2.FechaInicialPago = COMPLEMENTO.FechaInicialPago ")
            Sql.AppendLine("AND COMP2.FechaFinalPago = COMPLEMENTO.FechaFinalPago) ")
            Sql.AppendLine("ORDER BY COMPLEMENTO.NumEmpleado, COMPLEMENTO.FechaPago")
            Return Consulta(Sql.ToString, "@RFC", If(RFC, "").Trim, "@ANIO", Anio)
        Catch ex As Exception
            Throw New Exception(String.Format("Duplicadosv2:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Por recibo vigente del mes (fecha de pago) de la empresa: el ISR retenido (deducciones tipo '002') y el subsidio
    ''' causado (otros pagos tipo '002'), como los suma CLS_ReporteNominaDAL.ImpuestosRecibo por mes.
    ''' </summary>
    Public Function GetOnlyImpuestos(ByVal RFC As String, ByVal Anio As Integer, ByVal Mes As Integer) As DataTable
        Try
            Dim Sql As New StringBuilder
            Sql.AppendLine("SELECT COMPLEMENTO.NumEmpleado, RECIBO.Nombre, RECIBO.ReceptorRFC, COMPLEMENTO.FechaPago, RECIBO.UUID, ")
            Sql.AppendLine("COMPLEMENTO.TotalPercepciones, COMPLEMENTO.TotalDeducciones, COMPLEMENTO.TotalOtrosPagos, ")
            Sql.AppendLine("ISNULL((SELECT SUM(DED.Importe) FROM DeduccionesNomina_INV AS DED WHERE DED.IdComplementoNomina = COMPLEMENTO.NUM_DOC AND DED.TipoDeduccion = '002'), 0) AS ISR, ")
            Sql.AppendLine("ISNULL((SELECT SUM(OTRO.SubsidioCausado) FROM OtrosPagosNomina_INV AS OTRO WHERE OTRO.IdComplementoNomina = COMPLEMENTO.NUM_DOC AND OTRO.TipoOtroPago = '002'), 0) AS SubsidioCausado ")
            Sql.AppendLine("FROM ReciboNomina_INV AS RECIBO ")
            Sql.AppendLine("INNER JOIN ComplementoNomina_INV AS COMPLEMENTO ON COMPLEMENTO.IdReciboNomina = RECIBO.Num_Doc ")
            Sql.AppendLine("WHERE RECIBO.Num_Doc > 0 AND RECIBO.Cancelado = 0 AND RECIBO.EmisorRFC = @RFC ")
            Sql.AppendLine("AND YEAR(COMPLEMENTO.FechaPago) = @ANIO AND MONTH(COMPLEMENTO.FechaPago) = @MES ")
            Sql.AppendLine("ORDER BY COMPLEMENTO.NumEmpleado, COMPLEMENTO.FechaPago")
            Return Consulta(Sql.ToString, "@RFC", If(RFC, "").Trim, "@ANIO", Anio, "@MES", Mes)
        Catch ex As Exception
            Throw New Exception(String.Format("GetOnlyImpuestos:{0}", ex.Message))
        End Try
    End Function

End Class
End Namespace
