' Computes one worker's payroll deduction concepts for one period by reading and writing entries,
' keyed by code, in a concept collection (PGR1, IMP1, CRED, 51, 51A, 51B, 52, 54, 55 and others).
' Most methods follow one pattern: a captured concept (Capturado) takes its Cap1 as Total in place
' of the computed value; otherwise Total is derived from current-period Totals, monthly
' accumulations in the annual collection, period data and global parameters. Later formulas read
' Totals written by earlier ones: 55 reads 51, 51A, 51B, 51C and 52, and the special-period reset
' in d_51x clears 51 and 51A, so those must already be filled. Each method catches its own
' exceptions and shows them in a message box, leaving Totals as far as they got.
Imports System.Data.OleDb
Imports ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_FORMULAS
Imports System.Data.SqlClient

Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

''' <summary>
''' Projects the month's taxable base from the current PGR1, the PGR1 already accumulated this month
''' and the days still to come. It finds tax and credit from tables 113 and 115 for that projection
''' and then charges this period its share. At month end the share is the monthly figure minus what
''' was already accumulated. Before month end it is a proration by remaining days. IMP1 and CRED are
''' then netted into 51 (amount owed) or 51A (negative net).
''' </summary>
Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
'*****************************************************************************************************************************
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR_ As CLS_TRABAJADORc
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim SueldoProyectado, CuotaFija As Double
        Dim DiasDelMes As Integer
        Dim SueldoPeriodo As Double
        Dim DiasAcumuladosEsperados As Integer
        Dim ISR As Double
        Dim CREDITO_AL_SALARIO, DiasRestantes, DiasFuturos As Double
        Dim TABLA113 As CLS_TABLAS_IMPUESTOS
        Dim TABLA114 As CLS_TABLAS_IMPUESTOS
        Dim TABLA115 As CLS_TABLAS_IMPUESTOS
        Dim IMP1, LimiteInferior, Excedente As Double
        Dim mPERIODO_ As CLS_PERIODO
        Dim DiasRestantesMes As Double
        Dim Periodo As Integer
        Try

            TRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mANUALES_ = mANUALES
            ' Counts this period and the ones after it in the month. For example, SecuenciasMes 4
            ' and SecuenciaActual 2 give 3. The floor of 1 keeps DiasRestantes positive before
            ' month end, which matters because it is a divisor below.
            DiasRestantesMes = (mPERIODO_.SecuenciasMes - mPERIODO_.SecuenciaActual) + 1
            If DiasRestantesMes <= 0 Then DiasRestantesMes = 1

            ' 18 / JULIO / 2013
            Periodo = IIf(mPERIODO_.Categoria = "SEMANAL", 7, 15)
            ' Days in later periods of the month, not counting this one. A weekly period with 3
            ' remaining sequences gives 3 * 7 = 21, minus 7 = 14. Any category other than SEMANAL
            ' counts 15 days per period. At month end no future days are projected.
            DiasFuturos = IIf(mPERIODO_.IsMesFin, 0, DiasRestantesMes * Periodo)
            If DiasFuturos > 0 Then DiasFuturos -= Periodo

            ' 28 / DICIEMBRE /  2012 incluir en el cálculo la semana en que causa baja
            DiasRestantes = IIf(mPERIODO_.IsMesFin, 0, DiasRestantesMes * Periodo)
            ' Nominal day count of the month, for example 4 * 7 = 28 for four weekly sequences. It
            ' is used only to prorate a month-end 51A.
            DiasDelMes = mPERIODO_.SecuenciasMes * Periodo

            ' Despite its name, this sums the day-count concepts DVIG, SEPD and DVAC for the
            ' current period. It serves as the number of days this period is charged for in every
            ' proration below.
            SueldoPeriodo = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DVAC").Total
            ' Adds this month's accumulated day counts to the current ones. The checks below treat
            ' a zero for DiasAcumuladosEsperados + SueldoPeriodo as no days and set the concept to
            ' zero instead of prorating.
            DiasAcumuladosEsperados = SueldoPeriodo + mANUALES_("DVIG").AcumuladoMensual + mANUALES_("SEPD").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual

            ' A captured PGR1 becomes the whole monthly projection as is, with nothing accumulated
            ' or projected added to it.
            If mCONCEPTOS_("PGR1").Capturado Then
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1
                SueldoProyectado = mCONCEPTOS_("PGR1").Total
            Else
                ' Example: current PGR1 2000, accumulated 4000, daily salary 300 and 14 future
                ' days give a projection of 2000 + 4000 + 4200 = 10200.
                SueldoProyectado = mCONCEPTOS_("PGR1").Total + mANUALES_("PGR1").AcumuladoMensual + TRABAJADOR_.SueldoDiario * DiasFuturos
            End If

            ' Tax and credit are computed only when this period has a positive PGR1. Otherwise
            ' both IMP1 and CRED are set to zero at the end of this block.
            If mCONCEPTOS_("PGR1").Total > 0 Then
                ' The tables are looked up by the projected monthly amount. TABLA113 supplies the
                ' tax bracket and TABLA115 supplies the credit amount.
                TABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(SueldoProyectado)
                TABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(SueldoProyectado)
                TABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(SueldoProyectado)

                If mCONCEPTOS_("IMP1").Capturado Then
                    mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
                Else
                    LimiteInferior = TABLA113.LimiteInferior
                    CuotaFija = TABLA113.CuotaFija
                    Excedente = TABLA113.Excedente / 100
                    ' Bracket formula: excess over the lower limit times the rate, plus the fixed
                    ' fee. Example: projection 10200, limit 9000, Excedente 20, fixed 1000 gives
                    ' 1200 * 0.20 + 1000 = 1240.
                    IMP1 = (SueldoProyectado - LimiteInferior) * Excedente + CuotaFija

                    ' IMP1 Total is written only for SEMANAL and QUINCENAL categories. Any other
                    ' category keeps whatever Total IMP1 already had.
                    If mPERIODO_.Categoria = "SEMANAL" Then
                        If mPERIODO_.IsMesFin Then
                            If DiasAcumuladosEsperados + SueldoPeriodo = 0 Then
                                mCONCEPTOS_("IMP1").Total = 0
                            Else
                                ' At month end the period pays the month's tax minus what was
                                ' already accumulated this month, for example 1240 - 900 = 340.
                                mCONCEPTOS_("IMP1").Total = IMP1 - mANUALES_("IMP1").AcumuladoMensual
                            End If
                        Else
                            If DiasAcumuladosEsperados + SueldoPeriodo = 0 Then
                                mCONCEPTOS_("IMP1").Total = 0
                            Else
                            ' Mid-month weekly: the tax still due this month is spread over the
                            ' remaining days and multiplied by this period's days. Example: (1240
                            ' - 240) / 21 * 7 ≈ 333.33.
                            mCONCEPTOS_("IMP1").Total = ((IMP1 - mANUALES_("IMP1").AcumuladoMensual) / DiasRestantes) * SueldoPeriodo
                        End If
                    End If
                End If

                    If mPERIODO_.Categoria = "QUINCENAL" Then
                        If mPERIODO_.IsMesFin Then
                            If DiasAcumuladosEsperados + SueldoPeriodo = 0 Then
                                mCONCEPTOS_("IMP1").Total = 0
                            Else
                            mCONCEPTOS_("IMP1").Total = IMP1 - mANUALES_("IMP1").AcumuladoMensual
                        End If
                    Else
                        If DiasAcumuladosEsperados + SueldoPeriodo = 0 Then
                            mCONCEPTOS_("IMP1").Total = 0
                        Else
                            ' Mid-month quincenal prorates the full monthly tax without
                            ' subtracting the accumulated amount. Example: 1240 / 30 * 15 = 620.
                            mCONCEPTOS_("IMP1").Total = (IMP1 / DiasRestantes) * SueldoPeriodo
                        End If
                    End If

                    End If
                End If


                '*******************************************************************************************

                ' 18 / JULIO / 2013 Subsidio Proyectado
                If mCONCEPTOS_("CRED").Capturado Then
                    mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
                Else
                    ' Credit comes from the fixed amount of table 115. A zero or negative value
                    ' skips the proration and goes to the reversal branch below.
                    CREDITO_AL_SALARIO = TABLA115.CuotaFija
                    If CREDITO_AL_SALARIO > 0 Then

                        ' Same month-end and proration rules as IMP1: weekly mid-month subtracts
                        ' the accumulated credit before prorating, while quincenal mid-month
                        ' prorates the full table credit.
                        If mPERIODO_.Categoria = "SEMANAL" Then
                            If mPERIODO_.IsMesFin Then
                                If DiasAcumuladosEsperados + SueldoPeriodo = 0 Then
                                    mCONCEPTOS_("CRED").Total = 0
                                Else

                                    mCONCEPTOS_("CRED").Total = CREDITO_AL_SALARIO - mANUALES_("CRED").AcumuladoMensual
                                End If
                            Else
                                If DiasAcumuladosEsperados + SueldoPeriodo = 0 Then
                                    mCONCEPTOS_("CRED").Total = 0
                                Else
                                mCONCEPTOS_("CRED").Total = ((CREDITO_AL_SALARIO - mANUALES_("CRED").AcumuladoMensual) / DiasRestantes) * SueldoPeriodo
                            End If
                        End If
                        End If

                        If mPERIODO_.Categoria = "QUINCENAL" Then
                            If mPERIODO_.IsMesFin Then
                                If DiasAcumuladosEsperados + SueldoPeriodo = 0 Then
                                    mCONCEPTOS_("CRED").Total = 0
                                Else
                                mCONCEPTOS_("CRED").Total = CREDITO_AL_SALARIO - mANUALES_("CRED").AcumuladoMensual

                            End If
                        Else
                            If DiasAcumuladosEsperados + SueldoPeriodo = 0 Then
                                mCONCEPTOS_("CRED").Total = 0
                            Else
                                mCONCEPTOS_("CRED").Total = (CREDITO_AL_SALARIO / DiasRestantes) * SueldoPeriodo
                            End If
                        End If

                        End If
                    Else
                        ' With no table credit for this projection, any credit already accumulated
                        ' this month is reversed. For example, 150 accumulated gives a CRED of
                        ' -150, so the month nets to zero.
                        mCONCEPTOS_("CRED").Total = 0
                        ' provisional 21 / enero / 2014
                        If mANUALES_("CRED").AcumuladoMensual > 0 Then
                            mCONCEPTOS_("CRED").Total = mANUALES_("CRED").AcumuladoMensual * -1
                        End If
                    End If
                End If

            Else
                ' No positive base this period, so neither tax nor credit is charged.
                mCONCEPTOS_("IMP1").Total = 0
                mCONCEPTOS_("CRED").Total = 0
            End If

            'Calculo de la Resta
            ISR = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total
            ' A positive net goes to 51 and a negative one to 51A. A net of exactly zero writes
            ' neither, so both keep their earlier Totals.
            If ISR > 0 Then
                mCONCEPTOS_("51").Total = ISR
                mCONCEPTOS_("51A").Total = 0
            ElseIf ISR < 0 Then
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = ISR
            End If


            ' Before month end a negative net is not paid out. Both results are cleared and CRED
            ' is lowered to equal IMP1, so the period nets to zero.
            If Not mPERIODO_.IsMesFin And mCONCEPTOS_("51A").Total <> 0 Then
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = 0
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("IMP1").Total
            End If

            ' At month end a net subsidy is prorated by paid days over DiasDelMes. For example,
            ' 51A of -300 with DiasDelMes 28 and 14 paid days becomes -150. The day count adds
            ' accumulated DVIG, SEPD and DVAC to SueldoPeriodo, which holds the current ones.
            If mPERIODO_.IsMesFin And mCONCEPTOS_("51A").Total < 0 Then
                mCONCEPTOS_("51A").Total = (mCONCEPTOS_("51A").Total / DiasDelMes) * (mANUALES_("DVIG").AcumuladoMensual + mANUALES_("SEPD").AcumuladoMensual + mANUALES_("DVAC").AcumuladoMensual + SueldoPeriodo)
            End If

            ' Captured results are applied last, after all computation. If both 51 and 51A are
            ' captured, 51A is checked second and wins, leaving 51 at zero.
            If mCONCEPTOS_("51").Capturado Then
                mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                mCONCEPTOS_("51A").Total = 0
            End If

            If mCONCEPTOS_("51A").Capturado Then
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                mCONCEPTOS_("51").Total = 0
            End If

        Catch ex As Exception
            ' TRABAJADOR_ is assigned as the first step of the Try, so the worker key is available
            ' to the message for any later failure.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & TRABAJADOR_.Clave.Trim & "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Per-period variant with no monthly projection or accumulations. Tax and subsidy come
    ''' straight from the table named by the period's Tabla_Ispt, applied to this period's PGR1, and
    ''' are netted into 51 or 51A the same way.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*****************************************************************************************************************************
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR_ As CLS_TRABAJADORc
        Dim BASE As Double
        Dim ISR As Double
        Dim ISPT As Double
        Dim SUBSIDIO As Double
        Dim mPERIODO_ As CLS_PERIODO

        Try
            TRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO

            BASE = mCONCEPTOS_("PGR1").Total
            ISPT = 0
            SUBSIDIO = 0


            ' A zero or negative base leaves both tax and subsidy at zero, without consulting the
            ' tables.
            If BASE > 0 Then
                ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE)
                SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE)
            End If

            ' Computed values are written first, so the captured checks that follow can replace
            ' them one by one.
            mCONCEPTOS_("IMP1").Total = ISPT
            mCONCEPTOS_("CRED").Total = SUBSIDIO

            If mCONCEPTOS_("IMP1").Capturado Then
                mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1
            End If

            If mCONCEPTOS_("CRED").Capturado Then
                mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
            End If

            'Calculo de la Resta
            ISR = mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total

            ' Example: IMP1 300 and CRED 120 put 180 in 51; IMP1 100 and CRED 150 put -50 in 51A.
            ' A zero net leaves both concepts unchanged.
            If ISR > 0 Then
                mCONCEPTOS_("51").Total = ISR
                mCONCEPTOS_("51A").Total = 0
            ElseIf ISR < 0 Then
                mCONCEPTOS_("51").Total = 0
                mCONCEPTOS_("51A").Total = ISR
            End If

            If mCONCEPTOS_("51").Capturado Then
                mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                mCONCEPTOS_("51A").Total = 0
            End If

            ' Checked after 51, so a captured 51A overrides a captured 51.
            If mCONCEPTOS_("51A").Capturado Then
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                mCONCEPTOS_("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & TRABAJADOR_.Clave.Trim & "): " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies a captured 51C amount; otherwise its Total is left as it was. Exento and Gravado are
    ''' always zeroed, so no part of 51C is reported as exempt or taxed.
    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************************************************************
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("51C").Capturado Then mCONCEPTOS_("51C").Total = mCONCEPTOS_("51C").Cap1
            mCONCEPTOS_("51C").Exento = 0
            mCONCEPTOS_("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as 51C: a captured Cap1 becomes Total, and the exempt and taxed parts are
    ''' zeroed. d_51D_AjusteAnualIspt treats 51D differently when Cap3 is not zero.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************************************************************
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("51D").Capturado Then mCONCEPTOS_("51D").Total = mCONCEPTOS_("51D").Cap1
            mCONCEPTOS_("51D").Exento = 0
            mCONCEPTOS_("51D").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax on the taxable part of concepts 30, 21, 29 and 22 when their Reglamento is 86,
    ''' using an implicit rate. Each amount is turned into a 30-day equivalent, added to a 30-day
    ''' salary, and taxed with table 113. The extra tax divided by the equivalent gives a rate,
    ''' which is applied to the full amount. The four results are summed into 51B.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' 09/nov/2010
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim PTU30, PTU21, PTU29, PTU22 As Double
        Dim TASA_IMPLICITA, ISR30, ISR21, ISR29, ISR22 As Double
        Dim DIAS_EQUIVALENTES As Integer
        Dim GravadoPTU30 As Double
        Dim GravadoPTU21 As Double
        Dim GravadoPTU29 As Double
        Dim GravadoPTU22 As Double
        Dim Ingreso30 As Double
        Dim Ingreso21 As Double
        Dim SUELDO_NORMAL As Double
        Dim SUELDO_SUMA30 As Double
        Dim SUELDO_SUMA21 As Double
        Dim SUELDO_SUMA29 As Double
        Dim SUELDO_SUMA22 As Double

        Dim Ingreso29 As Double
        Dim Ingreso22 As Double
        Dim NORM As New CLS_IMPUESTOS
        Dim MAS30 As New CLS_IMPUESTOS
        Dim MAS21 As New CLS_IMPUESTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS
            DIAS_EQUIVALENTES = 30
            ' Baseline taxable income is 30 days of daily salary. NORM holds its tax once so that
            ' every concept measures only the increase it causes.
            SUELDO_NORMAL = mTRABAJADOR.SueldoDiario * DIAS_EQUIVALENTES
            NORM.CalculoReglamento113_(SUELDO_NORMAL)
            If mCONCEPTOS_("30").Reglamento = 86 Then
                ' A captured 51B supplies ISR30 directly, as does a captured 51D with Cap3 = 1. A
                ' captured 51D with any other Cap3 leaves ISR30 at its default of zero.
                If mCONCEPTOS_("51B").Capturado Then
                    ISR30 = mCONCEPTOS_("51B").Cap1
                ElseIf mCONCEPTOS_("51D").Capturado Then
                    If mCONCEPTOS_("51D").Cap3 = 1 Then
                        ISR30 = mCONCEPTOS_("51D").Cap1
                    End If
                Else
                    PTU30 = mCONCEPTOS_("30").Total - mCONCEPTOS_("EX30").Total
                    ' Example: PTU30 7300 gives 7300 / 365 * 30 = 600. If tax on 9000 + 600 is
                    ' 1500 and on 9000 alone is 1380, the rate is 120 / 600 = 0.2, and ISR30 =
                    ' 7300 * 0.2 = 1460.
                    GravadoPTU30 = PTU30 / 365 * DIAS_EQUIVALENTES
                    SUELDO_SUMA30 = SUELDO_NORMAL + GravadoPTU30
                    MAS30.CalculoReglamento113_(SUELDO_SUMA30)
                    Ingreso30 = MAS30.ISPT - NORM.ISPT
                    ' A zero equivalent (no taxable amount) would divide by zero, so that case is
                    ' set to no tax.
                    If GravadoPTU30 <> 0 Then
                        TASA_IMPLICITA = Ingreso30 / GravadoPTU30
                        ISR30 = PTU30 * TASA_IMPLICITA
                    Else
                        ISR30 = 0
                    End If
                End If
            Else
                ISR30 = 0
            End If

            If mCONCEPTOS_("21").Reglamento = 86 Then
                ' Concept 21 follows the same steps as 30, with EX21 as its exempt part. There is
                ' no captured override here.
                PTU21 = mCONCEPTOS_("21").Total - mCONCEPTOS_("EX21").Total
                GravadoPTU21 = PTU21 / 365 * DIAS_EQUIVALENTES
                SUELDO_SUMA21 = SUELDO_NORMAL + GravadoPTU21
                MAS21.CalculoReglamento113_(SUELDO_SUMA21)
                Ingreso21 = MAS21.ISPT - NORM.ISPT
                If GravadoPTU21 <> 0 Then
                    TASA_IMPLICITA = Ingreso21 / GravadoPTU21
                    ISR21 = PTU21 * TASA_IMPLICITA
                Else
                    ISR21 = 0
                End If
            Else
                ISR21 = 0
            End If

            If mCONCEPTOS_("29").Reglamento = 86 Then
                ' Concepts 29 and 22 use their whole Total, with no exempt amount subtracted.
                PTU29 = mCONCEPTOS_("29").Total
                GravadoPTU29 = PTU29 / 365 * DIAS_EQUIVALENTES
                SUELDO_SUMA29 = SUELDO_NORMAL + GravadoPTU29
                ' MAS21 is reused for 29 and 22. Each CalculoReglamento113_ call comes right
                ' before the ISPT read, so every read sees the amount just computed.
                MAS21.CalculoReglamento113_(SUELDO_SUMA29)
                Ingreso29 = MAS21.ISPT - NORM.ISPT
                If GravadoPTU29 <> 0 Then
                    TASA_IMPLICITA = Ingreso29 / GravadoPTU29
                    ISR29 = PTU29 * TASA_IMPLICITA
                Else
                    ISR29 = 0
                End If
            Else
                ISR29 = 0
            End If

            If mCONCEPTOS_("22").Reglamento = 86 Then
                PTU22 = mCONCEPTOS_("22").Total
                GravadoPTU22 = PTU22 / 365 * DIAS_EQUIVALENTES
                SUELDO_SUMA22 = SUELDO_NORMAL + GravadoPTU22
                MAS21.CalculoReglamento113_(SUELDO_SUMA22)
                Ingreso22 = MAS21.ISPT - NORM.ISPT
                If GravadoPTU22 <> 0 Then
                    TASA_IMPLICITA = Ingreso22 / GravadoPTU22
                    ISR22 = PTU22 * TASA_IMPLICITA
                Else
                    ISR22 = 0
                End If
            Else
                ISR22 = 0
            End If

            ' A captured 51B wins over the sum. A computed negative sum is floored at zero.
            If mCONCEPTOS_("51B").Capturado Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
            Else
                mCONCEPTOS_("51B").Total = ISR30 + ISR21 + ISR29 + ISR22
                If mCONCEPTOS_("51B").Total < 0 Then
                    mCONCEPTOS_("51B").Total = 0
                End If
            End If

            ' In special periods that are not also IsEspecial2, only 51B remains. 51, 51A, IMP1
            ' and CRED are cleared, so this must run after the regular tax methods.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCONCEPTOS_("51A").Total = 0
                mCONCEPTOS_("51").Total = 0

                mCONCEPTOS_("IMP1").Total = 0
                mCONCEPTOS_("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51D with Cap3 = 0 uses its Cap1. Any other Cap3 sets Total to a fixed 0.01. When
    ''' Cap3 is 1, d_51x reads Cap1 as the tax for concept 30. An uncaptured 51D is left unchanged.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************************************************************
        Try
            Dim ISR_ANUAL As CLS_CONCEPTO
            ISR_ANUAL = mCONCEPTOS("51D")
            If ISR_ANUAL.Capturado Then
                If ISR_ANUAL.Cap3 = 0 Then
                    ISR_ANUAL.Total = ISR_ANUAL.Cap1
                Else
                    ISR_ANUAL.Total = 0.01
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the worker's contribution 52 from SueldoIntegrado, the rate row in effect at the
    ''' period start and several paid-day counts. It sums five parts into 52 and stores the two
    ''' capped parts separately in 52A. Workers below the salary threshold get 52 set to zero.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************************************************************
        '*****************************************************************************************************************************
        ' PROVISIONAL
        '*****************************************************************************************************************************
        '*****************************************************************************************************************************
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim SUELDO_DIARIO As Double
        Dim DIAS_PAGO_COBRADOS, DIAS_PAGO_GLOBALES, DIAS_PAGO_FONACOT As Integer 'valor proporcional al bimestre
        Dim DIAS_FALTAS As Integer 'valor proporcional al bimestre
        Dim DIAS_FALTAS_PERIODO As Integer
        Dim BASE_VACACIONES As Double 'valor proporcional al bimestre
        Dim PTU As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PORCENTAJES As DataRow()
        Dim PORC As DataRow
        Dim UMA_DIARIO As Double
        Dim UMA_DIARIO_PATRONAL As Double
        Dim DIAS_CUOTA_FIJA, DIAS_EXCEDENTE, DIAS_PRIMA_RIESGO As Integer 'Dias del mes
        Dim TOTAL_FALTAS_DEDUCCIONES As Integer
        Dim CUOTA_FIJA_OBRERA, PRIMA_DE_RIESGO_PATRONAL, RETIRO_OBRERA, INVALIDEZ_OBRERA, CESANTIA_VEJEZ_OBRERA As Double

        Dim DiasMes As Integer
        Dim CUOTA_FIJA_PATRONAL As Double
        Dim PDT, CRPT, IVT, CVT As Double
        Dim S_CVST, S_IVST As Integer
        Dim DeLaSemana04En30 As Integer
        Dim EsDiasFaltaIMSS As Integer
        Try
            mCONCEPTOS_ = mCONCEPTOS
            Periodo = mPERIODO
            TRABAJADOR = mTRABAJADOR
            mANUALES_ = mANUALES

            UMA_DIARIO = gPARAMS02.UMA_Diario
            UMA_DIARIO_PATRONAL = gPARAMS02.UMA_Diario

            ' Calendar days of the month in which the period starts. Only a 31-day month can
            ' qualify for the extra day below.
            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' 20/ DICIEMBRE / 2013 AGREGADO PORQUE NO INCLUYE LOS ACUMULADOS EN EL TOTAL DE FALTAS e incapacidades
            DIAS_FALTAS = mANUALES_("DAUS").AcumuladoMensual
            ' Month-to-date absences, minus accumulated incapacity days of the three types DINCAP,
            ' DIASM and DIAST.
            DIAS_FALTAS = DIAS_FALTAS - (mANUALES_("DINCAP").AcumuladoMensual + mANUALES_("DIASM").AcumuladoMensual + mANUALES_("DIAST").AcumuladoMensual)

            If DeLaSemana04En30 >= 7 Then
                DIAS_FALTAS = DIAS_FALTAS - 7
            Else
                DIAS_FALTAS = 0
            End If

            ' Tomamos en cuenta sólo los Cóbrados ya que el IMSS paga todas las incapacidades. -> Además Días Pendientes
            DIAS_FALTAS_PERIODO = mCONCEPTOS_("DAUS").Total
            ' Period absences net of incapacities. Example: DAUS 3 and DINCAP 2 give 1.
            DIAS_FALTAS_PERIODO = DIAS_FALTAS_PERIODO - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

            ' Absences are floored at zero when incapacities exceed DAUS.
            TOTAL_FALTAS_DEDUCCIONES = DIAS_FALTAS + DIAS_FALTAS_PERIODO
            If TOTAL_FALTAS_DEDUCCIONES < 0 Then TOTAL_FALTAS_DEDUCCIONES = 0

            ' Paid days in the period: current, pending, vacation and SEPD days.
            DIAS_PAGO_COBRADOS = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total

            EsDiasFaltaIMSS = 0
            ' 02/ENE/2016
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                EsDiasFaltaIMSS = 1
            End If

            Dim CONCEPTO_52 As CLS_CONCEPTO
            CONCEPTO_52 = mCONCEPTOS_("52")

            DIAS_PAGO_COBRADOS += EsDiasFaltaIMSS

            ' Globales, Fonacot and CuotaFija hold the same count: paid days minus incapacities.
            ' Excedente and PrimaRiesgo also subtract net absences, which amounts to paid days
            ' minus DAUS. Example: 16 paid, DAUS 3, DINCAP 2 gives 14 and 13.
            DIAS_PAGO_GLOBALES = DIAS_PAGO_COBRADOS - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            DIAS_PAGO_FONACOT = DIAS_PAGO_COBRADOS - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)

            DIAS_CUOTA_FIJA = DIAS_PAGO_COBRADOS - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            DIAS_EXCEDENTE = DIAS_PAGO_COBRADOS - DIAS_FALTAS_PERIODO - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)
            DIAS_PRIMA_RIESGO = DIAS_PAGO_COBRADOS - DIAS_FALTAS_PERIODO - (mCONCEPTOS_("DINCAP").Total + mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total)


            ' 04/JUL/2012 ajuste de dias -> Se eliminan las faltas por incidencias (permisos) 
            ' Debido a que penalizamos hasta 6 treinta dias o 

            If DIAS_PAGO_GLOBALES < 0 Then DIAS_PAGO_GLOBALES = 0
            ' Each day count is floored at zero so a large number of incapacities or absences
            ' cannot produce negative contributions.
            If DIAS_PAGO_FONACOT < 0 Then DIAS_PAGO_FONACOT = 0
            If DIAS_CUOTA_FIJA < 0 Then DIAS_CUOTA_FIJA = 0
            If DIAS_EXCEDENTE < 0 Then DIAS_EXCEDENTE = 0
            If DIAS_PRIMA_RIESGO < 0 Then DIAS_PRIMA_RIESGO = 0

            ' A captured 52 replaces the calculation, and 52A is left untouched.
            If CONCEPTO_52.Capturado Then
                CONCEPTO_52.Total = CONCEPTO_52.Cap1
            Else

                ' Workers whose daily salary is under SalarioMinimoDf times 1.0452 pay nothing in
                ' 52, and 52A keeps its earlier value.
                If TRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS_("52").Total = 0
                Else
                    BASE_VACACIONES = ((mCONCEPTOS_("DVAC").Total * mCONCEPTOS_("21").Total) + mCONCEPTOS_("30").Total) / 365

                    PTU = (mCONCEPTOS_("10").Total + mCONCEPTOS_("19").Total + mCONCEPTOS_("18").Total + mCONCEPTOS_("17").Total + mCONCEPTOS_("45").Total) / DIAS_PAGO_COBRADOS

                    SUELDO_DIARIO = TRABAJADOR.SueldoIntegrado

                    ' Uses the newest rate row dated up to the period's start date. With no row,
                    ' every rate stays zero and 52 computes to zero.
                    PORCENTAJES = dbPORCIMSS.Select("FECHA<=#" & Periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If PORCENTAJES.Length > 0 Then
                        PORC = PORCENTAJES(0)
                        ' Null rate columns become zero. S_CVST and S_IVST are Integer, so their
                        ' values are converted to whole numbers when stored.
                        CUOTA_FIJA_PATRONAL = IIf(Not IsDBNull(PORC.Item("cpt")), PORC.Item("cpt"), 0)
                        PDT = IIf(Not IsDBNull(PORC.Item("pdt")), PORC.Item("pdt"), 0)
                        CRPT = IIf(Not IsDBNull(PORC.Item("crpt")), PORC.Item("crpt"), 0)
                        IVT = IIf(Not IsDBNull(PORC.Item("ivt")), PORC.Item("ivt"), 0)
                        CVT = IIf(Not IsDBNull(PORC.Item("cvt")), PORC.Item("cvt"), 0)
                        S_CVST = IIf(Not IsDBNull(PORC.Item("cvst")), PORC.Item("cvst"), 0)
                        S_IVST = IIf(Not IsDBNull(PORC.Item("ivst")), PORC.Item("ivst"), 0)
                    End If

                    ' Cuota Fija Obrera: sbc(bc)=tc*umad
                    CUOTA_FIJA_OBRERA = (SUELDO_DIARIO - (UMA_DIARIO * 3)) * (CUOTA_FIJA_PATRONAL / 100) * (DIAS_PAGO_GLOBALES)
                    ' Only the part of SueldoIntegrado above three UMA_DIARIO is charged. Example:
                    ' salary 400, UMA 100, rate 1.1 and 14 days give 100 * 0.011 * 14 = 15.4. A
                    ' salary at or under 300 would go negative and is floored to zero.
                    If CUOTA_FIJA_OBRERA < 0 Then CUOTA_FIJA_OBRERA = 0

                    ' Prima de Riesgo: sbc(bc)=tc
                    PRIMA_DE_RIESGO_PATRONAL = SUELDO_DIARIO * (PDT / 100) * (DIAS_PAGO_FONACOT)

                    ' Invalidez y vida: sbc(bc)=tc  + Prestaciones sbc(bc)=tc
                    RETIRO_OBRERA = SUELDO_DIARIO * (CRPT / 100) * DIAS_CUOTA_FIJA

                    ' The base is capped at S_IVST times UMA_DIARIO. Example: salary 3000, UMA 100
                    ' and S_IVST 25 give a base of 2500.
                    If TRABAJADOR.SueldoIntegrado >= (S_IVST * UMA_DIARIO) Then
                        INVALIDEZ_OBRERA = (UMA_DIARIO * S_IVST) * (IVT / 100) * DIAS_EXCEDENTE
                    Else
                        INVALIDEZ_OBRERA = TRABAJADOR.SueldoIntegrado * (IVT / 100) * DIAS_EXCEDENTE
                    End If

                    ' Guarderia o prestaciones en especie
                    '17/ enero / 2014
                    If TRABAJADOR.SueldoIntegrado >= (S_CVST * UMA_DIARIO) Then
                        ' Same cap rule as 564, using S_CVST and CVT, with DIAS_PRIMA_RIESGO as
                        ' the day count.
                        CESANTIA_VEJEZ_OBRERA = UMA_DIARIO * S_CVST * (CVT / 100) * DIAS_PRIMA_RIESGO
                    Else
                        CESANTIA_VEJEZ_OBRERA = TRABAJADOR.SueldoIntegrado * (CVT / 100) * DIAS_PRIMA_RIESGO
                    End If

                    If CUOTA_FIJA_OBRERA < 0 Then CUOTA_FIJA_OBRERA = 0

                    ' 52 is the sum of all five parts. 52A takes only the two capped parts, so it
                    ' is never larger than 52.
                    mCONCEPTOS_("52").Total = CUOTA_FIJA_OBRERA + PRIMA_DE_RIESGO_PATRONAL + RETIRO_OBRERA + INVALIDEZ_OBRERA + CESANTIA_VEJEZ_OBRERA
                    ' ' Solo el IMSS AFECTA LA PRIPIA CUENTA OSEA SON VACACIONES (A PARTE)  5 / 7 / 2012, a petición de los empleados
                    mCONCEPTOS_("52A").Total = INVALIDEZ_OBRERA + CESANTIA_VEJEZ_OBRERA
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Applies a captured 53A amount as Total, otherwise leaves Total unchanged. Exento and Gravado
    ''' are always set to zero.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '*****************************************************************************************************************************
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("53A").Capturado Then mCONCEPTOS_("53A").Total = mCONCEPTOS_("53A").Cap1
            mCONCEPTOS_("53A").Exento = 0
            mCONCEPTOS_("53A").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 54 and 54A, either both from a captured 54 or from concept 42 and a 5% share of salary
    ''' for paid days. Each one's Saldo comes from the balance collection when it has an entry.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '********************************************************************************************************************
        'PROVISIONAL
        '********************************************************************************************************************

        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim UMA_DIARIO, SUELDO_PERIODO As Double
        Dim FONDO_AHORRO_TOPE As Double
        Dim Dias As Integer
        Dim Faltas As Integer

        Try

            mCONCEPTOS_ = mCONCEPTOS
            Periodo = mPERIODO
            TRABAJADOR = mTRABAJADOR

            ' A captured 54 sets both 54 and 54A to the same Cap1. Saldo is not touched on this
            ' path.
            If mCONCEPTOS_("54").Capturado Then
                mCONCEPTOS_("54").Total = mCONCEPTOS_("54").Cap1
                mCONCEPTOS_("54A").Total = mCONCEPTOS_("54").Cap1
            Else
                ' Excluded departments and positions are written as comma-separated lists, and the
                ' code is wrapped in commas. For example, 12 matches ",7,12," as ",12,". An entry
                ' at either end only matches if the list starts and ends with a comma. An excluded
                ' worker leaves the method with 54 and 54A unchanged.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                UMA_DIARIO = GetSalarioMinimo_(TRABAJADOR, Periodo)

                'fondo reestructuracion
                FONDO_AHORRO_TOPE = UMA_DIARIO * 30.4166 * 10 * 0.13
                FONDO_AHORRO_TOPE = FONDO_AHORRO_TOPE / 2

                Dias = Periodo.Dias
                ' Despite its name, Faltas sums the paid-day concepts DVIG, DVAC and SEPD.
                Faltas = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total
                ' Example: daily salary 300 times 14 days times 0.05 gives 210 in 54A.
                SUELDO_PERIODO = TRABAJADOR.SueldoDiario * Faltas * 0.05

                ' 54 takes its amount from concept 42, so 42 must already be computed.
                mCONCEPTOS_("54").Total = mCONCEPTOS_("42").Total
                mCONCEPTOS_("54A").Total = SUELDO_PERIODO
                ' Saldo uses the stored balance when one exists. With no balance record, Saldo
                ' starts at this period's Total.
                If Not mSALDOS("54") Is Nothing Then mCONCEPTOS_("54").Saldo = mSALDOS("54").Saldo Else mCONCEPTOS_("54").Saldo = mCONCEPTOS_("54").Total
                If Not mSALDOS("54A") Is Nothing Then mCONCEPTOS_("54A").Saldo = mSALDOS("54A").Saldo Else mCONCEPTOS_("54A").Saldo = mCONCEPTOS_("54A").Total

            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the 55 deduction from a captured amount or from CLS_CONCEPTO.CalculaPensionAlimenticia.
    ''' The calculation is given the worker and period keys, PERC, the combined tax, 51A and 52, so
    ''' all of those must be computed before this method runs.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*****************************************************************************************************************************
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim ISR As Double

        Try

            TRABAJADOR = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            PERIODO = mPERIODO

            If mCONCEPTOS_("55").Capturado Then
                mCONCEPTOS_("55").Total = mCONCEPTOS_("55").Cap1
            Else
                ' The tax given to the calculation combines 51, 51B and 51C. 51A is passed
                ' separately in the call.
                ISR = mCONCEPTOS_("51").Total + mCONCEPTOS_("51B").Total + mCONCEPTOS_("51C").Total
                TRABAJADOR.LoadKardexBasico()
                mCONCEPTOS_("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TRABAJADOR.ClaveCompania, TRABAJADOR.Clave, PERIODO.TipoNomina, PERIODO.Clave, mCONCEPTOS_("PERC").Total, ISR, mCONCEPTOS_("51A").Total, mCONCEPTOS_("52").Total, 0, 0, 0, 0, 0)
            End If


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function

End Class
