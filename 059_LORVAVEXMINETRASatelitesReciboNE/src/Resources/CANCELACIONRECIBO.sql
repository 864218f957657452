-- CANCELACIONRECIBO: recurso de ReciboNETCore (CLS_ReciboBAL.UpdateComprobante). Marca como cancelados los recibos
-- vivos de eRecibos pagados en el año y mes dados cuyo UUID está en la lista de UUID cancelados ante el SAT; igual que
-- CLS_ReciboDAL.SetCancelledRecibo, limpia ClaveNomina y los marca cancelados en Guardata.
UPDATE eRecibos
   SET IsCanceled = 1, ClaveNomina = '', IsCancelledInGuardata = 1
 WHERE NUM_DOC > 0
   AND YEAR(FechaPago) = @YEAR
   AND MONTH(FechaPago) = @MONTH
   AND UUID IN (UuidCancelados)
