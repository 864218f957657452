Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
''' <summary>
''' Reportes de nómina de VeltaRix sobre los recibos importados (CLS_ReporteNominaDAL), corridos en un hilo aparte: cada
''' uno avisa INIT, entrega la tabla con LOADDATA (en TableValue y Obj) y termina con FINISHED; un error llega como
''' ERROR con su mensaje en MssgError.
''' </summary>
Public Class CLS_ReporteNominaBAL

    Private ReadOnly m_EntityObjectDAL As New CLS_ReporteNominaDAL

    Private Shared Sub Avisar(ByVal CallBack As CLS_BackgroundCallBack, ByVal Consulta As Func(Of DataTable), ByVal Mensaje As String,
                              Optional ByVal PorTrabajador As Boolean = False)
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INIT", .MssgGral = Mensaje, .MssgDet = "Este proceso puede demorar varios minutos ..."})
            Dim Tabla As DataTable = Consulta()
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = Tabla, .Obj = Tabla, .BoolValue = PorTrabajador})
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .MssgGral = Mensaje, .MssgDet = "Terminado"})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Impuestos por mes del emisor RFC en el año (percepciones, exentos, gravados, subsidio, ISR retenido); por
    ''' trabajador cuando PorTrabajador (BoolValue de LOADDATA lo dice a la forma).
    ''' </summary>
    Public Sub GetImpuestos(ByVal CallBack As CLS_BackgroundCallBack, ByVal RFC As String, ByVal Anio As Integer, ByVal PorTrabajador As Boolean)
        Avisar(CallBack, Function() CType(m_EntityObjectDAL.ImpuestosRecibo(RFC, Anio, PorTrabajador), DataTable), "Calculando impuestos", PorTrabajador)
    End Sub

    ''' <summary>Totales por clave del catálogo SAT (percepciones, deducciones y otros pagos) del emisor RFC en el año.</summary>
    Public Sub GetImportCatalog(ByVal CallBack As CLS_BackgroundCallBack, ByVal RFC As String, ByVal Anio As Integer)
        Avisar(CallBack, Function() m_EntityObjectDAL.GetImportCatalog(RFC, Anio), "Consultando totales por catálogo SAT")
    End Sub

    ''' <summary>
    ''' Recibos del emisor RFC pagados entre FechaInicio y FechaFin, por conceptos de la nómina (TipoReporte 0) o por
    ''' claves del SAT (cualquier otro valor).
    ''' </summary>
    Public Sub GetCatalogoSatORCatalogoN(ByVal CallBack As CLS_BackgroundCallBack, ByVal RFC As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal TipoReporte As Integer)
        Avisar(CallBack, Function() m_EntityObjectDAL.CatalogoSatORNomina(RFC, FechaInicio, FechaFin, TipoReporte), "Consultando recibos")
    End Sub

End Class
End Namespace
