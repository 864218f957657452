' Pay-concept formulas for one worker and one period, as part of CLS_CRYSTAL_MOS. Each method
' reads and writes entries of the shared concept collection by code (Total, Cap1 to Cap3,
' Capturado, Exento, Gravado) and reads global parameters from gPARAMS02. Captured values
' generally override computed amounts, and Cap1 takes priority over Cap2 and Cap3.
' p_45A_ComplementoVales, p_50_AJUSTE_SUELDOS_NETOS_ and p_56B_RembolsoInfonavit add their totals
' into PGR1, which d_51_ISPT_SegunTabla and d_51_ISPT_ then tax, so those three must run before
' the tax methods. Each method catches its own exceptions and shows a message box instead of
' propagating them, which can leave the concepts partly updated.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms


Imports DAOD = LORVAVEX.ESPIRIT.CONSULTA_DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DAO.IMSS
Imports LORVAVEX.ESPIRIT.DAO.CALCULO

Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_MOS : Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 45 and derives its exempt part in concept 49. A captured Cap1 amount wins.
    ''' Otherwise the amount depends on CategoriaFactor, ClaveCompania and TipoFactor. Whatever is
    ''' produced is capped at the daily base times (15 + DPEND days) before 45 and 49 are written. A
    ''' company and type combination that no rule matches falls through with 0.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPeriodoTr As CLS_PERIODO

            'OBJETOS DE ENTRADA/SALIDA DENTRO DE ESTA FORMULA
            mPeriodoTr = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            '-----------------------------------------------------
            'Fin de integracion de columna
            Dim mDiasEfectivos As Double
            Dim mDiasEfectivosAcum As Double
            Dim mTotalEfectivos As Double
            Dim mDiasMContables As Integer
            Dim mValesDespensaMsp As Integer
            Dim mSueldoDiarioP As Double
            Dim mSueldoMensual As Double
            Dim mLimiteSueldoDiario As Double
            Dim mValesDespensaSueldo As Double
            Dim mValesDespensaCp As Double
            Dim mValesDespensaSp As Double

            ' Current-period effective days are the DVIG, DVAC, SEPD and DPEND totals.
            mDiasEfectivos = mCONCEPTOS_("DVIG").Total + _
                             mCONCEPTOS_("DVAC").Total + _
                             mCONCEPTOS_("SEPD").Total + _
                             mCONCEPTOS_("DPEND").Total
            ' Subtracting DAUS net of DIASO removes DAUS days but adds DIASO back. For example, 15
            ' DVIG days with DAUS 2 and DIASO 1 give 14.
            mDiasEfectivos -= (mCONCEPTOS_("DAUS").Total - mCONCEPTOS_("DIASO").Total)


            ' A worker hired inside the period has days counted from the hire date through
            ' FechaFinal inclusive, which replaces the concept-based count. A hire on the 10th of
            ' a period ending the 15th gives DateDiff 5 plus 1, so 6 days.
            If mTRABAJADOR_.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR_.FechaIngreso <= mPERIODO.FechaFinal Then
                mDiasEfectivos = (DateDiff(DateInterval.Day, mTRABAJADOR_.FechaIngreso, mPERIODO.FechaFinal)) + 1
            End If

            ' The same day formula is applied to the month-to-date accumulations. Added to the
            ' current days it gives mTotalEfectivos, which only the month-end rules for companies
            ' 006, 002 and 003 use.
            mDiasEfectivosAcum = mANUALES_("DVIG").AcumuladoMensual + _
                                 mANUALES_("DVAC").AcumuladoMensual + _
                                 mANUALES_("SEPD").AcumuladoMensual + _
                                 mANUALES_("DPEND").AcumuladoMensual
            mDiasEfectivosAcum -= (mANUALES_("DAUS").AcumuladoMensual - mANUALES_("DIASO").AcumuladoMensual)


            mTotalEfectivos = mDiasEfectivos + mDiasEfectivosAcum
            ' Calendar days (28 to 31) of the month containing FechaInicial serve as the divisor
            ' that prorates the fixed monthly amounts below.
            mDiasMContables = Date.DaysInMonth(Year(mPeriodoTr.FechaInicial), Month(mPeriodoTr.FechaInicial))
            ' The daily base is UMA_Diario only when Aplica_Uma is exactly "SI"; any other value
            ' selects SalarioMinimoDf.
            mSueldoDiarioP = IIf(mTRABAJADOR_.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The cap is the daily base times 15 plus the DPEND total. For example, a base of 100
            ' with DPEND 0 gives a cap of 1500.
            mLimiteSueldoDiario = mSueldoDiarioP * (15 + mCONCEPTOS_("DPEND").Total)
            mValesDespensaSueldo = 0.0

            'DIRECTORIO CAPTURA
            If mCONCEPTOS_("45").Capturado = True Then
                If mCONCEPTOS_("45").Cap1 <> 0 Then
                    mValesDespensaSueldo = mCONCEPTOS_("45").Cap1
                Else
                    mValesDespensaSueldo = 0.0
                End If
            Else
                ' For category S, companies outside 009, 012, 002, 003 and 006 get a percentage of
                ' salary. The listed companies have their own rules, each an independent If, so a
                ' listed company whose conditions all fail keeps 0.
                If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                    'NO APLICA A CATEGORIA S EN COMPAÑIAS 009/012
                    '20030903 - SE AGREGA COMPAÑIA 012
                    '20040506 - SE AGREGA Subunidad 6
                    If (mTRABAJADOR_.ClaveCompania.Trim <> "009" And mTRABAJADOR_.ClaveCompania.Trim <> "012" And mTRABAJADOR_.ClaveCompania.Trim <> "002" And mTRABAJADOR_.ClaveCompania.Trim <> "003" And mTRABAJADOR_.ClaveCompania.Trim <> "006") Then
                        ' The category S rate comes from ValesDespensaSp. For example,
                        ' SueldoDiario 200, 15 effective days and a rate of 0.1 give 300.
                        mValesDespensaCp = gPARAMS02.ValesDespensaSp
                        mValesDespensaSueldo = mTRABAJADOR_.SueldoDiario * mDiasEfectivos * mValesDespensaCp

                    Else
                        '20030902 - VALES DESPENSA CLIENTE ESPECIAL COMPAÑIA 009
                        If mTRABAJADOR_.ClaveCompania.Trim = "009" And mTRABAJADOR_.TipoFactor.Trim = "SPB" Then
                            ' A fixed monthly 135 is prorated by calendar days, so 15 effective
                            ' days in a 30-day month yield 67.5. Company 009 with a TipoFactor
                            ' other than SPB or SNB matches neither rule.
                            mValesDespensaSueldo = 135 / mDiasMContables * mDiasEfectivos
                        End If
                        If mTRABAJADOR_.ClaveCompania.Trim = "009" And mTRABAJADOR_.TipoFactor.Trim = "SNB" Then
                            mValesDespensaSueldo = 350 / mDiasMContables * mDiasEfectivos  '20030901 MODIFICACION PARA LOS VALES DE DESPENSA('sin benef'=350)
                        End If
                        '20030907 - VALES DESPENSA ESPECIAL COMPAÑIA 012
                        If mTRABAJADOR_.ClaveCompania.Trim = "012" Then
                            ' This uses the period's length rather than the calendar month. The
                            ' DIASO days are already part of the effective days.
                            mValesDespensaSueldo = gPARAMS02.ValesDespensaSc / mPeriodoTr.Dias * mDiasEfectivos
                        End If
                        '20030907 - VALE DESPENSA CLIENTE ESPECIAL SUBUNIDAD 06
                        If mTRABAJADOR_.ClaveCompania.Trim = "006" And mPeriodoTr.IsMesFin = True Then
                            Dim mValeDespensa_ As Double
                            ' This is a month-end top-up to 250. The amount concept 45 already
                            ' accumulated this month is subtracted, and the rest is prorated by
                            ' total effective days. With 100 accumulated and 30 total days in a
                            ' 30-day month, the result is 150.
                            mValeDespensa_ = 250 - mANUALES_("45").AcumuladoMensual
                            mValesDespensaSueldo = mValeDespensa_ / mDiasMContables * mTotalEfectivos
                        End If

                        '20060608 - VALES DESPENSA CLIENTE ESPECIAL CIA. 2 - SUBUNIDAD 7
                        '20070803 - Se agrega regla de negocio, para los meses de 30 días el monto para prima completa tiene que ser de 21 días.
                        If mTRABAJADOR_.ClaveCompania.Trim = "002" And mPeriodoTr.IsMesFin = True And _
                        mTRABAJADOR_.TipoFactor.Trim = "SPA" And mTotalEfectivos >= 21 Then
                            ' SPA gets a fixed 440 at month end with at least 21 total days. The
                            ' SNA rule below needs strictly more than 21, so exactly 21 days pays
                            ' SPA but leaves SNA at 0.
                            mValesDespensaSueldo = 440
                        End If

                        '20180413 Se modifica a 470 a petición del cliente.
                        If mTRABAJADOR_.ClaveCompania.Trim = "002" And mPeriodoTr.IsMesFin = True And _
                        mTRABAJADOR_.TipoFactor.Trim = "SNA" And mTotalEfectivos > 21 Then
                            mValesDespensaSueldo = 470
                        End If

                        If mTRABAJADOR_.ClaveCompania.Trim = "003" And mPeriodoTr.IsMesFin = True Then
                            ' A fixed 530 is prorated over total effective days at month end. For
                            ' example, 25 days in a 31-day month give about 427.42.
                            mValesDespensaSueldo = 530 / mDiasMContables * mTotalEfectivos
                        End If
                    End If

                Else
                    ' In categories other than S, every company except 009 uses the
                    ' ValesDespensaCp rate times daily salary and effective days.
                    If mTRABAJADOR_.ClaveCompania.Trim <> "009" Then
                        mValesDespensaCp = gPARAMS02.ValesDespensaCp
                        mValesDespensaSueldo = mTRABAJADOR_.SueldoDiario * mDiasEfectivos * mValesDespensaCp
                    Else
                        If mTRABAJADOR_.ClaveCompania.Trim = "009" Then
                            ' Company 009 uses a fixed 8% rate instead of ValesDespensaCp.
                            mValesDespensaSueldo = mTRABAJADOR_.SueldoDiario * 0.08 * mDiasEfectivos
                        End If
                    End If

                End If
            End If

            ' The cap covers every branch, including the captured Cap1 amount.
            If mValesDespensaSueldo > mLimiteSueldoDiario Then mValesDespensaSueldo = mLimiteSueldoDiario

            mCONCEPTOS_("45").Total = mValesDespensaSueldo
            Dim vExentoMsp As Double
            ' Because the total was already capped above, this picks the total itself. As a result
            ' 49 equals 45, and 45 Gravado comes out as 0.
            vExentoMsp = IIf(mCONCEPTOS_("45").Total <= mLimiteSueldoDiario, _
                             mCONCEPTOS_("45").Total, _
                             mLimiteSueldoDiario)

            mCONCEPTOS_("49").Total = vExentoMsp
            mCONCEPTOS_("49").Exento = vExentoMsp
            mCONCEPTOS_("45").Gravado = mCONCEPTOS_("45").Total - mCONCEPTOS_("49").Exento

        Catch ex As Exception
            ' Errors are reported with the worker's Clave and then swallowed. Concepts written
            ' before the failure keep their new values.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A from a captured Cap1 prorated by effective days. When nothing is
    ''' captured, only company 006 category C is computed, as 10% of salary capped at minimum wage
    ''' times days. The result is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'OBJETOS DE ENTRADA/SALIDA DENTRO DE ESTA FORMULA
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPeriodoTr As CLS_PERIODO = mPERIODO
            '-----------------------------------------------------
            'Fin de integracion de columna
            mCONCEPTOS_("45A").Total = 0
            Dim mDiasMContables As Double
            Dim mDiasEfectivos As Double
            Dim mDiasEfectivosAcum As Double
            Dim mTotalEfectivos As Double
            Dim mSueldoMinimoP As Double
            Dim mLimiteSueldoMinimo As Double

            mTRABAJADOR_.LoadKardexBasico()

            mDiasMContables = Date.DaysInMonth(Year(mPeriodoTr.FechaInicial), Month(mPeriodoTr.FechaInicial))

            ' Unlike p_45_ValesDespensa, this count has no hire-date override. For example, 15
            ' DVIG days with 1 DAUS and 1 DIASO give 15.
            mDiasEfectivos = mCONCEPTOS_("DVIG").Total + _
                             mCONCEPTOS_("DVAC").Total + _
                             mCONCEPTOS_("SEPD").Total + _
                             mCONCEPTOS_("DPEND").Total()
            mDiasEfectivos -= mCONCEPTOS_("DAUS").Total
            mDiasEfectivos += mCONCEPTOS_("DIASO").Total

            mDiasEfectivosAcum = mANUALES_("DVIG").AcumuladoMensual + _
                           mANUALES_("DVAC").AcumuladoMensual + _
                           mANUALES_("SEPD").AcumuladoMensual + _
                           mANUALES_("DPEND").AcumuladoMensual
            mDiasEfectivosAcum -= mANUALES_("DAUS").AcumuladoMensual
            mDiasEfectivosAcum += mANUALES_("DIASO").AcumuladoMensual
            mTotalEfectivos = mDiasEfectivos + mDiasEfectivosAcum

            ' The limit is the value from GetSalarioMinimo_ times current days. It is rounded to a
            ' whole amount with Math.Round's default round-half-to-even rule, so 1502.5 becomes
            ' 1502.
            mSueldoMinimoP = GetSalarioMinimo_(mTRABAJADOR_, mPeriodoTr)

            mLimiteSueldoMinimo = mSueldoMinimoP * mDiasEfectivos
            mLimiteSueldoMinimo = Math.Round(mLimiteSueldoMinimo, 0)
            ' When captured, category C prorates Cap1 over a fixed 30-day month and other
            ' categories over the calendar month. Cap1 600 with 15 days gives 300 for C, or about
            ' 290.32 in a 31-day month. The minimum-wage limit is not applied to captured amounts.
            If mCONCEPTOS_("45A").Capturado = True Then
                If mTRABAJADOR_.ClaveCompania.Trim = "001" Or mTRABAJADOR_.ClaveCompania.Trim = "004" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / 30 * mDiasEfectivos
                    Else
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / mDiasMContables * mDiasEfectivos
                    End If

                End If
                '20120713 AJUSTE SUBUNIDADES LEY ISPT 2011
                If mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "005" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / 30 * mDiasEfectivos
                    Else
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / mDiasMContables * mDiasEfectivos
                    End If
                End If
                If mTRABAJADOR_.ClaveCompania.Trim = "005" And mTRABAJADOR_.ClaveSucursal.Trim = "012" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / 30 * mDiasEfectivos
                    Else
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / mDiasMContables * mDiasEfectivos
                    End If
                End If
                '------------------------------
                If mTRABAJADOR_.ClaveCompania.Trim = "002" Or mTRABAJADOR_.ClaveCompania.Trim = "003" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / 30 * mDiasEfectivos
                    Else
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / mDiasMContables * mDiasEfectivos
                    End If
                End If

                ' Company 006 prorates only category S, and always by calendar days. Other
                ' categories of 006 keep 0 when captured.
                If mTRABAJADOR_.ClaveCompania.Trim = "006" Then
                    If mTRABAJADOR_.CategoriaFactor.Trim = "S" Then
                        mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / mDiasMContables * mDiasEfectivos
                    End If


                End If
            Else
                '**************************************************************
                '** CONDICION AGREGADA EL 17/12/2007                         **
                '** YA QUE SON FISCAS RVIRC Y NOMINA DIFFERENTES...          **
                '************************************************************** 
                If mTRABAJADOR_.ClaveCompania.Trim = "006" Then
                    ' When nothing is captured, the limit is rebuilt from SalarioMinimoDf instead
                    ' of the GetSalarioMinimo_ value. For example, SueldoDiario 300 and 15 days
                    ' give 450, and with SalarioMinimoDf 100 the limit is 1500, so 450 stands.
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mSueldoMinimoP = gPARAMS02.SalarioMinimoDf
                        mLimiteSueldoMinimo = mSueldoMinimoP * mDiasEfectivos
                        mLimiteSueldoMinimo = Math.Round(mLimiteSueldoMinimo, 0)

                        mCONCEPTOS_("45A").Total = mTRABAJADOR_.SueldoDiario * 0.1 * mDiasEfectivos
                        If mCONCEPTOS_("45A").Total > mLimiteSueldoMinimo Then mCONCEPTOS_("45A").Total = mLimiteSueldoMinimo
                    End If
                End If
            End If

            ' PGR1 accumulates the perceptions the tax methods use as their base, so this must run
            ' before them. Calling this method twice would add 45A twice.
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("45A").Total

            ' Nothing is exempt, so the whole 45A total is taxed.
            mCONCEPTOS_("45A").Exento = 0
            mCONCEPTOS_("45A").Gravado = mCONCEPTOS_("45A").Total - mCONCEPTOS_("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 only when the Subsidio_Incap parameter is nonzero. Unlike the other
    ''' perception methods here, it does not add its total to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'OBJETOS DE ENTRADA/SALIDA DENTRO DE ESTA FORMULA
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            '-----------------------------------------------------
            'Fin de integracion de columna

            If gPARAMS02.Subsidio_Incap <> 0 Then

                ' The first nonzero capture wins. Cap1 is days paid at 40% of daily salary, Cap2
                ' is days at full salary, and Cap3 is a direct amount. SueldoDiario 250 with Cap1
                ' 3 gives 300. With all three at zero, Total keeps its earlier value.
                If Not mCONCEPTOS_("46").Cap1 = 0 Then
                    mCONCEPTOS_("46").Total = mTRABAJADOR_.SueldoDiario * 0.4 * mCONCEPTOS_("46").Cap1
                ElseIf Not mCONCEPTOS_("46").Cap2 = 0 Then
                    mCONCEPTOS_("46").Total = mTRABAJADOR_.SueldoDiario * mCONCEPTOS_("46").Cap2
                ElseIf Not mCONCEPTOS_("46").Cap3 = 0 Then
                    mCONCEPTOS_("46").Total = mCONCEPTOS_("46").Cap3
                End If

                ' A parameter value of 1 makes the whole total taxable. Any other nonzero value
                ' makes it wholly exempt.
                mCONCEPTOS_("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS_("46").Total) '20100428
                mCONCEPTOS_("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS_("46").Total, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into concept 50, adds it to PGR1 and marks
    ''' it fully taxable. If all captures are zero, the existing Total is what gets added.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'OBJETOS DE ENTRADA/SALIDA DENTRO DE ESTA FORMULA
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '-----------------------------------------------------
            'Fin de integracion de columna

            If Not mCONCEPTOS_("50").Cap1 = 0 Then : mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap1
            ElseIf Not mCONCEPTOS_("50").Cap2 = 0 Then : mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap2
            ElseIf Not mCONCEPTOS_("50").Cap3 = 0 Then : mCONCEPTOS_("50").Total = mCONCEPTOS_("50").Cap3
            End If
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("50").Total
            mCONCEPTOS_("50").Exento = 0
            mCONCEPTOS_("50").Gravado = mCONCEPTOS_("50").Total - mCONCEPTOS_("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-priority pattern as p_50_AJUSTE_SUELDOS_NETOS_, here for concept 56B.
    ''' The first nonzero capture becomes the total, which is added to PGR1 and taxed in full.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'OBJETOS DE ENTRADA/SALIDA DENTRO DE ESTA FORMULA
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '-----------------------------------------------------
            'Fin de integracion de columna
            If mCONCEPTOS_("56B").Cap1 <> 0 Then : mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap1
            ElseIf mCONCEPTOS_("56B").Cap2 <> 0 Then : mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap2
            ElseIf mCONCEPTOS_("56B").Cap3 <> 0 Then : mCONCEPTOS_("56B").Total = mCONCEPTOS_("56B").Cap3
            End If
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("56B").Total
            mCONCEPTOS_("56B").Exento = 0
            mCONCEPTOS_("56B").Gravado = mCONCEPTOS_("56B").Total - mCONCEPTOS_("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 51B either from a captured Cap1 or as the tax attributable to concepts 08A,
    ''' 31 (less EX31) and 31A. Each of these is included only when flagged with Reglamento 86, and
    ''' its tax is found with a marginal-rate method against a 30-day salary baseline.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mISPT86 As New CLS_IMPUESTOS
        Dim mISPT86I As New CLS_IMPUESTOS
        Dim mISPT86_PTU_ As New CLS_IMPUESTOS
        Try

            'OBJETOS DE ENTRADA/SALIDA DENTRO DE ESTA FORMULA
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '-----------------------------------------------------
            'Fin de integracion de columna

            Dim mD_Lab As Double

            Dim mPTU_Lab As Double

            Dim mD_Lab_Diario As Double
            Dim mDIAS_MES As Integer

            mDIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim mISPT86_PTU As Double
            Dim mISPT86_ As Double

            Dim mNOMTOTAL As Double

            Dim mISR_POR_DIARIO As Double

            'ISR SUELDO MENSUAL
            mD_Lab = mTRABAJADOR.SueldoDiario * 30

            Dim mIMPUESTO_MES As Double
            Dim mEXCEDENTE As Double
            Dim mDIARIO_IMP As Double
            Dim mDIARIO_PTU As Double

            mISPT86_ = 0.0
            mISPT86_PTU = 0.0

            ' The baseline is the ISPT that CalculoReglamento113_ produces for 30 times the daily
            ' salary. It is read back through mISPT86.ISPT to measure each increase.
            mISPT86.CalculoReglamento113_(mD_Lab)


            If mCONCEPTOS_("51B").Capturado = True Then
                mCONCEPTOS_("51B").Total = mCONCEPTOS_("51B").Cap1
            Else

                ' Each flagged amount is spread to a monthly share (amount / 365 * 30.4), added to
                ' the baseline and recalculated. The ISPT increase divided by that share is the
                ' marginal rate applied to the full amount. For example, 3650 gives a share of
                ' 304; if ISPT rises by 30.4, the rate is 0.1 and the tax is 365.
                If mCONCEPTOS_("08A").Reglamento = 86 Then
                    mIMPUESTO_MES = mCONCEPTOS_("08A").Total
                    mDIARIO_IMP = mIMPUESTO_MES / 365 * 30.4
                    mNOMTOTAL = mD_Lab + mDIARIO_IMP
                    mISPT86I.CalculoReglamento113_(mNOMTOTAL)

                    mISR_POR_DIARIO = (mISPT86I.ISPT - mISPT86.ISPT)

                    ' A zero share means a zero amount, so the tax is set to 0 instead of
                    ' dividing.
                    If mDIARIO_IMP <> 0 Then
                        mDIARIO_PTU = (mISR_POR_DIARIO) / mDIARIO_IMP
                        ' The 08A result is assigned to mISPT86_PTU, while 31 and 31A accumulate
                        ' into mISPT86_. Both feed the final sum.
                        mISPT86_PTU = mIMPUESTO_MES * mDIARIO_PTU
                    Else
                        mISPT86_PTU = 0.0
                    End If
                Else
                    mISPT86_PTU = 0.0
                End If

                '***************************************************************

                If mCONCEPTOS_("31").Reglamento = 86 Then
                    ' Only the part of concept 31 above EX31 is taxed here.
                    mIMPUESTO_MES = mCONCEPTOS_("31").Total - mCONCEPTOS_("EX31").Total
                    mDIARIO_IMP = mIMPUESTO_MES / 365 * 30.4
                    mNOMTOTAL = mD_Lab + mDIARIO_IMP
                    mISPT86I.CalculoReglamento113_(mNOMTOTAL)

                    mISR_POR_DIARIO = (mISPT86I.ISPT - mISPT86.ISPT)

                    If mDIARIO_IMP <> 0 Then
                        mDIARIO_PTU = (mISR_POR_DIARIO) / mDIARIO_IMP
                        mISPT86_ += mIMPUESTO_MES * mDIARIO_PTU
                    Else
                        mISPT86_ += 0.0
                    End If
                Else
                    mISPT86_ += 0.0
                End If

                '***************************************************************

                If mCONCEPTOS_("31A").Reglamento = 86 Then
                    mIMPUESTO_MES = mCONCEPTOS_("31A").Total
                    mDIARIO_IMP = mIMPUESTO_MES / 365 * 30.4
                    mNOMTOTAL = mD_Lab + mDIARIO_IMP
                    mISPT86I.CalculoReglamento113_(mNOMTOTAL)

                    mISR_POR_DIARIO = (mISPT86I.ISPT - mISPT86.ISPT)

                    If mDIARIO_IMP <> 0 Then
                        mDIARIO_PTU = (mISR_POR_DIARIO) / mDIARIO_IMP
                        mISPT86_ += mIMPUESTO_MES * mDIARIO_PTU
                    Else
                        mISPT86_ += 0.0
                    End If
                Else
                    mISPT86_ += 0.0
                End If

                '***************************************************************
                mCONCEPTOS_("51B").Total = mISPT86_ + mISPT86_PTU
                ' A negative combined result, which occurs when a recalculated ISPT comes out
                ' below the baseline, is floored at 0.
                If mCONCEPTOS_("51B").Total < 0 Then mCONCEPTOS_("51B").Total = 0.0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes the period's PGR1 total with the ISPT and subsidy tables named by the period's
    ''' Tabla_Ispt, storing them in IMP1 and CRED. The net is split into 51 (amount payable) or 51A
    ''' (a negative balance), and captures can override either.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTOTALPERCEPCIONES As Double
        'OBJETOS DE ENTRADA/SALIDA DENTRO DE ESTA FORMULA
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mPERIODOS_ As CLS_PERIODO = mPERIODO
        '-----------------------------------------------------
        'Fin de integracion de columna


        'ASIGNAR CONCEPTOS VALIDOS PARA COLUMNA DE PERCEPCIONES
        Dim mISPT As Double
        Dim mSUBSIDIO As Double

        Dim mTotalISPT_SUBSIDIO As Double

        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            mTOTALPERCEPCIONES = mCONCEPTOS_("PGR1").Total

            mISPT = 0
            mSUBSIDIO = 0

            ' A zero or negative PGR1 skips the tables, leaving ISPT and subsidy at 0.
            If mTOTALPERCEPCIONES > 0 Then
                mISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mTOTALPERCEPCIONES)

                mSUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mTOTALPERCEPCIONES)
            End If

            mCONCEPTOS_("IMP1").Total = mISPT
            mCONCEPTOS_("CRED").Total = mSUBSIDIO

            mTotalISPT_SUBSIDIO = (mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total)

            ' ISPT 500 with subsidy 200 gives 51 = 300, while ISPT 100 with subsidy 150 gives 51A
            ' = -50, stored as a negative. An exact zero net matches neither branch, so 51 and 51A
            ' keep the totals they already had.
            If mTotalISPT_SUBSIDIO > 0 Then
                mCONCEPTOS_("51").Total = mTotalISPT_SUBSIDIO
                mCONCEPTOS_("51A").Total = 0.0
            ElseIf mTotalISPT_SUBSIDIO < 0 Then
                mCONCEPTOS_("51").Total = 0.0
                mCONCEPTOS_("51A").Total = mTotalISPT_SUBSIDIO
            End If


            ' A capture on 51 zeros 51A and takes the first nonzero capture. With all captures
            ' zero, 51 keeps the computed value.
            If mCONCEPTOS_("51").Capturado = True Then

                mCONCEPTOS_("51A").Total = 0.0
                'AJUSTAR EL I.S.R. A PAGAR
                If Not mCONCEPTOS_("51").Cap1 = 0 Then : mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                ElseIf Not mCONCEPTOS_("51").Cap2 = 0 Then : mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap2
                ElseIf Not mCONCEPTOS_("51").Cap3 = 0 Then : mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap3
                End If

            End If

            ' This check runs after the one for 51, so if both are captured, 51 ends at 0 and 51A
            ' holds its capture.
            If mCONCEPTOS_("51A").Capturado = True Then

                mCONCEPTOS_("51").Total = 0.0
                'AJUSTAR EL I.S.R. A PAGAR
                If Not mCONCEPTOS_("51A").Cap1 = 0 Then : mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
                ElseIf Not mCONCEPTOS_("51A").Cap2 = 0 Then : mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap2
                ElseIf Not mCONCEPTOS_("51A").Cap3 = 0 Then : mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap3
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes ISPT and subsidy from the 113 and 115 tables. At month end the base is the month's
    ''' accumulated PGR1 and the amount already withheld is subtracted. Otherwise PGR1 is projected
    ''' to DiasProyecta days, taxed, and prorated back to this period. Results go to IMP1, CRED and
    ''' the 51/51A split.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            'OBJETOS DE ENTRADA/SALIDA DENTRO DE ESTA FORMULA
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            '-----------------------------------------------------
            'Fin de integracion de columna

            Dim mDiasEfectivos As Double
            Dim mDiasEfectivosAcum As Double
            Dim mTotalEfectivos As Double

            'ASIGNAR CONCEPTOS VALIDOS PARA COLUMNA DE PERCEPCIONES
            Dim mISPT As Double
            Dim mCUOTAFIJA As Double
            Dim mEXCEDENTE As Double 'TABLAS PARA CALCULAR EL ISPT
            Dim mSUBSIDIO As Double
            Dim mTABLAS As DataTable
            Dim mTablas_Impuestos113 As CLS_TABLAS_IMPUESTOS
            Dim Tabla_Impuestos114 As CLS_TABLAS_IMPUESTOS
            Dim Tabla_Impuestos115 As CLS_TABLAS_IMPUESTOS
            Dim mPERCEPCION_PERIODO As Double
            Dim mMES As Double

            Dim mTotalPeriodos As Double
            Dim mTotalISPT_SUBSIDIO As Double


            ' DiasProyecta, a length in days, is used both to scale the perceptions up and to
            ' scale the tax and subsidy back down.
            mTotalPeriodos = gPARAMS02.DiasProyecta

            ' Effective days here include DIASC and ignore DIASO, unlike the vales formulas.
            mDiasEfectivos = mCONCEPTOS_("DVIG").Total + _
                             mCONCEPTOS_("SEPD").Total + _
                             mCONCEPTOS_("DPEND").Total + _
                             mCONCEPTOS_("DVAC").Total + _
                              mCONCEPTOS_("DIASC").Total
            mDiasEfectivos = mDiasEfectivos - mCONCEPTOS_("DAUS").Total

            mDiasEfectivosAcum = mANUALES_("DVIG").AcumuladoMensual + _
                                 mANUALES_("SEPD").AcumuladoMensual + _
                                 mANUALES_("DPEND").AcumuladoMensual + _
                                 mANUALES_("DVAC").AcumuladoMensual + _
                                 mANUALES_("DIASC").AcumuladoMensual

            mDiasEfectivosAcum = mDiasEfectivosAcum - mANUALES_("DAUS").AcumuladoMensual
            mTotalEfectivos = mDiasEfectivos + mDiasEfectivosAcum


            ' Without a positive PGR1, IMP1, SUBS and CRED are zeroed below.
            If mCONCEPTOS_("PGR1").Total > 0 Then

                If mPERIODO.IsMesFin = True Then
                    ' At month end the base is the month's accumulated PGR1 plus this period's.
                    ' Mid-month it is previous plus current PGR1 per effective day times
                    ' DiasProyecta, for example (0 + 3000) / 15 * 30 = 6000. Zero effective days
                    ' make the base 0.
                    mPERCEPCION_PERIODO = IIf(mDiasEfectivos > 0, mANUALES_("PGR1").AcumuladoMensual + mCONCEPTOS_("PGR1").Total, 0)
                Else
                    mPERCEPCION_PERIODO = IIf(mDiasEfectivos > 0, (mTRABAJADOR_.PGR1_anterior + mCONCEPTOS_("PGR1").Total) / mDiasEfectivos * mTotalPeriodos, 0)
                End If

                ' A captured PGR1 replaces both the total and the base, and that base is not
                ' projected.
                If mCONCEPTOS_("PGR1").Cap1 <> 0 Then : mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap1 : mPERCEPCION_PERIODO = mCONCEPTOS_("PGR1").Total
                ElseIf mCONCEPTOS_("PGR1").Cap2 <> 0 Then : mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap2 : mPERCEPCION_PERIODO = mCONCEPTOS_("PGR1").Total
                ElseIf mCONCEPTOS_("PGR1").Cap3 <> 0 Then : mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Cap3 : mPERCEPCION_PERIODO = mCONCEPTOS_("PGR1").Total
                End If

                mTablas_Impuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPERCEPCION_PERIODO)
                Tabla_Impuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPERCEPCION_PERIODO)
                Tabla_Impuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPERCEPCION_PERIODO)

                mMES = mTablas_Impuestos113.LimiteInferior
                mCUOTAFIJA = mTablas_Impuestos113.CuotaFija
                mEXCEDENTE = mTablas_Impuestos113.Excedente / 100

                ' The bracket formula is (base - LimiteInferior) times Excedente as a percent,
                ' plus CuotaFija. Base 6000, lower limit 5000, 10% and a fixed fee of 300 give
                ' 400.
                mISPT = ((mPERCEPCION_PERIODO - mMES) * mEXCEDENTE) + mCUOTAFIJA

                ' At month end, the IMP1 already accumulated this month is subtracted. Otherwise
                ' the projected tax is scaled back to the period, for example 400 / 30 * 15 = 200.
                If mPERIODO_.IsMesFin = True Then
                    mISPT -= mANUALES_("IMP1").AcumuladoMensual
                Else
                    mISPT = mISPT / mTotalPeriodos * mDiasEfectivos
                End If

                mCONCEPTOS_("IMP1").Total = mISPT
                ' A captured IMP1 takes Cap1 even when Cap1 is zero.
                If mCONCEPTOS_("IMP1").Capturado = True Then mCONCEPTOS_("IMP1").Total = mCONCEPTOS_("IMP1").Cap1

                mCONCEPTOS_("SUBS").Total = 0.0

                ' The subsidy is the CuotaFija of the 115 row. At month end the month's
                ' accumulated CRED is subtracted and the rest is prorated by the period's Dias;
                ' otherwise it is prorated by DiasProyecta.
                mSUBSIDIO = Tabla_Impuestos115.CuotaFija

                If mPERIODO_.IsMesFin = True Then
                    mSUBSIDIO -= mANUALES_("CRED").AcumuladoMensual
                    mSUBSIDIO = mSUBSIDIO / mPERIODO_.Dias * mDiasEfectivos
                Else
                    mSUBSIDIO = mSUBSIDIO / mTotalPeriodos * mDiasEfectivos
                End If

                mCONCEPTOS_("CRED").Total = mSUBSIDIO
                If mCONCEPTOS_("CRED").Capturado = True Then mCONCEPTOS_("CRED").Total = mCONCEPTOS_("CRED").Cap1
            Else
                mCONCEPTOS_("IMP1").Total = 0.0
                mCONCEPTOS_("SUBS").Total = 0.0
                mCONCEPTOS_("CRED").Total = 0.0
            End If

            ' This is the same split as in d_51_ISPT_SegunTabla, where an exact zero net leaves 51
            ' and 51A unchanged.
            mTotalISPT_SUBSIDIO = (mCONCEPTOS_("IMP1").Total - mCONCEPTOS_("CRED").Total)

            If mTotalISPT_SUBSIDIO > 0 Then
                mCONCEPTOS_("51").Total = mTotalISPT_SUBSIDIO
                mCONCEPTOS_("51A").Total = 0.0
            ElseIf mTotalISPT_SUBSIDIO < 0 Then
                mCONCEPTOS_("51").Total = 0.0
                mCONCEPTOS_("51A").Total = mTotalISPT_SUBSIDIO
            End If

            ' Captures here take Cap1 only, even when it is zero. 51A is checked last and wins
            ' when both are captured.
            If mCONCEPTOS_("51").Capturado = True Then
                mCONCEPTOS_("51").Total = mCONCEPTOS_("51").Cap1
                mCONCEPTOS_("51A").Total = 0.0
            End If

            If mCONCEPTOS_("51A").Capturado = True Then
                mCONCEPTOS_("51").Total = 0.0
                mCONCEPTOS_("51A").Total = mCONCEPTOS_("51A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
