' Computes payroll deduction concepts for one worker and period. Each function reads the totals of
' other concepts from the collection by their code and writes its result into the Total of its own
' concept, returning no value. A concept flagged Capturado usually takes a manually entered Cap1,
' Cap2 or Cap3 amount instead of its formula. Results chain through the shared collection, so
' callers must run the functions in order: 53 reads 45 and 45A, 54 reads 42, 55 reads PERC, 51,
' 51A and 52, and 58 reads 01. Rates and limits come from the global gPARAMS02 and from global
' data tables. Any exception is shown in a message box and swallowed, and totals keep whatever was
' written before it.
Imports LORVAVEX.ESPIRIT.DB_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.FUNCTION_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Partial Public Class CLS_SOLRADOR

    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the IMSS deduction (concept 52) from the period's day concepts, a rate row chosen
    ''' by date from dbPORCIMSS, the worker's integrated daily salary and the daily UMA. It writes
    ''' 52, clears 52A and may set 52D.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim StrSql As String
            Dim I As Integer
            Dim dtTABLAIMSS1 As DataRow()
            Dim dw As DataRow
            Dim dcPDT As Double
            Dim dcCRPT As Double
            Dim dcIVT As Double
            Dim dcCVT As Double
            Dim iICVST As Integer
            Dim iCVST As Integer
            Dim dcDIAS_TRABAJADO As Double
            Dim iDIAS_ACUMULADOS As Integer
            Dim iDIAS_PERIODO As Integer
            Dim iDIAS_TRABAJADO As Integer
            Dim iDIAS_NETOS As Integer
            Dim iDIAS_FALTADO As Integer
            Dim iDIAS_FALTADOM As Integer
            Dim iDIAS_FALTADOC As Integer
            Dim iDIAS_COTIZADOS As Integer
            Dim iDIAS_VIGENTES As Integer
            Dim iDIAS_INCAPACIDAD As Integer
            Dim iDIAS_DAUS As Integer
            Dim iDIAS_ADICIONALES As Integer
            Dim iLIN4 As Integer
            Dim dcUMA As Double
            Dim dcPROT As Double

            Dim DIAS_DEL_MES As Integer
            Dim SUELDO_BASE_DIARIO As Double
            Dim dcSUELDO_Minimo As Double

            Dim UMA As Double
            Dim dcPDT_PARCIAL As Double
            Dim dcCRPT_PARCIAL As Double
            Dim dcDIAS_COTIZADOS_PARCIAL As Double
            Dim dcCVST_PARCIAL As Double


            Dim dcLin4 As Double

            ' The daily UMA serves two roles: the three-UMA threshold for the first part of the
            ' deduction, and, multiplied by the row's integer factors, the salary cap for the last
            ' two parts.
            UMA = gPARAMS02.UMA_Diario
            dcUMA = gPARAMS02.UMA_Diario

            DIAS_DEL_MES = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


            'CALCULO DE DIAS COTIZADOS

            iDIAS_ACUMULADOS = CInt(lMANUALES("DAUS").AcumuladoMensual)

            iDIAS_ACUMULADOS = CInt(iDIAS_ACUMULADOS - (lMANUALES("DINCAP").AcumuladoMensual + _
                                    lMANUALES("DIASM").AcumuladoMensual + _
                                    lMANUALES("DIAST").AcumuladoMensual))

            If (iDIAS_PERIODO >= 7) Then

                iDIAS_ACUMULADOS -= 7

            Else

                iDIAS_ACUMULADOS = 0

            End If

            iDIAS_TRABAJADO = CInt(lCONCEPTOS("DAUS").Total)

            ' Subtracts the three incapacity kinds (DINCAP, DIASM, DIAST) from DAUS. CInt rounds a
            ' fractional Double to the nearest integer, and ties go to the even one.
            iDIAS_TRABAJADO = CInt(iDIAS_TRABAJADO - (lCONCEPTOS("DINCAP").Total + _
                                     lCONCEPTOS("DIASM").Total + _
                                     lCONCEPTOS("DIAST").Total))

            iDIAS_NETOS = iDIAS_ACUMULADOS + iDIAS_TRABAJADO
            iDIAS_NETOS = IIf(iDIAS_NETOS < 0, 0, iDIAS_NETOS)
            ' Sums the period's day concepts. Every later day count is taken from this sum.
            iDIAS_FALTADO = CInt( _
            lCONCEPTOS("DVIG").Total + _
            lCONCEPTOS("DVAC").Total + _
            lCONCEPTOS("DPEND").Total + _
            lCONCEPTOS("DIASC").Total + _
            lCONCEPTOS("SEPD").Total + _
            lCONCEPTOS("DPXP").Total)
            Dim lCONC As CLS_CONCEPTO
            lCONC = mCONCEPTOS("52")
            ' iDIAS_TRABAJADO already had the incapacity days removed, so subtracting them again
            ' cancels out and this equals the day sum minus DAUS. Example: DVIG 15, DAUS 2 and
            ' DINCAP 1 give iDIAS_TRABAJADO 1, so the result is 15 - 1 - 1 = 13.
            iDIAS_FALTADOC = CInt(iDIAS_FALTADO - iDIAS_TRABAJADO - _
                                    (lCONCEPTOS("DINCAP").Total + _
                                    lCONCEPTOS("DIASM").Total + _
                                    lCONCEPTOS("DIAST").Total))

            iDIAS_FALTADOM = CInt(iDIAS_FALTADO - iDIAS_TRABAJADO - _
                                    (lCONCEPTOS("DINCAP").Total + _
                                    lCONCEPTOS("DIASM").Total + _
                                    lCONCEPTOS("DIAST").Total))
            I = CInt(iDIAS_FALTADO - iDIAS_TRABAJADO - _
                                    (lCONCEPTOS("DINCAP").Total + _
                                    lCONCEPTOS("DIASM").Total + _
                                    lCONCEPTOS("DIAST").Total))

            ' Takes off only the incapacity days, not DAUS. With the example above this gives 15 -
            ' 1 = 14. The same value goes to iLIN4 and drives the two capped parts.
            iDIAS_COTIZADOS = CInt(iDIAS_FALTADO - _
                                    (lCONCEPTOS("DINCAP").Total + _
                                    lCONCEPTOS("DIASM").Total + _
                                    lCONCEPTOS("DIAST").Total))

            iLIN4 = CInt(iDIAS_FALTADO - (lCONCEPTOS("DINCAP").Total + _
                                    lCONCEPTOS("DIASM").Total + _
                                    lCONCEPTOS("DIAST").Total))
            ' When the day sum does not exceed the adjusted DAUS days, every day count is zeroed,
            ' so the formula branch produces a 52 total of 0.
            If iDIAS_FALTADO - iDIAS_TRABAJADO <= 0 Then
                iDIAS_FALTADOC = 0
                iDIAS_FALTADOM = 0
                I = 0
                iDIAS_COTIZADOS = 0
                iLIN4 = 0
            End If
            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3. Only Cap1 is also
            ' added to DNOM, so running this again in the same calculation adds it to DNOM once
            ' more.
            If lCONC.Capturado Then

                If lCONC.Cap1 <> 0 Then
                    lCONC.Total = lCONC.Cap1
                    mCONCEPTOS("DNOM").Total += lCONC.Cap1

                ElseIf lCONC.Cap2 <> 0 Then
                    lCONC.Total = lCONC.Cap2
                ElseIf lCONC.Cap3 <> 0 Then
                    lCONC.Total = lCONC.Cap3
                Else
                    lCONC.Total = 0

                End If


            Else

                ' Workers whose integrated salary is below 1.0452 times the minimum wage get a
                ' zero deduction. With a minimum of 100 the cutoff is 104.52: a salary of 104.51
                ' yields 0, while 104.52 goes on to the formula.
                If lTRABAJADOR.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then

                    lCONCEPTOS("52").Total = 0
                Else



                    'IMSS apartir del 01-07-1997 de acuerdo con la ley  


                    dcPROT = _
                    (lCONCEPTOS("DVAC").Total * lCONCEPTOS("21").Total + _
                     lCONCEPTOS("30").Total) / 365


                    '************* FACTOR DE INTEGRACION ******************
                    dcLin4 = _
                    (lCONCEPTOS("10").Total + _
                    lCONCEPTOS("19").Total + _
                    lCONCEPTOS("18").Total + _
                    lCONCEPTOS("17").Total + _
                    lCONCEPTOS("45").Total) / iDIAS_FALTADO

                    ' The integrated daily salary is the base for the three uncapped parts.
                    SUELDO_BASE_DIARIO = lTRABAJADOR.SueldoIntegrado

                    ' This takes the most recent rate row whose FECHA is not after the period's
                    ' start. If none matches, every rate stays zero and so does the deduction.
                    dtTABLAIMSS1 = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dtTABLAIMSS1.Length > 0 Then
                        dw = dtTABLAIMSS1(0)
                        dcPDT = IIf(Not IsDBNull(dw("cpt")), dw("cpt"), 0)    ' DESCUENTO DE CUOTA OBRERA PATRONAL TEMPORAL
                        dcCRPT = IIf(Not IsDBNull(dw("pdt")), dw("pdt"), 0)   ' PREVISIONES PARA DESEMPLEOS
                        dcIVT = IIf(Not IsDBNull(dw("crpt")), dw("crpt"), 0)  ' CUOTA PATRONAL PARA RIESGOS DE TRABAJO
                        dcCVT = IIf(Not IsDBNull(dw("ivt")), dw("ivt"), 0)    ' I y V PAT TEMPORAL
                        dcDIAS_TRABAJADO = IIf(Not IsDBNull(dw("cvt")), dw("cvt"), 0)  ' CUOTA OBRERA PATRONAL "DIAS" TEMPORAL
                        iICVST = IIf(Not IsDBNull(dw("cvst")), dw("cvst"), 0)    ' PROPIEDAD ESTACIONAL
                        iCVST = IIf(Not IsDBNull(dw("ivst")), dw("ivst"), 0)    ' I y V PAT "DIAS" PROP ESTACIONAL

                    End If

                    iDIAS_VIGENTES = CInt( _
                        lCONCEPTOS("DVIG").Total + _
                        lCONCEPTOS("DVAC").Total + _
                        lCONCEPTOS("DPEND").Total + _
                        lCONCEPTOS("DIASC").Total + _
                        lCONCEPTOS("SEPD").Total + _
                    iDIAS_ADICIONALES + _
                        lCONCEPTOS("DPXP").Total)
                    iDIAS_INCAPACIDAD = CInt( _
                        lCONCEPTOS("DINCAP").Total + _
                        lCONCEPTOS("DIASM").Total + _
                        lCONCEPTOS("DIAST").Total)
                    iDIAS_DAUS = CInt(lCONCEPTOS("DAUS").Total - iDIAS_INCAPACIDAD)

                    iDIAS_VIGENTES = IIf(iDIAS_VIGENTES <= 0, 0, iDIAS_VIGENTES)
                    iDIAS_INCAPACIDAD = IIf(iDIAS_INCAPACIDAD <= 0, 0, iDIAS_INCAPACIDAD)
                    iDIAS_DAUS = IIf(iDIAS_DAUS <= 0, 0, iDIAS_DAUS)
                    If iDIAS_VIGENTES < iDIAS_INCAPACIDAD + iDIAS_DAUS Then
                        iDIAS_INCAPACIDAD = 0
                    End If


                    ' Only the part of the daily salary above three UMA is charged, at dcPDT
                    ' percent, for iDIAS_FALTADOC days. A salary under that threshold gives a
                    ' negative product, which is clamped to 0. Example: salary 500, UMA 100, rate
                    ' 1.1 and 13 days give 200 * 0.011 * 13 = 28.6.
                    dcSUELDO_Minimo = (SUELDO_BASE_DIARIO - (UMA * 3)) * (dcPDT / 100) * iDIAS_FALTADOC
                    If dcSUELDO_Minimo < 0 Then
                        dcSUELDO_Minimo = 0
                    End If
                    ' These two parts apply their percentage to the full daily salary, over the
                    ' same day count as the first part.
                    dcPDT_PARCIAL = SUELDO_BASE_DIARIO * (dcCRPT / 100) * iDIAS_FALTADOM
                    dcCRPT_PARCIAL = SUELDO_BASE_DIARIO * (dcIVT / 100) * I


                    ' The base is capped at iCVST times UMA. With UMA 100 and iCVST 25 the cap is
                    ' 2500, so a salary of 3000 is charged on 2500 while a salary of 2000 is
                    ' charged on itself. The day count here still includes the DAUS days.
                    If lTRABAJADOR.SueldoIntegrado >= iCVST * UMA Then
                        dcDIAS_COTIZADOS_PARCIAL = UMA * iCVST * (dcCVT / 100) * iDIAS_COTIZADOS
                    Else
                        dcDIAS_COTIZADOS_PARCIAL = lTRABAJADOR.SueldoIntegrado * (dcCVT / 100) * iDIAS_COTIZADOS
                    End If

                    ' Uses the same capping with the iICVST factor and the dcDIAS_TRABAJADO rate.
                    ' Both factors are Integers, so fractional column values are rounded when they
                    ' are read from the row.
                    If lTRABAJADOR.SueldoIntegrado >= iICVST * UMA Then
                        dcCVST_PARCIAL = UMA * iICVST * (dcDIAS_TRABAJADO / 100) * iLIN4
                    Else
                        dcCVST_PARCIAL = lTRABAJADOR.SueldoIntegrado * (dcDIAS_TRABAJADO / 100) * iLIN4
                    End If

                    If dcSUELDO_Minimo < 0 Then     'De la formula del DF
                        dcSUELDO_Minimo = 0
                    End If

                    ' The deduction is the sum of the five parts. A part is zero when its rate
                    ' column was null, when no rate row matched, or when its day count is zero.
                    lCONCEPTOS("52").Total = dcSUELDO_Minimo + dcPDT_PARCIAL + dcCRPT_PARCIAL + dcDIAS_COTIZADOS_PARCIAL + dcCVST_PARCIAL
                    ' 52A is cleared on every formula run, so a value from an earlier calculation
                    ' does not carry over.
                    lCONCEPTOS("52A").Total = 0

                    ' For SAB workers of company 003, branch 043, 52D holds the negative of 52, so
                    ' the two sum to zero. No other worker's 52D is touched here.
                    If lTRABAJADOR.TipoTrabajador.Trim() = "SAB" Then
                        If lTRABAJADOR.ClaveCompania.Trim() = "003" And lTRABAJADOR.ClaveSucursal.Trim() = "043" Then
                            lCONCEPTOS("52D").Total = lCONCEPTOS("52").Total * (-1)
                        End If
                    End If

                End If

            End If


        Catch ex As Exception
            ' Any failure, such as a rate column missing from the selected row, is reported and
            ' swallowed. Totals written before the failure stay as they are.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 53 from the vouchers in 45 and 45A, which must be computed first; for example,
    ''' 300 and 50 give 350. A captured Cap1 instead becomes 53 and also overwrites 45, so any
    ''' concept computed later from 45 sees the captured amount.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("53").Capturado Then
                lCONCEPTOS("53").Total = lCONCEPTOS("53").Cap1
                lCONCEPTOS("45").Total = lCONCEPTOS("53").Cap1
            Else
                lCONCEPTOS("53").Total = lCONCEPTOS("45").Total + _
                                         lCONCEPTOS("45A").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function                                  '53

    ''' <summary>
    ''' Concept 53B takes its captured Cap1 only when all of these hold: the period category starts
    ''' with Q, the company is 003 and the branch 043, the period starts a month, and the worker's
    ''' factor category starts with S. In every other case, including when nothing is captured, the
    ''' Total is left unchanged.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If lCONCEPTOS("53B").Capturado Then
                If Mid(lPERIODO.Categoria.Trim(), 1, 1) = "Q" And _
                   lTRABAJADOR.ClaveCompania.Trim() = "003" And _
                   lTRABAJADOR.ClaveSucursal.Trim() = "043" Then
                    If lPERIODO.IsMesInicio Then
                        ' CategoriaFactor is not trimmed here, unlike in d_58, so a leading space
                        ' makes this test fail.
                        If Mid(lTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                            lCONCEPTOS("53B").Total = lCONCEPTOS("53B").Cap1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same conditions and behavior as d_53B to concept 53C.
    ''' </summary>
    Public Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If lCONCEPTOS("53C").Capturado Then
                If Mid(lPERIODO.Categoria.Trim(), 1, 1) = "Q" And _
                   lTRABAJADOR.ClaveCompania.Trim() = "003" And _
                   lTRABAJADOR.ClaveSucursal.Trim() = "043" Then
                    If lPERIODO.IsMesInicio Then
                        If Mid(lTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                            lCONCEPTOS("53C").Total = lCONCEPTOS("53C").Cap1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A get the same amount whenever they are set: a nonzero captured Cap1, or
    ''' otherwise the total of concept 42, which must already be computed.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("54").Capturado Then
                ' A captured entry with a Cap1 of zero leaves both totals as they were rather than
                ' forcing them to zero.
                If lCONCEPTOS("54").Cap1 <> 0 Then
                    lCONCEPTOS("54").Total = lCONCEPTOS("54").Cap1
                    lCONCEPTOS("54A").Total = lCONCEPTOS("54").Cap1
                End If
            Else
                'Fondo Ahorro del 01-07-97 Oficio No.110.21.2659/2003 del 8 de octubre de 2003-11-28 
                lCONCEPTOS("54").Total = lCONCEPTOS("42").Total
                lCONCEPTOS("54A").Total = lCONCEPTOS("42").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function        '54 FONDO DE AHORRO

    ''' <summary>
    ''' A captured Cap1 is used as is and the function returns early. Otherwise the amount comes
    ''' from CLS_CONCEPTO.CalculaPensionAlimenticia, which receives the totals of PERC, 51, 51A and
    ''' 52, so those concepts must be computed before this one.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim dWPENSION As Double
            If lCONCEPTOS("55").Capturado Then
                lCONCEPTOS("55").Total = lCONCEPTOS("55").Cap1
                Exit Function
            End If
            lTRABAJADOR.LoadKardexBasico()
            lCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(lTRABAJADOR.ClaveCompania, lTRABAJADOR.Clave, lPERIODO.TipoNomina, lPERIODO.Clave, _
                                                    lCONCEPTOS("PERC").Total, lCONCEPTOS("51").Total, lCONCEPTOS("51A").Total, _
                                                    lCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function   '55

    ''' <summary>
    ''' Computes the Infonavit credit deduction (56) by credit type. Types 1 and 4 charge a
    ''' percentage of integrated salary over the counted days. Type 2 prorates a fixed monthly
    ''' amount by calendar days, and type 3 prorates a multiple of dcBASE the same way. Each type
    ''' adds the insurance amount from gPARAMS02, and any other credit type leaves the Total
    ''' unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dcDIAS_TRABAJADO, dcDIAS_DEL_MES, dcSDI, dcDATOS1 As Double
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_CONCEPTO
            Dim lMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim dcCALCULO_PROPORCIONAL, dcBASE As Double
            Dim dcPORCENTAJE_INFONAVIT As Double = 0
            Dim dtTABLA1, dtTABLA3 As DataRow()

            Dim dcSalarioMinimo As Double
            Dim StrSql As String
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim dcMontoAproximadoCreditoEnPesos As Double

            dcDIAS_DEL_MES = Date.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            ' dcBASE is the daily UMA when Aplica_Uma is exactly "SI" and the minimum wage
            ' otherwise. Only credit type 3 uses it.
            dcBASE = IIf( _
            lTRABAJADOR.Aplica_Uma = "SI", _
            gPARAMS02.UMA_Diario, _
            gPARAMS02.SalarioMinimoDf)

            lCONCEPTOS = mCONCEPTOS("56")
            ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three
            ' are zero.
            If lCONCEPTOS.Capturado Then
                If lCONCEPTOS.Cap1 <> 0 Then
                    lCONCEPTOS.Total = lCONCEPTOS.Cap1
                ElseIf lCONCEPTOS.Cap2 <> 0 Then
                    lCONCEPTOS.Total = lCONCEPTOS.Cap2
                ElseIf lCONCEPTOS.Cap3 <> 0 Then
                    lCONCEPTOS.Total = lCONCEPTOS.Cap3
                Else
                    lCONCEPTOS.Total = 0
                End If
            Else
                ' A worker whose Tipo_mov_infonavit is 1 gets 0 and skips all credit logic.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    lCONCEPTOS.Total = 0
                    Exit Function
                End If
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    If mTRABAJADOR.InfonavitProporcional Then
                        ' In proportional mode, each incapacity row of type I, M or T between the
                        ' credit start and the period end removes one day from
                        ' DiasCalculoInfonavit. The result is floored at 0; for example, 15 days
                        ' and 3 such rows give 12.
                        dcDIAS_TRABAJADO = mTRABAJADOR.DiasCalculoInfonavit
                        Dim LASISTENCIA As Integer = 0
                        ' Single quotes in the worker key are doubled so the key stays a single
                        ' literal inside the Select filter.
                        StrSql = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & _
                                                        Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & _
                            "' and FECHA<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        dtTABLA1 = gdtINCAPACIDADES.Select(StrSql)
                        LASISTENCIA += dtTABLA1.Length
                        dcDIAS_TRABAJADO = dcDIAS_TRABAJADO - LASISTENCIA
                        If dcDIAS_TRABAJADO <= 0 Then
                            dcDIAS_TRABAJADO = 0
                        End If
                    Else
                        ' Otherwise the days are the period's day concepts less DINCAP. Unlike the
                        ' proportional count, this one is not floored at 0.
                        dcDIAS_TRABAJADO = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total _
                                        + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        dcDIAS_TRABAJADO = dcDIAS_TRABAJADO - mCONCEPTOS("DINCAP").Total
                    End If
                    ' Credits granted on or before the cutoff date take their percentage from the
                    ' discount table row whose range holds the ratio of integrated salary to
                    ' minimum salary. A ValorCredito of 20, 25 or 30 picks that column, and any
                    ' other value is used as the percentage itself. When no row matches, the
                    ' percentage stays 0 and only the insurance amount is charged.
                    If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then
                        If (lTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998")) Then
                            dcSalarioMinimo = GetSalarioMinimo_(lTRABAJADOR, lPERIODO)
                            dcDATOS1 = lTRABAJADOR.SueldoIntegrado / dcSalarioMinimo
                            ' The range is open below and closed above, so a ratio exactly equal
                            ' to a row's Rango_superior falls in that row. Example: a salary of
                            ' 400 and a minimum of 100 give a ratio of 4.
                            dtTABLA3 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & (dcDATOS1) & " AND Rango_superior >= " & (dcDATOS1) & "")
                            If dtTABLA3.Length > 0 Then
                                If lTRABAJADOR.ValorCredito = 20 Then
                                    dcPORCENTAJE_INFONAVIT = dtTABLA3(0)("20%")
                                ElseIf lTRABAJADOR.ValorCredito = 25 Then
                                    dcPORCENTAJE_INFONAVIT = dtTABLA3(0)("25%")
                                ElseIf lTRABAJADOR.ValorCredito = 30 Then
                                    dcPORCENTAJE_INFONAVIT = dtTABLA3(0)("30%")
                                Else
                                    dcPORCENTAJE_INFONAVIT = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            ' Later credits use ValorCredito directly as the percentage. The total
                            ' is percentage times integrated salary times days, divided by 100,
                            ' plus insurance; for example, 20 percent with a salary of 400 over 15
                            ' days gives 1200 before insurance.
                            dcPORCENTAJE_INFONAVIT = mTRABAJADOR.ValorCredito
                        End If

                        '*****************************FORMULA OFICIAL DE INFONAVIT*******************************
                        lCONCEPTOS.Total = _
                          (dcPORCENTAJE_INFONAVIT * (mTRABAJADOR.SueldoIntegrado * dcDIAS_TRABAJADO)) / 100 _
                          + gPARAMS02.PolizaSeguroInfonavit

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 prorates ValorCredito over the month's calendar days. A value of
                        ' 3000 over 15 days gives 1500 in a 30-day month and about 1451.61 in a
                        ' 31-day month, plus insurance. Type 3 below does the same, using dcBASE
                        ' times ValorCredito as the monthly amount.
                        lCONCEPTOS.Total = (mTRABAJADOR.ValorCredito / dcDIAS_DEL_MES) _
                                                        * dcDIAS_TRABAJADO + gPARAMS02.PolizaSeguroInfonavit

                        dcMontoAproximadoCreditoEnPesos = mTRABAJADOR.ValorCredito
                        'CONVERSION A PESOS DE UNA CUOTA FIJA
                        dcMontoAproximadoCreditoEnPesos = dcMontoAproximadoCreditoEnPesos / 30 * dcDIAS_DEL_MES

                    ElseIf mTRABAJADOR.TipoCredito = 3 Then

                        'Cuota fija en VECES SALARIO minimo
                        lCONCEPTOS.Total = _
                                        ((dcBASE * mTRABAJADOR.ValorCredito) / dcDIAS_DEL_MES) _
                                        * dcDIAS_TRABAJADO + gPARAMS02.PolizaSeguroInfonavit

                        dcMontoAproximadoCreditoEnPesos = dcBASE * mTRABAJADOR.ValorCredito
                        dcMontoAproximadoCreditoEnPesos = dcMontoAproximadoCreditoEnPesos / 30 * dcDIAS_DEL_MES

                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three
    ''' are zero, the Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("56A").Cap1 <> 0 Then
                lCONCEPTOS("56A").Total = lCONCEPTOS("56A").Cap1
            Else
                If lCONCEPTOS("56A").Cap2 <> 0 Then
                    lCONCEPTOS("56A").Total = lCONCEPTOS("56A").Cap2
                Else
                    If lCONCEPTOS("56A").Cap3 <> 0 Then
                        lCONCEPTOS("56A").Total = lCONCEPTOS("56A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same selection as d_56A to concept 56C.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("56C").Cap1 <> 0 Then
                lCONCEPTOS("56C").Total = lCONCEPTOS("56C").Cap1
            Else
                If lCONCEPTOS("56C").Cap2 <> 0 Then
                    lCONCEPTOS("56C").Total = lCONCEPTOS("56C").Cap2
                Else
                    If lCONCEPTOS("56C").Cap3 <> 0 Then
                        lCONCEPTOS("56C").Total = lCONCEPTOS("56C").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58 takes Cap1, or 0 when Cap1 is zero. Otherwise a worker whose trimmed factor
    ''' category is S and whose concept 01 total is positive gets the fixed union fee from
    ''' gPARAMS02, so 01 must already be computed. If neither case holds, the Total is left as it
    ''' was.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            If lCONCEPTOS("58").Capturado Then
                If lCONCEPTOS("58").Cap1 <> 0 Then
                    lCONCEPTOS("58").Total = lCONCEPTOS("58").Cap1
                Else
                    lCONCEPTOS("58").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim() = "S" And _
                lCONCEPTOS("01").Total > 0 Then
                    lCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the registration fee from gPARAMS02 to an S-category worker only while mANUALES
    ''' shows no PERC accumulated for the year. A captured entry uses Cap1, or 0 when Cap1 is zero,
    ''' instead of this rule.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("58A").Capturado Then
                If lCONCEPTOS("58A").Cap1 <> 0 Then
                    lCONCEPTOS("58A").Total = lCONCEPTOS("58A").Cap1
                Else
                    lCONCEPTOS("58A").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    lCONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 58B is reset to 0 at the start, so it is nonzero only when captured with a nonzero
    ''' Cap1. Without a capture it never keeps an earlier value.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            lCONCEPTOS("58B").Total = 0
            If lCONCEPTOS("58B").Capturado Then
                If lCONCEPTOS("58B").Cap1 <> 0 Then
                    lCONCEPTOS("58B").Total = lCONCEPTOS("58B").Cap1
                Else
                    lCONCEPTOS("58B").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

End Class
