-- GetRecibosTimbrados (reporte del eBook; CLS_ReciboDAL.GetRecibosTimbrados, 067 NR990015): un renglón por recibo
-- timbrado (@ORIGEN TIMBRADOS) o cancelado (CANCELADAS) de la empresa y sucursal de Espirit: de nómina (@Tipo N) del
-- tipo de nómina y periodo, de finiquito los pagados entre @FechaInicio y @FechaFinal (yyyy-MM-dd); con lo que
-- NR990015 carga en la relación de UUID: el trabajador, el UUID y las fechas del comprobante (recibonet_comprobantes_
-- de db/089 lee los libros de comprobantes) y el total del recibo.
SELECT MAX(R.espirit_empresa) AS EMPRESA, MAX(R.espirit_sucursal) AS SUCURSAL, MAX(R.espirit_tiponomina) AS TIPONOMINA,
       MAX(R.espirit_periodo) AS PERIODO, MAX(R.NumEmpleado) AS EMPLEADO, C.UUID, MAX(R.Total) AS SUBTOTAL,
       MAX(R.FechaPago) AS FECHA, MAX(C.FechaTimbrado) AS FECHATIMBRADO, MAX(C.CancelledOnSAT) AS FECHACANCELADO
  FROM eRecibos R
  JOIN dbo.recibonet_comprobantes_() C ON C.ComprobanteBookId = R.ComprobanteBookId AND C.ComprobanteId = R.ComprobanteId
 WHERE R.NUM_DOC > 0 AND R.Procesado = 1
   AND (@ORIGEN = 'CANCELADAS' AND ISNULL(R.IsCanceled, 0) = 1 OR @ORIGEN <> 'CANCELADAS' AND ISNULL(R.IsCanceled, 0) = 0)
   AND R.espirit_empresa = @Empresa AND R.espirit_sucursal = @Sucursal
   AND (@Tipo = 'N' AND R.espirit_tiponomina = @TipoNomina AND R.espirit_periodo = @Periodo
        OR @Tipo <> 'N' AND R.FechaPago >= CAST(@FechaInicio AS datetime) AND R.FechaPago < DATEADD(dd, 1, CAST(@FechaFinal AS datetime)))
 GROUP BY C.UUID
 ORDER BY EMPLEADO
