' Computes payroll deduction concepts for one worker and one period: a social-security
' contribution (concept 52, labelled IMSS in its error message) built from five rate-based parts,
' an Infonavit credit discount (56), a savings fund, food vouchers, alimony, and several amounts
' that come only from captured values. Each method receives the worker, the period and the concept
' collection. It reads other concepts' Total values from that collection and writes its result
' back into Total, and sometimes into Exento and Gravado, instead of returning it. Methods depend
' on each other's output: d_52 writes 52A, d_53D reads 53, and d_55 reads 52, so the call order
' changes the results. Rates and lookup ranges come from shared globals such as gPARAMS02,
' dbPORCIMSS and the Infonavit tables. Any exception is shown in a message box and swallowed, so
' totals written before the failure stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT


Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO


#Region "PERCEPCIONES"


    ''' <summary>
    ''' Computes concept 52 as the sum of five contributions, each a percentage of the integrated
    ''' salary times a day count. It also writes the two capped parts into 52A. operacion only
    ''' matters for the extra-day rule, where it must be "N". When 52 is captured, neither 52 nor
    ''' 52A is recalculated from rates.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                      ByVal operacion As String) As Object 'Implements I_FORMULARIO.d_52_Imss

        Dim objC As CLS_CONCEPTO

        Dim Anuales As CLS_COLLECTION_CONCEPTOS

        Dim Row As DataRow

        ' Percent rates read from the latest dbPORCIMSS row. They stay 0 when no row qualifies,
        ' which makes every rate-based part 0.
        Dim cpt As Double
        Dim pdt As Double
        Dim crpt As Double
        Dim ivt As Double
        Dim cvt As Double

        ' Salary caps expressed as multiples of UMA_CALCULO. They are declared Integer, so a
        ' fractional value in the table row is rounded when assigned.
        Dim cvst As Integer
        Dim ivst As Integer

        Dim pagoVE As Double
        Dim pagoCLH As Double

        Dim factor As Integer

        Dim UMA_CALCULO As Double

        Dim SaMi As Double

        Dim Cotizacion_VE As Double
        Dim Cotizacion_CLH As Double
        Dim Cotizacion_ACTP As Double
        Dim Cotizacion_VE_CP As Double
        Dim Cotizacion_GUP_CP As Double

        Dim Dias_Vigencia_Mes_Actual As Integer

        Dim Dias_Pendientes_De_Cotizar_Mes As Integer
        Dim Dias_Pendientes_De_Cotizar_CURP As Integer
        Dim DNOM As Integer

        Dim DiasMatMes As Integer
        Dim DiasMatRet As Integer

        Dim DiasIncRT As Integer


        Dim dias_mes As Integer
        Dim DiasIncPatronales As Integer

        Dim SigaEnenro As Integer

        Try


            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            Anuales = mANUALES

            ' Both the UMA daily value and the DF minimum wage come from gPARAMS02. Concept 52's
            ' AplicaUma flag picks between them, and the chosen value is used as the base for
            ' every cap and threshold below.
            UMA_CALCULO = IIf(Conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SaMi = IIf(Conceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'RUBRO 1) obtener dias que va a cotizar
            dias_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dias_Pendientes_De_Cotizar_Mes = Anuales("DAUS").AcumuladoMensual
            Dias_Pendientes_De_Cotizar_Mes = (Dias_Pendientes_De_Cotizar_Mes - (Anuales("DINCAP").AcumuladoMensual + Anuales("DIASM").AcumuladoMensual + Anuales("DIAST").AcumuladoMensual))

            If Dias_Vigencia_Mes_Actual >= 7 Then
                Dias_Pendientes_De_Cotizar_Mes = Dias_Pendientes_De_Cotizar_Mes - 7
            Else
                Dias_Pendientes_De_Cotizar_Mes = 0
            End If

            ' Days still pending for this payroll are the DAUS total minus the DINCAP, DIASM and
            ' DIAST totals. Nothing clamps this value, so a negative result adds days later when
            ' it is subtracted in DiasMatMes and DiasMatRet.
            Dias_Pendientes_De_Cotizar_CURP = Conceptos("DAUS").Total
            Dias_Pendientes_De_Cotizar_CURP = Dias_Pendientes_De_Cotizar_CURP - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            Dim Dias_Pendientes_De_Cotizar_Nomina As Integer = Dias_Pendientes_De_Cotizar_Mes + Dias_Pendientes_De_Cotizar_CURP

            Dias_Pendientes_De_Cotizar_Nomina = IIf(Dias_Pendientes_De_Cotizar_Nomina < 0, 0, Dias_Pendientes_De_Cotizar_Nomina)
            ' CInt rounds the sum of the DVIG and DPEND totals to the nearest integer, with .5
            ' going to the even number.
            DNOM = CInt(Conceptos("DVIG").Total + Conceptos("DPEND").Total)

            SigaEnenro = 0

            ' Adds one extra day only when all of these hold: the period's start month has 31
            ' days, the period category starts with Q or M, the period is month-end, the worker's
            ' CategoriaFactor is "C", PagoConfianza is set, and operacion is "N".
            If dias_mes = 31 And _
                (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And _
                Trabajador.CategoriaFactor = "C" And _
                gPARAMS02.PagoConfianza And _
                operacion = "N" Then
                SigaEnenro = 1
            End If

            objC = mCONCEPTOS("52")

            DNOM = DNOM + SigaEnenro

            ' The three first-tier day counts all equal DNOM minus the absence-type totals. For
            ' example, DVIG 15, DPEND 0 and one extra day give DNOM 16, and a DINCAP of 2 then
            ' gives 14 days.
            factor = (DNOM - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total))

            DiasIncPatronales = (DNOM - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total))

            DiasIncRT = (DNOM - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total))

            ' The two capped contributions also subtract the pending CURP days. With the numbers
            ' above and 3 pending days, this gives 11.
            DiasMatMes = (DNOM - Dias_Pendientes_De_Cotizar_CURP - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total))

            DiasMatRet = (DNOM - Dias_Pendientes_De_Cotizar_CURP - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total))

            ' Each day count is clamped at zero, so a negative count cannot produce a negative
            ' contribution.
            factor = IIf(factor < 0, 0, factor)
            DiasIncPatronales = IIf(DiasIncPatronales < 0, 0, DiasIncPatronales)
            DiasIncRT = IIf(DiasIncRT < 0, 0, DiasIncRT)
            DiasMatMes = IIf(DiasMatMes < 0, 0, DiasMatMes)
            DiasMatRet = IIf(DiasMatRet < 0, 0, DiasMatRet)


            ' Captured values are tried in order Cap1, Cap2, Cap3. A numeric compared with Nothing
            ' is compared with zero, so a captured zero counts as absent.
            If objC.Capturado Then
                If objC.Cap1 <> Nothing Then
                    objC.Total = objC.Cap1
                Else
                    If objC.Cap2 <> Nothing Then
                        objC.Total = objC.Cap2
                    ElseIf objC.Cap3 <> Nothing Then
                        objC.Total = objC.Cap3
                    Else
                        objC.Total = 0
                    End If
                End If
            Else

                ' Workers whose daily salary is below the DF minimum wage times 1.0452 get 52 set
                ' to zero. This branch leaves 52A untouched, so it keeps whatever value it already
                ' had.
                If Trabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    Conceptos("52").Total = 0
                Else

                    pagoVE = (Conceptos("DVAC").Total * Conceptos("21").Total + Conceptos("30").Total) / 365

                    pagoCLH = (Conceptos("10").Total + Conceptos("19").Total + Conceptos("18").Total + Conceptos("17").Total + Conceptos("45").Total) / DNOM


                    Dim Cs As Double

                    ' Every part is based on the integrated salary, not the daily salary that was
                    ' tested above.
                    Cs = Trabajador.SueldoIntegrado


                    ' Rows are sorted by FECHA descending, so ArrRpt(0) is the most recent rate
                    ' row whose FECHA is not later than the current time. The filter compares
                    ' against Now converted to a string.
                    Dim ArrRpt() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If ArrRpt.Length > 0 Then

                        Row = ArrRpt(0)

                        ' DBNull columns become 0. IIf evaluates both branches, which is harmless
                        ' here because reading the row does not fail.
                        cpt = IIf(Not IsDBNull(Row("cpt")), Row("cpt"), 0)
                        pdt = IIf(Not IsDBNull(Row("pdt")), Row("pdt"), 0)
                        crpt = IIf(Not IsDBNull(Row("crpt")), Row("crpt"), 0)
                        ivt = IIf(Not IsDBNull(Row("ivt")), Row("ivt"), 0)
                        cvt = IIf(Not IsDBNull(Row("cvt")), Row("cvt"), 0)

                        cvst = IIf(Not IsDBNull(Row("cvst")), Row("cvst"), 0)
                        ivst = IIf(Not IsDBNull(Row("ivst")), Row("ivst"), 0)

                    End If


                    ' Only the salary above three times the base is charged. For example, Cs 500
                    ' and base 100 give 200 * cpt / 100 * factor. A salary at or below 300 yields
                    ' a negative value, which is reset to 0.
                    Cotizacion_VE = (Cs - (UMA_CALCULO * 3)) * (cpt / 100) * factor
                    If Cotizacion_VE < 0 Then Cotizacion_VE = 0

                    Cotizacion_CLH = (Cs * (pdt / 100)) * DiasIncPatronales

                    Cotizacion_ACTP = (Cs * (crpt / 100)) * DiasIncRT


                    ' The salary is capped at ivst multiples of the base. For example, with base
                    ' 100 and ivst 25, a salary of 3000 is charged as 2500 * ivt / 100 *
                    ' DiasMatMes, while a salary of 2000 is charged in full.
                    If Trabajador.SueldoIntegrado >= ivst * UMA_CALCULO Then
                        Cotizacion_VE_CP = UMA_CALCULO * ivst * (ivt / 100) * DiasMatMes
                    Else
                        Cotizacion_VE_CP = (Trabajador.SueldoIntegrado * (ivt / 100)) * DiasMatMes
                    End If


                    ' Works the same way as the previous cap, but uses cvst, cvt and DiasMatRet.
                    If Trabajador.SueldoIntegrado >= cvst * UMA_CALCULO Then
                        Cotizacion_GUP_CP = UMA_CALCULO * cvst * (cvt / 100) * DiasMatRet
                    Else
                        Cotizacion_GUP_CP = (Trabajador.SueldoIntegrado * (cvt / 100)) * DiasMatRet
                    End If


                    If Cotizacion_VE < 0 Then Cotizacion_VE = 0

                    ' 52 receives all five parts. 52A receives only the two capped parts, so 52A
                    ' is always a portion of 52 when both are set here.
                    Conceptos("52").Total = (Cotizacion_VE + Cotizacion_CLH + Cotizacion_ACTP + Cotizacion_VE_CP + Cotizacion_GUP_CP)


                    Conceptos("52A").Total = (Cotizacion_VE_CP + Cotizacion_GUP_CP)

                End If
            End If
        Catch ex As Exception
            ' A failure, such as a concept key missing from the collection, leaves any totals
            ' assigned before it unchanged.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured amount replaces 52A's total, and only from Cap1. Otherwise the value written
    ''' by d_52 stays. Exento and Gravado are zeroed in both cases.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_52A_IMSS_CESENTIA_VEJEZ_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            If e.Item("52A").Capturado Then
                e.Item("52A").Total = e.Item("52A").Cap1
            End If
            e.Item("52A").Exento = 0
            e.Item("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern as 52A: a captured Cap1 becomes 52D's total, and Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_52D_DEVOLUCION_IMSS_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            If e.Item("52D").Capturado Then
                e.Item("52D").Total = e.Item("52D").Cap1
            End If
            e.Item("52D").Exento = 0
            e.Item("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concepts 53 and 45 are kept equal. A captured Cap1 is written to both. Without a capture, 53
    ''' copies 45's current total, so 45 must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_53_VALES_DESPENSA_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            If e("53").Capturado Then
                e("53").Total = e("53").Cap1
                e("45").Total = e("53").Cap1
            Else
                e("53").Total = e("45").Total


            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The total changes only when 53A is captured, taking Cap1. Exento and Gravado are cleared in
    ''' every case.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_53A_CUOTA_SIND_EXTRAORD_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            If e.Item("53A").Capturado Then
                e.Item("53A").Total = e.Item("53A").Cap1
            End If
            e.Item("53A").Exento = 0
            e.Item("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The total changes only when 53B is captured. Unlike 53A, Exento and Gravado are left as they
    ''' were.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_53B_CUOTA_SINDICAL_DEFUNCION_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If e.Item("53B").Capturado Then
                e.Item("53B").Total = e.Item("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 53C's total. Nothing else about the concept is changed.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_53C_SEGURO_DEFUNCION_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If e.Item("53C").Capturado Then
                e.Item("53C").Total = e.Item("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Without a capture, 53D is set only for company "002" on a month-end period with TipoFactor
    ''' SPA, SNA or SMB. For example, a 53 total of 2000 gives 2. In every other case the existing
    ''' total stays.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_53D_VALES_DESPENSA_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            If e.Item("53D").Capturado Then
                e.Item("53D").Total = e.Item("53D").Cap1
            Else

                If Trabajador.ClaveCompania.Trim = "002" And Periodo.IsMesFin And _
                   (Trabajador.TipoFactor.Trim = "SPA" Or _
                    Trabajador.TipoFactor.Trim = "SNA" Or _
                    Trabajador.TipoFactor.Trim = "SMB") Then
                    e.Item("53D").Total = e.Item("53").Total * 0.001
                End If


            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The savings fund mirrors concept 42 into both 54 and 54A.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_54_FONDO_AHORRO_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try

            e = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            If e.Item("54").Capturado Then


                ' A captured Cap1 of zero compares equal to Nothing, so both totals are left
                ' unchanged.
                If e.Item("54").Cap1 <> Nothing Then
                    e.Item("54").Total = e.Item("54").Cap1
                    e.Item("54A").Total = e.Item("54").Cap1
                End If

            Else

                e.Item("54").Total = e.Item("42").Total
                e.Item("54A").Total = e.Item("42").Total


                ' Payroll type 6 overrides the copied amount with zero for both concepts.
                If Periodo.TipoNomina = 6 Then
                    e.Item("54").Total = 0
                    e.Item("54A").Total = 0
                End If

            End If




        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 54D's total. Without a capture, the total keeps its prior value.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_54D_ANTICIPO_FONDO_AHORRO_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If e.Item("54D").Capturado Then
                e.Item("54D").Total = e.Item("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Without a capture, the amount is delegated to CLS_CONCEPTO.CalculaPensionAlimenticia. It
    ''' passes the PERC, 51A, 52 and NOGR totals, a base made from 51, 51B and 51C, and zeros for
    ''' the six remaining amount arguments. Because 52 is read here, its value is whatever d_52 last
    ''' wrote.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_55_PENSION_ALIMENTICIA_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim base As Double
            If e.Item("55").Capturado Then
                e.Item("55").Total = e.Item("55").Cap1

            Else

                base = mCONCEPTOS("51").Total + mCONCEPTOS("51B").Total + mCONCEPTOS("51C").Total

                ' The worker's kardex is loaded before the calculation call, so that call runs
                ' after the load.
                Trabajador.LoadKardexBasico()

                e.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(Trabajador.ClaveCompania, Trabajador.Clave, Periodo.TipoNomina, Periodo.Clave, mCONCEPTOS("PERC").Total, base, mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS("NOGR").Total)


            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the Infonavit discount (56) from the worker's credit type and a count of days.
    ''' Captured values take precedence in the order Cap1, Cap2, Cap3, as in d_52.
    ''' Tipo_mov_infonavit equal to 1 forces zero. Credit types outside 1 to 4 leave the total
    ''' unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit( _
                                     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                   ) As Object 'Implements I_FORMULARIO.d_56_CreditoInfonavit

        Dim objC As CLS_CONCEPTO
        Dim Periodo As CLS_PERIODO
        Dim Anuales As CLS_COLLECTION_CONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc
        Dim Cuota_Diaria As Double
        Dim UMA_CALCULO As Double
        Dim Dias_Infonavit_Mes_Actual As Double
        Dim Rows() As DataRow
        Dim SDI_BIMES As Double
        Dim subsidio_del_credito As Double = 0
        Try
            Periodo = mPERIODO
            Anuales = mANUALES
            Trabajador = mTRABAJADOR
            ' Divisor used by type 2: 30 for CategoriaFactor "C", otherwise the number of days in
            ' the period's starting month.
            Dim dias As Double = IIf(Trabajador.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month))

            Dim SigaEnenro As Integer
            SigaEnenro = 0

            ' Same extra-day rule as d_52, except that it has no operacion condition.
            If DateTime.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month) = 31 And _
               (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And _
               Trabajador.CategoriaFactor = "C" And _
               gPARAMS02.PagoConfianza Then
                SigaEnenro = 1
            End If

            objC = mCONCEPTOS("56")


            If objC.Capturado Then
                If objC.Cap1 <> Nothing Then
                    objC.Total = objC.Cap1
                ElseIf objC.Cap2 <> Nothing Then
                    objC.Total = objC.Cap2
                ElseIf objC.Cap3 <> Nothing Then
                    objC.Total = objC.Cap3
                Else
                    objC.Total = 0
                End If
            Else

                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 _
                    Or mTRABAJADOR.TipoCredito = 2 _
                    Or mTRABAJADOR.TipoCredito = 3 _
                    Or mTRABAJADOR.TipoCredito = 4 Then

                        ' In proportional mode, the days start from DiasCalculoInfonavit. Each
                        ' matching row in the absence and incapacity tables, dated from the credit
                        ' start to the period end, removes one day.
                        If mTRABAJADOR.InfonavitProporcional Then

                            Dias_Infonavit_Mes_Actual = mTRABAJADOR.DiasCalculoInfonavit

                            ' Single quotes in the worker key are doubled so the DataTable filter
                            ' string stays valid. Dates are written as dd/MM/yyyy literals inside
                            ' the filter.
                            Dim sql As String = "(cve146='" & Trabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                                                "(fha194>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' " & _
                                                "and fha194<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                                "(tipo IN ('F','O','P','R','S'))"
                            Dim Filas() As DataRow = gdtFALTAS.Select(sql)
                            Dim Dias_faltas As Integer = Filas.Length

                            sql = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                                  "(FECHA>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' " & _
                                  "and FECHA<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo in ('I','M','T'))"
                            Filas = gdtINCAPACIDADES.Select(sql)
                            Dias_faltas = Dias_faltas + Filas.Length

                            Dias_Infonavit_Mes_Actual = Dias_Infonavit_Mes_Actual - Dias_faltas

                            ' The day count is clamped at zero, so many absences cannot turn the
                            ' discount into a credit.
                            If Dias_Infonavit_Mes_Actual <= 0 Then Dias_Infonavit_Mes_Actual = 0

                        Else

                            ' In non-proportional mode, the days are the sum of the DNOM, DVAC,
                            ' DIASC, DPEND and SEPD totals, plus the extra day.
                            Dias_Infonavit_Mes_Actual = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Dias_Infonavit_Mes_Actual = Dias_Infonavit_Mes_Actual + SigaEnenro

                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted on or before the cutoff date take their percentage
                            ' from the range table. Later credits use ValorCredito directly as the
                            ' percentage.
                            If Trabajador.FechaOtorgamiento <= "30/1/1998" Then

                                UMA_CALCULO = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The integrated salary is converted to a multiple of the base.
                                ' The lookup treats the lower bound as exclusive and the upper
                                ' bound as inclusive.
                                SDI_BIMES = Trabajador.SueldoIntegrado / UMA_CALCULO

                                Rows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SDI_BIMES & " AND Rango_superior >= " & SDI_BIMES)

                                ' ValorCredito values of 20, 25 or 30 select the matching table
                                ' column, and any other value is used as is. When no range
                                ' matches, the percentage stays 0 and the discount is 0.
                                If Rows.Length > 0 Then

                                    If Trabajador.ValorCredito = 20.0 Then
                                        subsidio_del_credito = Rows(0).Item("20%")
                                    ElseIf Trabajador.ValorCredito = 25.0 Then
                                        subsidio_del_credito = Rows(0).Item("25%")
                                    ElseIf Trabajador.ValorCredito = 30.0 Then
                                        subsidio_del_credito = Rows(0).Item("30%")
                                    Else
                                        subsidio_del_credito = mTRABAJADOR.ValorCredito
                                    End If

                                End If

                            Else
                                subsidio_del_credito = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage times salary times days. For example, 20 percent, salary
                            ' 400 and 15 days give 20 * 6000 / 100 = 1200.
                            objC.Total = subsidio_del_credito * (mTRABAJADOR.SueldoIntegrado * Dias_Infonavit_Mes_Actual) / 100
                            Cuota_Diaria = mTRABAJADOR.SueldoIntegrado * dias * (subsidio_del_credito / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed amount spread over the days. For example, ValorCredito 1500,
                            ' dias 30 and 15 days give 750.
                            objC.Total = mTRABAJADOR.ValorCredito / dias * Dias_Infonavit_Mes_Actual
                            Cuota_Diaria = mTRABAJADOR.ValorCredito
                            Cuota_Diaria = (Cuota_Diaria / 30) * dias

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' A positive FactorSubcidio is used as the base. Otherwise the UMA or
                            ' minimum-wage value chosen by 56's AplicaUma flag is used.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim Fs As Object
                                Fs = gPARAMS02.FactorSubcidio
                                ' The base times ValorCredito is doubled, divided by
                                ' Periodo.Dias_Bim and multiplied by the days. For example, 100 *
                                ' 10 * 2 / 61 * 15 gives about 491.8.
                                objC.Total = Fs * mTRABAJADOR.ValorCredito * 2 / Periodo.Dias_Bim * Dias_Infonavit_Mes_Actual
                                Cuota_Diaria = Fs * mTRABAJADOR.ValorCredito
                                Cuota_Diaria = (Cuota_Diaria / 30) * dias
                            Else

                                UMA_CALCULO = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                objC.Total = UMA_CALCULO * mTRABAJADOR.ValorCredito * 2 / Periodo.Dias_Bim * Dias_Infonavit_Mes_Actual
                                Cuota_Diaria = UMA_CALCULO * mTRABAJADOR.ValorCredito
                                Cuota_Diaria = (Cuota_Diaria / 30) * dias
                            End If
                        End If
                    End If
                Else
                    objC.Total = 0     'No se aplica Descuento
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets 56B's total. Without a capture, the total is left untouched.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_56B_REEMBOLSO_INFONAVIT_

        Dim e As CLS_COLLECTION_CONCEPTOS
        Try
            e = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If e.Item("56B").Capturado Then
                e.Item("56B").Total = e.Item("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
#End Region


End Class
