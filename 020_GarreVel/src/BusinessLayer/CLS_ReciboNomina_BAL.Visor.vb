Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess

Namespace BusinessLayer
''' <summary>
''' Las consultas del visor XML contra LAYOUT (xINC380010/xINC380011 y sus detalles xINC390010 ... xINC460010): cada una
''' corre en un hilo aparte el procedimiento del visor con el periodo y las claves que la pantalla da, avisa "MESAGGE"
''' mientras consulta y entrega la tabla con el paso que abre su pantalla (FINISHED el resumen, OPENXML los recibos de
''' un concepto, OPENLAYOUT su nómina calculada, OPENVARIACION la variación, OPENTOTNOM los totales, OPENISREMP el ISR
''' por empleado, OPENRESUMEXML los recibos de un empleado, OPENRESUME el detalle timbrado); un error llega como ERROR.
''' </summary>
Partial Public Class CLS_ReciboNomina_BAL

    Private Shared Sub ConsultaVisor(ByVal CallBack As CLS_BackgroundCallBack, ByVal Procedimiento As String, ByVal Parametros As Hashtable,
                                     ByVal Paso As String, Optional ByVal Claves As String = "")
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "MESAGGE", .MssgGral = "Consultado Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
            Dim Tabla As DataTable = SqlHelper.GetTableFromStoredProcedure(Procedimiento, Parametros, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = Paso, .TableValue = Tabla, .StrValue = Claves})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("{0}:{1}", Procedimiento, ex.Message)})
        End Try
    End Sub

    ''' <summary>Resumen del mes por concepto: lo timbrado (XML) contra lo calculado (LAYOUT) de la empresa; Tipo es el filtro de la pantalla.</summary>
    Public Sub GetResumen_XML_LAYOUT(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer, ByVal Tipo As Integer, ByVal Empresa As String)
        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Load"})
        ConsultaVisor(CallBack, "usp_VISOR_RESUMEN_XML_LAYOUT",
                      New Hashtable From {{"@ANIO", Anio}, {"@MES", Mes}, {"@TIPO", Tipo}, {"@EMPRESA", If(Empresa, "")}}, "FINISHED")
    End Sub

    ''' <summary>Los recibos timbrados del mes que llevan el concepto CveConcepto (clave SAT CveSAT) de la empresa.</summary>
    Public Sub GetRecibosXML_RESUMEN(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer, ByVal CveSAT As String,
                                     ByVal CveConcepto As String, ByVal Empresa As String)
        ConsultaVisor(CallBack, "usp_VISOR_RECIBOSXML_RESUMEN",
                      New Hashtable From {{"@ANIO", Anio}, {"@MES", Mes}, {"@CVESAT", If(CveSAT, "").Trim}, {"@CVECONCEPTO", If(CveConcepto, "").Trim}, {"@EMPRESA", If(Empresa, "")}},
                      "OPENXML", If(CveConcepto, "").Trim)
    End Sub

    ''' <summary>
    ''' La variación por empleado de un concepto en el mes (XML contra LAYOUT). StrValue lleva las claves
    ''' Anio-Mes-TipoConcepto-CveSAT-CveConcepto que abre la pantalla de variación.
    ''' </summary>
    Public Sub GetRecibosXML_RESUMENConcepto(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer, ByVal TipoConcepto As String,
                                             ByVal CveConcepto As String, ByVal CveSAT As String)
        ConsultaVisor(CallBack, "usp_VISOR_RECIBOSXML_RESUMENCONCEPTO",
                      New Hashtable From {{"@ANIO", Anio}, {"@MES", Mes}, {"@TIPOCONCEPTO", If(TipoConcepto, "").Trim}, {"@CVECONCEPTO", If(CveConcepto, "").Trim}, {"@CVESAT", If(CveSAT, "").Trim}},
                      "OPENVARIACION", String.Format("{0}-{1}-{2}-{3}-{4}", Anio, Mes, If(TipoConcepto, "").Trim, If(CveSAT, "").Trim, If(CveConcepto, "").Trim))
    End Sub

    ''' <summary>Lo calculado (LAYOUT) de un concepto en el mes, de todos los empleados o sólo de NumEmpleado.</summary>
    Public Sub GetResumeLayout(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer, ByVal TipoConcepto As String,
                               ByVal CveConcepto As String, ByVal NumEmpleado As String)
        ConsultaVisor(CallBack, "usp_VISOR_RESUMELAYOUT",
                      New Hashtable From {{"@ANIO", Anio}, {"@MES", Mes}, {"@TIPOCONCEPTO", If(TipoConcepto, "").Trim}, {"@CVECONCEPTO", If(CveConcepto, "").Trim}, {"@NUMEMPLEADO", If(NumEmpleado, "").Trim}},
                      "OPENLAYOUT", If(CveConcepto, "").Trim)
    End Sub

    ''' <summary>Totales de la nómina del mes (Tipo 1 por concepto, 0 por empleado; Detalle con sus renglones).</summary>
    Public Sub getTotNom(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer, ByVal Tipo As Integer, ByVal Detalle As Boolean)
        ConsultaVisor(CallBack, "usp_VISOR_TOTNOM",
                      New Hashtable From {{"@ANIO", Anio}, {"@MES", Mes}, {"@TIPO", Tipo}, {"@DETALLE", If(Detalle, 1, 0)}}, "OPENTOTNOM")
    End Sub

    ''' <summary>El ISR de cada empleado en el mes: retenido en los XML contra el calculado.</summary>
    Public Sub getISREmpleados(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer)
        ConsultaVisor(CallBack, "usp_VISOR_ISREMPLEADOS", New Hashtable From {{"@ANIO", Anio}, {"@MES", Mes}}, "OPENISREMP")
    End Sub

    ''' <summary>Los recibos timbrados de un empleado en el mes, de un tipo y clave de concepto ("" = todos).</summary>
    Public Sub GetNominaPorEmpleadoMes(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer, ByVal NumEmpleado As String,
                                       ByVal TipoConcepto As String, ByVal CveConcepto As String)
        ConsultaVisor(CallBack, "usp_VISOR_NOMINAPOREMPLEADOMES",
                      New Hashtable From {{"@ANIO", Anio}, {"@MES", Mes}, {"@NUMEMPLEADO", If(NumEmpleado, "").Trim}, {"@TIPOCONCEPTO", If(TipoConcepto, "").Trim}, {"@CVECONCEPTO", If(CveConcepto, "").Trim}},
                      "OPENRESUMEXML")
    End Sub

    ''' <summary>El detalle de los recibos timbrados del mes.</summary>
    Public Sub GetResumeDETTimbrado(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer)
        ConsultaVisor(CallBack, "usp_VISOR_RESUMEDETTIMBRADO", New Hashtable From {{"@ANIO", Anio}, {"@MES", Mes}}, "OPENRESUME")
    End Sub

    ''' <summary>
    ''' El XML timbrado (columna XMLSAT) del recibo UUID guardado al importar (libro NominaXml); con NumEmpleado sólo si
    ''' el recibo es de ese empleado en el año Anio.
    ''' </summary>
    Public Function getXMLPorEmpleado(ByVal NumEmpleado As String, ByVal Anio As Integer, ByVal UUID As String) As DataTable
        Try
            Dim Maestra As New CLS_MAESTRA With {.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
            Dim Tabla As String = Maestra.GetHeaderTableName(CLS_NominaXmlNorberia_BAL.BookName)
            Dim Sql As String = String.Format("SELECT X.UUID, X.XmlSat AS XMLSAT FROM {0} X WHERE X.UUID = @UUID", Tabla)
            If Not String.IsNullOrWhiteSpace(NumEmpleado) Then
                Sql &= " AND EXISTS (SELECT 1 FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.Num_Doc " &
                       "WHERE R.UUID = X.UUID AND C.NumEmpleado = @NUMEMPLEADO AND YEAR(C.FechaPago) = @ANIO)"
            End If
            Using Conexion As New SqlConnection([GLOBAL].CONFIG.SystemConnectionString)
                Conexion.Open()
                Using Comando As New SqlCommand(Sql, Conexion) With {.CommandTimeout = 9999}
                    Comando.Parameters.AddWithValue("@UUID", If(UUID, ""))
                    If Not String.IsNullOrWhiteSpace(NumEmpleado) Then
                        Comando.Parameters.AddWithValue("@NUMEMPLEADO", NumEmpleado.Trim)
                        Comando.Parameters.AddWithValue("@ANIO", Anio)
                    End If
                    Dim Resultado As New DataTable
                    Using Adaptador As New SqlDataAdapter(Comando)
                        Adaptador.Fill(Resultado)
                    End Using
                    Return Resultado
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("getXMLPorEmpleado:{0}", ex.Message))
        End Try
    End Function

End Class
End Namespace
