' Computes a worker's payroll deductions for one period by reading and writing entries of a shared
' concept collection, where each entry is looked up by its code string and carries a Total. Most
' functions first check whether the concept was captured by hand and use the entered amount.
' Otherwise they derive the total from other concepts, from the global parameters in gPARAMS02 and
' from the global tables of IMSS rates, absences, incapacities and INFONAVIT discounts. Because
' some functions read totals that others write (53D reads 53, 55 reads 52 and the 51 series), the
' calling order matters. Each function catches its own exceptions, shows the message with its name
' and stops, so totals may be left partly updated.
Imports System.Data.OleDb
Imports System.Math
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the employee-side IMSS deduction (concept 52) from the integrated salary, the latest
    ''' rate row and several day counts. It also writes the capped sum of its last two components
    ''' into concept 52A.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim mCOCEPTO As CLS_CONCEPTO, sqlTra As String
            Dim oTrabajador As CLS_TRABAJADORc
            Dim oPeriodo As CLS_PERIODO
            Dim mCREDITOS As CLS_COLLECTION_CONCEPTOS
            Dim mDatos As CLS_COLLECTION_CONCEPTOS
            Dim mCondiciones As System.Data.DataRow()
            Dim fila As System.Data.DataRow

            Dim cp_Icp As Double
            Dim cp_Pdt As Double
            Dim cp_GLSP As Double
            Dim cp_IVT As Double
            Dim cp_CVT As Double
            Dim cp_CVST As Integer
            Dim cp_ISPF As Integer
            Dim UMA As Double

            Dim PromedioVariables As Double
            Dim SalarioVariable As Double
            Dim SBC As Double
            Dim DiasP As Integer
            Dim DiasIncapacidad As Integer
            Dim I52 As Double
            Dim Esp52 As Double
            Dim Exc52 As Double
            Dim GExc52 As Double
            Dim FaltasMesAnterior As Integer
            Dim FaltasMesActual As Integer
            Dim LunesFaltados As Integer
            Dim UMAC As Double
            Dim DiasMes As Integer
            Dim factorTrabajado As Integer
            Dim DiasAusAcum As Integer
            Dim ADiasP, AADiasP, BADiasP, CADiasP, DADiasP As Integer

            mCREDITOS = mCONCEPTOS
            oPeriodo = mPERIODO
            oTrabajador = mTRABAJADOR
            mDatos = mANUALES
            ' The base unit is the daily UMA when concept 52 is flagged AplicaUma = "SI", and the
            ' Federal District minimum wage otherwise; every cap and threshold below scales with
            ' it.
            UMA = IIf(mCREDITOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMAC = IIf(mCREDITOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Days in the calendar month of the period's start date, for example 31 for a period
            ' starting in January; here it is used only in the extra-day test below.
            DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Absence days accumulated in the month, net of the accumulated DINCAP, DIASM and
            ' DIAST days, so that those days are not counted twice.
            DiasAusAcum = mDatos("DAUS").AcumuladoMensual
            DiasAusAcum = DiasAusAcum - (mDatos("DINCAP").AcumuladoMensual + mDatos("DIASM").AcumuladoMensual + mDatos("DIAST").AcumuladoMensual)
            If DiasIncapacidad < 7 Then
                DiasAusAcum = 0
            Else
                DiasAusAcum = DiasAusAcum - 7
            End If
            ' Absence days in this period, net of the same three day concepts.
            Dim DiasAusPeriodo As Integer = mCREDITOS("DAUS").Total
            DiasAusPeriodo = DiasAusPeriodo - (mCREDITOS("DINCAP").Total + mCREDITOS("DIASM").Total + mCREDITOS("DIAST").Total)
            ' Base52 is clamped so it never goes below zero.
            Dim Base52 As Integer = DiasAusAcum + DiasAusPeriodo
            Base52 = IIf(Base52 < 0, 0, Base52)

            ' Paid days start as DVIG plus DPEND.
            DiasP = mCREDITOS("DVIG").Total + mCREDITOS("DPEND").Total

            factorTrabajado = 0
            ' One extra paid day is added only when all of these hold: a 31-day month, a period
            ' category starting with Q or M, the month-end period, a worker with CategoriaFactor
            ' "C", PagoConfianza enabled, and operacion "N".
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                factorTrabajado = 1
            End If
            mCOCEPTO = mCONCEPTOS("52")
            DiasP = DiasP + factorTrabajado
            ' ADiasP, AADiasP and BADiasP remove the DINCAP, DIASM and DIAST days from the paid
            ' days. CADiasP and DADiasP also remove this period's absences. Example: DiasP 15,
            ' DINCAP 2, the others 0 and one absence give 13 for the first three and 12 for the
            ' last two.
            ADiasP = DiasP - (mCREDITOS("DINCAP").Total + mCREDITOS("DIASM").Total + mCREDITOS("DIAST").Total)
            AADiasP = DiasP - (mCREDITOS("DINCAP").Total + mCREDITOS("DIASM").Total + mCREDITOS("DIAST").Total)
            BADiasP = DiasP - (mCREDITOS("DINCAP").Total + mCREDITOS("DIASM").Total + mCREDITOS("DIAST").Total)
            CADiasP = DiasP - DiasAusPeriodo - (mCREDITOS("DINCAP").Total + mCREDITOS("DIASM").Total + mCREDITOS("DIAST").Total)
            DADiasP = DiasP - DiasAusPeriodo - (mCREDITOS("DINCAP").Total + mCREDITOS("DIASM").Total + mCREDITOS("DIAST").Total)
            ' Negative day counts are floored at zero, so a period with more excluded days than
            ' paid days yields a zero component rather than a credit.
            ADiasP = IIf(ADiasP < 0, 0, ADiasP)
            AADiasP = IIf(AADiasP < 0, 0, AADiasP)
            BADiasP = IIf(BADiasP < 0, 0, BADiasP)
            CADiasP = IIf(CADiasP < 0, 0, CADiasP)
            DADiasP = IIf(DADiasP < 0, 0, DADiasP)

            ' For a captured concept, the first nonzero of Cap1, Cap2 and Cap3 becomes the total,
            ' or zero if all are zero, and nothing is computed.
            If mCOCEPTO.Capturado Then
                If mCOCEPTO.Cap1 <> 0 Then
                    mCOCEPTO.Total = mCOCEPTO.Cap1
                    ' Only the Cap1 path also adds the amount to the DNOM total.
                    mCONCEPTOS("DNOM").Total += mCOCEPTO.Cap1

                ElseIf mCOCEPTO.Cap2 <> 0 Then
                    mCOCEPTO.Total = mCOCEPTO.Cap2
                ElseIf mCOCEPTO.Cap3 <> 0 Then
                    mCOCEPTO.Total = mCOCEPTO.Cap3
                Else
                    mCOCEPTO.Total = 0
                End If
                Exit Function
            End If

            ' Workers earning less than 1.0452 times the minimum wage pay no employee quota. With
            ' a minimum wage of 200, the threshold is 209.04. This exit also leaves 52A untouched.
            If oTrabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then mCREDITOS("52").Total = 0 : Exit Function

            ' PromedioVariables and SalarioVariable are derived here, but none of the amounts
            ' below reads them. SalarioVariable divides by DiasP.
            PromedioVariables = ((mCREDITOS("DVAC").Total * mCREDITOS("21").Total) + mCREDITOS("30").Total) / 365
            SalarioVariable = (mCREDITOS("10").Total + mCREDITOS("19").Total + mCREDITOS("18").Total + mCREDITOS("17").Total + mCREDITOS("45").Total) / DiasP
            SBC = oTrabajador.SueldoIntegrado

            ' Takes the most recent rate row dated up to now, because the rows are sorted by FECHA
            ' descending. If no row qualifies, every rate stays 0 and every component below
            ' becomes 0.
            mCondiciones = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If mCondiciones.Length > 0 Then
                fila = mCondiciones(0)
                ' A null column counts as a zero rate. cp_CVST and cp_ISPF are Integer, so those
                ' two values are held as whole multiples of the base unit.
                cp_Icp = IIf(Not IsDBNull(fila("cpt")), fila("cpt"), 0)
                cp_Pdt = IIf(Not IsDBNull(fila("pdt")), fila("pdt"), 0)
                cp_GLSP = IIf(Not IsDBNull(fila("crpt")), fila("crpt"), 0)
                cp_IVT = IIf(Not IsDBNull(fila("ivt")), fila("ivt"), 0)
                cp_CVT = IIf(Not IsDBNull(fila("cvt")), fila("cvt"), 0)
                cp_CVST = IIf(Not IsDBNull(fila("cvst")), fila("cvst"), 0)
                cp_ISPF = IIf(Not IsDBNull(fila("ivst")), fila("ivst"), 0)
            End If

            ' Only the part of SBC above three base units is charged. Example: SBC 500, UMA 100,
            ' rate 1.1 and 13 days give (500 − 300) × 0.011 × 13 = 28.6. When SBC is below three
            ' UMA the result is negative and is reset to 0.
            I52 = ((SBC - (UMA * 3)) * (cp_Icp / 100)) * ADiasP

            If I52 < 0 Then I52 = 0

            ' Esp52 and EspProp charge a percentage of the full SBC for each day, using the pdt
            ' and crpt rates and the days that exclude incapacity-type days.
            Esp52 = ((SBC) * (cp_Pdt / 100)) * AADiasP

            Dim EspProp As Double = ((SBC) * (cp_GLSP / 100)) * BADiasP

            ' The salary is capped at cp_ISPF base units. Example: cap 25 and UMA 100 mean that
            ' any SueldoIntegrado of 2500 or more is charged as 2500 × ivt% per day; below the
            ' cap, the actual salary is used.
            If (oTrabajador.SueldoIntegrado >= (((cp_ISPF * UMA)))) Then
                GExc52 = UMA * cp_ISPF * (cp_IVT / 100) * CADiasP
            Else
                GExc52 = ((oTrabajador.SueldoIntegrado * (cp_IVT / 100)) * CADiasP)
            End If

            ' Same capping scheme, using the cvst multiple and the cvt rate.
            If (oTrabajador.SueldoIntegrado >= (((cp_CVST * UMA)))) Then
                Exc52 = UMA * cp_CVST * (cp_CVT / 100) * DADiasP
            Else
                Exc52 = ((oTrabajador.SueldoIntegrado * (cp_CVT / 100)) * DADiasP)
            End If

            If I52 < 0 Then
                I52 = 0
            End If

            ' Concept 52 carries all five components.
            mCREDITOS("52").Total = I52 + Esp52 + EspProp + GExc52 + Exc52

            ' Concept 52A carries only the two capped components, so it is always part of the 52
            ' total.
            mCREDITOS("52A").Total = GExc52 + Exc52

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 52A replaces the automatically computed amount with Cap1. In every case the
    ''' exempt and taxed parts are zeroed. Without capture, the Total keeps whatever d_52_Imss
    ''' wrote.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If (mCONCEPTOS("52A").Capturado) Then
                    mCONCEPTOS("52A").Total = mCONCEPTOS("52A").Cap1
                End If
                mCONCEPTOS("52A").Exento = 0
                mCONCEPTOS("52A").Gravado = 0
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount is taken from Cap1. Otherwise the Total is left as it was, and the exempt
    ''' and taxed parts are always cleared.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If (mCONCEPTOS("52D").Capturado) Then
                    mCONCEPTOS("52D").Total = mCONCEPTOS("52D").Cap1
                End If
                mCONCEPTOS("52D").Exento = 0
                mCONCEPTOS("52D").Gravado = 0
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 53 and 45 are kept equal. A captured value is pushed into 45 as well, and otherwise
    ''' 53 copies 45. Concept 45 is also one of the amounts summed into SalarioVariable in
    ''' d_52_Imss.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                If mCONCEPTOS("53").Capturado Then
                    mCONCEPTOS("53").Total = mCONCEPTOS("53").Cap1
                    mCONCEPTOS("45").Total = mCONCEPTOS("53").Cap1
                Else
                    mCONCEPTOS("53").Total = mCONCEPTOS("45").Total
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; exempt and taxed are zeroed either way.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If (mCONCEPTOS("53A").Capturado) Then
                    mCONCEPTOS("53A").Total = mCONCEPTOS("53A").Cap1
                End If
                mCONCEPTOS("53A").Exento = 0
                mCONCEPTOS("53A").Gravado = 0
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; without capture the existing total is kept.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If (mCONCEPTOS("53B").Capturado) Then
                    mCONCEPTOS("53B").Total = mCONCEPTOS("53B").Cap1
                End If

                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; without capture the existing total is kept.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR


                If (mCONCEPTOS("53C").Capturado) Then
                    mCONCEPTOS("53C").Total = mCONCEPTOS("53C").Cap1
                End If

                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without capture, the amount is one thousandth of concept 53, applied only for company "002"
    ''' in the month-end period with TipoFactor SPA, SNA or SMB. Example: 53 = 1000 gives 1. Because
    ''' it reads 53, d_53_VALES_DESPENSA_ must run first.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                If mCONCEPTOS("53D").Capturado Then
                    mCONCEPTOS("53D").Total = mCONCEPTOS("53D").Cap1
                Else
                    If oTrabajador.ClaveCompania.Trim = "002" And oPeriodo.IsMesFin And (oTrabajador.TipoFactor.Trim = "SPA" Or oTrabajador.TipoFactor.Trim = "SNA" Or oTrabajador.TipoFactor.Trim = "SMB") Then
                        mCONCEPTOS("53D").Total = mCONCEPTOS("53").Total * 0.001
                    End If
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concepts 54 and its companion 54A always receive the same amount. A captured concept
    ''' overrides them only when Cap1 is nonzero, so a capture with Cap1 of zero keeps the previous
    ''' totals. Without capture, both copy concept 42's total.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                If (.Item("54").Capturado) Then
                    If (mCONCEPTOS("54").Cap1 <> 0) Then
                        mCONCEPTOS("54").Total = mCONCEPTOS("54").Cap1
                        mCONCEPTOS("54A").Total = mCONCEPTOS("54").Cap1
                    End If
                Else
                    mCONCEPTOS("54").Total = mCONCEPTOS("42").Total
                    mCONCEPTOS("54A").Total = mCONCEPTOS("42").Total
                    ' On a commission payroll the savings deduction is forced to zero after the
                    ' copy.
                    If oPeriodo.TipoNomina = TIPO_NOMINA.COMISION Then
                        mCONCEPTOS("54").Total = 0
                        mCONCEPTOS("54A").Total = 0
                        Exit Function
                    End If
                End If

                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; without capture the existing total is kept.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If (mCONCEPTOS("54D").Capturado) Then
                    mCONCEPTOS("54D").Total = mCONCEPTOS("54D").Cap1
                End If

                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without capture, the amount comes from the shared CalculaPensionAlimenticia routine. It is
    ''' given the worker and period keys, total perceptions (PERC), the summed 51, 51B and 51C
    ''' deductions, 51A, the IMSS amount 52, six zero arguments and NOGR. Those concepts must
    ''' already be computed.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCREDITOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim UMA As Double


            With oTrabajador

                If mCREDITOS("55").Capturado Then
                    mCREDITOS("55").Total = mCREDITOS("55").Cap1

                Else
                    Dim TotDeds As Double
                    TotDeds = mCREDITOS("51").Total + mCREDITOS("51B").Total + mCREDITOS("51C").Total

                    ' The worker's basic kardex is loaded before the calculation call.
                    .LoadKardexBasico()
                    mCREDITOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(.ClaveCompania, .Clave, oPeriodo.TipoNomina, oPeriodo.Clave, _
                        mCREDITOS("PERC").Total, TotDeds, mCREDITOS("51A").Total, mCREDITOS("52").Total, _
                        0, 0, 0, 0, 0, 0, mCREDITOS("NOGR").Total)
                End If
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes the INFONAVIT credit discount (concept 56) according to the worker's credit type
    ''' and the number of days to discount.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOCEPTO As CLS_CONCEPTO
        Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPeriodo As CLS_PERIODO = mPERIODO
        Dim mCREDITOS As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim VRes As Double = 0
        Dim SBC As Double

        Try
            Dim mCondiciones As System.Data.DataRow()

            ' DiasB is the monthly day base: a flat 30 for CategoriaFactor "C", otherwise the
            ' actual days of the period's month.
            Dim DiasB As Double = IIf(oTrabajador.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(oPeriodo.FechaInicial.Year, oPeriodo.FechaInicial.Month))
            Dim DiasDescuento As Double
            Dim valor_UMA As Double
            Dim UMA As Double
            Dim consulta As String
            Dim filas() As System.Data.DataRow
            Dim conta_faltas As Integer

            Dim FactorPago As Integer = 0
            ' Same extra-day rule as in d_52_Imss, but without the operacion check.
            If DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                FactorPago = 1
            End If


            Dim auxVrou As Double
            mCOCEPTO = mCONCEPTOS("56")

            ' For a captured concept, the first nonzero of Cap1, Cap2 and Cap3 is used, or zero if
            ' all are zero.
            If mCOCEPTO.Capturado Then
                If mCOCEPTO.Cap1 <> 0 Then
                    mCOCEPTO.Total = mCOCEPTO.Cap1
                ElseIf mCOCEPTO.Cap2 <> 0 Then
                    mCOCEPTO.Total = mCOCEPTO.Cap2
                ElseIf mCOCEPTO.Cap3 <> 0 Then
                    mCOCEPTO.Total = mCOCEPTO.Cap3
                Else
                    mCOCEPTO.Total = 0
                End If
                Exit Function
            End If

            With oTrabajador

                ' A movement type of 1 zeroes the discount. Credit types outside 1 to 4 leave the
                ' Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' day per matching absence row (types F, O, P, R, S) and per
                            ' incapacity row (types I, M, T) dated from the credit start to the
                            ' period's final date. The result is floored at zero.
                            DiasDescuento = mTRABAJADOR.DiasCalculoInfonavit
                            'conta faltas por faltas de asistencia
                            consulta = "(cve146='" & .Clave.Trim & "') and " & _
                                   "(fha194>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                   "(tipo IN ('F','O','P','R','S'))"
                            filas = gdtFALTAS.Select(consulta)
                            conta_faltas = filas.Length
                            'conta faltas por incapacidades
                            consulta = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and " & _
                                   "(FECHA>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                   "(tipo in ('I','M','T'))"
                            filas = gdtINCAPACIDADES.Select(consulta)
                            conta_faltas = conta_faltas + filas.Length

                            DiasDescuento = DiasDescuento - conta_faltas
                            If DiasDescuento <= 0 Then
                                DiasDescuento = 0
                            End If
                        Else
                            ' Non-proportional mode sums the DNOM, DVAC, DIASC, DPEND and SEPD
                            ' days, plus the extra day when FactorPago is 1.
                            DiasDescuento = (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total +
                                     mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total)
                            DiasDescuento = DiasDescuento + FactorPago
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted on or before 30/1/1998 express SBC in multiples of
                            ' the base unit. That multiple selects the range row whose lower bound
                            ' is below it and whose upper bound is at or above it, and
                            ' ValorCredito 20, 25 or 30 picks that row's percentage column. Other
                            ' values use ValorCredito itself. If no row matches, VRes stays 0.
                            If Not (oTrabajador.FechaOtorgamiento > CDate("30/1/1998")) Then

                                valor_UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                SBC = oTrabajador.SueldoIntegrado / (valor_UMA)

                                mCondiciones = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SBC & " AND Rango_superior >= " & SBC)
                                If mCondiciones.Length > 0 Then
                                    If oTrabajador.ValorCredito = 20 Then
                                        VRes = mCondiciones(0)("20%")
                                    ElseIf oTrabajador.ValorCredito = 25 Then
                                        VRes = mCondiciones(0)("25%")
                                    ElseIf oTrabajador.ValorCredito = 30 Then
                                        VRes = mCondiciones(0)("30%")
                                    Else
                                        VRes = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                VRes = mTRABAJADOR.ValorCredito
                            End If

                            ' The percentage applies to salary times days. Example: VRes 20,
                            ' SueldoIntegrado 400 and 15 days give 20 × 6000 / 100 = 1200.
                            mCOCEPTO.Total = (VRes * (mTRABAJADOR.SueldoIntegrado * DiasDescuento) / 100)

                            auxVrou = mTRABAJADOR.SueldoIntegrado * DiasB * (VRes / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount is prorated by day. Example: 3000 / 30 × 15
                            ' days = 1500.
                            mCOCEPTO.Total = mTRABAJADOR.ValorCredito / DiasB * DiasDescuento

                            auxVrou = mTRABAJADOR.ValorCredito

                            auxVrou = auxVrou / 30 * DiasB

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' The bimonthly amount is the factor times ValorCredito times 2,
                            ' spread over the period's Dias_Bim days. Example: factor 100,
                            ' ValorCredito 10, 61 days and 15 discount days give about 491.8. When
                            ' FactorSubcidio is not positive, the UMA or minimum wage takes the
                            ' factor's place.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim FactorMP
                                FactorMP = gPARAMS02.FactorSubcidio
                                mCOCEPTO.Total = (((FactorMP * mTRABAJADOR.ValorCredito) * 2) / oPeriodo.Dias_Bim) * DiasDescuento

                                auxVrou = FactorMP * mTRABAJADOR.ValorCredito

                                auxVrou = auxVrou / 30 * DiasB
                            Else
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mCOCEPTO.Total = UMA * mTRABAJADOR.ValorCredito * 2 / oPeriodo.Dias_Bim * DiasDescuento

                                auxVrou = UMA * mTRABAJADOR.ValorCredito
                                auxVrou = auxVrou / 30 * DiasB
                            End If
                        End If
                    End If
                Else
                    mCOCEPTO.Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; without capture the existing total is kept.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim oPeriodo As CLS_PERIODO = mPERIODO
                Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR

                If (mCONCEPTOS("56B").Capturado) Then
                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap1
                End If

                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

End Class
