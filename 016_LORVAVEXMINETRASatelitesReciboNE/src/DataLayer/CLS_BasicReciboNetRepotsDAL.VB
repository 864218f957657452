Namespace DataLayer
    Public Class CLS_BasicReciboNetRepotsDAL

        Public Function GetSumaryTotalScript() As String
            Dim sCommand As New System.Text.StringBuilder
            sCommand.AppendLine("select case when tipoMovimiento = 'D' then 'Deduccion' when tipoMovimiento = 'p' then 'Percepcion' end,")
            sCommand.AppendLine("TIPOPERCEPCION_DEDUCCION as ClaveSAT, Clave, Concepto, sum( Importeexento)+ sum( importegravado) as total,periodicidadpago")
            sCommand.AppendLine("from erecibos")
            sCommand.AppendLine("where procesado = 1 and (iscanceled is null or iscanceled = 0) and num_doc > 0")
            sCommand.AppendLine("and (tipomovimiento = 'D' or TipoMovimiento = 'P') and FechaPago = @FechaPago")
            sCommand.AppendLine("group by tipoMovimiento, clave,concepto, periodicidadpago ,TIPOPERCEPCION_DEDUCCION order by clave asc")
            Return sCommand.ToString
        End Function
    End Class
End Namespace
