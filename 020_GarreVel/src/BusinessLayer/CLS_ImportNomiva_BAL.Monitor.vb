Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
''' <summary>"Reiniciar Monitor" del monitor de importación (xINC300010): borra la información de VeltaRix para volver a empezar.</summary>
Partial Public Class CLS_ImportNomiva_BAL

    ''' <summary>
    ''' Vacía las tablas de VeltaRix (recibos importados, acumulados, visor, configuración, subsidios y XML: LimpiaTablas)
    ''' y la bitácora de importaciones, de modo que la siguiente importación sea una carga inicial.
    ''' </summary>
    Public Sub LimpiarMonitorr()
        Try
            LimpiaTablas()
            Dim Maestra As New CLS_MAESTRA With {.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
            Dim Bitacora As String = Maestra.GetHeaderTableName(GarreVel.DataLayer.CLS_BitacoraImportacion_DAL.BookName)
            SqlHelper.ExecuteNonQuery(String.Format("TRUNCATE TABLE {0}", Bitacora), [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("LimpiarMonitorr:{0}", ex.Message))
        End Try
    End Sub

End Class
End Namespace
