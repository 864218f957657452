' Payroll calculation routines that fill in named entries of a concept collection for one worker
' and one period. Each function reads day counts, salary fields and rates from the worker, the
' period, gPARAMS02 and global lookup tables, then writes Total (sometimes Cap1) on one or more
' concepts. The functions share state only through that collection and the globals they read, so
' call order matters: c_DVIG uses DVAC, DIASC and similar totals, c_SEPD reads DVIG and DNOM and
' overwrites DAUS, the IMSS, INFONAVIT and SAR provisions read DAUS and DINCAP, and c_PERC totals
' everything already computed. Every function catches its own exceptions and shows them in a
' message box, leaving whatever was already written in the collection.
Imports LORVAVEX.ESPIRIT.COMUN.ClsDB
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO

    ''' <summary>
    ''' When DVIG is captured, its Total is taken straight from Cap1. Otherwise Total is
    ''' DiasTrabajados minus the paid-day concepts DVAC, DIASC and DPXP, then floored at zero.
    ''' Example: DiasTrabajados 15, DVAC 3, DIASC 0, DPXP 1 gives 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mDATOS As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIASPAGADOS As Double = 0
        Dim mDIASNOPAGADOS As Double = 0
        Try
            mDATOS = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("DVIG").Capturado Then

                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DVIG").Cap1
            Else

                mDIASPAGADOS = lCONCEPTOS("DVAC").Total + lCONCEPTOS("DIASC").Total + lCONCEPTOS("DPXP").Total
                ' This not-paid sum is never subtracted from DVIG; it only triggers the override
                ' below.
                mDIASNOPAGADOS = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DIASO").Total + lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total
                lCONCEPTOS("DVIG").Total = mDATOS.DiasTrabajados - mDIASPAGADOS

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With PagoVigencia "NO" and a Categoria starting with "Q", not-paid days
                    ' above DiasTrabajados replace the subtraction with the full DiasTrabajados.
                    ' Example: DiasTrabajados 15, not-paid 16, paid 4 gives 15, not 11.
                    If Mid(lPERIODO.Categoria, 1, 1) = "Q" And mDIASNOPAGADOS > mDATOS.DiasTrabajados Then
                        lCONCEPTOS("DVIG").Total = mDATOS.DiasTrabajados
                    End If
                End If

                ' Paid days larger than DiasTrabajados would give a negative count, so it is
                ' clamped: 5 minus 7 becomes 0.
                If lCONCEPTOS("DVIG").Total < 0 Then lCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mDATOS.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SEPD.Cap1 is DNOM divided by 6 and SEPD.Total is DVIG divided by 6, so 12 DNOM days and 12
    ''' DVIG days give 2 each. Both are zeroed for a 7-day period. The function also overwrites
    ''' DAUS, so whichever of this and c_DAUS runs later decides the DAUS value the provisions see.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim mDATOS As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDIAS_SEPT As Object
        Dim lCONT As Integer = 0
        Dim lFI As Integer
        Dim lFF As Integer
        Try
            mDATOS = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                lDIAS_SEPT = lCONCEPTOS("DNOM").Total / 6
            Else
                lDIAS_SEPT = lCONCEPTOS("DVIG").Total / 6
            End If

            lCONCEPTOS("SEPD").Cap1 = lCONCEPTOS("DNOM").Total / 6
            lCONCEPTOS("SEPD").Total = lCONCEPTOS("DVIG").Total / 6

            ' Zeroing after the assignments means a 7-day period yields no SEPD whatever DNOM and
            ' DVIG hold.
            If lPERIODO.Dias = 7 Then
                lCONCEPTOS("SEPD").Cap1 = 0
                lCONCEPTOS("SEPD").Total = 0
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' DINCAP is part of this sum, so c_DINCAP must already have set its Total for the
                ' DAUS value to include incapacity days.
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DINCAP").Total _
                    + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total + lCONCEPTOS("DIASO").Total _
                    + lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total
            Else
                lCONCEPTOS("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mDATOS.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A non-zero Cap1 or the Capturado flag makes Cap1 the Total; otherwise the worker's
    ''' DiasAusentismo is used. A captured Cap1 of 0 therefore gives 0 rather than falling back to
    ''' the worker value.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try


            Dim mDATOS As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            mDATOS = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("DAUS").Cap1 <> 0 Or lCONCEPTOS("DAUS").Capturado Then
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DAUS").Cap1
            Else
                lCONCEPTOS("DAUS").Total = mDATOS.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose fecha_ausentismo falls inside the
    ''' period, inclusive at both ends, and stores the count in DPE. Each row counts as one day, so
    ''' two rows on the same date count twice. When GetAusentismos returns Nothing, lDIAS keeps its
    ''' default of 0 and DPE is set to 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            Dim mDATOS As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim lDIAS As Integer
            Dim lTABLAS As System.Data.DataTable
            Dim lFILAS() As System.Data.DataRow
            Dim lFILTRO As String


            mDATOS = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO


            lTABLAS = mDATOS.GetAusentismos()

            If Not lTABLAS Is Nothing Then
                ' Dates are written as #...# literals in month/day/year order, the date literal
                ' form that DataTable.Select expressions read.
                lFILTRO = "(fecha_ausentismo>=#" & Format(lPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(lPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                lFILAS = lTABLAS.Select(lFILTRO)
                lDIAS = lFILAS.Length
            End If

            lCONCEPTOS("DPE").Total = lDIAS
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies DiasDescanso into DDESC with no capture override, unlike c_DAUS and c_DINCAP.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS

            lCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same capture rule as c_DAUS: non-zero Cap1 or Capturado wins, else DiasIncapacidad.
    ''' The result feeds the DAUS sum in c_SEPD and the day counts in c_PIMSP.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("DINCAP").Cap1 <> 0 Or lCONCEPTOS("DINCAP").Capturado Then
                lCONCEPTOS("DINCAP").Total = lCONCEPTOS("DINCAP").Cap1
            Else
                lCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PIMSP is the sum of eight components, each a daily amount times a day count times a
    ''' percentage from the newest rate row. Two of them are also stored on their own in PROIV and
    ''' PROCV. The daily base is UMA_Diario when PIMSP.AplicaUma is "SI", else SalarioMinimoDf; 25
    ''' times and 3 times that base act as upper and lower thresholds for SueldoIntegrado.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim lPERIODO As CLS_PERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lFILAS() As DataRow
            Dim lFILA As DataRow

            Dim lUMA_DIARIO As Double
            Dim lTopeMaximoIMSS As Double
            Dim lLimiteInferiorIMSS As Double
            Dim lCFP As Double
            Dim lCPP As Double
            Dim lPDP As Double
            Dim lCRPP As Double
            Dim lDIAS_MES As Integer
            Dim lRIESGO_TRABAJO As Double
            Dim lCAPITAL_CONSTITUTIVO As Double
            Dim lDIAS_INCAP As Integer
            Dim lDIAS_AUS As Integer
            Dim lIV As Double
            Dim lGUARD As Double
            Dim lIV_ST As Double

            Dim lIMSS_EMP As Double
            Dim lIMSS_PROC As Double
            Dim lIMSS_EXC As Double
            Dim lIMSS_PREST As Double
            Dim lIMSS_PRE_D As Double
            Dim lIMSS_IV_ST As Double
            Dim lIMSS_GUARD As Double
            Dim lRET_CV As Double
            Dim lIMSS_CV As Double
            Dim lIMSS_APINF As Double

            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR

            lUMA_DIARIO = IIf(lCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Example: a base of 100 gives an upper threshold of 2500 and a lower threshold of
            ' 300.
            lTopeMaximoIMSS = lUMA_DIARIO * 25
            lLimiteInferiorIMSS = lUMA_DIARIO * 3
            Dim lDIAS_CUATROTASAS As Integer

            lDIAS_MES = DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            ' lDIAS_CUATROTASAS stays 0 throughout, so it adds nothing to the day counts below.
            lDIAS_CUATROTASAS = 0

            ' Takes the row with the latest FECHA not after the current moment. If no row
            ' qualifies, every rate read below stays 0 and only the work-risk component can be
            ' non-zero.
            lFILAS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If lFILAS.Length > 0 Then
                lFILA = lFILAS(0)

                lCFP = lFILA("cfp")
                lCPP = lFILA("cpp")
                lPDP = lFILA("pdp")
                lCRPP = lFILA("crpp")
                lIV = lFILA("ivp")
                lGUARD = lFILA("guard")
                lIV_ST = lFILA("ivst")
                ' Only these three columns are tested for DBNull; a null in any other column fails
                ' the conversion to Double and jumps to the Catch, leaving PIMSP unchanged.
                lRET_CV = IIf(Not IsDBNull(lFILA("retiro")), lFILA("retiro"), 0)
                lIMSS_CV = IIf(Not IsDBNull(lFILA("cvp")), lFILA("cvp"), 0)
                lIMSS_APINF = IIf(Not IsDBNull(lFILA("APINF")), lFILA("APINF"), 0)
            End If

            ' Incapacity days are taken out of DAUS so that, when DAUS already includes DINCAP as
            ' the sum in c_SEPD does, they are not subtracted twice. Example: DAUS 3, DINCAP 1
            ' gives 2 absence days and 1 incapacity day. Assigning to Integer rounds fractional
            ' totals to the nearest whole number, ties to even.
            lDIAS_AUS = lCONCEPTOS("DAUS").Total - lCONCEPTOS("DINCAP").Total
            lDIAS_INCAP = lCONCEPTOS("DINCAP").Total

            ' The risk percentage comes from the first row matching the worker's Clave; with no
            ' row it is 0 and the risk component is 0.
            lFILAS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If lFILAS.Length > 0 Then
                lFILA = lFILAS(0)
                lRIESGO_TRABAJO = lFILA("RIESGO_TRABAJO")
            Else
                lRIESGO_TRABAJO = 0
            End If

            ' This component uses the daily base, not the salary, over period days minus
            ' incapacity days. Example: base 100, 15 days, 1 incapacity day, rate 20 gives 100 ×
            ' 14 × 0.20 = 280.
            lIMSS_EMP = (lUMA_DIARIO * (lPERIODO.Dias + lDIAS_CUATROTASAS - lDIAS_INCAP)) * (lCFP / 100)
            ' Only the salary above the lower threshold is charged: base 100 (threshold 300) and
            ' salary 500 use 200 per day; at or below 300 the component is 0.
            If mTRABAJADOR.SueldoIntegrado > lLimiteInferiorIMSS Then
                lIMSS_EXC = ((mTRABAJADOR.SueldoIntegrado - lLimiteInferiorIMSS) * (lPERIODO.Dias + lDIAS_CUATROTASAS - lDIAS_INCAP)) * (lCPP / 100)
            Else
                lIMSS_EXC = 0
            End If
            lIMSS_PREST = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDIAS_CUATROTASAS - lDIAS_INCAP)) * (lPDP / 100)
            lIMSS_PRE_D = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDIAS_CUATROTASAS - lDIAS_INCAP)) * (lCRPP / 100)
            ' From here on the day count subtracts both incapacity and absence days, while the
            ' three components above subtract incapacity only.
            lIMSS_PROC = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDIAS_CUATROTASAS - (lDIAS_INCAP + lDIAS_AUS))) * (lRIESGO_TRABAJO / 100)

            ' At or above the upper threshold the salary is replaced by the base times the ivst
            ' value, capping the daily amount; below it the actual SueldoIntegrado is used.
            If mTRABAJADOR.SueldoIntegrado >= lTopeMaximoIMSS Then
                lIMSS_IV_ST = (lUMA_DIARIO * lIV_ST) * (lPERIODO.Dias - (lDIAS_INCAP + lDIAS_AUS)) * (lIV / 100)
            Else
                lIMSS_IV_ST = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDIAS_CUATROTASAS - (lDIAS_INCAP + lDIAS_AUS))) * (lIV / 100)
            End If

            lIMSS_GUARD = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDIAS_CUATROTASAS - (lDIAS_INCAP + lDIAS_AUS))) * (lGUARD / 100)

            Dim lIMSS_RetiroCV As Double
            Dim IMSS_Cesantia_VejezCV As Double
            ' Same threshold switch as above, applied with the rate read from the cvp column.
            If mTRABAJADOR.SueldoIntegrado >= lTopeMaximoIMSS Then
                lIMSS_RetiroCV = (lUMA_DIARIO * lIV_ST) * (lPERIODO.Dias + lDIAS_CUATROTASAS - (lDIAS_INCAP + lDIAS_AUS)) * (lIMSS_CV / 100)
                IMSS_Cesantia_VejezCV = (lUMA_DIARIO * lIV_ST) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lDIAS_CUATROTASAS) * (lIMSS_APINF / 100)
            Else
                lIMSS_RetiroCV = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDIAS_CUATROTASAS - (lDIAS_INCAP + lDIAS_AUS))) * (lIMSS_CV / 100)
                IMSS_Cesantia_VejezCV = (mTRABAJADOR.SueldoIntegrado * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lDIAS_CUATROTASAS)) * (lIMSS_APINF / 100)
            End If

            ' These two amounts are also included in the PIMSP sum below.
            lCONCEPTOS("PROIV").Total = lIMSS_IV_ST
            lCONCEPTOS("PROCV").Total = lIMSS_RetiroCV

            lCONCEPTOS("PIMSP").Total = (lIMSS_EMP + lIMSS_EXC + lIMSS_PREST + lIMSS_PRE_D + lIMSS_PROC + lIMSS_IV_ST + _
            lIMSS_GUARD + lIMSS_RetiroCV)

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is SueldoIntegrado times (period days + adjustment − DAUS) times 0.05. The adjustment
    ''' is 1 only when the period starts in a 31-day month, Categoria begins with "Q", IsMesFin is
    ''' true, TipoTrabajador begins with "C" and PagoConfianza is set. Example: salary 400, 15 days,
    ''' adjustment 1, DAUS 2 gives 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO

            Dim lDIAS_AUS As Integer
            Dim lDIAS_MES As Integer
            Dim lDIAS_AJUSTE_MES As Integer


            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO

            ' Month length comes from FechaInicial, so a period spanning two months uses its first
            ' month.
            lDIAS_MES = DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            lDIAS_AJUSTE_MES = 0

            If lDIAS_MES = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lDIAS_AJUSTE_MES = 1
            End If


            ' DAUS is whatever c_DAUS or c_SEPD last wrote, rounded to a whole number on
            ' assignment.
            lDIAS_AUS = lCONCEPTOS("DAUS").Total
            lCONCEPTOS("PINFP").Total = (lTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDIAS_AJUSTE_MES - lDIAS_AUS)) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision is dias_aguinaldo / 365 × (DNOM + DPEND) × SueldoDiario, with dias_aguinaldo from
    ''' the dbTIPOSINTEGRACION row for the worker's TipoTrabajador and seniority year. Example: 15
    ''' days, 15 paid days, daily wage 300 gives 15 / 365 × 15 × 300 ≈ 184.93. With no matching row
    ''' the provision stays 0 and 0 is still written to PROAG.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lANTIGUEDAD As Integer
            Dim lFILAS() As System.Data.DataRow
            Dim lDIAS_AGUINALDO As Integer
            Dim lPROVISION_AGUINALDO As Double

            lCONCEPTOS = mCONCEPTOS

            ' Completed years of service plus one. Joining in December with a period ending
            ' the next January gives 0 + 1 = 1.
            lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Only the first matching row is used; further rows with the same type and year are
            ' ignored.
            lFILAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lANTIGUEDAD & "'")
            If lFILAS.Length > 0 Then
                lDIAS_AGUINALDO = lFILAS(0)("dias_aguinaldo")
                lPROVISION_AGUINALDO = (lDIAS_AGUINALDO / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("PROAG").Total = lPROVISION_AGUINALDO
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same formula as c_PROAG but writes AGUI and adds the one-day month-end adjustment
    ''' to the day count, so under the adjustment conditions 15 + 1 days are used instead of 15.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lDIAS_MES As Integer
            Dim lDIAS_AJUSTE_MES As Integer
            Dim lANTIGUEDAD As Integer

            Dim lFILAS() As System.Data.DataRow
            Dim lDIAS_AGUINALDO As Integer
            Dim lAGUINALDO As Double

            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO

            lDIAS_MES = DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            lDIAS_AJUSTE_MES = 0

            If lDIAS_MES = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lDIAS_AJUSTE_MES = 1
            End If

            lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            lFILAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lANTIGUEDAD & "'")
            If lFILAS.Length > 0 Then
                lDIAS_AGUINALDO = lFILAS(0)("dias_aguinaldo")
                lAGUINALDO = (lDIAS_AGUINALDO / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lDIAS_AJUSTE_MES) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("AGUI").Total = lAGUINALDO
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same shape as c_AGUI with dias_vacaciones in place of dias_aguinaldo, written to PVAC; the
    ''' adjustment day applies here too.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lDIAS_MES As Integer
            Dim lDIAS_AJUSTE_MES As Integer

            Dim lANTIGUEDAD As Integer

            Dim lFILAS() As System.Data.DataRow
            Dim lDIAS_VACACIONES As Integer
            Dim lVACACIONES As Double

            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO

            lDIAS_MES = DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            lDIAS_AJUSTE_MES = 0

            If lDIAS_MES = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lDIAS_AJUSTE_MES = 1
            End If

            lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            lFILAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lANTIGUEDAD & "'")
            If lFILAS.Length > 0 Then
                lDIAS_VACACIONES = lFILAS(0)("dias_vacaciones")
                lVACACIONES = (lDIAS_VACACIONES / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lDIAS_AJUSTE_MES) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("PVAC").Total = lVACACIONES
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision scaled by porcentaje_prima / 100, without the adjustment day. Example: 12
    ''' vacation days, 15 paid days, wage 300, percentage 25 gives 12 / 365 × 15 × 300 × 0.25 ≈
    ''' 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lANTIGUEDAD As Integer
            Dim lFILAS() As System.Data.DataRow
            Dim lDIAS_VACACIONES As Integer
            Dim lPRIMA_VACACIONAL As Double
            Dim lPORCENTAJE_PRIMA As Double

            lCONCEPTOS = mCONCEPTOS

            lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            lFILAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lANTIGUEDAD & "'")
            If lFILAS.Length > 0 Then
                lDIAS_VACACIONES = lFILAS(0)("dias_vacaciones")
                lPORCENTAJE_PRIMA = lFILAS(0)("porcentaje_prima")
                lPRIMA_VACACIONAL = (lDIAS_VACACIONES / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (lPORCENTAJE_PRIMA / 100)
            End If

            lCONCEPTOS("PROPV").Total = lPRIMA_VACACIONAL
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same day count as c_PINFP (period days plus adjustment minus DAUS) with factor
    ''' 0.02: salary 400, 15 days, no adjustment, DAUS 0 gives 400 × 15 × 0.02 = 120.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lFILAS() As System.Data.DataRow
            Dim lDIAS_AJUSTE_MES As Integer
            Dim lDIAS_MES As Integer
            Dim lDIAS_AUS As Integer
            Dim lSAR As Double

            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO

            lDIAS_MES = DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            lDIAS_AJUSTE_MES = 0

            If lDIAS_MES = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lDIAS_AJUSTE_MES = 1
            End If

            lDIAS_AUS = lCONCEPTOS("DAUS").Total
            ' No floor is applied here, so DAUS larger than the day count yields a negative
            ' amount.
            lSAR = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lDIAS_AJUSTE_MES - lDIAS_AUS)) * 0.02

            lCONCEPTOS("SAR").Total = lSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets AYDE to 210 only for active workers whose trimmed TipoTrabajador is "SAB",
    ''' ClaveCompania "003" and ClaveSucursal "043". For any other worker AYDE.Total is left as it
    ''' was, not reset to 0.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lDEPORTES As Double

            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR

            If lTRABAJADOR.Activo Then
                If lTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        lCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC and NOGR, then walks every concept in the collection. PERC adds the Total of
    ''' each type "P" concept flagged Totaliza; NOGR adds each type "P" concept whose ClaseCon is
    ''' "AJUSTE". A concept meeting both rules counts in both. It must run after the concepts it
    ''' sums, since it reads their current Totals.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim lCONCEPTO As CLS_CONCEPTO

            ' Both accumulators start from 0 so that running the function again does not add onto
            ' the previous result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each lCONCEPTO In mCONCEPTOS
                If lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += lCONCEPTO.Total
                End If

                If lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += lCONCEPTO.Total
                End If


            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

End Class
