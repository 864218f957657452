' Calculates one worker's payroll for a period by running a fixed sequence of concept routines
' over the shared mCONCEPTOS collection, where each routine reads and writes concept Totals in
' place. ProcesarCalculoNomina first derives the day counts. Then, depending on the first
' character of gPARAMS02.Modo_Operacion, it runs either the salaried pipeline or the fee-based
' pipeline of honorarios, IVA and ISR. The salaried pipeline covers perceptions, exempt and
' taxable accumulation, deductions gated on nonzero perceptions and days, and provisions. Every
' run ends by totalling perceptions, deductions and the net. fnAplicaSaldoSyDeducciones settles
' captured or balance-driven deduction amounts before the tax routines, and fnUltimoAniversario
' gives the latest hiring anniversary relative to the current clock; because every step mutates
' the same collection, the call order is part of the calculation.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CORE
Imports LORVAVEX.ZALBENO.LOGIC
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports MinetraLogic


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

#Region " DEFINICION DE FUNCIONES PRIVADAs "

    ''' <summary>
    ''' Sets the amount of each deduction concept, meaning TipoConcepto "D" compared after trimming
    ''' and upper-casing, and leaves every other concept type untouched. A captured deduction takes
    ''' the first nonzero of Cap1, Cap2 and Cap3. A non-captured one is recalculated from its
    ''' balance only when AplicaSaldos is True and the concept manages a balance. Otherwise its
    ''' Total keeps whatever earlier routines left. Operacion is handed unchanged to
    ''' fnCALCULaSALDoCONCEPTo together with mSALDOS.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                              ByVal AplicaSaldos As Boolean, _
                                              ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try


            ' Concepts are changed in place, so the caller's collection carries the new Totals
            ' straight into the ISPT, ISR and deduction routines that ProcesarCalculoNomina runs
            ' next.
            For Each mCONCEPTO In mCONCEPTOS
                '----------------------------------------------------------------------------
                ';Descuentos bajo cualquier condicion se toma el capturado
                ';y solo uno
                ';---------------------------------------------------------------------------
                If (mCONCEPTO.TipoConcepto.Trim.ToUpper = "D") Then
                    If (mCONCEPTO.Capturado) Then
                        ' The captures are checked in order and the first nonzero one wins.
                        ' Example: Cap1 = 0, Cap2 = 150, Cap3 = 200 gives Total 150, and Cap3 is
                        ' never read. A negative capture counts as nonzero and is taken as it is.
                        If (mCONCEPTO.Cap1 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf (mCONCEPTO.Cap2 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf (mCONCEPTO.Cap3 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            ' When all three captures are zero the captured deduction is cleared
                            ' to 0, even if an earlier routine had set a Total for it.
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' A captured value always takes precedence, so the balance calculation
                        ' only ever sees concepts that were not captured. With AplicaSaldos False,
                        ' non-captured deductions are left exactly as they came in.
                        If (AplicaSaldos = True) Then
                            If (mCONCEPTO.IsManejaSaldo = True) Then
                                ''---------------------------------------------------
                                ';Descuenta el saldo que queda
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                                ''---------------------------------------------------
                            End If
                        End If
                    End If
                    ' Exento and Gravado are cleared for every deduction, captured or not and
                    ' whether or not a balance was applied, so no deduction concept carries an
                    ' exempt or taxable part after this step.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                    '----------------------------------------------------------------------------

                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop at the failing concept. Concepts already visited keep
            ' their new values and later ones stay as they were. The caller then carries on
            ' normally once the message is closed.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso on or before today. It tries this
    ''' year's date first and falls back to last year's. For example, hired 15/3/2010: on 20/6/2024
    ''' and on 15/3/2024 itself it returns 15/3/2024, and on 10/1/2024 it returns 15/3/2023.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim FechaCadena As String
        Dim RetFecha As DateTime
        Dim Resultado As Integer
        Dim pDiaAniversario As Integer
        Dim pMesAniversario As Integer

        ' Only the hiring month and day take part; the hiring year is never used, so any
        ' FechaIngreso with the same day and month gives the same result.
        pMesAniversario = FechaIngreso.Month
        pDiaAniversario = FechaIngreso.Day

        ' A 29 February hiring date becomes 28 February in a non-leap current year so that the
        ' text can be parsed. For example, hired 29/2/2000 and evaluated in 2023, this year's
        ' candidate is 28/2/2023.
        If (pMesAniversario = 2 And pDiaAniversario = 29) Then
            If (DateTime.IsLeapYear(DateTime.Now.Year)) Then
                FechaCadena = pDiaAniversario & "/" & pMesAniversario & "/" & DateTime.Now.Year.ToString
            Else
                FechaCadena = CType(pDiaAniversario - 1, String) & "/" & pMesAniversario & "/" & DateTime.Now.Year.ToString
            End If
        Else
            ' Day and month are joined without zero padding, which the single-letter d/M pattern
            ' below accepts, for example "5/3/2024".
            FechaCadena = pDiaAniversario & "/" & pMesAniversario & "/" & DateTime.Now.Year.ToString
        End If


        ' The text is read as day/month/year whatever the current culture.
        RetFecha = Date.ParseExact(FechaCadena, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' The day count runs from the candidate anniversary, which has no time part, to the
        ' current clock. Only a negative count falls through to build the previous year's date.
        Resultado = DateDiff(DateInterval.Day, RetFecha, DateTime.Now)

        ' When the anniversary is still ahead this year, the code goes on to build last year's
        ' date.
        If (Resultado >= 0) Then
            Return RetFecha
        End If

        ' The previous year's candidate repeats the 29 February rule against that year. Example:
        ' hired 29/2/2000 and evaluated on 10/1/2025, this year's candidate 28/2/2025 is still
        ' ahead, and 2024 is a leap year, so the result is 29/2/2024.
        If (pMesAniversario = 2 And pDiaAniversario = 29) Then
            If (DateTime.IsLeapYear(DateTime.Now.Year - 1)) Then
                ' The subtraction is applied to the year before it is joined to the text, because
                ' arithmetic operators bind more tightly than &.
                FechaCadena = pDiaAniversario & "/" & pMesAniversario & "/" & DateTime.Now.Year - 1
            Else
                FechaCadena = CType(pDiaAniversario - 1, String) & "/" & pMesAniversario & "/" & DateTime.Now.Year - 1
            End If
        Else
            FechaCadena = pDiaAniversario & "/" & pMesAniversario & "/" & DateTime.Now.Year - 1
        End If

        ' The returned date carries no time of day, the same as RetFecha above.
        Return Date.ParseExact(FechaCadena, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Entry point of I_FORMULARIO for one worker. Every routine shares the same mCONCEPTOS, so
    ''' each step sees the Totals left by the steps before it. When CalcularNomina is False no
    ''' calculation runs and only c_NO_CALCULADO_INCAPACITADO is applied.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            '-------------------------------------------------
            'DD.........DIAS DEL PERIODOS 
            'DNOM.......DIAS DE NOMINA 1.1
            'DVIG.......DIAS TRABAJADOS 1.2
            'DIAF.......DIAS FALTA INJUSTIFICADA
            'DIAI.......DIAS INCAPACIDAD EG
            'DIAM.......DIAS INCAPACIDAD MATERNIDAD
            'DIAT.......DIAS PERMISO RT (INCAPACIDAD PERMANENTE)
            'DIAC.......DIAS PERMISOS CON SUELDO
            'DVAC.......DIAS VACACIONES 
            'VACA.......CONCEPTO DE VACACIONES
            'PRIV.......PRIMA VACACIONAL
            'PROCESA EL TRABAJADOR -> UN TRABAJADOR


            If mTRABAJADOR.CalcularNomina Then

                ' Day counts run first, ahead of every perception and deduction routine. The
                ' deduction gate further down reads the Totals of DNOM, DVIG, DPEND and DVAC from
                ' this same collection.
                c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'SEPD --> NO SE APLICA DESCANSO EN NOMINA TIPO 6
                ' 23.11.15
                If (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                    ' The seventh-day count runs only for weekly periods whose TipoNomina is not
                    ' 6. The same condition guards p_02_SeptimoDia below, so either both run or
                    ' neither does.
                    c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                ' HASTA AQUI 23.11.15
                If (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A") Then
                    ' Mode A, taken from the first character of Modo_Operacion, runs the full
                    ' salaried pipeline, and mode C is handled separately further down. Any other
                    ' first character skips both, leaving only the day counts and the final
                    ' totals.
                    p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    ' 28.08.15 PARA Q PAGUE BIEN EN LOS HONORARIOS 

                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_01B_HonorariosAsimilables(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' SEPD --> NO SE APLICA DESCANSO EN NOMINA TIPO 6
                    If (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6") Then
                        ' Seventh-day pay runs after the basic salary and both honorarios
                        ' routines, under the same weekly, not-type-6 condition as the day count
                        ' above.
                        p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    End If

                    ' 8.01.16
                    'Las descontaba de menos los retardos , las incap, suspensión etc
                    '24.03.2020
                    'quito que no haga nada y descanso no venga el capturado para poder sumar los dias de incapacidadades al domingo
                    'para poder aplicarles los dias de descanso a todos 
                    p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The absence and permission routines run for every period type, after the
                    ' seventh-day step whenever that step applies.
                    p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'SOLO PARA SEMANALES
                    If (mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim = "6") Then
                        ' Weekly periods of TipoNomina 6, exactly those that skip the seventh day,
                        ' also get proportional vacation and aguinaldo in every payroll.
                        ' p_20_VACACIONES_ below still runs for them as for all other types.
                        p_20A_VacacionesProporcionNom(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        p_30_AGUINALDONOM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    End If


                    'QUINCENALES Y RESTO DE TIPOS
                    p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Prima vacacional is one of the few perception routines here that also
                    ' receives mANUALES.
                    p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_45A_ComplementoVales(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '-----------------------------------------------------------------------------------------------

                    fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    '------------------------------------------------------------------------------------------------
                    'ITERA QUE CONCEPTOS BUSCANDO PERCEPCIONES Y ACUMULANDO PERC+
                    'Y ACTUALIZANLO EN SU PROPIO CONCEPTO 
                    c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'ITERA QUE AQUI SE ITERAN LOS CONCEPTOS ASIGNA ACUMULA PERC+ Y LO
                    'DEPOSITA EN SU PROPIO CONCEPTO 
                    c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'ITERA QUE LO DEPOSITA EN EL MISMO CONCEPTO 

                    '----------------- 4/09/2014
                    c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '-------------
                    ' 53 - VALES DE DESPENSA
                    d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'EXEN.....EXENTOS
                    'PGR.......PERCEPCION GRAVADA
                    If (mCONCEPTOS("PERC").Total <> 0 And (mCONCEPTOS("DNOM").Total <> 0 Or mCONCEPTOS("DVIG").Total <> 0 Or mCONCEPTOS("DPEND").Total <> 0 Or mCONCEPTOS("DVAC").Total <> 0)) Then
                        '---------------------------------
                        'SALDOS ZERO       9.17.2016 PERC+
                        fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                        '---------------------------------


                        ' 51 - RENTA - ISR            ISR - ISPT 
                        If (mPERIODO.Tabla_Ispt.Trim = "99") Then
                            ' With Tabla_Ispt equal to "99" the method is chosen by
                            ' ISPTProyectaPeriodo. A value other than 1, 2 or 3 matches no case,
                            ' so no ISPT routine runs here, while the ISR and subsidy routines
                            ' that follow still run.
                            Select Case gPARAMS02.ISPTProyectaPeriodo
                                Case 1
                                    'ISPT PROYECTA SOLO AL PERIODO PARA TODOS TIPOS DE PER
                                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 2
                                    'ISPT PROYECTA AL ANUAL Sin subsidio 
                                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                                Case 3
                                    'ISPT proyecta  subsidios menos empleo
                                    d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")

                            End Select

                        Else
                            '----- POR TABLAS 
                            d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If
                        ' 30.07.15 QUITO LA OBSERVACIÓN PARA Q VUELVA HACER EL CÁLCULO DEL ISPT MENSUAL

                        d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' The ISR, subsidy and credit adjustments run after the ISPT step in this
                        ' fixed order, still inside the gate, so none of them run for a worker
                        ' with zero perceptions or zero days.
                        d_51C_ISR_INDEM_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                        d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' 52 - IMSS
                        d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                        ' The IMSS-related deductions follow the tax block, so they run after
                        ' fnAplicaSaldoSyDeducciones has already settled captured and
                        ' balance-driven amounts.
                        d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_52D_DEVOLUCION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                        ' 53A
                        d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        ' 53B
                        d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' 53C
                        d_53C_SEGURO_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' 53 - VALES DE DESPENSA
                        d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' Fondo de ahorro also receives mSALDOS and mANUALES, unlike most
                        ' deduction routines that follow, which get only the worker, the period
                        ' and the concepts.
                        d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                        d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '56 - INFONAVIT
                        d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                        d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 60A
                        d_60A_SEGURO_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 61
                        d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '65 - OTRAS DEDUCCIONES
                        d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '65A GASTOS FÚNERALES
                        d_65A_GASTOS_FUNERALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                        '65B
                        d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        '65C
                        d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '65F
                        d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 66 - SEGURO DE VIVIENDA
                        d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                        '67 - HABITACION
                        d_67_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 68 - RESPONSABILIDADES
                        d_68_RESPONSABILIDADES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '68A
                        d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 69 - DESCUENTO TIENDA
                        d_69_DESCUENTO_TIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 70 - SEGURO AUTOMOVIL
                        d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_71D_DESCUENTO_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 72 - FUNCIONARIOS Y EMPLEADOS
                        d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 73 
                        d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' 74 
                        d_74_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' 75 
                        d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' 77 
                        d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        ' 78 
                        d_78_ESTACIONAMIENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '78A PAGO BOLETOS DE AVION
                        d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 79 
                        d_79_AGUINALDO_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 80 
                        d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 81 
                        d_81_MULTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        '82 
                        d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        ' 83 --
                        d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        d_84_DUPLICADO_GAFETE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        d_84A_LITE_SUPPORT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        ' 85 ----------- REPOSICION TARJETA DE VALES 
                        d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                        ' 87 
                        d_87_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                        d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    '"IMSS Provisión"
                    c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '"Infonavit Provisión"
                    c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '"Provisión de Aguinaldo"
                    c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The provision routines run in mode A whether or not the deduction gate
                    ' passed, so a worker with no perceptions or no days still gets these concepts
                    ' evaluated.
                    c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    '5.08.2021 
                    c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This is the last mode-A step; only the closing totals follow it.
                    c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End If

                ' Mode C works only on the honorarios concept and its IVA and ISR. It skips every
                ' day-based perception, deduction and provision, although the day counts above
                ' were still computed.
                If (Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C") Then
                    p_01A_Honorarios(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' LE CAMBIAMOS EL ORDEN DEL CÁLCULO PARA Q LE PUEDA DESCONTAR DE MENOS EN LOS CONTRA RECIBOS EL I.V.A.
                    ' LO REALIZA DE ACUERDO AL TOTAL A PAGAR Y NOR POR SOBRE TODO EL TOTAL DEL HONORARIO

                    d_51F_IVA_RETENIDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' ISR on honorarios is the last mode-C step, after both IVA concepts.
                    d_51G_ISR_HONORARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                End If
                ' Totals are recomputed here for every mode, after all concept routines. In mode
                ' A, c_PERC_PERCEPCIONES_ therefore runs a second time and picks up anything
                ' changed since its first pass.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Deductions are summed only at this point, after every deduction routine, and the
                ' net routine that follows comes after both totals.
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                '------------------------------------------------------------------------------
                c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Else ' si no calculo nomina 
                ' Workers excluded from calculation skip the day counts, the totals and the net;
                ' this routine is the only one that touches their concepts.
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' A failure anywhere stops the remaining steps for this worker and leaves mCONCEPTOS
            ' partly calculated. The message is shown and the method returns normally, so the
            ' caller gets no error.
            MessageBox.Show("CLS_RENVOTIX.ProcesarCalculo : " + ex.Message)
        End Try
    End Sub
 

#End Region

End Class
End Namespace
