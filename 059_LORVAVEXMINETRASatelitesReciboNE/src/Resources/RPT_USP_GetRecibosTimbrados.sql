-- GetRecibosTimbrados (reporte del eBook; CLS_ReciboDAL.GetRecibosTimbrados, 067 NR990015): un renglón por recibo
-- timbrado (@ORIGEN TIMBRADOS) o cancelado (CANCELADAS) de la empresa, sucursal, tipo de nómina y periodo de Espirit
-- (vacío = todos) pagado entre @FechaInicio y @FechaFinal (yyyy/MM/dd), con su folio, trabajador y neto.
SELECT Series_Folios, MAX(Serie) AS Serie, MAX(Folio) AS Folio, RFC, MAX(RazonSocial) AS RazonSocial, MAX(NumEmpleado) AS NumEmpleado,
       MAX(FechaPago) AS FechaPago, MAX(Total) AS Total, MAX(ComprobanteId) AS ComprobanteId, MAX(ComprobanteBookId) AS ComprobanteBookId,
       MAX(espirit_empresa) AS Empresa, MAX(espirit_sucursal) AS Sucursal, MAX(espirit_tiponomina) AS TipoNomina, MAX(espirit_periodo) AS Periodo
  FROM eRecibos
 WHERE NUM_DOC > 0 AND Procesado = 1
   AND (@ORIGEN = 'CANCELADAS' AND ISNULL(IsCanceled, 0) = 1 OR @ORIGEN <> 'CANCELADAS' AND ISNULL(IsCanceled, 0) = 0)
   AND (ISNULL(@Empresa, '') = '' OR espirit_empresa = @Empresa)
   AND (ISNULL(@Sucursal, '') = '' OR espirit_sucursal = @Sucursal)
   AND (ISNULL(@TipoNomina, '') = '' OR espirit_tiponomina = @TipoNomina)
   AND (ISNULL(@Periodo, '') = '' OR espirit_periodo = @Periodo)
   AND FechaPago >= CAST(@FechaInicio AS datetime) AND FechaPago < DATEADD(dd, 1, CAST(@FechaFinal AS datetime))
 GROUP BY Series_Folios, RFC
 ORDER BY Series_Folios
