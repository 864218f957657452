' Computes payroll concept amounts for one worker and one period. Every method reads and writes
' entries of a concept collection keyed by code strings such as "45A", "PGR1", "IMP1" and "51",
' using each entry's Total, Exento, Gravado, Cap1 to Cap3, Capturado and Reglamento values. The p_
' methods fill in one concept each, and most of them add their Total into "PGR1". The d_51 methods
' then read "PGR1" as their base and split the net of "IMP1" minus "CRED" between "51" and "51A",
' so the p_ methods must run before them. Each method catches its own exceptions and shows the
' message in a dialog, keeping whatever it had already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.ESTRUCTURAS

Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Prorates concept "45A" by the days counted in the period, with a rule chosen from the
    ''' worker's company, branch and category keys. If "45A" is captured, Cap1 is treated as a
    ''' monthly amount. If it isn't captured, only company "006" with category "C" gets a value,
    ''' which is a capped share of the daily wage. The result is always added to "PGR1" and made
    ''' fully Gravado.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim objColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim objColConceptosACUM As CLS_COLLECTION_CONCEPTOS
        ' Set to the number of calendar days in the month of the period's start date, for example
        ' 31 when the period starts in March. The non-"C" categories use it as the divisor for
        ' proration.
        Dim DiasMes As Double
        Dim DiasPeriodo As Double
        Dim DiasPeriodoAC As Double
        Dim DiasTOT As Double
        Dim SM As Double
        Dim MONTO As Double
        Dim objPeriodo As CLS_PERIODO
        Dim objTrabajador As CLS_TRABAJADORc
        Try
            objColConceptos = mCONCEPTOS
            objTrabajador = mTRABAJADOR
            objColConceptosACUM = mANUALES
            objPeriodo = mPERIODO
            ' Reset first, so that any company, branch or category that matches no rule below
            ' leaves "45A" at 0, and 0 is what gets added to "PGR1".
            objColConceptos.Item("45A").Total = 0

            ' Called on the worker before its company, branch and category keys are read below.
            objTrabajador.LoadKardexBasico()
            'DIAS DEL MES
            DiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(objPeriodo.FechaInicial), DateAndTime.Month(objPeriodo.FechaInicial))

            ' Days worked in this period are DVIG + DVAC + SEPD + DPEND, minus DAUS, plus DIASO.
            ' For example, 15 + 0 + 0 + 0 − 2 + 1 = 14 days.
            DiasPeriodo = objColConceptos.Item("DVIG").Total _
               + objColConceptos.Item("DVAC").Total _
               + objColConceptos.Item("SEPD").Total _
               + objColConceptos.Item("DPEND").Total
            'Incapa
            DiasPeriodo = DiasPeriodo - objColConceptos.Item("DAUS").Total

            'DIAS SOPS
            DiasPeriodo = DiasPeriodo + objColConceptos.Item("DIASO").Total

            'Dias ACUM
            DiasPeriodoAC = objColConceptosACUM.Item("DVIG").AcumuladoMensual _
                      + objColConceptosACUM.Item("DVAC").AcumuladoMensual _
                                      + objColConceptosACUM.Item("SEPD").AcumuladoMensual _
                      + objColConceptosACUM.Item("DPEND").AcumuladoMensual

            'Incapa
            DiasPeriodoAC = DiasPeriodoAC - objColConceptosACUM.Item("DAUS").AcumuladoMensual
            'DIAS SOPS
            DiasPeriodoAC = DiasPeriodoAC + objColConceptosACUM.Item("DIASO").AcumuladoMensual

            'Dias TOTALES
            DiasTOT = DiasPeriodo + DiasPeriodoAC

            SM = GetSalarioMinimo_(objTrabajador, objPeriodo)
            MONTO = SM * DiasPeriodo

            MONTO = Math.Round(MONTO, 0)

            'cdgo trabajador
            If objColConceptos.Item("45A").Capturado Then
                ' Companies "001" and "004": category "C" divides Cap1 by a fixed 30-day month,
                ' and any other category divides by the real days in the month. With Cap1 = 900
                ' and 15 days, "C" gives 900 / 30 × 15 = 450. In a 31-day month another category
                ' gives 900 / 31 × 15 ≈ 435.48.
                If objTrabajador.ClaveCompania.Trim = "001" Or objTrabajador.ClaveCompania.Trim = "004" Then
                    If objTrabajador.CategoriaFactor.Trim = "C" Then
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / 30) * DiasPeriodo)
                    Else
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / DiasMes) * DiasPeriodo)
                    End If
                End If

                ' Company "005" counts only for branches "005" and "012", which are checked in
                ' this block and the next. Other branches of "005" leave "45A" at 0.
                If objTrabajador.ClaveCompania.Trim = "005" And objTrabajador.ClaveSucursal.Trim = "005" Then
                    If objTrabajador.CategoriaFactor.Trim = "C" Then
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / 30) * DiasPeriodo)
                    Else
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / DiasMes) * DiasPeriodo)
                    End If
                End If

                If objTrabajador.ClaveCompania.Trim = "005" And objTrabajador.ClaveSucursal.Trim = "012" Then
                    If objTrabajador.CategoriaFactor.Trim = "C" Then
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / 30) * DiasPeriodo)
                    Else
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / DiasMes) * DiasPeriodo)
                    End If
                End If


                ' Companies "002" and "003" use the same 30-day versus calendar-month split as the
                ' blocks above.
                If objTrabajador.ClaveCompania.Trim = "002" Or objTrabajador.ClaveCompania.Trim = "003" Then
                    If objTrabajador.CategoriaFactor.Trim = "C" Then
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / 30) * DiasPeriodo)
                    Else
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / DiasMes) * DiasPeriodo)
                    End If
                End If


                ' For company "006" only category "S" is prorated by the calendar month, so a
                ' captured "45A" for a "006" worker in category "C" stays 0.
                If objTrabajador.ClaveCompania.Trim = "006" Then
                    If objTrabajador.CategoriaFactor.Trim = "S" Then
                        objColConceptos.Item("45A").Total = ((objColConceptos.Item("45A").Cap1 / DiasMes) * DiasPeriodo)
                    End If
                End If

            Else



                ' The uncaptured path gives 10% of the daily wage for each day, capped at the
                ' rounded daily minimum from gPARAMS02.SalarioMinimoDf times the days. With
                ' SueldoDiario 3000, 15 days and a minimum of 250, the share is 4500 and the cap
                ' is 3750, so "45A" becomes 3750. With SueldoDiario 500 the share of 750 stays
                ' below the cap and is kept.
                If objTrabajador.ClaveCompania.Trim = "006" Then
                    If objTrabajador.CategoriaFactor.Trim = "C" Then
                        SM = gPARAMS02.SalarioMinimoDf
                        MONTO = SM * DiasPeriodo
                        ' Math.Round with no mode rounds a .5 value to the nearest even whole
                        ' number, so 3750.5 becomes 3750.
                        MONTO = Math.Round(MONTO, 0)
                        objColConceptos.Item("45A").Total = objTrabajador.SueldoDiario * 0.1 * DiasPeriodo
                        If objColConceptos.Item("45A").Total > MONTO Then
                            objColConceptos.Item("45A").Total = MONTO
                        End If

                    End If
                End If


            End If
            ' Adds to "PGR1" instead of assigning it, so "PGR1" builds up across the p_ methods.
            ' Each call adds "45A" once more.
            objColConceptos.Item("PGR1").Total += objColConceptos.Item("45A").Total
            ' Exento is forced to 0, which makes Gravado equal to the whole Total.
            objColConceptos.Item("45A").Exento = 0
            objColConceptos.Item("45A").Gravado = objColConceptos.Item("45A").Total - objColConceptos.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when gPARAMS02.Subsidio_Incap is set. The first nonzero capture wins: Cap1 is a
    ''' day count paid at 40% of the daily wage, Cap2 is a day count paid at the full daily wage,
    ''' and Cap3 is a direct amount. With SueldoDiario 400 and Cap1 = 3, the Total is 400 × 0.4 × 3
    ''' = 480. If all three captures are 0, the Total keeps its earlier value.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim objTrabajador As CLS_TRABAJADORc
        Try
            objColConceptos = mCONCEPTOS
            objTrabajador = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap Then
                If objColConceptos.Item("46").Cap1 <> 0 Then
                    objColConceptos.Item("46").Total = objTrabajador.SueldoDiario * 0.4 * objColConceptos.Item("46").Cap1
                Else
                    If objColConceptos.Item("46").Cap2 <> 0 Then
                        objColConceptos.Item("46").Total = objTrabajador.SueldoDiario * objColConceptos.Item("46").Cap2
                    Else
                        If objColConceptos.Item("46").Cap3 <> 0 Then
                            objColConceptos.Item("46").Total = objColConceptos.Item("46").Cap3
                        End If
                    End If
                End If


                ' When the setting equals 1 the whole Total is Gravado and Exento is 0. Any other
                ' nonzero setting makes it fully Exento. Unlike the other p_ methods, "46" is not
                ' added to "PGR1" here.
                objColConceptos.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, objColConceptos.Item("46").Total)
                objColConceptos.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, objColConceptos.Item("46").Total, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into "50", in that order. If all three are
    ''' 0, the Total keeps its earlier value, and that value is still added to "PGR1" below.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Double
        Dim D As Double
        Dim DiasPeriodo As Integer
        Dim MONTO As Double
        Dim SM As Double
        Try
            objColConceptos = mCONCEPTOS

            If objColConceptos.Item("50").Cap1 <> 0 Then
                objColConceptos.Item("50").Total = objColConceptos.Item("50").Cap1
            Else
                If objColConceptos.Item("50").Cap2 <> 0 Then
                    objColConceptos.Item("50").Total = objColConceptos.Item("50").Cap2
                Else
                    If objColConceptos.Item("50").Cap3 <> 0 Then
                        objColConceptos.Item("50").Total = objColConceptos.Item("50").Cap3
                    End If
                End If
            End If

            ' Adds "50" to the "PGR1" base, then makes it fully Gravado by setting Exento to 0.
            objColConceptos.Item("PGR1").Total += objColConceptos.Item("50").Total
            objColConceptos.Item("50").Exento = 0
            objColConceptos.Item("50").Gravado = objColConceptos.Item("50").Total - objColConceptos.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture precedence as p_50: Cap1, then Cap2, then Cap3. An all-zero capture
    ''' keeps the prior Total, and that Total is still added to "PGR1" as fully Gravado.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim objColConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            objColConceptos = mCONCEPTOS

            If objColConceptos.Item("56B").Cap1 <> 0 Then
                objColConceptos.Item("56B").Total = objColConceptos.Item("56B").Cap1
            Else
                If objColConceptos.Item("56B").Cap2 <> 0 Then
                    objColConceptos.Item("56B").Total = objColConceptos.Item("56B").Cap2
                Else
                    If objColConceptos.Item("56B").Cap3 <> 0 Then
                        objColConceptos.Item("56B").Total = objColConceptos.Item("56B").Cap3
                    End If
                End If
            End If

            objColConceptos.Item("PGR1").Total += objColConceptos.Item("56B").Total
            objColConceptos.Item("56B").Exento = 0
            objColConceptos.Item("56B").Gravado = objColConceptos.Item("56B").Total - objColConceptos.Item("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "51B" as the extra amount from concepts "08A", "31" and "31A" whose Reglamento is
    ''' 86. Each one is turned into a monthly slice, the table result on salary plus slice is
    ''' compared with the result on salary alone, and the effective rate of that difference is
    ''' applied to the whole concept amount. A captured "51B" bypasses all of this and uses Cap1.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasMes As Integer
        Dim SueldoQ As Double
        Dim IMP1_ As New CLS_IMPUESTOS
        Dim IMP1New_ As New CLS_IMPUESTOS
        Dim DifIsr_ As New CLS_IMPUESTOS
        Dim ISPT As Double
        Dim ISPT2 As Double
        Dim Sueldo As Double
        Dim Isptmes As Double
        Dim IsptGral As Double
        Dim base As Double
        Dim TotalPeriodo As Double
        Dim TotalPeriodo2 As Double
        Try

            objColConceptos = mCONCEPTOS

            DiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            ' The monthly salary is always taken as 30 times the daily wage, whatever the month's
            ' real length.
            Sueldo = ((mTRABAJADOR.SueldoDiario) * 30)

            Isptmes = 0
            IsptGral = 0
            'Reglamento 113
            IMP1_.CalculoReglamento113_(Sueldo)
            'Reglamento 113

            If objColConceptos.Item("51B").Capturado Then
                objColConceptos.Item("51B").Total = objColConceptos.Item("51B").Cap1
            Else

                If objColConceptos.Item("08A").Reglamento = 86 Then
                    base = objColConceptos.Item("08A").Total
                    ' Spreads the annual amount to a month using 30.4 / 365. For example, a base
                    ' of 36500 gives 36500 / 365 × 30.4 = 3040.
                    TotalPeriodo = ((base / 365) * 30.4)
                    TotalPeriodo2 = (Sueldo + TotalPeriodo)
                    IMP1New_.CalculoReglamento113_(TotalPeriodo2)
                    ' The difference is the added result caused by the monthly slice. Dividing it
                    ' by the slice gives a rate, and the rate times the full base gives that
                    ' concept's share. If salary 9000 plus 3040 yields 400 more than salary alone,
                    ' the rate is 400 / 3040 ≈ 0.1316, and 36500 × 0.1316 ≈ 4802.6.
                    ISPT = (IMP1New_.ISPT - IMP1_.ISPT)

                    ' A zero slice, which comes from a zero base, would divide by zero, so that
                    ' concept adds nothing.
                    If TotalPeriodo <> 0 Then
                        ISPT2 = (ISPT / TotalPeriodo)
                        IsptGral = (base * ISPT2)
                    Else
                        IsptGral = 0
                    End If

                Else
                    IsptGral = 0
                End If
                ' For "31" only the part above "EX31" counts as base. IMP1New_ is reused, and its
                ' ISPT is read right after each recalculation.
                If objColConceptos.Item("31").Reglamento = 86 Then
                    base = (objColConceptos.Item("31").Total - objColConceptos.Item("EX31").Total)
                    TotalPeriodo = ((base / 365) * 30.4)
                    TotalPeriodo2 = (Sueldo + TotalPeriodo)
                    IMP1New_.CalculoReglamento113_(TotalPeriodo2)
                    ISPT = (IMP1New_.ISPT - IMP1_.ISPT)
                    If TotalPeriodo <> 0 Then
                        ISPT2 = (ISPT / TotalPeriodo)
                        Isptmes += (base * ISPT2)
                    Else
                        Isptmes += 0
                    End If
                Else
                    Isptmes += 0
                End If
                If objColConceptos.Item("31A").Reglamento = 86 Then
                    base = (objColConceptos.Item("31A").Total)
                    TotalPeriodo = ((base / 365) * 30.4)
                    TotalPeriodo2 = (Sueldo + TotalPeriodo)
                    IMP1New_.CalculoReglamento113_(TotalPeriodo2)
                    ISPT = (IMP1New_.ISPT - IMP1_.ISPT)
                    If TotalPeriodo <> 0 Then
                        ISPT2 = (ISPT / TotalPeriodo)
                        Isptmes += (base * ISPT2)
                    Else
                        Isptmes += 0
                    End If
                Else
                    Isptmes += 0
                End If

                ' "08A" supplies IsptGral, and "31" and "31A" add into Isptmes. A negative sum is
                ' floored at 0.
                objColConceptos.Item("51B").Total = (Isptmes + IsptGral)
                If objColConceptos.Item("51B").Total < 0 Then
                    objColConceptos.Item("51B").Total = 0
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the "PGR1" base and looks up "IMP1" and "CRED" by name in the period's Tabla_Ispt.
    ''' When the base is 0 or less, both are stored as 0. The net value is then split between "51"
    ''' and "51A", and captured values override it.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim objPeriodo As CLS_PERIODO

        Dim IMPUESTO As Double
        Dim credito As Double
        Dim totalractual As Double
        Dim base As Double

        Dim NewObjTrabajador As CLS_TRABAJADORc


        Try

            NewObjTrabajador = mTRABAJADOR

            objColConceptos = mCONCEPTOS

            '*************************************************************************************************************

            objPeriodo = mPERIODO

            base = objColConceptos.Item("PGR1").Total
            IMPUESTO = 0
            credito = 0
            '*************************************************************************************************************
            If base > 0 Then
                'MISMO CALCULO PARA EL MES 
                IMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, base)
                credito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, base)
            End If

            objColConceptos.Item("IMP1").Total = IMPUESTO
            objColConceptos.Item("CRED").Total = credito

            ' A positive net goes to "51" and clears "51A". A negative net is stored as a negative
            ' value in "51A" and clears "51". A net of exactly 0 writes neither, so both keep
            ' their earlier values.
            totalractual = objColConceptos.Item("IMP1").Total - objColConceptos.Item("CRED").Total

            If totalractual > 0 Then
                objColConceptos.Item("51").Total = totalractual
                objColConceptos.Item("51A").Total = 0
            ElseIf totalractual < 0 Then
                objColConceptos.Item("51").Total = 0
                objColConceptos.Item("51A").Total = totalractual
            End If


            '****************************************************************************************************************

            '****************************************************************************************************************
            If objColConceptos.Item("51").Capturado Then
                ' A captured "51" clears "51A" and takes the first nonzero of Cap1, Cap2 and Cap3.
                ' If all three are 0, "51" keeps the computed value.
                objColConceptos.Item("51A").Total = 0

                If objColConceptos.Item("51").Cap1 <> 0 Then
                    objColConceptos.Item("51").Total = objColConceptos.Item("51").Cap1
                ElseIf objColConceptos.Item("51").Cap2 <> 0 Then
                    objColConceptos.Item("51").Total = objColConceptos.Item("51").Cap2
                ElseIf objColConceptos.Item("51").Cap3 <> 0 Then
                    objColConceptos.Item("51").Total = objColConceptos.Item("51").Cap3
                End If

            End If

            '****************************************************************************************************************
            '****************************************************************************************************************
            If objColConceptos.Item("51A").Capturado Then
                ' "51A" is checked after "51", so when both are captured "51A" wins and "51" ends
                ' at 0.
                objColConceptos.Item("51").Total = 0

                If objColConceptos.Item("51A").Cap1 <> 0 Then
                    objColConceptos.Item("51A").Total = objColConceptos.Item("51A").Cap1
                ElseIf objColConceptos.Item("51A").Cap2 <> 0 Then
                    objColConceptos.Item("51A").Total = objColConceptos.Item("51A").Cap2
                ElseIf objColConceptos.Item("51A").Cap3 <> 0 Then
                    objColConceptos.Item("51A").Total = objColConceptos.Item("51A").Cap3
                End If

            End If


        Catch ex As Exception
            ' The message includes the worker's key so the failing record can be found.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & NewObjTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes "IMP1" and "CRED" from a monthly bracket table in one of two ways. At month end it
    ''' uses the actual month-to-date "PGR1" and subtracts the amounts already accumulated. In other
    ''' periods it projects "PGR1" to a month of gPARAMS02.DiasProyecta days and prorates the result
    ''' back to this period's days. The net is then split into "51" and "51A".
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim objColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim objColConceptosACUM As CLS_COLLECTION_CONCEPTOS

        Dim TOTAL_DIAS_PERIODO As Double

        Dim DiasPeriodo As Double
        Dim DiasPeriodoAC As Double
        Dim DiasTOT As Double


        Dim ISPTANTERIOR As Double
        Dim ISPT As Double

        Dim DiasMes As Double

        Dim rtable As System.Data.DataTable
        Dim LIMITE_INFERIOR As Double
        Dim CUOTA_FIJA As Double
        Dim PORCENTAJE_EXCEDENTE As Double
        Dim TABLA_M_cred As Double

        Dim TABLA_BASE_GRAV As Double

        Dim total As Double


        Dim SUBSIDIO As Double

        Dim SUELDO As Double
        Dim credito As Double
        Dim resultado As Double


        Dim objTabla113 As CLS_TABLAS_IMPUESTOS
        Dim objTabla114 As CLS_TABLAS_IMPUESTOS
        Dim objTabla115 As CLS_TABLAS_IMPUESTOS

        Dim objPeriodo As CLS_PERIODO

        Dim NewObjTrabajador As CLS_TRABAJADORc

        Try

            NewObjTrabajador = mTRABAJADOR

            objColConceptos = mCONCEPTOS
            objPeriodo = mPERIODO
            objColConceptosACUM = mANUALES

            '*************************************************************************************************************
            DiasMes = gPARAMS02.DiasProyecta

            ' This day count adds DIASC and does not add DIASO, unlike p_45A. DAUS is subtracted.
            DiasPeriodo = objColConceptos.Item("DVIG").Total _
                + objColConceptos.Item("SEPD").Total _
                + objColConceptos.Item("DPEND").Total _
                + objColConceptos.Item("DVAC").Total _
                + objColConceptos.Item("DIASC").Total

            DiasPeriodo = DiasPeriodo - objColConceptos.Item("DAUS").Total

            'Dias Acumulados 
            DiasPeriodoAC = objColConceptosACUM.Item("DVIG").AcumuladoMensual _
                + objColConceptosACUM.Item("SEPD").AcumuladoMensual _
                + objColConceptosACUM.Item("DPEND").AcumuladoMensual _
                + objColConceptosACUM.Item("DVAC").AcumuladoMensual _
                + objColConceptosACUM.Item("DIASC").AcumuladoMensual

            'Incapa
            DiasPeriodoAC = DiasPeriodoAC - objColConceptosACUM.Item("DAUS").AcumuladoMensual

            ' Dias Totales
            DiasTOT = DiasPeriodo + DiasPeriodoAC
            '*************************************************************************************************************
            If objColConceptos.Item("PGR1").Total > 0 Then
                ' At month end the base is accumulated "PGR1" plus the current one. Otherwise the
                ' base is the previous "PGR1" stored on the worker plus the current one, divided
                ' by the total days and multiplied by DiasMes. For example, (5000 + 5000) / 30 ×
                ' 30.4 ≈ 10133.33. A period with no positive days gets a base of 0.
                If objPeriodo.IsMesFin Then
                    TOTAL_DIAS_PERIODO = IIf(DiasPeriodo > 0, objColConceptosACUM.Item("PGR1").AcumuladoMensual + objColConceptos.Item("PGR1").Total, 0)
                Else
                    TOTAL_DIAS_PERIODO = IIf(DiasPeriodo > 0, ((((NewObjTrabajador.PGR1_anterior + objColConceptos.Item("PGR1").Total)) / DiasTOT) * DiasMes), 0)
                End If


                ' A nonzero capture, checked in the order Cap1, Cap2, Cap3, replaces both the
                ' "PGR1" Total and the base used for the tables.
                If objColConceptos.Item("PGR1").Cap1 <> 0 Then
                    objColConceptos.Item("PGR1").Total = objColConceptos.Item("PGR1").Cap1
                    TOTAL_DIAS_PERIODO = objColConceptos.Item("PGR1").Total
                Else
                    If objColConceptos.Item("PGR1").Cap2 <> 0 Then
                        objColConceptos.Item("PGR1").Total = objColConceptos.Item("PGR1").Cap2
                        TOTAL_DIAS_PERIODO = objColConceptos.Item("PGR1").Total
                    Else
                        If objColConceptos.Item("PGR1").Cap3 <> 0 Then
                            objColConceptos.Item("PGR1").Total = objColConceptos.Item("PGR1").Cap3
                            TOTAL_DIAS_PERIODO = objColConceptos.Item("PGR1").Total
                        End If
                    End If
                End If


                ' Each table lookup is given the base and returns the bracket that matches it.
                objTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TOTAL_DIAS_PERIODO)
                objTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TOTAL_DIAS_PERIODO)
                objTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TOTAL_DIAS_PERIODO)


                TABLA_M_cred = objTabla113.LimiteInferior
                CUOTA_FIJA = objTabla113.CuotaFija
                PORCENTAJE_EXCEDENTE = (objTabla113.Excedente / 100)


                ' Bracket formula: (base − lower limit) × percentage / 100 + fixed quota. A base
                ' of 10000 with a lower limit of 8000, 10% and a quota of 500 gives 700.
                total = (TOTAL_DIAS_PERIODO - TABLA_M_cred) * PORCENTAJE_EXCEDENTE + CUOTA_FIJA

                ' At month end the "IMP1" already accumulated this month is subtracted. Otherwise
                ' the monthly figure is scaled to this period, for example 700 / 30.4 × 15 ≈
                ' 345.39.
                If objPeriodo.IsMesFin Then
                    total = total - objColConceptosACUM.Item("IMP1").AcumuladoMensual
                Else
                    total = (total / DiasMes) * DiasPeriodo
                End If

                objColConceptos.Item("IMP1").Total = total
                ' A captured "IMP1" replaces the computed value with Cap1.
                If objColConceptos.Item("IMP1").Capturado Then objColConceptos.Item("IMP1").Total = objColConceptos.Item("IMP1").Cap1

                objColConceptos.Item("SUBS").Total = 0


                ' "CRED" starts from the fixed quota of the 115 table. At month end the
                ' accumulated "CRED" is subtracted and the rest is prorated by the period's Dias.
                ' Otherwise it is prorated by DiasMes.
                resultado = objTabla115.CuotaFija

                If objPeriodo.IsMesFin Then
                    resultado = resultado - objColConceptosACUM.Item("CRED").AcumuladoMensual
                    resultado = resultado / objPeriodo.Dias * DiasPeriodo
                Else
                    resultado = (resultado / DiasMes) * DiasPeriodo
                End If

                objColConceptos.Item("CRED").Total = resultado
                If objColConceptos.Item("CRED").Capturado Then objColConceptos.Item("CRED").Total = objColConceptos.Item("CRED").Cap1
            Else

                ' With no positive "PGR1", "IMP1", "SUBS" and "CRED" are all zeroed.
                objColConceptos.Item("IMP1").Total = 0
                objColConceptos.Item("SUBS").Total = 0
                objColConceptos.Item("CRED").Total = 0

            End If

            '*************************************************************************************************************

            ISPT = objColConceptos.Item("IMP1").Total - objColConceptos.Item("CRED").Total

            ' A positive net goes to "51" and a negative one goes to "51A" as a negative value. An
            ' exact 0 leaves both as they were.
            If ISPT > 0 Then
                objColConceptos.Item("51").Total = ISPT
                objColConceptos.Item("51A").Total = 0
            ElseIf ISPT < 0 Then
                objColConceptos.Item("51").Total = 0
                objColConceptos.Item("51A").Total = ISPT
            End If

            ' Unlike the other variants, this one uses only Cap1 for a captured "51" or "51A",
            ' even when Cap1 is 0.
            If objColConceptos.Item("51").Capturado Then


                objColConceptos.Item("51").Total = objColConceptos.Item("51").Cap1
                objColConceptos.Item("51A").Total = 0

            End If

            ' Checked last, so a captured "51A" wins over a captured "51".
            If objColConceptos.Item("51A").Capturado Then


                objColConceptos.Item("51").Total = 0
                objColConceptos.Item("51A").Total = objColConceptos.Item("51A").Cap1

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & NewObjTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month from the remaining periods. The month's tax is computed from the bracket
    ''' table, amounts already accumulated are removed, and what remains is spread evenly over the
    ''' periods left in the month. The net is then split into "51" and "51A", with captured
    ''' overrides.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim objColConceptos As CLS_COLLECTION_CONCEPTOS
        Dim objColConceptosACUM As CLS_COLLECTION_CONCEPTOS

        Dim total As Double
        Dim CREDITO As Double
        Dim resultado As Double


        Dim objTabla113 As CLS_TABLAS_IMPUESTOS
        Dim objTabla114 As CLS_TABLAS_IMPUESTOS
        Dim objTabla115 As CLS_TABLAS_IMPUESTOS

        Dim TABLA_BASE_GRAV As Double

        Dim objPeriodo As CLS_PERIODO
        Dim cant_periodos As Integer
        Dim cuota_fija As Double
        Dim limite_inferior As Double
        Dim porcentaje_exc As Double

        Dim NewObjTrabajador As CLS_TRABAJADORc

        Try

            NewObjTrabajador = mTRABAJADOR

            objColConceptos = mCONCEPTOS
            objPeriodo = mPERIODO
            objColConceptosACUM = mANUALES

            ' Counts the periods left in the month including this one. With SecuenciasMes 4 and
            ' SecuenciaActual 2 the count is 3. Zero or negative counts become 1, which also keeps
            ' the divisions below from being by 0.
            cant_periodos = objPeriodo.SecuenciasMes - objPeriodo.SecuenciaActual + 1

            If cant_periodos <= 0 Then cant_periodos = 1


            ' A captured "PGR1" Cap1 is used as the monthly base as it stands, with no projection.
            ' Otherwise the base is current "PGR1" × remaining periods + accumulated "PGR1". For
            ' example, 5000 × 3 + 5000 = 20000.
            If objColConceptos.Item("PGR1").Capturado Then
                objColConceptos.Item("PGR1").Total = objColConceptos.Item("PGR1").Cap1
                TABLA_BASE_GRAV = objColConceptos.Item("PGR1").Total
            Else
                TABLA_BASE_GRAV = (objColConceptos.Item("PGR1").Total * cant_periodos) + objColConceptosACUM.Item("PGR1").AcumuladoMensual
            End If

            ' Checks the "PGR1" Total after any capture, so a captured Cap1 of 0 or less takes the
            ' zeroing path.
            If objColConceptos.Item("PGR1").Total > 0 Then


                objTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TABLA_BASE_GRAV)
                objTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TABLA_BASE_GRAV)
                objTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TABLA_BASE_GRAV)


                ' The computed month tax minus the accumulated "IMP1" is what remains for the rest
                ' of the month. For example, 2500 − 500 = 2000, which becomes 666.67 per period
                ' after the division below.
                If objColConceptos.Item("IMP1").Capturado Then
                    objColConceptos.Item("IMP1").Total = objColConceptos.Item("IMP1").Cap1
                Else
                    limite_inferior = objTabla113.LimiteInferior
                    cuota_fija = objTabla113.CuotaFija
                    porcentaje_exc = (objTabla113.Excedente / 100)
                    total = (TABLA_BASE_GRAV - limite_inferior) * porcentaje_exc + cuota_fija


                    objColConceptos.Item("IMP1").Total = total - objColConceptosACUM.Item("IMP1").AcumuladoMensual

                End If

                ' "CRED" follows the same rule: the fixed quota of the 115 table minus the "CRED"
                ' already accumulated this month.
                If objColConceptos.Item("CRED").Capturado Then
                    objColConceptos.Item("CRED").Total = objColConceptos.Item("CRED").Cap1
                Else

                    CREDITO = objTabla115.CuotaFija
                    objColConceptos.Item("CRED").Total = CREDITO - objColConceptosACUM.Item("CRED").AcumuladoMensual
                End If

                ' Entre el factor de % resultante
                objColConceptos.Item("IMP1").Total = objColConceptos.Item("IMP1").Total / cant_periodos


                ' Both "IMP1" and "CRED" are divided by the remaining periods, and this includes
                ' values taken from Cap1.
                objColConceptos.Item("CRED").Total = objColConceptos.Item("CRED").Total / cant_periodos
            Else
                ' With no positive "PGR1", "IMP1", "CRED" and "SUBS" are zeroed, so the net below
                ' is 0.
                objColConceptos.Item("IMP1").Total = 0
                objColConceptos.Item("CRED").Total = 0
                objColConceptos.Item("SUBS").Total = 0

            End If

            ' A positive net goes to "51" and a negative one goes to "51A" as a negative value. An
            ' exact 0 leaves both untouched.
            resultado = objColConceptos.Item("IMP1").Total - objColConceptos.Item("CRED").Total

            If resultado > 0 Then
                objColConceptos.Item("51").Total = resultado
                objColConceptos.Item("51A").Total = 0
            ElseIf resultado < 0 Then
                objColConceptos.Item("51").Total = 0
                objColConceptos.Item("51A").Total = resultado
            End If

            ' A captured "51" takes the first nonzero of Cap1, Cap2 and Cap3, keeping the computed
            ' value if all three are 0, and then clears "51A".
            If objColConceptos.Item("51").Capturado Then

                If objColConceptos.Item("51").Cap1 <> 0 Then
                    objColConceptos.Item("51").Total = objColConceptos.Item("51").Cap1
                ElseIf objColConceptos.Item("51").Cap2 <> 0 Then
                    objColConceptos.Item("51").Total = objColConceptos.Item("51").Cap2
                ElseIf objColConceptos.Item("51").Cap3 <> 0 Then
                    objColConceptos.Item("51").Total = objColConceptos.Item("51").Cap3
                End If

                objColConceptos.Item("51A").Total = 0

            End If

            ' "51A" is handled after "51", so when both are captured "51A" is kept and "51" ends
            ' at 0.
            If objColConceptos.Item("51A").Capturado Then

                If objColConceptos.Item("51A").Cap1 <> 0 Then
                    objColConceptos.Item("51A").Total = objColConceptos.Item("51A").Cap1
                ElseIf objColConceptos.Item("51A").Cap2 <> 0 Then
                    objColConceptos.Item("51A").Total = objColConceptos.Item("51A").Cap2
                ElseIf objColConceptos.Item("51A").Cap3 <> 0 Then
                    objColConceptos.Item("51A").Total = objColConceptos.Item("51A").Cap3
                End If

                objColConceptos.Item("51").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & NewObjTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
