' Calculates payroll concepts for one worker and period. Each result is written into the Total of
' a concept entry in mCONCEPTOS, looked up by string key, and the day counters also write it into
' Cap1. Each method first checks the entry's Capturado flag, and a captured entry simply takes its
' Cap1 as Total. The two tax methods run CLS_IMPUESTOS.CalculoReglamento113_ on a monthly salary
' and read ISPT back. They read the Totals of 08A, 31, EX31, 31A and PGR3 as they stand, so those
' concepts need their totals in place before these methods run. The day counters filter global
' DataTables of absences and disabilities by worker key, a date window chosen through gPARAMS02
' and a type code, and store the row count. Each method catches its own exceptions, shows them in
' a message box and returns normally, and results travel only through mCONCEPTOS.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_Calculadora
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FUNCIONES_COMUNES

Partial Public Class CLS_DISENO
    Implements I_FORMULARIO

#Region "    CONCEPTOS DE EVENTUALIDAD "
    '84-DUPLICADO_DE_GAFETE_ 
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Concept 84 has no formula. When it is not captured, Total is left untouched, so
                ' it keeps whatever an earlier step or run put there.
                If .Item("84").Capturado Then
                    ' Cap1 is copied without rounding or a sign check, so a negative captured
                    ' amount becomes a negative Total.
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so the payroll run goes on and
            ' concept 84 keeps its previous total.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + ex.Message)
        End Try
    End Function
    '85-REPOSICION_DE_TARJETA_DE_VALES_DE_DESPENSA
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern as 84: a captured 85 takes Cap1 as its Total, and an uncaptured 85 keeps
        ' its current Total.
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            ' Like the other handlers here, the message starts with the method name, so the user
            ' can tell which concept failed. The exception is not rethrown.
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try
    End Function
    '86-REPOSICION_DE_TARJETA_DE_NOMINA_ELECTRONICA
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pattern as 84 and 85, for concept 86.
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the tax for concept 51B on the amounts of 08A, 31 and 31A that use Reglamento 86.
    ''' Each amount gets an effective rate: the extra tax that a monthly share of it adds on top of
    ''' the salary. That rate is then applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SDI As Double
            Dim Dias As Integer
            Dim ISRBase As Double
            Dim ISRReal As Double
            Dim Importe As Double
            Dim ISRCalculado As Double
            ' Impuesto holds the tax on SDI alone and is computed once. Impuesto08A is
            ' recalculated for each concept, so only Impuesto's ISPT stays fixed as the baseline
            ' that every concept is measured against.
            Dim Impuesto As New CLS_IMPUESTOS
            Dim Impuesto08A As New CLS_IMPUESTOS
            Dim Impuesto31 As New CLS_IMPUESTOS
            Dim TotInc As Double
            Dim TotProp As Double
            Dim TotPTU As Double
            Dim Base As Double
            Dim Salario As Double
            With mCONCEPTOS
                Dias = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))
                ' Monthly salary on a fixed 30-day basis. For example, SueldoDiario 500 gives
                ' 15000.
                SDI = mTRABAJADOR.SueldoDiario * 30

                ' TotInc collects the 31 and 31A taxes by adding, so it starts at zero. TotProp is
                ' assigned outright in the 08A branch.
                TotInc = 0
                TotProp = 0
                'CALCULO DE IMPUESTO BASE****************************************************************************************++++++++++
                Impuesto.CalculoReglamento113_(SDI)
                ' A captured value overrides the whole calculation.
                If .Item("51B").Capturado Then
                    ' A captured 51B skips all three concept lookups, so the Reglamento values of
                    ' 08A, 31 and 31A are not read in that case.
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' 08A goes into TotProp, and 31 and 31A go into TotInc. A concept with any
                    ' other Reglamento adds nothing.
                    If .Item("08A").Reglamento = 86 Then
                        ' The full 08A total is used, with no exempt part subtracted, unlike 31
                        ' below.
                        Importe = .Item("08A").Total
                        ' Spreads the amount over a year and takes 30.4 days of it. For example,
                        ' 3650 / 365 * 30.4 = 304.
                        Base = Importe / 365 * 30.4
                        ' Continuing the example, an SDI of 15000 plus a share of 304 gives a
                        ' salary of 15304 to run through the tax table.
                        Salario = SDI + Base
                        ' After this call Impuesto08A.ISPT is the tax on the raised salary. It is
                        ' read on the next lines, before the object is reused for 31.
                        Impuesto08A.CalculoReglamento113_(Salario)
                        ' This is the tax added by the monthly share. It can be negative or zero
                        ' if the tax table does not rise over that range.
                        ISRReal = Impuesto08A.ISPT - Impuesto.ISPT
                        ' The guard keeps a zero amount from dividing by zero, and that concept
                        ' then adds 0.
                        If Base <> 0 Then
                            ' This is the effective rate on the share. For example, if the share
                            ' of 304 adds 60.8 of tax, the rate is 0.2, and 3650 * 0.2 = 730.
                            ISRCalculado = ISRReal / Base
                            ' TotProp is assigned, not added to, because 08A is the only concept
                            ' that feeds it.
                            TotProp = Importe * ISRCalculado
                        Else
                            TotProp = 0
                        End If
                    Else
                        ' An 08A with another Reglamento contributes nothing, and TotProp stays 0.
                        TotProp = 0
                    End If
                    ' 31 is checked whatever happened with 08A. Each of the three concepts is
                    ' tested on its own Reglamento.
                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of 31 above EX31's total is taxed here. If EX31 exceeds
                        ' 31, Importe and Base are negative. The product with the rate still
                        ' counts, and only the clamp at the end limits the total.
                        Importe = .Item("31").Total - .Item("EX31").Total
                        ' For example, a 31 total of 5000 and an EX31 total of 1350 give an
                        ' Importe of 3650 and a Base of 304, the same share as in the 08A example.
                        Base = Importe / 365 * 30.4
                        Salario = SDI + Base
                        ' The same Impuesto08A object is reused for 31 and 31A. Its ISPT is read
                        ' right after each CalculoReglamento113_ call for that concept's salary.
                        Impuesto08A.CalculoReglamento113_(Salario)
                        ' The baseline Impuesto.ISPT is the same one used for 08A. Each concept's
                        ' rate is therefore measured against the salary alone, not against the
                        ' salary plus the earlier concepts.
                        ISRReal = Impuesto08A.ISPT - Impuesto.ISPT
                        If Base <> 0 Then
                            ISRCalculado = ISRReal / Base
                            ' The result is added to TotInc, so the 31 and 31A taxes add up. With
                            ' a rate of 0.2, the 3650 of the example adds 730.
                            TotInc = TotInc + (Importe * ISRCalculado)
                        Else
                            TotInc = TotInc + 0
                        End If
                    Else
                        TotInc = TotInc + 0
                    End If
                    If .Item("31A").Reglamento = 86 Then
                        ' Unlike 31, the whole 31A total is used, and no exempt concept is
                        ' subtracted.
                        Importe = .Item("31A").Total
                        Base = Importe / 365 * 30.4
                        Salario = SDI + Base
                        ' This overwrites the ISPT left by the 31 calculation, which has already
                        ' been added to TotInc.
                        Impuesto08A.CalculoReglamento113_(Salario)
                        ISRReal = Impuesto08A.ISPT - Impuesto.ISPT
                        If Base <> 0 Then
                            ISRCalculado = ISRReal / Base
                            ' The floor applies only to the combined sum, so a negative part from
                            ' one concept can cancel positive parts from the others before it is
                            ' checked.
                            TotInc = TotInc + (Importe * ISRCalculado)
                        Else
                            TotInc = TotInc + 0
                        End If
                    Else
                        TotInc = TotInc + 0
                    End If
                    ' The total is the sum of the three concept taxes and is floored at zero.
                    .Item("51B").Total = TotInc + TotProp
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            ' An exception raised before the final assignment leaves 51B's Total as it was, since
            ' the catch only shows the message.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + ex.Message)
        End Try
    End Function
    '104-COMPENSACION-PRIMA_DOMINICAL
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim SD As Double
            Dim Dias As Integer
            Dim PromPorIsr As Double = 0
            Dim PrimaDominical As Double
            Dim PromedioGrav As Double
            Dim Concepto As CLS_CONCEPTO
            Dim Impuesto As New CLS_IMPUESTOS
            ' 51C is looked up once, and both the captured path and the calculated path write to
            ' this entry.
            Concepto = mCONCEPTOS.Item("51C")
            ' A captured value overrides the calculation.
            If Concepto.Capturado Then
                Concepto.Total = Concepto.Cap1
            Else
                ' Only the month of FechaInicial matters. A period that spans two months still
                ' uses the day count of its first month.
                Dias = DateTime.DaysInMonth(Microsoft.VisualBasic.Year(mPERIODO.FechaInicial), Microsoft.VisualBasic.Month(mPERIODO.FechaInicial))
                ' The month's salary uses the real number of days in the month of FechaInicial, 28
                ' to 31, unlike the fixed 30 used for 51B.
                SD = mTRABAJADOR.SueldoDiario * Dias
                ' A new tax object is created on each call, so its ISPT reflects only this salary.
                Impuesto.CalculoReglamento113_(SD)
                ' This is the average rate, tax divided by salary, not a marginal one. For
                ' example, SueldoDiario 400 in a 31-day month gives SD 12400. With ISPT 1240 the
                ' rate is 0.10, so a PGR3 of 500 gives 50.
                If SD <> 0 Then PromPorIsr = Impuesto.ISPT / SD
                ' PGR3's Total is read as it stands, so it has to be set earlier in the run. If SD
                ' is zero, the rate keeps its initial 0 and 51C becomes 0 whatever PGR3 holds.
                PromedioGrav = mCONCEPTOS.Item("PGR3").Total
                PrimaDominical = PromedioGrav * PromPorIsr
                ' There is no floor at zero here, unlike 51B.
                Concepto.Total = PrimaDominical
            End If
        Catch ex As Exception
            ' An exception raised before the assignment leaves 51C's Total unchanged.
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "    CONCEPTOS DE DISENO"
    '147-DIAS_FALTA_INJUSTIFICADA
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The innermost With is mPERIODO, so the names starting with a dot below are
                    ' read from the period.
                    With mPERIODO
                        ' Dias starts at 0, but it is only written to the concept when counting
                        ' actually runs.
                        Dim Dias As Integer = 0
                        ' A captured entry keeps its manual count. Otherwise, when PagoVigencia is
                        ' not exactly "NO", DIASF is not written at all and keeps its previous
                        ' Cap1 and Total.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' Only the exact text "NO" turns counting on.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicio As Date
                                Dim FechaFin As Date
                                ' With TipoCorteAusentismo "A", the absence cut-off dates are used
                                ' instead of the pay period dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ' Both cut-off bounds are read from mPERIODO through the
                                    ' innermost With.
                                    FechaInicio = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaInicio = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                ' A last movement date inside the window moves the start forward,
                                ' so days before it are not counted. A date outside the window
                                ' leaves the start unchanged.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    ' For example, a window of 1 to 15 March with a last movement
                                    ' on 10 March counts only rows from 10 to 15 March, both days
                                    ' included.
                                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' In .NET custom date formats the slash stands for the current
                                ' culture's date separator, so the filter text follows the
                                ' machine's regional settings.
                                Dim Criterio As String
                                ' Both bounds are inclusive and the key is trimmed. Dates go into
                                ' the filter text as dd/MM/yyyy.
                                Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' gdtFALTAS holds several kinds of day, and the tipo code tells
                                ' them apart: 'F' here, and 'O', 'P', 'R' and 'S' in the other
                                ' counters that read the same table.
                                Dim rows() As DataRow = gdtFALTAS.Select(Criterio)
                                ' Each matching row counts as one day, so two rows for the same
                                ' date count twice. No rows gives 0.
                                Dias = rows.Length
                                ' For ClaveTipoNomina "1" the count is capped at 6. For example, 8
                                ' rows give 6. Other payroll types are not capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                ' The count is written to Cap1 as well as Total. Capturado is not
                                ' set, so a later run counts again.
                                mCONCEPTOS.Item("DIASF").Cap1 = Dias
                                ' Cap1 and Total end up equal, so later code reading either one
                                ' sees the same count.
                                mCONCEPTOS.Item("DIASF").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' An exception raised before the writes leaves DIASF's Cap1 and Total as they were.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " + ex.Message)
        End Try
    End Function
    '148-DIAS_PERMISO_POR_PATERNIDAD
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' As in DIASF, mPERIODO is the innermost With, so the dotted names below
                    ' resolve to the period.
                    With mPERIODO
                        Dim Dias As Integer = 0
                        ' Unlike the other counters here, paternity days are counted without
                        ' checking PagoVigencia, so they are counted whatever that parameter
                        ' holds.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim FechaInicio As Date
                            Dim FechaFin As Date
                            ' With TipoCorteAusentismo "A", the absence cut-off dates are used
                            ' instead of the pay period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicio = .FechaCorteInicial
                                FechaFin = .FechaCorteFinal
                            Else
                                FechaInicio = .FechaInicial
                                FechaFin = .FechaFinal
                            End If
                            ' A last movement date inside the window moves the start forward, so
                            ' days before it are not counted.
                            If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                FechaInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim Criterio As String
                            ' The filter uses the same columns as DIASF, with tipo 'PP'.
                            Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' The rows come from gdtAUSENTISMOSc rather than gdtFALTAS, although
                            ' the filter names the same columns.
                            Dim rows() As DataRow = gdtAUSENTISMOSc.Select(Criterio)
                            ' No 6-day cap applies here, for any payroll type.
                            Dias = rows.Length
                            ' Cap1 is overwritten with the count, as in DIASF, and Capturado stays
                            ' false.
                            mCONCEPTOS.Item("DPXP").Cap1 = Dias
                            mCONCEPTOS.Item("DPXP").Total = Dias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function
    '149-DIAS_INCAPACIDAD_EG
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' Counting runs only when PagoVigencia is exactly "NO". Otherwise
                            ' DINCAP keeps its current Cap1 and Total.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicio As Date
                                Dim FechaFin As Date
                                ' Disability counters follow TipoCorteIncapacidades, not
                                ' TipoCorteAusentismo, so the two can use different windows.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    ' These are the same cut-off fields of mPERIODO, chosen here
                                    ' by the disability setting instead of the absence setting.
                                    FechaInicio = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaInicio = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                ' The last movement date moves the start of the window the same
                                ' way as in the absence counters.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim Criterio As String
                                ' gdtINCAPACIDADES is filtered on CLAVE_TRABAJADOR and FECHA
                                ' instead of cve146 and fha194. A row must match both tipo 'I' and
                                ' clasificacion 'E'.
                                Criterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                ' The same table feeds DIASM and DIAST, which are told apart only
                                ' by clasificacion 'M' and 'T'.
                                Dim rows() As DataRow = gdtINCAPACIDADES.Select(Criterio)
                                ' Disability counts are not capped at 6 for any payroll type,
                                ' unlike DIASF, DIASO, DIASP, DIASR and DIASS.
                                Dias = rows.Length
                                mCONCEPTOS.Item("DINCAP").Cap1 = Dias
                                mCONCEPTOS.Item("DINCAP").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " + ex.Message)
        End Try
    End Function
    '150-DIAS_INCAPACIDAD_MATERNIDAD
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        ' Same flow as DINCAP: a captured value wins, and counting needs
                        ' PagoVigencia "NO".
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicio As Date
                                Dim FechaFin As Date
                                ' The window follows TipoCorteIncapacidades, as in DINCAP and
                                ' DIAST.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicio = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaInicio = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim Criterio As String
                                ' Only rows with clasificacion 'M' are counted. The same dates
                                ' with 'E' or 'T' go to the other disability counters.
                                Criterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                Dim rows() As DataRow = gdtINCAPACIDADES.Select(Criterio)
                                Dias = rows.Length
                                mCONCEPTOS.Item("DIASM").Cap1 = Dias
                                mCONCEPTOS.Item("DIASM").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function
    '151-DIAS_INCAPACIDAD_RT
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        ' Same flow as DINCAP, for clasificacion 'T'.
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicio As Date
                                Dim FechaFin As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicio = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaInicio = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim Criterio As String
                                ' A row with clasificacion 'T' is counted here and not by DINCAP
                                ' or DIASM, because each filter names exactly one classification.
                                Criterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                Dim rows() As DataRow = gdtINCAPACIDADES.Select(Criterio)
                                ' Each matching row counts as one day, and the count is not
                                ' capped.
                                Dias = rows.Length
                                mCONCEPTOS.Item("DIAST").Cap1 = Dias
                                mCONCEPTOS.Item("DIAST").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function
    '152-DIAS_PERMISO_SOLIDARIO
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        ' Same flow as DIASF, for tipo 'O' rows in gdtFALTAS.
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicio As Date
                                Dim FechaFin As Date
                                ' The window uses the absence cut-off setting, as in DIASF, DIASP,
                                ' DIASR and DIASS.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicio = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaInicio = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim Criterio As String
                                Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                                Dim rows() As DataRow = gdtFALTAS.Select(Criterio)
                                Dias = rows.Length
                                ' The cap of 6 for ClaveTipoNomina "1" applies here as in DIASF.
                                ' For example, 9 rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                mCONCEPTOS.Item("DIASO").Cap1 = Dias
                                mCONCEPTOS.Item("DIASO").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " + ex.Message)
        End Try

    End Function
    '143-DIAS_PERMISO_SIN_SUELDO
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        ' Same flow as DIASF, for tipo 'P'.
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicio As Date
                                Dim FechaFin As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicio = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaInicio = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim Criterio As String
                                ' Only tipo 'P' rows are counted. The same dates with another tipo
                                ' are counted by their own concept.
                                Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                                Dim rows() As DataRow = gdtFALTAS.Select(Criterio)
                                Dias = rows.Length
                                ' Capped at 6 for ClaveTipoNomina "1". For example, 7 rows give 6,
                                ' while other payroll types keep 7.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                mCONCEPTOS.Item("DIASP").Cap1 = Dias
                                mCONCEPTOS.Item("DIASP").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " + ex.Message)
        End Try
    End Function
    '144-DIAS_RETARDO
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        ' Same flow as DIASF, for tipo 'R'.
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicio As Date
                                Dim FechaFin As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicio = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaInicio = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim Criterio As String
                                Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                                Dim rows() As DataRow = gdtFALTAS.Select(Criterio)
                                ' Each 'R' row counts as one, so the result is a count of rows,
                                ' not of distinct dates.
                                Dias = rows.Length
                                ' The same cap of 6 applies for ClaveTipoNomina "1".
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                mCONCEPTOS.Item("DIASR").Cap1 = Dias
                                mCONCEPTOS.Item("DIASR").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " + ex.Message)
        End Try
    End Function
    '145-DIAS_SUSPENDIDO
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        ' Same flow as DIASF, for tipo 'S'.
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicio As Date
                                Dim FechaFin As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicio = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaInicio = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= FechaInicio) And (mTRABAJADOR.FechaUltimoMov <= FechaFin) Then
                                    FechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                Dim Criterio As String
                                Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                                Dim rows() As DataRow = gdtFALTAS.Select(Criterio)
                                Dias = rows.Length
                                ' The count is capped at 6 for ClaveTipoNomina "1", and other
                                ' payroll types keep the full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                ' As in DIASF, Cap1 receives the computed count while Capturado
                                ' stays false, so the next run counts again instead of treating
                                ' the value as captured.
                                mCONCEPTOS.Item("DIASS").Cap1 = Dias
                                mCONCEPTOS.Item("DIASS").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " + ex.Message)
        End Try
    End Function

#End Region

End Class
