' Loads everything a payroll calculation needs into module-level DataTables, which other code then
' reads by name. The data comes from stored procedures and a few inline SELECTs on the book and
' system connection strings. SetTablasCalculoGeneral fills the tables for a company, branch and
' payroll filter; SetTablasCalculoIndividual loads one worker in a period;
' SetTablasCalculoFiniquito loads one worker up to a leaving date. Each loader replaces its table
' outright, so the loader that ran last owns the shared variable. Ausentism date windows pass
' through gPARAMS02, and every loader error is shown in a message box and swallowed, so a run
' always continues.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>
''' As a Module, every member is shared across the process: there is one set of tables, and a second
''' calculation started in the same process overwrites the data of the first.
''' </summary>
Module MOD_TABLAS
    ''' <summary>
    ''' Worker list for the calculation. SetTRABAJADORES, SetTRABAJADOREsPTU,
    ''' SetTRABAJADOREsPTuCAPTURADO and SetTRABAJADOrINDIVIDUAL each assign a fresh table here, so
    ''' the most recent of them decides which workers the calculation sees.
    ''' </summary>
    Public gdtTRABAJADORES As DataTable
    ''' <summary>
    ''' Filled by SetMOVIMIENTOS for a payroll type and company, or by SetMOVIMIENTOsIndividual for
    ''' one worker. Either call replaces the table; the two are never merged.
    ''' </summary>
    Public gdtMOVIMIENTOS As DataTable
    Public gdtDATOsNOMINA As DataTable
    Public gdtDATOsINFONAVIT As DataTable
    Public gdtDATOsEXTRAS As DataTable
    ''' <summary>
    ''' Ausentisms with pay. SetAUSENTISMOSc fills it for the whole payroll and
    ''' SetAUSENTISMOsConSueldoIndividual for one worker.
    ''' </summary>
    Public gdtAUSENTISMOSc As DataTable
    ''' <summary>
    ''' Ausentisms by absence. SetAUSENTISMOSs fills it in the general run and
    ''' SetAUSENTISMOsIndividual for one worker.
    ''' </summary>
    Public gdtFALTAS As DataTable
    Public gdtDESCANSOS As DataTable
    Public gdtDESCANSOSANTI As DataTable
    Public gdtINCAPACIDADES As DataTable
    Public gdtINCAPACIDADESANTI As DataTable
    ''' <summary>
    ''' SetDATOsANTERIORES, SetDATOsANTERIORES2 and SetDATOsANTERIOREsIndividual all write this
    ''' table. In a general run it therefore holds the result of SetDATOsANTERIORES2, the
    ''' previous-period procedure.
    ''' </summary>
    Public gdtDATOsANTERIORES As DataTable
    ''' <summary>
    ''' SetDATOsANTERIORES3 is the only loader here that writes it. It holds the single month column
    ''' picked from the period's accumulation month, under the alias total.
    ''' </summary>
    Public gdtDATOsANTERIORES2 As DataTable
    Public gdtVACACIONES As DataTable
    Public gdtVACACIONESANTI As DataTable
    Public gdtVACACIONESPERANT As DataTable
    ' Saldos de vacaciones por trabajador que leen las fórmulas de finiquito cuando el finiquito paga las
    ' vacaciones (CLS_FINIQUITO.PagaVac = "SI"): columnas CLAVE_TRABAJADOR, SALDO, PRESTACION, DURACION.
    ' Ninguna rutina del repositorio la llena; vacía, el Select no encuentra saldo y el 20B queda en 0.
    Public gdtVACACIONESSALDOS As DataTable = NuevaTablaVacacionesSaldos()
    ' Reglamento del concepto (CLS_CONCEPTO.Reglamento) que suma en PGR1, PGR2 y PGR3.
    Public Enum REGLAMENTO_CONCEPTO
        ALFA_I = 80
        ALFA_V = 86
        ALFA_S = 79
    End Enum

    ''' <summary>
    ''' Builds the empty saldos table with its four typed columns. It runs once, as the initializer
    ''' of gdtVACACIONESSALDOS, so the schema exists before any code runs a Select on the table.
    ''' </summary>
    Private Function NuevaTablaVacacionesSaldos() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("CLAVE_TRABAJADOR", GetType(String))
        dt.Columns.Add("SALDO", GetType(Double))
        dt.Columns.Add("PRESTACION", GetType(Double))
        dt.Columns.Add("DURACION", GetType(Double))
        Return dt
    End Function
    ''' <summary>
    ''' Filled by SetHISTORICoSUCURSALES from a procedure that takes no parameters, so general,
    ''' individual and finiquito runs all load the same rows into it.
    ''' </summary>
    Public dbTRAHISSUjoindbSUCURSALjoindbREGIPATR As DataTable
    ''' <summary>
    ''' Minimum-wage rows. SetSALARIOsMINIMOSBYCLASE fills it by payroll type and company in general
    ''' and individual runs; SetSALARIOsMINIMOS fills it by date in the finiquito run.
    ''' </summary>
    Public dbMINIMOS As DataTable
    ' gdtPERcDEDUC: una sola variable, la de 014 (LORVAVEX.ESPIRIT.MOD_CALCULO_CONCEPTOS), que leen los conceptos.
    'Public gdtPERcDEDUC As DataTable
    Public gdtTIEMPoEXTRA As DataTable
    ' gdtACUMULADOS: una sola variable, la de 014 (LORVAVEX.ESPIRIT.MOD_CALCULO_CONCEPTOS), que leen los conceptos.
    'Public gdtACUMULADOS As DataTable
    Public gdtSALDOS As DataTable
    ''' <summary>
    ''' Filled by SetPERcNOMINaANTERIOR for the whole payroll. For one worker it is filled by
    ''' SetPERcNOMINaANTERIORByTrabajador or SetPERcNOMINaANTERIOrIndividual, which call the same
    ''' procedure.
    ''' </summary>
    Public gdtPERcNOMINaANTERIOR As DataTable
    ''' <summary>
    ''' Kept apart from gdtFALTAS, but filled from the same procedures:
    ''' sp_CAL_GetAusentismosPorFaltas_ in the general run and
    ''' sp_CLS_CALCULO_GetTrabajadorAusentismos_ per worker.
    ''' </summary>
    Public gdtFALTAsREINGRESO As DataTable
    ''' <summary>
    ''' SetINCAPACIDADEsFINIndividual is the only loader that fills it, using the same procedure as
    ''' SetINCAPACIDADESIndividual. In the individual run it gets the ausentism window, not the
    ''' incapacity window.
    ''' </summary>
    Public gdtINCAPACIDADEsFIN As DataTable
    ''' <summary>
    ''' Every row of dbENC14, loaded by SetPORCENTAJEsIMSS with the columns renamed to short
    ''' aliases. The query has no WHERE, so every dated row is present.
    ''' </summary>
    Public dbPORCIMSS As DataTable
    Public dbINCAPACIDADESxTIPO As DataTable
    ''' <summary>
    ''' One row per worker of the company, carrying the branch, patronal register, zone and riesgo
    ''' columns from SetREGISTROsPATRONALES.
    ''' </summary>
    Public gdtREgPATRONALES As DataTable
    ''' <summary>
    ''' Company catalog of integration types, returned by CLS_CATALOGOS through SetTIPOsINTEGRACION.
    ''' </summary>
    Public dbTIPOSINTEGRACION As DataTable
    ''' <summary>
    ''' Filled only by SetCATALOGoCONCEPTOS, which none of the three entry points call.
    ''' </summary>
    Public dbCATALOGOCONCEPTOS As DataTable
    Public gdtFESTIVOS As DataTable
    ''' <summary>
    ''' Built in memory by SetDESCUENTOSiNFONAVIT; it is never read from the database.
    ''' </summary>
    Public gdtDESCUENTOsINFONAVIT As DataTable

    ''' <summary>
    ''' These three filters are set by SetTablasCalculoGeneral and read by SetTRABAJADORES. A direct
    ''' call to SetTRABAJADORES sends whatever the last general run stored here.
    ''' </summary>
    Private _filtroEmpresa As String
    Private _filtroSucursal As String
    Private _filtroNomina As String

    ''' <summary>
    ''' Loads every table for a general run in a fixed order, setting LabelEstatus and calling
    ''' DoEvents before each step so the form repaints during long loads. The period is taken from
    ''' g_PERIODO_ACTUAL, not from a parameter. Its TipoNomina text is trimmed at each use, except
    ''' in the call to SetPERcNOMINaANTERIOR. Ausentism windows are written into gPARAMS02 just
    ''' before the loaders that take them. The incapacity and vacation windows are read from
    ''' gPARAMS02 as they already stand, so the caller must set them beforehand.
    ''' </summary>
    Public Sub SetTablasCalculoGeneral(ByVal FiltroEmpresa As String, ByVal FiltroSucursal As String, ByVal FiltroNomina As String, ByVal LabelEstatus As System.Windows.Forms.Label, ByVal Usuario As String, ByVal CveEmpresa As String, ByVal SoloCambios As String)
        Dim Trace As String
        ' Periodo supplies every date window and the payroll type used below. It is looked up once
        ' and reused by all steps.
        Dim Periodo As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave(g_PERIODO_ACTUAL)
        Dim strMensaje As String = "Cargando información "
        ' Stored before SetTRABAJADORES runs, because it reads the filters from these fields, not
        ' from its parameters.
        _filtroEmpresa = FiltroEmpresa
        _filtroSucursal = FiltroSucursal
        _filtroNomina = FiltroNomina
        LabelEstatus.Text = strMensaje & "(Trabajadores)"
        ' DoEvents lets the new label text paint before the blocking database call. It also
        ' processes any other window messages waiting at this point.
        System.Windows.Forms.Application.DoEvents()
        SetTRABAJADORES(Periodo.TipoNomina.ToString.Trim, Usuario.Trim, CveEmpresa.Trim, SoloCambios.Trim)

        LabelEstatus.Text = strMensaje & "(Datos Nomina)"
        System.Windows.Forms.Application.DoEvents()
        SetDATOsNOMINA(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Perdeduc)"
        System.Windows.Forms.Application.DoEvents()
        SetNOMINA(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Horas Extras)"
        System.Windows.Forms.Application.DoEvents()
        SetHORAsEXTRA(g_PERIODO_ACTUAL, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Acumulados)"
        System.Windows.Forms.Application.DoEvents()
        ' Acumulados are loaded by period key through SetACUMULADOS2. SetACUMULADOS, which loads
        ' by start date, is not part of this run.
        SetACUMULADOS2(g_PERIODO_ACTUAL, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Saldos)"
        System.Windows.Forms.Application.DoEvents()
        SetSALDOS(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Datos Infonavit)"
        System.Windows.Forms.Application.DoEvents()
        SetDATOsINFONAVIT(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Datos Extras)"
        System.Windows.Forms.Application.DoEvents()
        SetDATOsEXTRAS(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Datos Anteriores)"
        System.Windows.Forms.Application.DoEvents()
        ' The two previous-data loaders fill different tables. SetDATOsANTERIORES2 looks up the
        ' period that covers the day before the start date and fills gdtDATOsANTERIORES.
        ' SetDATOsANTERIORES3 reads the accumulation month and year into gdtDATOsANTERIORES2.
        SetDATOsANTERIORES2(Periodo.FechaInicial, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)
        SetDATOsANTERIORES3(Periodo.MesAcumula, Periodo.Ejercicio)

        LabelEstatus.Text = strMensaje & "(Hist. Sucursal)"
        System.Windows.Forms.Application.DoEvents()
        SetHISTORICoSUCURSALES()

        LabelEstatus.Text = strMensaje & "(Datos Imss)"
        System.Windows.Forms.Application.DoEvents()
        SetPORCENTAJEsIMSS()

        LabelEstatus.Text = strMensaje & "(Mov. Afiliatorios)"
        System.Windows.Forms.Application.DoEvents()
        SetMOVIMIENTOS(Periodo.FechaInicial, Periodo.FechaFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Ausentismos s/goce)"
        System.Windows.Forms.Application.DoEvents()
        ' TipoCorteAusentismo "A" takes ausentisms between the period's cutoff dates; any other
        ' value uses the period's own start and end dates. The window is written into gPARAMS02,
        ' so it stays available there once loading is done.
        If gPARAMS02.TipoCorteAusentismo = "A" Then
            gPARAMS02.FechaFaltaInicial = Periodo.FechaCorteInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaCorteFinal
        Else
            gPARAMS02.FechaFaltaInicial = Periodo.FechaInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaFinal
        End If
        SetAUSENTISMOSs(gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Ausentismos c/goce)"
        System.Windows.Forms.Application.DoEvents()
        ' Works out the same window as the block above. None of the loaders between them touches
        ' gPARAMS02, so the same values are written again.
        If gPARAMS02.TipoCorteAusentismo = "A" Then
            gPARAMS02.FechaFaltaInicial = Periodo.FechaCorteInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaCorteFinal
        Else
            gPARAMS02.FechaFaltaInicial = Periodo.FechaInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaFinal
        End If
        SetAUSENTISMOSc(gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Ause. Reingresos)"
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        ' The third recompute of the window, again with the same result. SetFALTAsREINGRESO then
        ' calls the same procedure as SetAUSENTISMOSs with identical arguments and stores its own
        ' copy.
        If gPARAMS02.TipoCorteAusentismo = "A" Then
            gPARAMS02.FechaFaltaInicial = Periodo.FechaCorteInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaCorteFinal
        Else
            gPARAMS02.FechaFaltaInicial = Periodo.FechaInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaFinal
        End If
        ' After this call gPARAMS02.FechaFaltaInicial and FechaFaltaFinal keep this window for the
        ' rest of the run.
        SetFALTAsREINGRESO(gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Descansos)"
        System.Windows.Forms.Application.DoEvents()
        ' Descansos and descansos for vacations always use the cutoff range, whatever
        ' TipoCorteAusentismo holds.
        SetDESCANSOS(Periodo.FechaCorteInicial, Periodo.FechaCorteFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Descansos x Vacaciones)"
        System.Windows.Forms.Application.DoEvents()
        SetDESCANSOSANTI(Periodo.FechaCorteInicial, Periodo.FechaCorteFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Incapacidades)"
        System.Windows.Forms.Application.DoEvents()
        ' This method does not compute the incapacity window; it reads it from gPARAMS02, so the
        ' window must be set before the run.
        SetINCAPACIDADES(gPARAMS02.FechaIncapacidadInicial, gPARAMS02.FechaIncapacidadFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Incapacidades Anticipadas)"
        System.Windows.Forms.Application.DoEvents()
        SetINCAPACIDADESANTI(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Vacaciones)"
        System.Windows.Forms.Application.DoEvents()
        ' The vacation window also comes from gPARAMS02 unchanged, under the same precondition as
        ' the incapacity window.
        SetVACACIONES(gPARAMS02.FechaVacacionesInicial, gPARAMS02.FechaVacacionesFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Vacaciones Anticipadas)"
        System.Windows.Forms.Application.DoEvents()
        SetVACACIONESANTI(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Vacaciones Anticipadas Periodo Anterior)"
        System.Windows.Forms.Application.DoEvents()
        SetVACACIONESPERANT(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Salario Minimo)"
        System.Windows.Forms.Application.DoEvents()
        ' Minimum wages are loaded by payroll class and company here. The finiquito run loads them
        ' by period start date instead.
        SetSALARIOsMINIMOSBYCLASE(Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Tipo Incapacidad)"
        System.Windows.Forms.Application.DoEvents()
        ' Incapacities by type use the cutoff range, as descansos do.
        SetINCAPACIDADESxTIPO(Periodo.FechaCorteInicial, Periodo.FechaCorteFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Reg. Patronal)"
        System.Windows.Forms.Application.DoEvents()
        SetREGISTROsPATRONALES(CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Factor Integración)"
        System.Windows.Forms.Application.DoEvents()
        SetTIPOsINTEGRACION(CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(PERC Nomina Ant.)"
        System.Windows.Forms.Application.DoEvents()
        ' Periodo.TipoNomina is passed as the payroll key without ToString.Trim here.
        SetPERcNOMINaANTERIOR(Periodo.TipoNomina, Periodo.FechaInicial, CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Festivos)"
        System.Windows.Forms.Application.DoEvents()
        SetFESTIVOS(CveEmpresa.Trim)

        LabelEstatus.Text = strMensaje & "(Desc. Infonavit)"
        System.Windows.Forms.Application.DoEvents()
        ' The last loader: the INFONAVIT discount table is rebuilt in memory on every run.
        SetDESCUENTOSiNFONAVIT()

        ' No DoEvents follows this text, so it paints the next time the caller's thread handles
        ' messages.
        LabelEstatus.Text = strMensaje & "(Iniciando calculo ....)"
    End Sub

    ''' <summary>
    ''' Loads the tables for one worker in the given period. It uses per-worker procedures where
    ''' they exist and company-wide loaders for shared catalogs. The company key comes from
    ''' gPARAMS02.ClaveCompania instead of a parameter, and no status label is updated, though
    ''' DoEvents still runs between steps. Tables only the general run loads (gdtDATOsNOMINA,
    ''' gdtDATOsINFONAVIT, gdtDATOsEXTRAS, gdtTIEMPoEXTRA, gdtDESCANSOSANTI, the anticipated
    ''' vacation and incapacity tables, dbTIPOSINTEGRACION, dbINCAPACIDADESxTIPO) are not assigned
    ''' here and keep whatever an earlier run left in them.
    ''' </summary>
    Public Sub SetTablasCalculoIndividual(ByVal ClaveTrabajador As String, ByVal ClavePeriodo As String)
        Dim Periodo As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave(ClavePeriodo)
        Dim strMensaje As String = "Cargando información "

        System.Windows.Forms.Application.DoEvents()
        ' Replaces gdtTRABAJADORES with this single worker, so any earlier general worker list is
        ' gone afterwards.
        SetTRABAJADOrINDIVIDUAL(ClaveTrabajador)

        System.Windows.Forms.Application.DoEvents()
        SetMOVIMIENTOsIndividual(ClaveTrabajador, Periodo.FechaInicial, Periodo.FechaFinal)

        System.Windows.Forms.Application.DoEvents()
        ' The same choice between cutoff and period dates as in the general run. The window
        ' written here is also what SetFALTAsREINGRESoIndividual and SetINCAPACIDADEsFINIndividual
        ' receive further down.
        If gPARAMS02.TipoCorteAusentismo = "A" Then
            gPARAMS02.FechaFaltaInicial = Periodo.FechaCorteInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaCorteFinal
        Else
            gPARAMS02.FechaFaltaInicial = Periodo.FechaInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaFinal
        End If
        SetAUSENTISMOsIndividual(ClaveTrabajador, gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal)

        System.Windows.Forms.Application.DoEvents()
        If gPARAMS02.TipoCorteAusentismo = "A" Then
            gPARAMS02.FechaFaltaInicial = Periodo.FechaCorteInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaCorteFinal
        Else
            gPARAMS02.FechaFaltaInicial = Periodo.FechaInicial
            gPARAMS02.FechaFaltaFinal = Periodo.FechaFinal
        End If
        SetAUSENTISMOsConSueldoIndividual(ClaveTrabajador, gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal)

        System.Windows.Forms.Application.DoEvents()
        ' The incapacity window is read from gPARAMS02 as set before the call; this method does
        ' not change it.
        SetINCAPACIDADESIndividual(ClaveTrabajador, gPARAMS02.FechaIncapacidadInicial, gPARAMS02.FechaIncapacidadFinal)

        System.Windows.Forms.Application.DoEvents()
        SetVACACIONEsIndividual(ClaveTrabajador, gPARAMS02.FechaVacacionesInicial, gPARAMS02.FechaVacacionesFinal)

        System.Windows.Forms.Application.DoEvents()
        SetDESCANSOsIndividual(ClaveTrabajador, Periodo.FechaCorteInicial, Periodo.FechaCorteFinal)

        System.Windows.Forms.Application.DoEvents()
        SetFALTAsREINGRESoIndividual(ClaveTrabajador, gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal)

        System.Windows.Forms.Application.DoEvents()
        ' Gets the ausentism window, not the incapacity window passed to
        ' SetINCAPACIDADESIndividual, so gdtINCAPACIDADEsFIN and gdtINCAPACIDADES can cover
        ' different dates.
        SetINCAPACIDADEsFINIndividual(ClaveTrabajador, gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal)

        System.Windows.Forms.Application.DoEvents()
        SetDATOsANTERIOREsIndividual(ClaveTrabajador, Periodo.FechaInicial)

        System.Windows.Forms.Application.DoEvents()
        ' Acumulados start from the cutoff start date here; the finiquito run passes its
        ' settlement date instead.
        SetACUMULADOsIndividual(ClaveTrabajador, Periodo.FechaCorteInicial)

        System.Windows.Forms.Application.DoEvents()

        System.Windows.Forms.Application.DoEvents()
        SetSALDOsIndividual(ClaveTrabajador)
        System.Windows.Forms.Application.DoEvents()
        SetHISTORICoSUCURSALES()

        System.Windows.Forms.Application.DoEvents()
        ' Minimum wages by class, using the payroll type of this period and the company held in
        ' gPARAMS02.
        SetSALARIOsMINIMOSBYCLASE(Periodo.TipoNomina.ToString.Trim, gPARAMS02.ClaveCompania.Trim)

        System.Windows.Forms.Application.DoEvents()
        SetPORCENTAJEsIMSS()
        System.Windows.Forms.Application.DoEvents()

        System.Windows.Forms.Application.DoEvents()
        SetREGISTROsPATRONALES(gPARAMS02.ClaveCompania.Trim)
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        ' Previous-payroll perceptions for this worker only, keyed by the period's payroll type
        ' and start date.
        SetPERcNOMINaANTERIOrIndividual(ClaveTrabajador, Periodo.TipoNomina, Periodo.FechaInicial)

        System.Windows.Forms.Application.DoEvents()
        SetFESTIVOS(gPARAMS02.ClaveCompania.Trim)

        System.Windows.Forms.Application.DoEvents()
        SetDESCUENTOSiNFONAVIT()

    End Sub

    ''' <summary>
    ''' Loads one worker's tables for a settlement that ends on FechaBaja. The date windows start
    ''' from gPARAMS02's ausentism, incapacity and vacation windows, which this method reads but
    ''' never sets, so they must already hold the current period's values. Unlike the individual
    ''' run, it also loads anticipated and previous-period vacations, anticipated descansos,
    ''' overtime, incapacities by type and extra data for the worker. It uses no DoEvents and no
    ''' status text, so the UI does not repaint until it returns.
    ''' </summary>
    Public Sub SetTablasCalculoFiniquito(ByVal ClaveTrabajador As String, ByVal ClavePeriodo As String, ByVal FechaBaja As Date, ByVal IncluyeNomina As Boolean, ByVal FechaIngreso As Date, ByVal CveEmpresa As String, ByVal FechaFiniquito As Date)
        Dim nFecha_Periodo As Date
        Dim nFecha_incap As Date
        Dim nFecha_dias As Date

        Dim strMensaje As String
        Dim Periodo As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave(ClavePeriodo)

        ' With IncluyeNomina the window begins where gPARAMS02's window begins; otherwise it
        ' begins the day after that window ends, leaving the period itself out. IIf evaluates both
        ' branches and returns Object, which is converted back to Date on assignment.
        nFecha_Periodo = IIf(IncluyeNomina = True, gPARAMS02.FechaFaltaInicial, DateAdd(DateInterval.Day, 1, gPARAMS02.FechaFaltaFinal))
        nFecha_incap = IIf(IncluyeNomina = True, gPARAMS02.FechaIncapacidadInicial, DateAdd(DateInterval.Day, +1, gPARAMS02.FechaIncapacidadFinal))
        nFecha_dias = IIf(IncluyeNomina = True, gPARAMS02.FechaVacacionesInicial, DateAdd(DateInterval.Day, +1, gPARAMS02.FechaVacacionesFinal))

        ' A leaving date earlier than the computed start takes its place. Example: a falta window
        ' from day 1 to day 15 with IncluyeNomina False gives day 16; a FechaBaja of day 10 moves
        ' the start to day 10, so the range passed below covers only the leaving day.
        nFecha_Periodo = IIf(FechaBaja < nFecha_Periodo, FechaBaja, nFecha_Periodo)
        nFecha_incap = IIf(FechaBaja < nFecha_incap, FechaBaja, nFecha_incap)
        nFecha_dias = IIf(FechaBaja < nFecha_dias, FechaBaja, nFecha_dias)

        ' Replaces gdtTRABAJADORES with this single worker before any of the worker's detail
        ' tables are loaded.
        SetTRABAJADOrINDIVIDUAL(ClaveTrabajador)

        ' Movements run from the period start to FechaBaja, whatever IncluyeNomina says.
        SetMOVIMIENTOsIndividual(ClaveTrabajador, Periodo.FechaInicial, FechaBaja)

        SetAUSENTISMOsIndividual(ClaveTrabajador, nFecha_Periodo, FechaBaja)

        SetAUSENTISMOsConSueldoIndividual(ClaveTrabajador, nFecha_Periodo, FechaBaja)

        SetINCAPACIDADESIndividual(ClaveTrabajador, nFecha_incap, FechaBaja)

        SetINCAPACIDADEsFINIndividual(ClaveTrabajador, nFecha_incap, FechaBaja)

        SetVACACIONEsIndividual(ClaveTrabajador, nFecha_dias, FechaBaja)

        ' The per-worker anticipated and previous-period vacation loaders take no date range; they
        ' filter by payroll type, company and worker only.
        SetVACACIONESANTIByTrabajador(ClaveTrabajador, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        SetVACACIONESPERANTByTrabajador(ClaveTrabajador, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        SetDESCANSOsIndividual(ClaveTrabajador, Periodo.FechaInicial, FechaBaja)

        ' Anticipated descansos use the period's cutoff range, not a range that ends at FechaBaja.
        SetDESCANSOSANTIByTrabajador(ClaveTrabajador, Periodo.FechaCorteInicial, Periodo.FechaCorteFinal, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        SetFALTAsREINGRESoIndividual(ClaveTrabajador, nFecha_Periodo, FechaBaja)

        SetDATOsANTERIOREsIndividual(ClaveTrabajador, Periodo.FechaInicial)

        ' Acumulados are read from the settlement date FechaFiniquito, not from a period date.
        SetACUMULADOsIndividual(ClaveTrabajador, FechaFiniquito)

        ' Overtime is looked up by the period key Periodo.Clave for this worker.
        SetHORAsEXTRAByTrabajador(ClaveTrabajador, Periodo.Clave, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        SetSALDOsIndividual(ClaveTrabajador)
        SetHISTORICoSUCURSALES()

        ' Minimum wages are loaded by period start date here, unlike the class-based load in the
        ' other two runs.
        SetSALARIOsMINIMOS(Periodo.FechaInicial)

        SetPORCENTAJEsIMSS()
        ' Incapacities by type cover the worker's whole employment, from FechaIngreso to
        ' FechaBaja.
        SetINCAPACIDADESxTIPOByTrabajador(ClaveTrabajador, FechaIngreso, FechaBaja, Periodo.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        SetREGISTROsPATRONALES(CveEmpresa.Trim)
        SetTIPOsINTEGRACION(CveEmpresa.Trim)
        SetPERcNOMINaANTERIORByTrabajador(ClaveTrabajador, Periodo.TipoNomina, Periodo.FechaInicial, CveEmpresa.Trim)

        SetFESTIVOS(CveEmpresa.Trim)

        SetDESCUENTOSiNFONAVIT()

        ' Extra worker data is loaded last and replaces gdtDATOsEXTRAS with this worker's rows.
        SetDATOsEXTRASIndividual(ClaveTrabajador)

    End Sub

#Region "TABLAS PARA GENERAL"

    ''' <summary>
    ''' Fills gdtTRABAJADORES from the procedure, passing the three module filters along with
    ''' payroll type, user, company and SoloCambios. The adapter is built on cmd before cmd is
    ''' configured; it keeps that reference, so the settings made below are in force when Fill runs.
    ''' Like the other loaders, an exception shows a message box and the function returns normally,
    ''' and the Finally block disposes the adapter and command and closes the connection in every
    ''' case.
    ''' </summary>
    Public Function SetTRABAJADORES(ByVal Tiponomina As String, ByVal Usuario As String, ByVal CveEmpresa As String, ByVal SoloCambios As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadoresACalcular_Pfl_"
            ' CommandTimeout is measured in seconds, so 30000 lets a call run for more than eight
            ' hours before it times out.
            cmd.CommandTimeout = 30000

            ' The filters come from the module fields written by SetTablasCalculoGeneral, not from
            ' this method's parameters.
            Dim p0 As New SqlParameter("@FiltroEmpresa", _filtroEmpresa)
            cmd.Parameters.Add(p0)

            Dim p1 As New SqlParameter("@FiltroSucursal", _filtroSucursal)
            cmd.Parameters.Add(p1)

            Dim p2 As New SqlParameter("@FiltroNomina", _filtroNomina)
            cmd.Parameters.Add(p2)

            Dim pt As New SqlParameter("@Tiponomina", Tiponomina)
            cmd.Parameters.Add(pt)

            Dim p3 As New SqlParameter("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add(p3)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            Dim p5 As New SqlParameter("@SOLOCAMBIOS", SoloCambios.Trim)
            cmd.Parameters.Add(p5)

            ' The table is replaced only after the connection opens. If Open fails, the previous
            ' gdtTRABAJADORES stays in place; if Fill fails, this new table holds only the rows
            ' read before the error.
            gdtTRABAJADORES = New DataTable
            da.Fill(gdtTRABAJADORES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetTRABAJADORES : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()

            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the PTU worker list from a procedure with no parameters. It overwrites the same
    ''' gdtTRABAJADORES that regular runs use.
    ''' </summary>
    Public Function SetTRABAJADOREsPTU()
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadoresACalcularPTU_"
            cmd.CommandTimeout = 30000

            gdtTRABAJADORES = New DataTable
            da.Fill(gdtTRABAJADORES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetTRABAJADOREsPTU : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()

            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Variant of the PTU worker list from a separate procedure, also without parameters. It
    ''' overwrites gdtTRABAJADORES as well.
    ''' </summary>
    Public Function SetTRABAJADOREsPTuCAPTURADO()
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadoresACalcularPTUCapturado_"
            cmd.CommandTimeout = 30000

            gdtTRABAJADORES = New DataTable
            da.Fill(gdtTRABAJADORES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetTRABAJADOREsPTuCAPTURADO : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()

            cn.Close()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Payroll data for every worker of the payroll type and company. Tiponomina is sent as given;
    ''' SetTablasCalculoGeneral trims it before calling.
    ''' </summary>
    Public Function SetDATOsNOMINA(ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetDatosNomina_"
            cmd.CommandTimeout = 30000

            Dim p1 As New SqlParameter("@Tiponomina", Tiponomina)
            cmd.Parameters.Add(p1)

            Dim p2 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p2)

            gdtDATOsNOMINA = New DataTable
            da.Fill(gdtDATOsNOMINA)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDATOsNOMINA : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()

            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT data for the payroll type and company, both trimmed before they are bound.
    ''' </summary>
    Public Function SetDATOsINFONAVIT(ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetDatosInfonavit_"
            cmd.CommandTimeout = 30000

            Dim p2 As New SqlParameter("@Tiponomina", Tiponomina.Trim)
            cmd.Parameters.Add(p2)
            Dim p21 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p21)

            gdtDATOsINFONAVIT = New DataTable
            da.Fill(gdtDATOsINFONAVIT)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDATOsINFONAVIT : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()

            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Extra worker data for the payroll type and company. SetDATOsEXTRASIndividual writes the same
    ''' table for a single worker.
    ''' </summary>
    Public Function SetDATOsEXTRAS(ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadoresDatosExtras_"
            cmd.CommandTimeout = 30000

            Dim p2 As New SqlParameter("@Tiponomina", Tiponomina.Trim)
            cmd.Parameters.Add(p2)
            Dim p21 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p21)

            gdtDATOsEXTRAS = New DataTable
            da.Fill(gdtDATOsEXTRAS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDBDATOsEXTRAS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()

            cn.Close()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Replaces gdtDATOsEXTRAS with the rows of one worker, selected by the trimmed key.
    ''' </summary>
    Public Function SetDATOsEXTRASIndividual(ByVal ClaveTrabajador As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadoresDatosExtrasByTrabajador_"
            cmd.CommandTimeout = 30000

            Dim p2 As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            cmd.Parameters.Add(p2)

            gdtDATOsEXTRAS = New DataTable
            da.Fill(gdtDATOsEXTRAS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDBDATOsEXTRAS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()

            cn.Close()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Affiliation movements between FechaI and FechaF for a payroll type and company. The dates
    ''' are bound as Date parameters, so no text formatting is involved.
    ''' </summary>
    Public Function SetMOVIMIENTOS(ByVal FechaI As Date, ByVal FechaF As Date, ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetMovimientosAfiliatorios_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)

            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)


            Dim p3 As New SqlParameter("@Tiponomina", Tiponomina.Trim)
            cmd.Parameters.Add(p3)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtMOVIMIENTOS = New DataTable
            da.Fill(gdtMOVIMIENTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetMOVIMIENTOS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()

            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Opens the connection in its own Try and runs the query in the Finally block, so connection
    ''' errors and procedure errors are reported separately, under the "ERROR EN CONEXION" and
    ''' "ERROR SP" prefixes.
    ''' </summary>
    Public Function SetAUSENTISMOSs(ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            ' A failure here closes and disposes the connection before the message is shown.
            cn.Open()
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            System.Windows.Forms.MessageBox.Show("ERROR EN CONEXION: MOD_TABLAS.SetAUSENTISMOSs : " & ex.Message)
        Finally
            ' Runs whether or not Open succeeded; the inner Try shows its own message if the
            ' procedure call fails.
            Try
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAL_GetAusentismosPorFaltas_"
                cmd.CommandTimeout = 30000

                Dim p0 As New SqlParameter("@fecha_i", FechaI)
                cmd.Parameters.Add(p0)
                Dim p1 As New SqlParameter("@fecha_f", FechaF)
                cmd.Parameters.Add(p1)
                Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
                cmd.Parameters.Add(pTipoNomina)

                Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
                cmd.Parameters.Add(p4)

                gdtFALTAS = New DataTable
                da.Fill(gdtFALTAS)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("ERROR SP : MOD_TABLAS.SetAUSENTISMOSs : " & ex.Message)
            End Try
            ' Cleanup comes after the inner Try, so it runs whether the query succeeded or failed.
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same two-level error layout as SetAUSENTISMOSs, but it calls the with-pay procedure and
    ''' fills gdtAUSENTISMOSc.
    ''' </summary>
    Public Function SetAUSENTISMOSc(ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
        Catch ex As Exception
            cn.Close()
            cn.Dispose()
            System.Windows.Forms.MessageBox.Show("ERROR EN CONEXION: MOD_TABLAS.SetAUSENTISMOSc : " & ex.Message)
        Finally
            Try
                cmd.Connection = cn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_CALCULO_GetAusentismosConGoceSueldo_"
                cmd.CommandTimeout = 30000

                Dim p0 As New SqlParameter("@fecha_i", FechaI)
                cmd.Parameters.Add(p0)
                Dim p1 As New SqlParameter("@fecha_f", FechaF)
                cmd.Parameters.Add(p1)
                Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
                cmd.Parameters.Add(pTipoNomina)

                Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
                cmd.Parameters.Add(p4)

                gdtAUSENTISMOSc = New DataTable
                da.Fill(gdtAUSENTISMOSc)
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("ERROR SP : MOD_TABLAS.SetAUSENTISMOSc : " & ex.Message)
            End Try
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Descansos for the payroll type and company between FechaI and FechaF. The general run passes
    ''' the cutoff range.
    ''' </summary>
    Public Function SetDESCANSOS(ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorDescanso_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtDESCANSOS = New DataTable
            da.Fill(gdtDESCANSOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDESCANSOS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Descansos for vacations over the given range; the result replaces gdtDESCANSOSANTI.
    ''' </summary>
    Public Function SetDESCANSOSANTI(ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorDescansoANTI_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtDESCANSOSANTI = New DataTable
            da.Fill(gdtDESCANSOSANTI)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDESCANSOSANTI : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    Public Function SetDESCANSOSANTIByTrabajador(ByVal CveTrab As String, ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorDescansoANTIByTrabajador_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)

            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)

            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            ' The worker key is trimmed before it is bound, as in the other ByTrabajador loaders.
            Dim pCveTrab As New SqlParameter("@CVETRAB", CveTrab.Trim)
            cmd.Parameters.Add(pCveTrab)

            gdtDESCANSOSANTI = New DataTable
            da.Fill(gdtDESCANSOSANTI)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDESCANSOSANTIByTrabajador : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Incapacities between FechaI and FechaF for the payroll type and company. The general run
    ''' passes gPARAMS02's incapacity window.
    ''' </summary>
    Public Function SetINCAPACIDADES(ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorIncapacidades_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtINCAPACIDADES = New DataTable
            da.Fill(gdtINCAPACIDADES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetINCAPACIDADES : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Anticipated incapacities take no date range; only payroll type and company filter them.
    ''' </summary>
    Public Function SetINCAPACIDADESANTI(ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorIncapacidadesANTI_"
            cmd.CommandTimeout = 30000
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)
            gdtINCAPACIDADESANTI = New DataTable
            da.Fill(gdtINCAPACIDADESANTI)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESANTI : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds inline SQL that reads one month column of dbTRABACUM_M for a fixed list of concept
    ''' keys, in the year of FechaInicio. It covers every worker in dbENC77 whose cve343 is "SI" in
    ''' any letter case and whose NUM_DOC is positive. It runs on the book connection through
    ''' SqlHelper and replaces gdtDATOsANTERIORES.
    ''' </summary>
    Public Function SetDATOsANTERIORES(ByVal FechaInicio As Date)
        Dim MesLetras As String
        Dim Tabla As String

        Try
            ' Month returns 1 to 12, and subtracting 1 maps January to case 0. A start date in
            ' March therefore reads column A.marzo.
            Select Case Month(FechaInicio) - 1
                Case 0 : MesLetras = "enero"
                Case 1 : MesLetras = "febrero"
                Case 2 : MesLetras = "marzo"
                Case 3 : MesLetras = "abril"
                Case 4 : MesLetras = "mayo"
                Case 5 : MesLetras = "junio"
                Case 6 : MesLetras = "julio"
                Case 7 : MesLetras = "agosto"
                Case 8 : MesLetras = "septiembre"
                Case 9 : MesLetras = "octubre"
                Case 10 : MesLetras = "noviembre"
                Case 11 : MesLetras = "diciembre"
            End Select

            ' MesLetras becomes a column name of dbTRABACUM_M, aliased as total, so the result has
            ' the same column name whatever the month.
            Tabla = "" &
            "SELECT E.cve107, A.CLAVE_TRABAJADOR, A.CLAVE_CONCEPTO, A." & MesLetras & " AS total " & _
            "FROM dbENC77 E INNER JOIN dbTRABACUM_M A ON E.cve107=A.CLAVE_TRABAJADOR " & _
            "WHERE (E.NUM_DOC > 0) AND (A.anio=" & FechaInicio.Year.ToString & ") AND (UPPER(E.cve343)='SI') AND  " & _
            "(A.CLAVE_CONCEPTO = '51' OR A.CLAVE_CONCEPTO = 'PGR1' OR A.CLAVE_CONCEPTO = 'DVIG' OR A.CLAVE_CONCEPTO = 'DIAS' OR A.CLAVE_CONCEPTO = 'IMP1' " & _
            "OR A.CLAVE_CONCEPTO = 'SUBS' OR A.CLAVE_CONCEPTO = 'SUBN' OR A.CLAVE_CONCEPTO = 'AJUS' OR A.CLAVE_CONCEPTO = '51A' OR A.CLAVE_CONCEPTO = 'DIAS' " & _
            "OR A.CLAVE_CONCEPTO = 'DVAC' OR A.CLAVE_CONCEPTO = 'DPEND' OR A.CLAVE_CONCEPTO = 'CRED' OR A.CLAVE_CONCEPTO = 'SUPE' OR A.CLAVE_CONCEPTO = 'DINC' OR A.CLAVE_CONCEPTO = 'DAUS' " & _
            " OR A.CLAVE_CONCEPTO = 'DICG')"

            ' SqlHelper runs the statement on the book connection string and returns the filled
            ' table.
            gdtDATOsANTERIORES = SqlHelper.ExecuteDatatable(Tabla, gCONFIG.CONN_STRING_BOOK)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDATOsANTERIORES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works in two steps on the system connection: first it finds the previous period, then it
    ''' loads that period's data. The previous period is the one whose date range contains the day
    ''' before FechaInicio, for this payroll type and company, with a key longer than three
    ''' characters and with both P.CVE71 and P.CVE72 starting with N. The key found is passed to
    ''' sp_CAL_GetDatosAnteriores2_, and the result replaces gdtDATOsANTERIORES, not
    ''' gdtDATOsANTERIORES2.
    ''' </summary>
    Public Function SetDATOsANTERIORES2(ByVal FechaInicio As Date, ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim Fecha As Date
        Dim PERIODO_ANTERIOR As String
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            ' Example: a period that starts on the 16th makes Fecha the 15th, and the query looks
            ' for the period whose range includes the 15th.
            Fecha = DateAdd(DateInterval.Day, -1, FechaInicio)
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.Text

            ' dateadd(dd, datediff(dd, 0, x), 0) drops the time part from both bounds, so the day
            ' is compared inclusively at each end. Fecha is written as a month-first text literal,
            ' which SQL Server parses under the session's date format.
            cmd.CommandText = "SELECT D.cve64 AS CLAVE_PERIODO " & _
            "FROM dbDET46 D " & _
            "INNER JOIN dbENC46 E ON D.NUM_DOC = E.NUM_DOC " & _
            "INNER JOIN dbENC45 P ON D.num49 = P.NUM_DOC " & _
            "WHERE(E.NUM_DOC > 0) AND ((dateadd(dd,datediff(dd, 0, D.fha64),0)<='" & Format(Fecha, "MM/dd/yyyy") & "') AND (dateadd(dd,datediff(dd, 0, D.fha65),0)>='" & Format(Fecha, "MM/dd/yyyy") & "')) and (E.cve63 = @Tiponomina) AND (E.clave_empresa = @CVEEMPRESA) AND (LEN(RTRIM(D.cve64))>3) AND P.CVE71 LIKE 'N%' AND P.CVE72 LIKE 'N%'"
            cmd.CommandTimeout = 30000
            ' If() binds an empty string when Tiponomina is Nothing, so the parameter always has a
            ' value.
            Dim pTiponomina As New SqlParameter("@Tiponomina", If(Tiponomina, ""))
            cmd.Parameters.Add(pTiponomina)
            Dim pCveEmpresa As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(pCveEmpresa)

            ' ExecuteScalar returns the first column of the first row, so when several periods
            ' cover that day only one key is used. Trim strips padding from the key before it is
            ' passed on.
            PERIODO_ANTERIOR = Trim(cmd.ExecuteScalar)
            ' The first connection and command are released here because the second step assigns
            ' new ones to the same variables.
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()

            ' The second step uses the system connection string too, not the book connection used
            ' by most loaders.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetDatosAnteriores2_"
            cmd.CommandTimeout = 30000

            Dim p1 As New SqlParameter("@auxPERIODO", PERIODO_ANTERIOR)
            cmd.Parameters.Add(p1)

            gdtDATOsANTERIORES = New DataTable
            ' A new adapter is created on the second command; the Finally block disposes whichever
            ' adapter and command are current.
            da = New SqlDataAdapter(cmd)
            da.Fill(gdtDATOsANTERIORES)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDATOsANTERIORES2 : " & ex.Message)
        Finally
            da.Dispose()
            ' cn and cmd are checked for Nothing because an exception raised before their first
            ' assignment leaves them unset.
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the same inline SELECT as SetDATOsANTERIORES, with three differences: the month comes
    ''' from MES_ACUMULA and the year from Ejercicio, it runs on the system connection, and it fills
    ''' gdtDATOsANTERIORES2. Example: a MES_ACUMULA of 12 reads column A.diciembre of the rows for
    ''' year Ejercicio.
    ''' </summary>
    Public Function SetDATOsANTERIORES3(ByVal MES_ACUMULA As Integer, ByVal Ejercicio As Integer)
        Dim MesLetras As String
        Dim Sql As String
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            ' MES_ACUMULA is taken as a month number from 1 to 12; 1 selects enero.
            Select Case MES_ACUMULA - 1
                Case 0 : MesLetras = "enero"
                Case 1 : MesLetras = "febrero"
                Case 2 : MesLetras = "marzo"
                Case 3 : MesLetras = "abril"
                Case 4 : MesLetras = "mayo"
                Case 5 : MesLetras = "junio"
                Case 6 : MesLetras = "julio"
                Case 7 : MesLetras = "agosto"
                Case 8 : MesLetras = "septiembre"
                Case 9 : MesLetras = "octubre"
                Case 10 : MesLetras = "noviembre"
                Case 11 : MesLetras = "diciembre"
            End Select

            ' The year is taken from Ejercicio as text, and the concept list matches the one in
            ' SetDATOsANTERIORES.
            Sql = "" &
            "SELECT E.cve107, A.CLAVE_TRABAJADOR, A.CLAVE_CONCEPTO, A." & MesLetras & " AS total " & _
            "FROM dbENC77 E INNER JOIN dbTRABACUM_M A ON E.cve107=A.CLAVE_TRABAJADOR " & _
            "WHERE (E.NUM_DOC > 0) AND (A.anio=" & Ejercicio.ToString.Trim & ") AND (UPPER(E.cve343)='SI') AND  " & _
            "(A.CLAVE_CONCEPTO = '51' OR A.CLAVE_CONCEPTO = 'PGR1' OR A.CLAVE_CONCEPTO = 'DVIG' OR A.CLAVE_CONCEPTO = 'DIAS' OR A.CLAVE_CONCEPTO = 'IMP1' " & _
            "OR A.CLAVE_CONCEPTO = 'SUBS' OR A.CLAVE_CONCEPTO = 'SUBN' OR A.CLAVE_CONCEPTO = 'AJUS' OR A.CLAVE_CONCEPTO = '51A' OR A.CLAVE_CONCEPTO = 'DIAS' " & _
            "OR A.CLAVE_CONCEPTO = 'DVAC' OR A.CLAVE_CONCEPTO = 'DPEND' OR A.CLAVE_CONCEPTO = 'CRED' OR A.CLAVE_CONCEPTO = 'SUPE' OR A.CLAVE_CONCEPTO = 'DINC' OR A.CLAVE_CONCEPTO = 'DAUS' " & _
            " OR A.CLAVE_CONCEPTO = 'DICG')"

            ' Opened on the system connection string, unlike SetDATOsANTERIORES, which uses the
            ' book connection.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.Text
            cmd.CommandText = Sql
            gdtDATOsANTERIORES2 = New DataTable
            da = New SqlDataAdapter(cmd)
            da.Fill(gdtDATOsANTERIORES2)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDATOsANTERIORES3 : " & ex.Message)
        Finally
            da.Dispose()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Vacation days between FechaI and FechaF for the payroll type and company. The general run
    ''' passes gPARAMS02's vacation window.
    ''' </summary>
    Public Function SetVACACIONES(ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorDias_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtVACACIONES = New DataTable
            da.Fill(gdtVACACIONES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetVACACIONES : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Anticipated vacations for the payroll type and company, with no date range.
    ''' </summary>
    Public Function SetVACACIONESANTI(ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosVacacionesAnti_"
            cmd.CommandTimeout = 30000

            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)
            gdtVACACIONESANTI = New DataTable
            da.Fill(gdtVACACIONESANTI)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetVACACIONESANTI : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Per-worker version of SetVACACIONESANTI; it replaces the same gdtVACACIONESANTI.
    ''' </summary>
    Public Function SetVACACIONESANTIByTrabajador(ByVal ClaveTrabajador As String, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosVacacionesAntiByTrabajador_"
            cmd.CommandTimeout = 30000

            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            Dim pClaveTrabajador As New SqlParameter("@CVETRAB", ClaveTrabajador.Trim)
            cmd.Parameters.Add(pClaveTrabajador)

            gdtVACACIONESANTI = New DataTable
            da.Fill(gdtVACACIONESANTI)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetVACACIONESANTIByTrabajador : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Vacations from earlier periods for the payroll type and company; no dates are sent.
    ''' </summary>
    Public Function SetVACACIONESPERANT(ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosVacacionesAntes_"
            cmd.CommandTimeout = 30000
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtVACACIONESPERANT = New DataTable
            da.Fill(gdtVACACIONESPERANT)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetVACACIONESPERANT : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    Public Function SetVACACIONESPERANTByTrabajador(ByVal ClaveTrabajador As String, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosVacacionesAntesByTrabajador_"
            cmd.CommandTimeout = 30000
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            Dim p5 As New SqlParameter("@CVETRAB", ClaveTrabajador.Trim)
            cmd.Parameters.Add(p5)

            gdtVACACIONESPERANT = New DataTable
            da.Fill(gdtVACACIONESPERANT)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetVACACIONESPERANTByTrabajador : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls the same procedure, with the same parameters, as SetAUSENTISMOSs, but uses a single
    ''' Try and stores the result in gdtFALTAsREINGRESO.
    ''' </summary>
    Public Function SetFALTAsREINGRESO(ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorFaltas_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtFALTAsREINGRESO = New DataTable
            da.Fill(gdtFALTAsREINGRESO)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetFALTAsREINGRESO : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Loads the incidents of every worker of the payroll type and company into gdtPERcDEDUC,
    ''' replacing its previous contents.
    ''' </summary>
    Public Function SetNOMINA(ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetIncidenciasDeTrabajadores_"
            cmd.CommandTimeout = 30000

            Dim pTiponoma As New SqlParameter("@TipoNomina", Tiponomina.Trim)
            cmd.Parameters.Add(pTiponoma)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtPERcDEDUC = New DataTable
            da.Fill(gdtPERcDEDUC)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetNOMINA : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads acumulados from the period start date into gdtACUMULADOS. None of the three entry
    ''' points call it; the general run uses SetACUMULADOS2.
    ''' </summary>
    Public Function SetACUMULADOS(ByVal FechaInicio As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetAcumulados_"
            Dim p1 As SqlParameter
            p1 = New SqlParameter("@fecha_inicio_periodo", FechaInicio)
            cmd.Parameters.Add(p1)

            gdtACUMULADOS = New DataTable
            da.Fill(gdtACUMULADOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetACUMULADOS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Acumulados keyed by period, payroll type and company. It replaces the same gdtACUMULADOS
    ''' that SetACUMULADOsIndividual writes.
    ''' </summary>
    Public Function SetACUMULADOS2(ByVal CPERIODO As String, ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetAcumulados2_"
            Dim p1 As SqlParameter
            ' CPERIODO is the period key; SetTablasCalculoGeneral passes g_PERIODO_ACTUAL.
            p1 = New SqlParameter("@cveperiodo", CPERIODO)
            cmd.Parameters.Add(p1)

            Dim pTiponomina As New SqlParameter("@Tiponomina", Tiponomina.Trim)
            cmd.Parameters.Add(pTiponomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtACUMULADOS = New DataTable
            da.Fill(gdtACUMULADOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetACUMULADOS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Overtime rows for the period, payroll type and company from spTransferHorasExtra_, placed in
    ''' gdtTIEMPoEXTRA.
    ''' </summary>
    Public Function SetHORAsEXTRA(ByVal ClavePeriodo As String, ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "spTransferHorasExtra_"
            cmd.CommandTimeout = 30000

            Dim p1 As New SqlParameter("@PERIODO", ClavePeriodo)
            cmd.Parameters.Add(p1)

            Dim pTiponomina As New SqlParameter("@Tiponomina", Tiponomina.Trim)
            cmd.Parameters.Add(pTiponomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtTIEMPoEXTRA = New DataTable
            da.Fill(gdtTIEMPoEXTRA)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetHORAsEXTRA : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    Public Function SetHORAsEXTRAByTrabajador(ByVal ClaveTrab As String, ByVal ClavePeriodo As String, ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "spTransferHorasExtraByTrabajador_"
            cmd.CommandTimeout = 30000

            Dim p1 As New SqlParameter("@PERIODO", ClavePeriodo)
            cmd.Parameters.Add(p1)

            Dim pTiponomina As New SqlParameter("@Tiponomina", Tiponomina.Trim)
            cmd.Parameters.Add(pTiponomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            Dim pCveTrab As New SqlParameter("@CVETRAB", ClaveTrab.Trim)
            cmd.Parameters.Add(pCveTrab)

            gdtTIEMPoEXTRA = New DataTable
            da.Fill(gdtTIEMPoEXTRA)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetHORAsEXTRAByTrabajador : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Balances for every worker of the payroll type and company. SetSALDOsIndividual replaces the
    ''' table with a single worker's rows.
    ''' </summary>
    Public Function SetSALDOS(ByVal Tiponomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetSaldosTrabajador_"
            cmd.CommandTimeout = 30000

            Dim pTiponomina As New SqlParameter("@Tiponomina", Tiponomina.Trim)
            cmd.Parameters.Add(pTiponomina)

            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            gdtSALDOS = New DataTable
            da.Fill(gdtSALDOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetSALDOS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' ClaveNomina receives the period's payroll type from the general run. The start date picks
    ''' which previous payroll the procedure reads.
    ''' </summary>
    Public Function SetPERcNOMINaANTERIOR(ByVal ClaveNomina As String, ByVal FechaInicioPeriodo As Date, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetPERCNominaAnterior_"
            cmd.CommandTimeout = 30000

            Dim p1 As New SqlParameter("@CLAVE_NOMINA", ClaveNomina)
            cmd.Parameters.Add(p1)
            Dim p3 As New SqlParameter("@fecha_inicio_periodo", FechaInicioPeriodo)
            cmd.Parameters.Add(p3)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)
            gdtPERcNOMINaANTERIOR = New DataTable
            da.Fill(gdtPERcNOMINaANTERIOR)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetPERcNOMINaANTERIOR : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Uses the same procedure as SetPERcNOMINaANTERIOrIndividual, but trims the worker and payroll
    ''' keys before binding them.
    ''' </summary>
    Public Function SetPERcNOMINaANTERIORByTrabajador(ByVal ClaveTrabajador As String, ByVal ClaveNomina As String, ByVal FechaInicioPeriodo As Date, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetPERCNominaAnteriorByTrabajador_"
            cmd.CommandTimeout = 30000

            Dim pClaveTrabajador As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            cmd.Parameters.Add(pClaveTrabajador)

            Dim pClaveNomina As New SqlParameter("@CLAVE_NOMINA", ClaveNomina.Trim)
            cmd.Parameters.Add(pClaveNomina)

            Dim pFechaInicioPeriodo As New SqlParameter("@fecha_inicio_periodo", FechaInicioPeriodo)
            cmd.Parameters.Add(pFechaInicioPeriodo)

            gdtPERcNOMINaANTERIOR = New DataTable
            da.Fill(gdtPERcNOMINaANTERIOR)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetPERcNOMINaANTERIORByTrabajador : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function


    Public Function SetFESTIVOS(ByVal CveEmp As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALENDARIO_CatalogoFestivosCalculo_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@CLAVE_EMPRESA", CveEmp.Trim)
            cmd.Parameters.Add(p0)

            gdtFESTIVOS = New DataTable
            da.Fill(gdtFESTIVOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetFESTIVOS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls sp_CLS_CALCULO_GetRegistrosPatronales_ with no parameters and fills the branch-history
    ''' table used by every run.
    ''' </summary>
    Public Function SetHISTORICoSUCURSALES()
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetRegistrosPatronales_"
            cmd.CommandTimeout = 30000
            dbTRAHISSUjoindbSUCURSALjoindbREGIPATR = New DataTable
            da.Fill(dbTRAHISSUjoindbSUCURSALjoindbREGIPATR)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetHISTORICoSUCURSALES : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Minimum wages in force at FechaInicial. The finiquito run uses this instead of the
    ''' class-based loader.
    ''' </summary>
    Public Function SetSALARIOsMINIMOS(ByVal FechaInicial As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetSalariosMinimos_"
            cmd.CommandTimeout = 30000

            Dim p1 As New SqlParameter("@fecha", FechaInicial)
            cmd.Parameters.Add(p1)

            dbMINIMOS = New DataTable
            da.Fill(dbMINIMOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetSALARIOsMINIMOS : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    Public Function SetSALARIOsMINIMOSBYCLASE(ByVal TipoNomina As String, ByVal ClaveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetSalariosMinimosByClase_"
            cmd.CommandTimeout = 30000

            Dim p1 As New SqlParameter("@TIPONOM", TipoNomina.Trim)
            cmd.Parameters.Add(p1)

            Dim p2 As New SqlParameter("@CVEEMPRESA", ClaveEmpresa.Trim)
            cmd.Parameters.Add(p2)

            dbMINIMOS = New DataTable
            da.Fill(dbMINIMOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetSALARIOsMINIMOSBYCLASE : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads every row of dbENC14, exposing fha20 as FECHA and the numeric columns under short
    ''' aliases. The aliases become the column names of dbPORCIMSS, so changing one changes the name
    ''' any reader sees.
    ''' </summary>
    Public Function SetPORCENTAJEsIMSS()
        Dim cadena As String

        Try
            ' The statement has no parameters and no filter; the whole table is reloaded on each
            ' call.
            cadena = "" & _
            "SELECT P.fha20 AS FECHA, P.num26 AS cfp, P.num27 AS cpp, P.num28 AS cpt, P.num29 AS crpp, P.num30 AS crpt, " & _
            "P.num31 AS pdp, P.num32 AS pdt, P.num33 AS ivp, P.num34 AS ivt, P.num35 AS ivst, P.num36 AS guard, P.num37 AS retiro, " & _
            "P.num38 AS cvp, P.num39 AS cvt, P.num40 AS cvst, P.num335 as APINF " & _
            "FROM dbENC14 P"

            dbPORCIMSS = SqlHelper.ExecuteDatatable(cadena, gCONFIG.CONN_STRING_BOOK)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetPORCENTAJEsIMSS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacities grouped by type over the given range. The general run passes the cutoff range.
    ''' </summary>
    Public Function SetINCAPACIDADESxTIPO(ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorIncapacidadesXTipo2_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)

            dbINCAPACIDADESxTIPO = New DataTable
            da.Fill(dbINCAPACIDADESxTIPO)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESxTIPO : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Per-worker version; the finiquito run passes the worker's whole employment span, from
    ''' FechaIngreso to FechaBaja.
    ''' </summary>
    Public Function SetINCAPACIDADESxTIPOByTrabajador(ByVal ClaveTrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date, ByVal TipoNomina As String, ByVal CveEmpresa As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_GetAusentismosPorIncapacidadesXTipo2ByTrabajador_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)
            Dim pTipoNomina As New SqlParameter("@TipoNomina", TipoNomina.Trim)
            cmd.Parameters.Add(pTipoNomina)
            Dim p4 As New SqlParameter("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add(p4)
            Dim pClaveTrabajador As New SqlParameter("@CVETRAB", ClaveTrabajador.Trim)
            cmd.Parameters.Add(pClaveTrabajador)
            dbINCAPACIDADESxTIPO = New DataTable
            da.Fill(dbINCAPACIDADESxTIPO)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESxTIPOByTrabajador : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Joins each worker of the company (dbENC77) to its branch (dbENC7, on cve111 = cve16) and to
    ''' the branch's patronal register (dbENC128, on txt163 = cve13), returning zone and riesgo
    ''' under readable aliases. The inner joins drop workers whose branch or register row is
    ''' missing.
    ''' </summary>
    Public Function SetREGISTROsPATRONALES(ByVal CveEmpresa As String)
        Dim Sql As String
        Try
            ' Single quotes in the company key are doubled before the key goes into the literal,
            ' so a key A'B appears as 'A''B' in the statement.
            Sql = "select t.cve107 as CLAVE_TRABAJADOR, t.cve340 AS CLAVE_EMPRESA, t.cve111 as CLAVE_SUCURSAL, s.txt163 as REGISTRO_PATRONAL, rp.cve14 as ZONA, rp.num156 as RIESGO_TRABAJO " & _
            "from dbENC77 t inner join dbENC7 s ON t.cve111 = s.cve16 " & _
            "               inner join dbENC128 rp ON s.txt163 = rp.cve13 where (t.cve340 = '" & CveEmpresa.Trim.Replace("'", "''") & "')"
            ' Runs through SqlHelper on the book connection and replaces gdtREgPATRONALES.
            gdtREgPATRONALES = SqlHelper.ExecuteDatatable(Sql, gCONFIG.CONN_STRING_BOOK)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetREGISTROsPATRONALES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CLS_CATALOGOS with the trimmed company key; a failure leaves the previous
    ''' dbTIPOSINTEGRACION in place.
    ''' </summary>
    Public Function SetTIPOsINTEGRACION(ByVal CveEmpresa As String)
        Try
            dbTIPOSINTEGRACION = CLS_CATALOGOS.GetCatalogoTiposIntegracionByEmpresa(CveEmpresa.Trim)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetTIPOsINTEGRACION : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the full concept catalog through CLS_CATALOGOS; it takes no filter.
    ''' </summary>
    Public Function SetCATALOGoCONCEPTOS()
        Try
            dbCATALOGOCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptos()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetCATALOGoCONCEPTOS : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the INFONAVIT discount table in memory with six rows. Each row is a range from
    ''' Rango_inferior to Rango_superior with one value in each of the columns 20%, 25% and 30%. The
    ''' ranges rise row by row, and the last row's upper bound of 99999 leaves the top end open. A
    ''' new table is created on each call, so changes a reader makes to the rows do not survive the
    ''' next load.
    ''' </summary>
    Public Function SetDESCUENTOSiNFONAVIT()
        Dim col As DataColumn
        Dim dROW As DataRow

        Try
            gdtDESCUENTOsINFONAVIT = New DataTable
            col = New DataColumn("Rango_inferior")
            col.DataType = GetType(Double)
            gdtDESCUENTOsINFONAVIT.Columns.Add(col)
            col = New DataColumn("Rango_superior")
            col.DataType = GetType(Double)
            gdtDESCUENTOsINFONAVIT.Columns.Add(col)
            col = New DataColumn("20%")
            col.DataType = GetType(Double)
            gdtDESCUENTOsINFONAVIT.Columns.Add(col)
            col = New DataColumn("25%")
            col.DataType = GetType(Double)
            gdtDESCUENTOsINFONAVIT.Columns.Add(col)
            col = New DataColumn("30%")
            col.DataType = GetType(Double)
            gdtDESCUENTOsINFONAVIT.Columns.Add(col)

            ' The default view is sorted on the lower bound before the rows are added. A DataView
            ' keeps its sort as rows arrive, so DefaultView lists rows by Rango_inferior even if
            ' they are inserted out of order.
            gdtDESCUENTOsINFONAVIT.DefaultView.Sort = ("Rango_inferior")

            ' Each row's lower bound is 0.01 above the previous row's upper bound. For example,
            ' 3.0 lies within the second row's bounds, 2.51 to 3.5, whose 25% column holds 21.
            dROW = gdtDESCUENTOsINFONAVIT.NewRow
            dROW("Rango_inferior") = 0
            dROW("Rango_superior") = 2.5
            dROW("20%") = 15.7
            dROW("25%") = 19.6
            dROW("30%") = 24.6
            gdtDESCUENTOsINFONAVIT.Rows.Add(dROW)

            dROW = gdtDESCUENTOsINFONAVIT.NewRow
            dROW("Rango_inferior") = 2.51
            dROW("Rango_superior") = 3.5
            dROW("20%") = 16.8
            dROW("25%") = 21
            dROW("30%") = 26
            gdtDESCUENTOsINFONAVIT.Rows.Add(dROW)

            dROW = gdtDESCUENTOsINFONAVIT.NewRow
            dROW("Rango_inferior") = 3.51
            dROW("Rango_superior") = 4.5
            dROW("20%") = 17.2
            dROW("25%") = 21.5
            dROW("30%") = 26.5
            gdtDESCUENTOsINFONAVIT.Rows.Add(dROW)

            dROW = gdtDESCUENTOsINFONAVIT.NewRow
            dROW("Rango_inferior") = 4.51
            dROW("Rango_superior") = 5.5
            dROW("20%") = 17.7
            dROW("25%") = 22.1
            dROW("30%") = 27.1
            gdtDESCUENTOsINFONAVIT.Rows.Add(dROW)

            dROW = gdtDESCUENTOsINFONAVIT.NewRow
            dROW("Rango_inferior") = 5.51
            dROW("Rango_superior") = 6.5
            dROW("20%") = 17.8
            dROW("25%") = 22.3
            dROW("30%") = 27.3
            gdtDESCUENTOsINFONAVIT.Rows.Add(dROW)

            ' In the top row each percent column holds the number in its header: 20, 25 and 30.
            dROW = gdtDESCUENTOsINFONAVIT.NewRow
            dROW("Rango_inferior") = 6.51
            dROW("Rango_superior") = 99999
            dROW("20%") = 20
            dROW("25%") = 25
            dROW("30%") = 30
            gdtDESCUENTOsINFONAVIT.Rows.Add(dROW)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDESCUENTOSiNFONAVIT : " & ex.Message)
        End Try
    End Function
#End Region

#Region "TABLAS PARA INDIVIDUAL"

    ''' <summary>
    ''' Replaces gdtTRABAJADORES with one worker. The key is bound untrimmed, unlike in the
    ''' ByTrabajador loaders.
    ''' </summary>
    Public Function SetTRABAJADOrINDIVIDUAL(ByVal ClaveTrabajador As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorACalcular_"
            cmd.CommandTimeout = 30000

            Dim p As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p)

            gdtTRABAJADORES = New DataTable
            da.Fill(gdtTRABAJADORES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetTRABAJADOrINDIVIDUAL : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' One worker's movements from FechaI to FechaF. The finiquito run ends the range at FechaBaja.
    ''' </summary>
    Public Function SetMOVIMIENTOsIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorMovimientos_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p1)
            Dim p2 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p2)

            gdtMOVIMIENTOS = New DataTable
            da.Fill(gdtMOVIMIENTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetMOVIMIENTOsIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' One worker's ausentisms over the given range, placed in gdtFALTAS.
    ''' </summary>
    Public Function SetAUSENTISMOsIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorAusentismos_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p1)
            Dim p2 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p2)

            gdtFALTAS = New DataTable
            da.Fill(gdtFALTAS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetAUSENTISMOsIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' One worker's paid ausentisms over the given range, placed in gdtAUSENTISMOSc.
    ''' </summary>
    Public Function SetAUSENTISMOsConSueldoIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorAusentismosConSueldo_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p1)
            Dim p2 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p2)

            gdtAUSENTISMOSc = New DataTable
            da.Fill(gdtAUSENTISMOSc)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetAUSENTISMOsConSueldoIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' One worker's incapacities over the given range, placed in gdtINCAPACIDADES.
    ''' </summary>
    Public Function SetINCAPACIDADESIndividual(ByVal Clavetrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorIncapacidades_"
            cmd.CommandTimeout = 30000
            Dim p As New SqlParameter("@CLAVE_TRABAJADOR", Clavetrabajador)
            cmd.Parameters.Add(p)
            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)

            gdtINCAPACIDADES = New DataTable
            da.Fill(gdtINCAPACIDADES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' One worker's vacation days over the given range, placed in gdtVACACIONES.
    ''' </summary>
    Public Function SetVACACIONEsIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorVacaciones_"
            cmd.CommandTimeout = 30000
            Dim p As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p)
            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)

            gdtVACACIONES = New DataTable
            da.Fill(gdtVACACIONES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetVACACIONEsIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' One worker's descansos over the given range. The individual run passes the cutoff range; the
    ''' finiquito run passes the period start to FechaBaja.
    ''' </summary>
    Public Function SetDESCANSOsIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorDescansos_"
            cmd.CommandTimeout = 30000
            Dim p As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p)
            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)

            gdtDESCANSOS = New DataTable
            da.Fill(gdtDESCANSOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetDESCANSOsIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls the same procedure as SetAUSENTISMOsIndividual but stores the rows in
    ''' gdtFALTAsREINGRESO.
    ''' </summary>
    Public Function SetFALTAsREINGRESoIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorAusentismos_"
            cmd.CommandTimeout = 30000

            Dim p0 As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p1)
            Dim p2 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p2)

            gdtFALTAsREINGRESO = New DataTable
            da.Fill(gdtFALTAsREINGRESO)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetFALTAsREINGRESoIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls the same procedure as SetINCAPACIDADESIndividual but stores the rows in
    ''' gdtINCAPACIDADEsFIN.
    ''' </summary>
    Public Function SetINCAPACIDADEsFINIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date, ByVal FechaF As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorIncapacidades_"
            cmd.CommandTimeout = 30000
            Dim p As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p)
            Dim p0 As New SqlParameter("@fecha_i", FechaI)
            cmd.Parameters.Add(p0)
            Dim p1 As New SqlParameter("@fecha_f", FechaF)
            cmd.Parameters.Add(p1)

            gdtINCAPACIDADEsFIN = New DataTable
            da.Fill(gdtINCAPACIDADEsFIN)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetINCAPACIDADEsFINIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    Public Function SetDATOsANTERIOREsIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date)
        Dim MesLetras As String
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            ' Month returns 1 to 12, and subtracting 1 maps January to case 0, as in
            ' SetDATOsANTERIORES.
            Select Case Month(FechaI) - 1
                Case 0 : MesLetras = "enero"
                Case 1 : MesLetras = "febrero"
                Case 2 : MesLetras = "marzo"
                Case 3 : MesLetras = "abril"
                Case 4 : MesLetras = "mayo"
                Case 5 : MesLetras = "junio"
                Case 6 : MesLetras = "julio"
                Case 7 : MesLetras = "agosto"
                Case 8 : MesLetras = "septiembre"
                Case 9 : MesLetras = "octubre"
                Case 10 : MesLetras = "noviembre"
                Case 11 : MesLetras = "diciembre"
            End Select

            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorDatosAnteriores_"
            cmd.CommandTimeout = 30000

            Dim pClaveTrabajador As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(pClaveTrabajador)
            Dim pMes As New SqlParameter("@mes", MesLetras)
            cmd.Parameters.Add(pMes)
            Dim pAnio As New SqlParameter("@anio", FechaI.Year)
            cmd.Parameters.Add(pAnio)

            gdtDATOsANTERIORES = New DataTable
            da.Fill(gdtDATOsANTERIORES)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' FechaI is the start point for acumulados: the cutoff start in individual runs and
    ''' FechaFiniquito in finiquito runs.
    ''' </summary>
    Public Function SetACUMULADOsIndividual(ByVal ClaveTrabajador As String, ByVal FechaI As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetAcumuladosByTrabajador_"
            Dim p1 As SqlParameter
            p1 = New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p1)
            Dim p2 As SqlParameter
            p2 = New SqlParameter("@fecha_inicio_periodo", FechaI)
            cmd.Parameters.Add(p2)

            gdtACUMULADOS = New DataTable
            da.Fill(gdtACUMULADOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetACUMULADOsIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' One worker's balances. The result replaces the company-wide gdtSALDOS.
    ''' </summary>
    Public Function SetSALDOsIndividual(ByVal ClaveTrabajador As String)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetTrabajadorSaldos_"
            cmd.CommandTimeout = 30000

            Dim p As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(p)

            gdtSALDOS = New DataTable
            da.Fill(gdtSALDOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetSALDOsIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls the same procedure as SetPERcNOMINaANTERIORByTrabajador, but the worker and payroll
    ''' keys are bound without trimming.
    ''' </summary>
    Public Function SetPERcNOMINaANTERIOrIndividual(ByVal ClaveTrabajador As String, ByVal ClaveNomina As String, ByVal FechaInicioPeriodo As Date)
        Dim cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim cmd As New SqlCommand
        Dim da As New SqlDataAdapter(cmd)

        Try
            cn.Open()
            cmd.Connection = cn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_GetPERCNominaAnteriorByTrabajador_"
            cmd.CommandTimeout = 30000

            Dim pClaveTrabajador As New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmd.Parameters.Add(pClaveTrabajador)

            Dim pClaveNomina As New SqlParameter("@CLAVE_NOMINA", ClaveNomina)
            cmd.Parameters.Add(pClaveNomina)

            Dim pFechaInicioPeriodo As New SqlParameter("@fecha_inicio_periodo", FechaInicioPeriodo)
            cmd.Parameters.Add(pFechaInicioPeriodo)

            gdtPERcNOMINaANTERIOR = New DataTable
            da.Fill(gdtPERcNOMINaANTERIOR)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("MOD_TABLAS.SetPERcNOMINaANTERIOrIndividual : " & ex.Message)
        Finally
            da.Dispose()
            cmd.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Function

#End Region

End Module
End Namespace
