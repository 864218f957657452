' Computes payroll deduction concepts for one worker and period by reading and writing entries of
' a concept collection keyed by code. Each method first checks whether the concept was captured by
' hand and uses the captured amount. Otherwise it derives a total from other concepts, the worker,
' the period, global parameters in gPARAMS02 and global data tables. Several methods read totals
' written by others: "53D" reads "53", "55" reads "52", and "53" writes into "45". Call order
' therefore matters. Errors are caught and shown in a message box, which can leave concepts partly
' updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_DRANORO_550

    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "52" from the worker's integrated daily salary and the rates in the newest
    ''' row of dbPORCIMSS, then stores the capped part in "52A". Captured values win in the order
    ''' Cap1, Cap2, Cap3, and the first nonzero one is used. When no rate row matches, every rate
    ''' stays 0, so the computed total is 0.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim sRes
            Dim oCon As CLS_CONCEPTO
            Dim lPrimas As Double
            Dim lPension As Double
            Dim lCV53 As Double
            Dim lCV52 As Double
            Dim lCV52A As Double
            Dim iExcePrima As Integer
            Dim iCesantia As Integer
            Dim salarioMinimoDf, SueldoTope, lDiasPresta As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim oDr As DataRow
            Dim oDrs() As DataRow
            Dim cptCesantia As Double
            Dim pdtCesantia As Double
            Dim cptRiesgos As Double
            Dim pdtRiesgos As Double
            Dim cvRetiro As Double
            Dim cvCesantia As Integer
            Dim ivCesantia As Integer

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES

            ' The reference daily wage is the UMA when concept "52" has AplicaUma set to "SI", and
            ' the minimum wage otherwise; it is the base for the caps below.
            salarioMinimoDf = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim salarioReferencia As Double = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' The calendar length of the month in which the period starts; a 31-day month is one
            ' of the conditions for the extra confidence day.
            Dim diasMesNomina = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim diasAcumaladosPeriodo_SM As Integer
            Dim faltasAcumladasPeriodo As Integer = ANUALES("DAUS").AcumuladoMensual


            ' Accumulated month days from ANUALES, less incapacity days of the three kinds DINCAP,
            ' DIASM and DIAST.
            diasAcumaladosPeriodo_SM = faltasAcumladasPeriodo - (ANUALES("DINCAP").AcumuladoMensual + ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual)

            Dim qnaTrans As Integer
            If qnaTrans >= 7 Then
                diasAcumaladosPeriodo_SM -= 7
            Else
                diasAcumaladosPeriodo_SM = 0
            End If

            '---------------------------
            Dim diasAcumuladosMesTrabajados As Integer = CONCEPTOS("DAUS").Total
            ' Days of this period less the same three incapacity kinds, taken from the current
            ' concepts instead of the annual accumulations.
            diasAcumuladosMesTrabajados -= (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            Dim dotracion As Integer = diasAcumaladosPeriodo_SM + diasAcumuladosMesTrabajados
            dotracion = IIf(dotracion < 0, 0, dotracion)

            ' Contributed days are the valid days plus pending days.
            Dim diasCotizados As Integer = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total
            Dim faltaConfianza As Integer = 0
            ' Adds one day for confidence workers in 31-day months. All of these must hold: the
            ' period category starts with Q or M, the period closes the month, CategoriaFactor is
            ' "C", PagoConfianza is on, and operacion is "N". Example: DVIG 15 at a quincena month
            ' end becomes 16 contributed days.
            If diasMesNomina = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                faltaConfianza = 1
            End If

            oCon = mCONCEPTOS("52")

            diasCotizados += faltaConfianza

            ' The three day bases are computed the same way: contributed days less incapacity
            ' days. Example: 16 contributed days with 2 DINCAP days gives 14.
            Dim diasPrimasUsHx As Integer = diasCotizados - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            Dim diasCesantia As Integer = diasCotizados - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            Dim diasRetiro As Integer = diasCotizados - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            ' These bases also subtract the period's worked days. Example: 16 contributed days, 14
            ' worked days and 2 incapacity days gives 0.
            Dim cesantiaExiste As Integer = diasCotizados - diasAcumuladosMesTrabajados - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            Dim retiroExiste As Integer = diasCotizados - diasAcumuladosMesTrabajados - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            ' Negative day counts are clamped to 0, so no component below can turn negative
            ' because of days.
            diasPrimasUsHx = IIf(diasPrimasUsHx < 0, 0, diasPrimasUsHx)
            diasCesantia = IIf(diasCesantia < 0, 0, diasCesantia)
            diasRetiro = IIf(diasRetiro < 0, 0, diasRetiro)
            cesantiaExiste = IIf(cesantiaExiste < 0, 0, cesantiaExiste)
            retiroExiste = IIf(retiroExiste < 0, 0, retiroExiste)

            '---------------------------------------------------------------

            If (oCon.Capturado) Then
                If oCon.Cap1 <> 0 Then
                    oCon.Total = oCon.Cap1
                    ' Only a Cap1 capture is also added to the "DNOM" days concept; Cap2 and Cap3
                    ' only set the total.
                    CONCEPTOS("DNOM").Total += oCon.Cap1
                ElseIf oCon.Cap2 <> 0 Then
                    oCon.Total = oCon.Cap2
                ElseIf oCon.Cap3 <> 0 Then
                    oCon.Total = oCon.Cap3
                Else
                    oCon.Total = 0
                End If
            Else
                ' Below 1.0452 times the minimum wage the total is 0. This check always uses the
                ' minimum wage, not the UMA, and it leaves "52A" as it was.
                If (TRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    CONCEPTOS("52").Total = 0
                Else
                    '----------------------------------------------
                    Dim lCV As Double = ((ANUALES("DVAC").Total * CONCEPTOS("21").Total) + CONCEPTOS("30").Total) / 365
                    Dim lPromIntrasE As Double = (CONCEPTOS("10").Total + CONCEPTOS("19").Total + CONCEPTOS("18").Total + CONCEPTOS("17").Total + CONCEPTOS("45").Total) / diasCotizados

                    Dim sdIMSS As Double = TRABAJADOR.SueldoIntegrado

                    ' Keeps rate rows whose FECHA is not after the current time, newest first, and
                    ' uses only the first. The filter compares against the string form of Now.
                    oDrs = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If (oDrs.Length > 0) Then
                        oDr = oDrs(0)
                        ' Null columns are read as 0, so a missing rate removes its component.
                        cptCesantia = CDbl(IIf(Not IsDBNull(oDr("cpt")), oDr("cpt"), 0))
                        pdtCesantia = CDbl(IIf(Not IsDBNull(oDr("pdt")), oDr("pdt"), 0))
                        cptRiesgos = CDbl(IIf(Not IsDBNull(oDr("crpt")), oDr("crpt"), 0))
                        pdtRiesgos = CDbl(IIf(Not IsDBNull(oDr("ivt")), oDr("ivt"), 0))
                        cvRetiro = CDbl(IIf(Not IsDBNull(oDr("cvt")), oDr("cvt"), 0))
                        cvCesantia = CInt(IIf(Not IsDBNull(oDr("cvst")), oDr("cvst"), 0))
                        ivCesantia = CInt(IIf(Not IsDBNull(oDr("ivst")), oDr("ivst"), 0))
                    End If

                    ' The first component applies the cpt rate only to the salary above three
                    ' reference wages. Example: salary 500, reference 100, cpt 1.1 and 14 days
                    ' gives (500−300)×0.011×14 = 30.8. Salaries below the threshold give 0.
                    Dim sdEspecie = (sdIMSS - (salarioMinimoDf * 3)) * (cptCesantia / 100) * diasPrimasUsHx
                    If sdEspecie < 0 Then sdEspecie = 0
                    ' These two components apply the pdt and crpt rates to the whole integrated
                    ' salary over their day bases.
                    Dim sdCesanVejez = sdIMSS * (pdtCesantia / 100) * diasCesantia
                    Dim sdCesantiaPatron = sdIMSS * (cptRiesgos / 100) * diasRetiro

                    Dim sdCesantiaSMG As Double
                    ' The salary base is capped at ivCesantia reference wages. Example: ivst 25
                    ' with a reference of 100 caps the base at 2500, so a salary of 3000 is
                    ' charged as 2500 and a salary of 2000 as 2000.
                    If TRABAJADOR.SueldoIntegrado >= (ivCesantia * salarioMinimoDf) Then
                        sdCesantiaSMG = salarioMinimoDf * ivCesantia * (pdtRiesgos / 100) * cesantiaExiste
                    Else
                        sdCesantiaSMG = TRABAJADOR.SueldoIntegrado * (pdtRiesgos / 100) * cesantiaExiste
                    End If

                    Dim sdVejezSMG As Double
                    ' Same cap rule with the cvst multiple and the cvt rate, using the
                    ' retiroExiste days.
                    If TRABAJADOR.SueldoIntegrado >= (cvCesantia * salarioMinimoDf) Then
                        sdVejezSMG = salarioMinimoDf * cvCesantia * (cvRetiro / 100) * retiroExiste
                    Else
                        sdVejezSMG = TRABAJADOR.SueldoIntegrado * (cvRetiro / 100) * retiroExiste
                    End If

                    If sdEspecie < 0 Then sdEspecie = 0
                    ' "52" is the sum of all five components, while "52A" gets only the two capped
                    ' ones. d_52A later keeps this value unless "52A" was captured.
                    CONCEPTOS("52").Total = sdEspecie + sdCesanVejez + sdCesantiaPatron + sdCesantiaSMG + sdVejezSMG
                    CONCEPTOS("52A").Total = sdCesantiaSMG + sdVejezSMG
                End If

            End If
            Exit Function
        Catch ex As Exception
            ' Any exception is reported by message and swallowed, so totals set before the failure
            ' remain.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces "52A" with Cap1 only when it was captured, so the value written by d_52 survives
    ''' otherwise. It always zeroes the exempt and taxed parts.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("52A").Capturado) Then
                CONCEPTOS("52A").Total = CONCEPTOS("52A").Cap1
            End If
            CONCEPTOS("52A").Exento = 0
            CONCEPTOS("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for "52D": a captured Cap1 replaces the total, and the exempt and taxed parts
    ''' are zeroed in both cases.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("52D").Capturado) Then
                CONCEPTOS("52D").Total = CONCEPTOS("52D").Cap1
            End If
            CONCEPTOS("52D").Exento = 0
            CONCEPTOS("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is written into both "53" and "45", which changes "45" for any later reader.
    ''' Without a capture, "53" simply mirrors "45".
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If (CONCEPTOS("53").Capturado) Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
                CONCEPTOS("45").Total = CONCEPTOS("53").Cap1
            Else
                CONCEPTOS("53").Total = CONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 replaces "53A"; the exempt and taxed parts are zeroed whether or not it was
    ''' captured.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS

            If (CONCEPTOS("53A").Capturado) Then
                CONCEPTOS("53A").Total = CONCEPTOS("53A").Cap1
            End If
            CONCEPTOS("53A").Exento = 0
            CONCEPTOS("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "53B"; otherwise its total is left untouched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim sRes
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If (CONCEPTOS("53B").Capturado) Then
                CONCEPTOS("53B").Total = CONCEPTOS("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured Cap1 sets "53C"; otherwise its total is left untouched.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim sRes
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If (CONCEPTOS("53C").Capturado) Then
                CONCEPTOS("53C").Total = CONCEPTOS("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Without a capture, "53D" is 0.001 times the "53" total, so d_53 must run first. This applies
    ''' only to company "002", at month-end periods, for TipoFactor SPA, SNA or SMB. Example: 1000
    ''' in "53" gives 1. In all other cases the total is left as it was.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If (CONCEPTOS("53D").Capturado) Then
                CONCEPTOS("53D").Total = CONCEPTOS("53D").Cap1
            Else
                ' Trim is applied before comparing because the company and factor codes may carry
                ' padding.
                If (TRABAJADOR.ClaveCompania.Trim = "002") And (PERIODO.IsMesFin) And (TRABAJADOR.TipoFactor.Trim = "SPA" Or TRABAJADOR.TipoFactor.Trim = "SNA" Or TRABAJADOR.TipoFactor.Trim = "SMB") Then
                    CONCEPTOS("53D").Total = CONCEPTOS("53").Total * 0.001
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture with a nonzero Cap1 sets both "54" and "54A"; a capture with Cap1 of 0 leaves both
    ''' unchanged. Without a capture, both copy "42", except when TipoNomina is 6, where both become
    ''' 0.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If (CONCEPTOS("54").Capturado) Then
                If CONCEPTOS("54").Cap1 <> 0 Then
                    CONCEPTOS("54").Total = CONCEPTOS("54").Cap1
                    CONCEPTOS("54A").Total = CONCEPTOS("54").Cap1
                End If
            Else
                CONCEPTOS("54").Total = CONCEPTOS("42").Total
                CONCEPTOS("54A").Total = CONCEPTOS("42").Total
                If PERIODO.TipoNomina = 6 Then
                    CONCEPTOS("54").Total = 0
                    CONCEPTOS("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "54D"; otherwise its total is left untouched.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If (CONCEPTOS("54D").Capturado) Then
                CONCEPTOS("54D").Total = CONCEPTOS("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, "55" is computed by CalculaPensionAlimenticia from the perceptions, the
    ''' "51A", "52" and "NOGR" totals, and an exempt base summed from "51", "51B" and "51C". "52"
    ''' must therefore already be final.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO


            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            If CONCEPTOS("55").Capturado Then
                CONCEPTOS("55").Total = CONCEPTOS("55").Cap1
            Else
                Dim PensionExentoAnterior As Double = CONCEPTOS("51").Total + CONCEPTOS("51B").Total + CONCEPTOS("51C").Total

                ' Loads the worker's basic kardex before the pension calculation, which receives
                ' the company, worker, payroll type and period keys.
                TRABAJADOR.LoadKardexBasico()
                CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TRABAJADOR.ClaveCompania, TRABAJADOR.Clave, PERIODO.TipoNomina, PERIODO.Clave, CONCEPTOS("PERC").Total, PensionExentoAnterior, CONCEPTOS("51A").Total, CONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, CONCEPTOS("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing credit deduction "56" from the credit type and value. A
    ''' Tipo_mov_infonavit of 1 sets the total to 0. Credit types other than 1 to 4 leave the total
    ''' unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCon As CLS_CONCEPTO
            Dim PERIODO As CLS_PERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim lDerVidOtorg As Double
            Dim lValorCred As Double
            Dim lDiasMes As Double
            Dim sRes
            Dim lDiasPresta As Double
            Dim lSbcInfo As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim lTopeInfonavit As Double
            Dim ldiasBimestre As Double
            Dim lDiasInf As Integer = 0
            Dim sSql As String
            Dim oDrs() As DataRow
            Dim nVeces As Double
            Dim Salario As Double
            Dim lorigen As Double = 0

            PERIODO = mPERIODO
            ANUALES = mANUALES
            TRABAJADOR = mTRABAJADOR


            ' Category "C" workers use a 30-day month; everyone else uses the calendar days of the
            ' period's starting month.
            lDiasMes = IIf(TRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month))

            Dim faltaConfianza As Integer = 0
            ' Same extra-day rule as in d_52, but without the operacion check.
            If DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                faltaConfianza = 1
            End If


            oCon = mCONCEPTOS("56")
            If oCon.Capturado Then
                If oCon.Cap1 <> 0 Then
                    oCon.Total = oCon.Cap1
                ElseIf oCon.Cap2 <> 0 Then
                    oCon.Total = oCon.Cap2
                ElseIf oCon.Cap3 <> 0 Then
                    oCon.Total = oCon.Cap3
                Else
                    oCon.Total = 0
                End If
            Else

                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then

                    If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4) Then
                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day per absence row (types F, O, P, R, S) and per incapacity row (types
                        ' I, M, T). Only rows between the credit start date and the period end
                        ' count. The result is floored at 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            lDiasPresta = mTRABAJADOR.DiasCalculoInfonavit
                            sSql = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            oDrs = gdtFALTAS.Select(sSql)
                            Dim lFaltas As Integer = oDrs.Length

                            sSql = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            oDrs = gdtINCAPACIDADES.Select(sSql)

                            lFaltas += oDrs.Length

                            lDiasPresta -= lFaltas
                            If lDiasPresta <= 0 Then lDiasPresta = 0
                        Else
                            ' Non-proportional credits count nomina, vacation, DIASC, pending and
                            ' SEPD days, plus the confidence day.
                            lDiasPresta = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            lDiasPresta = lDiasPresta + faltaConfianza
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Type 1 and 4 credits granted on or before the cutoff date look up
                            ' their percentage by salary band; later credits use ValorCredito
                            ' directly as the percentage.
                            If DateTime.Compare(TRABAJADOR.FechaOtorgamiento, "30/1/1998") <= 0 Then

                                Dim Factor As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Expresses the integrated salary as a multiple of the reference
                                ' wage and picks the band where the lower limit is below that
                                ' multiple and the upper limit is at or above it. Example: 450 /
                                ' 100 = 4.5.
                                Dim VecesSalario As Double = TRABAJADOR.SueldoIntegrado / Factor

                                oDrs = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VecesSalario & " AND Rango_superior >= " & VecesSalario)
                                If oDrs.Length > 0 Then
                                    ' Credit values 20, 25 and 30 read the matching column of the
                                    ' band row; any other value is used as given. With no matching
                                    ' band, lorigen stays 0 and the deduction is 0.
                                    If TRABAJADOR.ValorCredito = 20 Then
                                        lorigen = CDbl(oDrs(0)("20%"))
                                    ElseIf TRABAJADOR.ValorCredito = 25 Then
                                        lorigen = CDbl(oDrs(0)("25%"))
                                    ElseIf TRABAJADOR.ValorCredito = 30 Then
                                        lorigen = CDbl(oDrs(0)("30%"))
                                    Else
                                        lorigen = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                lorigen = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage credits: percent × integrated salary × days / 100.
                            ' Example: 20%, 400 and 15 days gives 1200. lSbcInfo holds a monthly
                            ' figure that is not stored in any concept.
                            oCon.Total = lorigen * (mTRABAJADOR.SueldoIntegrado * lDiasPresta) / 100
                            lSbcInfo = mTRABAJADOR.SueldoIntegrado * lDiasMes * (lorigen / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            'FIJOS ESTOS
                            oCon.Total = mTRABAJADOR.ValorCredito / lDiasMes * lDiasPresta
                            ' Fixed credits prorate the monthly value by days. Example: 3000 over
                            ' a 30-day month for 15 days gives 1500.
                            lSbcInfo = mTRABAJADOR.ValorCredito
                            lSbcInfo = lSbcInfo / 30 * lDiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim lFactorSub As Object
                            If gPARAMS02.FactorSubcidio > 0 Then
                                lFactorSub = gPARAMS02.FactorSubcidio
                                ' Wage-multiple credits: factor × value × 2 spread over the
                                ' bimonthly days, times the days worked. Example: factor 100,
                                ' value 10, Dias_Bim 61 and 15 days gives 2000/61×15 ≈ 491.80.
                                ' Without a positive FactorSubcidio, the UMA or minimum wage
                                ' replaces the factor.
                                oCon.Total = (lFactorSub * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim * lDiasPresta
                                lSbcInfo = lFactorSub * mTRABAJADOR.ValorCredito
                                lSbcInfo = lSbcInfo / 30 * lDiasMes
                            Else
                                Dim lTopeSalarial_SMLD As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                oCon.Total = (lTopeSalarial_SMLD * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim * lDiasPresta
                                lSbcInfo = lTopeSalarial_SMLD * mTRABAJADOR.ValorCredito
                                lSbcInfo = lSbcInfo / 30 * lDiasMes
                            End If
                        End If

                    End If
                Else
                    oCon.Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "56B"; otherwise its total is left untouched.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCon As CLS_CONCEPTO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim sRes
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            If (CONCEPTOS("56B").Capturado) Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

End Class
