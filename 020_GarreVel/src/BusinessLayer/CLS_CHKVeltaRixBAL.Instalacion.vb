Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer
''' <summary>
''' Pasos de ExecuteAssemblyBookStructure que nombran las piezas de CLS_CHKVeltaRixBAL. Cada uno junta
''' lo que GarreVel ya tiene para ese paso y que nada más llama: el cambio de columnas de las reglas de conceptos
''' (AlterColumnsReglasDet), los permisos del sistema (VerifyEspiritPermissions; Espirit y Zalbeno son el mismo
''' nombre), los procedimientos y consultas default (los Create*/Store*/GetOrCreate* de los BAL de importación, visor
''' y recibos, más los dos scripts de recursos que nada registra), el ribbon (CreaMenuRibbon) y la columna TIPO de
''' los acumulados (AddColumnTipo).
''' </summary>
Partial Public Class CLS_CHKVeltaRixBAL
    Inherits CLS_AssemblyStructure

    ''' <summary>Renombra las columnas del detalle del libro "Reglas conceptos" (dbRulesConceptsDet) si aún no se hizo.</summary>
    Private Sub ChangeColumnsRegla()
        Try
            Dim Reglas As New CLS_ReglasConceptos_Zalbeno_BAL
            Reglas.AlterColumnsReglasDet()
        Catch ex As Exception
            Dim msg As String = String.Format("ChangeColumnsRegla: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>Los permisos del sistema de nómina (ESPIRIT) y de Estuder.</summary>
    Private Sub VerifyZalbenoPermissions()
        VerifyEspiritPermissions()
    End Sub

    ''' <summary>
    ''' Registra los procedimientos y consultas que usan la importación de XML y de acumulados, el visor SAT y los
    ''' reportes de recibos. Se corre en cada instalación: cada método deja su procedimiento al día.
    ''' </summary>
    Private Sub DefaultStored()
        Dim Paso As String = String.Empty
        Try
            Dim Importacion As New CLS_ImportNomiva_BAL
            Paso = "StoredMigration" : Importacion.StoredMigration()
            Paso = "StoredMigrationAcumuladosNomina" : Importacion.StoredMigrationAcumuladosNomina()
            Paso = "StoreSustituir" : Importacion.StoreSustituir()
            Paso = "StoreCancelAcum" : Importacion.StoreCancelAcum()

            Dim Visor As New CLS_VISORSATNOMINA_BAL
            Paso = "CreateProcedureDetalleNomina" : Visor.CreateProcedureDetalleNomina()
            Paso = "CreateProcedureDetalleXConceptoNomina" : Visor.CreateProcedureDetalleXConceptoNomina()

            Dim Recibos As New CLS_ReciboNomina_BAL
            Paso = "GetOrCreateGetGenericGetNominaExcel" : Recibos.GetOrCreateGetGenericGetNominaExcel()
            Paso = "GetOrCreateGetGenericGetNominaExcelSAT" : Recibos.GetOrCreateGetGenericGetNominaExcelSAT()
            Paso = "GetOrCreateGetNominasImmportadas" : Recibos.GetOrCreateGetNominasImmportadas()

            ' usp_RPT_CALCULAVISORNOMINA (CLS_VISORSATNOMINA_BAL.LoadDetalleVisorNomina: @RFC, @PERIODO) y
            ' usp_RPT_VALIDAXMLREGIMEN (CLS_RegimenDeduPerc_DAL.GetValidaXML: @RFC, @ANIO).
            Paso = "CALCULAVISORNOMINA"
            RegistraConsulta("CALCULAVISORNOMINA", "Calculo del visor de nomina", My.Resources.CALCULA_VISORNOMINA, "@PERIODO", "Periodo")
            Paso = "VALIDAXMLREGIMEN"
            RegistraConsulta("VALIDAXMLREGIMEN", "Validacion de XML contra regimen", My.Resources.VALIDAXMLREGIMEN, "@ANIO", "Año proceso")
        Catch ex As Exception
            Dim msg As String = String.Format("DefaultStored {0}: {1}", Paso, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Guarda la consulta Nombre con su SQL y las preguntas @RFC (texto) y la del año (número), como
    ''' CLS_VisorSatNomina_DAL.CreateProcedureDetalleVisor: la crea si no existe y la reescribe si está marcada
    ''' ActualizarPorChk.
    ''' </summary>
    Private Sub RegistraConsulta(ByVal Nombre As String, ByVal Descripcion As String, ByVal Sql As String,
                                 ByVal FiltroAnio As String, ByVal PreguntaAnio As String)
        Dim ReportBAL As New CLS_ReportBAL
        Dim Reporte As CLS_ReportInfo = ReportBAL.GetReport(Nombre)
        If Reporte Is Nothing OrElse Reporte.Id <= 0 Then
            Reporte = New CLS_ReportInfo
            Reporte.ActualizarPorChk = True
        End If
        If Not Reporte.ActualizarPorChk Then Return
        Reporte.Name = Nombre
        Reporte.Description = Descripcion
        Reporte.ReportType = CLS_ReportInfo.eReportType.Report
        Reporte.SQLStatement = Sql
        Dim Preguntas As New List(Of CLS_ReportQuestionInfo)
        Preguntas.Add(New CLS_ReportQuestionInfo With {.FilterName = "@RFC", .FilterPrompt = "RFC", .FieldType = "TEXTO",
                                                       .CompareOperator = "=", .Obligatorio = True})
        Preguntas.Add(New CLS_ReportQuestionInfo With {.FilterName = FiltroAnio, .FilterPrompt = PreguntaAnio, .FieldType = "NUMERO",
                                                       .CompareOperator = "=", .Obligatorio = True})
        ReportBAL.Save(Reporte, Preguntas)
    End Sub

    ''' <summary>Los grupos del ribbon de VeltaRix (después de MenuNorberia, porque el ribbon liga opciones del menú).</summary>
    Private Sub VerifyNorberiaRibbon()
        Try
            CreaMenuRibbon()
        Catch ex As Exception
            Dim msg As String = String.Format("VerifyNorberiaRibbon: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>Agrega la columna TIPO a las tablas de acumulados (DBTRABACUM_*, DBINVERTACUM_*) donde falte.</summary>
    Private Sub ChangeColumns()
        Try
            Dim Importacion As New CLS_ImportNomiva_BAL
            Importacion.AddColumnTipo()
        Catch ex As Exception
            Dim msg As String = String.Format("ChangeColumns: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

End Class
End Namespace
