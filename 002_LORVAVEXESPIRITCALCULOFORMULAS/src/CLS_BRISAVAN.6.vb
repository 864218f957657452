' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a shared concept collection keyed by codes such as "68", "DVIG", "TOTA" or "DEDU". Each routine
' takes captured values (the Capturado flag and Cap1 to Cap3), worker and period data, global
' parameters or the integration table, and stores results in an entry's Total, Exento or Gravado;
' none returns a value. Many routines read totals that others write, so call order matters. DIAS
' feeds DVIG; captured absence and disability days reduce DVIG; the provisions and SAR read those
' day counts; and the adjustment and rounding routines move fractions of TOTA or CHEQ into DEDU.
' Every routine catches any exception, shows its name and message in a message box and returns,
' keeping whatever writes already happened.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.DATOS


Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured non-zero Cap1 becomes the total of both "68" and "45". A captured entry whose
    ''' Cap1 is zero changes nothing. An uncaptured "68" copies the current "45" total, so "45" must
    ''' be computed before this runs.
    ''' </summary>
    Public Overridable Function d_68_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CLS_COLLECTION_CONCEPTOS("68").Capturado Then
                If CLS_COLLECTION_CONCEPTOS("68").Cap1 <> 0 Then
                    CLS_COLLECTION_CONCEPTOS("68").Total = CLS_COLLECTION_CONCEPTOS("68").Cap1
                    CLS_COLLECTION_CONCEPTOS("45").Total = CLS_COLLECTION_CONCEPTOS("68").Cap1



                End If
            Else
                CLS_COLLECTION_CONCEPTOS("68").Total = CLS_COLLECTION_CONCEPTOS("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 as the total of "68". For example, Cap1 = 0,
    ''' Cap2 = 150 and Cap3 = 80 give 150. When all three are zero the Total keeps whatever value it
    ''' already had. The Capturado flag is not consulted. This routine writes the same "68" entry as
    ''' the routine above.
    ''' </summary>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            'aqui obtengo las formulas creadas en la tabla de colciones
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("68").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("68").Total = CLS_COLLECTION_CONCEPTOS("68").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("68").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("68").Total = CLS_COLLECTION_CONCEPTOS("68").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("68").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("68").Total = CLS_COLLECTION_CONCEPTOS("68").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same first-non-zero rule (Cap1, then Cap2, then Cap3) to concept "69". When all
    ''' three are zero the existing total is left as is.
    ''' </summary>
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            'aqui obtengo las formulas creadas en la tabla de colciones
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("69").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("69").Total = CLS_COLLECTION_CONCEPTOS("69").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("69").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("69").Total = CLS_COLLECTION_CONCEPTOS("69").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("69").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("69").Total = CLS_COLLECTION_CONCEPTOS("69").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does the same as the routine above on the same "69" entry, so whichever of the two runs
    ''' produces an identical total.
    ''' </summary>
    Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            'aqui obtengo las formulas creadas en la tabla de colciones
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("69").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("69").Total = CLS_COLLECTION_CONCEPTOS("69").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("69").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("69").Total = CLS_COLLECTION_CONCEPTOS("69").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("69").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("69").Total = CLS_COLLECTION_CONCEPTOS("69").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Acts only when "70" is marked as captured: the total becomes Cap1, or 0 when Cap1 is zero.
    ''' An uncaptured entry keeps its prior total. The saldos collection argument is not read.
    ''' </summary>
    Public Function d_70_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CLS_COLLECTION_CONCEPTOS("70").Capturado Then
                If CLS_COLLECTION_CONCEPTOS("70").Cap1 <> 0 Then
                    CLS_COLLECTION_CONCEPTOS("70").Total = CLS_COLLECTION_CONCEPTOS("70").Cap1

                Else
                    CLS_COLLECTION_CONCEPTOS("70").Total = 0

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_70_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured "72" takes Cap1 directly, even when it is zero.
    ''' </summary>
    Public Function d_72_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Concepto As CLS_CONCEPTO
        Dim mPERI As CLS_PERIODO
        Dim mTRABA As CLS_TRABAJADORc
        Dim TOTALPERCEPCIONES As Double


        Try
            mTRABA = mTRABAJADOR
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mPERI = mPERIODO
            Concepto = mCONCEPTOS.Item("72")
            'aqui obtengo las formulas creadas en la tabla de colciones
            If CLS_COLLECTION_CONCEPTOS("72").Capturado Then
                CLS_COLLECTION_CONCEPTOS("72").Total = CLS_COLLECTION_CONCEPTOS("72").Cap1
            Else
                ' The worker's basic kardex is loaded before the calculation, which receives
                ' company, worker, payroll type and period keys.
                mTRABA.LoadKardexBasico()
                ' Passes the current totals of "PERC", "51", "51A" and "52" plus five zero
                ' amounts, so those concepts must already be calculated.
                CLS_COLLECTION_CONCEPTOS("72").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABA.ClaveCompania, mTRABA.Clave, mPERI.TipoNomina, mPERI.Clave, CLS_COLLECTION_CONCEPTOS("PERC").Total, CLS_COLLECTION_CONCEPTOS("51").Total, CLS_COLLECTION_CONCEPTOS("51A").Total, CLS_COLLECTION_CONCEPTOS("52").Total, 0, 0, 0, 0, 0)

            End If
        Catch ex As Exception
            MessageBox.Show("d_72_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-non-zero rule (Cap1, Cap2, Cap3) to concept "73", leaving the total
    ''' untouched when all three are zero.
    ''' </summary>
    Public Function d_73_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CLS_COLLECTION_CONCEPTOS("73").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("73").Total = CLS_COLLECTION_CONCEPTOS("73").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("73").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("73").Total = CLS_COLLECTION_CONCEPTOS("73").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("73").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("73").Total = CLS_COLLECTION_CONCEPTOS("73").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_73_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-non-zero capture rule to concept "74". When no capture is non-zero, the
    ''' previous total survives.
    ''' </summary>
    Function d_74_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            'aqui obtengo las formulas creadas en la tabla de colciones
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("74").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("74").Total = CLS_COLLECTION_CONCEPTOS("74").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("74").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("74").Total = CLS_COLLECTION_CONCEPTOS("74").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("74").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("74").Total = CLS_COLLECTION_CONCEPTOS("74").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_74_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the first-non-zero capture rule to concept "75". When no capture is non-zero, the
    ''' previous total survives.
    ''' </summary>
    Function d_75_AJUSTE_CRED_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            'aqui obtengo las formulas creadas en la tabla de colciones
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("75").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("75").Total = CLS_COLLECTION_CONCEPTOS("75").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("75").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("75").Total = CLS_COLLECTION_CONCEPTOS("75").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("75").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("75").Total = CLS_COLLECTION_CONCEPTOS("75").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_75_AJUSTE_CRED_SALARIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the first-non-zero capture rule to concept "76". When no capture is non-zero, the
    ''' previous total survives.
    ''' </summary>
    Function d_76_SEGURO_VIDA_ZURICH_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            'aqui obtengo las formulas creadas en la tabla de colciones
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("76").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("76").Total = CLS_COLLECTION_CONCEPTOS("76").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("76").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("76").Total = CLS_COLLECTION_CONCEPTOS("76").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("76").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("76").Total = CLS_COLLECTION_CONCEPTOS("76").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_76_SEGURO_VIDA_ZURICH_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the first-non-zero capture rule to concept "77". When no capture is non-zero, the
    ''' previous total survives.
    ''' </summary>
    Function d_77_GASTOS_FUNERARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            'aqui obtengo las formulas creadas en la tabla de colciones
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("77").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("77").Total = CLS_COLLECTION_CONCEPTOS("77").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("77").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("77").Total = CLS_COLLECTION_CONCEPTOS("77").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("77").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("77").Total = CLS_COLLECTION_CONCEPTOS("77").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_77_GASTOS_FUNERARIOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the first-non-zero capture rule to concept "80". When no capture is non-zero, the
    ''' previous total survives.
    ''' </summary>
    Function d_80_FINIQUITOS_PAGADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            'aqui obtengo las formulas creadas en la tabla de colciones
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("80").Cap1 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("80").Total = CLS_COLLECTION_CONCEPTOS("80").Cap1
            ElseIf CLS_COLLECTION_CONCEPTOS("80").Cap2 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("80").Total = CLS_COLLECTION_CONCEPTOS("80").Cap2
            ElseIf CLS_COLLECTION_CONCEPTOS("80").Cap3 <> 0 Then
                CLS_COLLECTION_CONCEPTOS("80").Total = CLS_COLLECTION_CONCEPTOS("80").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_80_FINIQUITOS_PAGADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the worker's carried-over adjustment to the net amount (TOTA for cash payment, CHEQ
    ''' otherwise) and truncates toward zero. The net keeps the integer part, while the fraction
    ''' goes to AJUS and is added to DEDU.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim entera As Integer
        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Trimming and upper-casing makes the cash test ignore case and surrounding spaces.
            ' Any other payment type takes the CHEQ branch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' For example, TOTA 1234.56 plus an adjustment of 0.30 gives 1234.86, which
                ' truncates to 1234. A negative sum such as -5.7 truncates to -5. Sums outside the
                ' Int32 range make Convert.ToInt32 throw.
                entera = Convert.ToInt32(Decimal.Truncate(CLS_COLLECTION_CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                ' Continuing the example, AJUS = 1234.86 - 1234 = 0.86, so the fraction is kept as
                ' an adjustment rather than lost.
                CLS_COLLECTION_CONCEPTOS("AJUS").Total = CLS_COLLECTION_CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - entera
                CLS_COLLECTION_CONCEPTOS("TOTA").Total = entera

                ' Adding AJUS to DEDU balances the amount removed from TOTA.
                CLS_COLLECTION_CONCEPTOS("DEDU").Total += CLS_COLLECTION_CONCEPTOS("AJUS").Total
            Else
                ' Same steps applied to CHEQ for non-cash payment.
                entera = Convert.ToInt32(Decimal.Truncate(CLS_COLLECTION_CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                CLS_COLLECTION_CONCEPTOS("AJUS").Total = CLS_COLLECTION_CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - entera
                CLS_COLLECTION_CONCEPTOS("CHEQ").Total = entera

                CLS_COLLECTION_CONCEPTOS("DEDU").Total += CLS_COLLECTION_CONCEPTOS("AJUS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net (TOTA for cash, CHEQ otherwise) to a whole unit. The difference, rounded to
    ''' two decimals, goes to REDO and is added to DEDU. It can be negative when the net is rounded
    ''' up.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim redondeo As Double
        Dim entera As Double
        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                ' Math.Round with no mode uses round-half-to-even, so 1234.5 becomes 1234 but
                ' 1235.5 becomes 1236.
                entera = Math.Round(CLS_COLLECTION_CONCEPTOS("TOTA").Total, 0)
                ' For example, 1234.56 rounds to 1235, leaving -0.44. That reduces DEDU by 0.44
                ' while the net rises by 0.44.
                redondeo = CLS_COLLECTION_CONCEPTOS("TOTA").Total - entera
                ' The second rounding trims floating-point noise from the subtraction, so REDO
                ' holds a clean two-decimal figure.
                redondeo = Math.Round(redondeo, 2)
                CLS_COLLECTION_CONCEPTOS("REDO").Total = redondeo

                CLS_COLLECTION_CONCEPTOS("TOTA").Total = entera

                CLS_COLLECTION_CONCEPTOS("DEDU").Total += CLS_COLLECTION_CONCEPTOS("REDO").Total
            Else

                ' The cheque branch follows the same steps as the cash branch, using CHEQ instead
                ' of TOTA.
                entera = Math.Round(CLS_COLLECTION_CONCEPTOS("CHEQ").Total, 0)
                redondeo = CLS_COLLECTION_CONCEPTOS("CHEQ").Total - entera

                redondeo = Math.Round(redondeo, 2)
                CLS_COLLECTION_CONCEPTOS("REDO").Total = redondeo
                CLS_COLLECTION_CONCEPTOS("CHEQ").Total = entera

                CLS_COLLECTION_CONCEPTOS("DEDU").Total += CLS_COLLECTION_CONCEPTOS("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums the configured social-welfare concepts into "49" and caps the exempt part at the
    ''' minimum wage times the days counted. The exempt part goes to EX49 and EXEN, and the excess
    ''' goes to PGR1 and to 49's Gravado.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS, o
        Dim mDIAS As Integer
        Dim mTOTALMEN As Double, mTOTALMEN3 As Double, mVALORMINIMO As Double
        Dim mPERI As CLS_PERIODO
        Dim mTRABA As CLS_TRABAJADORc
        Try
            mTRABA = mTRABAJADOR
            mPERI = mPERIODO
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' DVIG, DIAS and DPEND must already be calculated. Their sum is stored in an Integer,
            ' so a fractional total is rounded on assignment.
            mDIAS = CLS_COLLECTION_CONCEPTOS("DVIG").Total + CLS_COLLECTION_CONCEPTOS("DIAS").Total + CLS_COLLECTION_CONCEPTOS("DPEND").Total
            mVALORMINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABA, mPERI)
            mTOTALMEN = mVALORMINIMO * mDIAS
            ' The cap is truncated to whole units; for example, 100.5 × 15 days = 1507.5 becomes
            ' 1507.
            mTOTALMEN = Convert.ToDouble(Decimal.Truncate(mTOTALMEN))

            ' Each listed concept's total is added on top of whatever "49" already holds, so
            ' running this twice on the same collection counts them twice.
            For Each o In gPARAMS02.ConceptosPrevisionSocial
                CLS_COLLECTION_CONCEPTOS("49").Total += CLS_COLLECTION_CONCEPTOS.Item(o).Total
            Next

            ' Exempt is the smaller of the "49" total and the cap; for example, 2000 against a cap
            ' of 1507 gives 1507.
            mTOTALMEN3 = IIf(CLS_COLLECTION_CONCEPTOS("49").Total <= mTOTALMEN, _
               CLS_COLLECTION_CONCEPTOS("49").Total, mTOTALMEN)

            CLS_COLLECTION_CONCEPTOS("EX49").Total = mTOTALMEN3
            CLS_COLLECTION_CONCEPTOS("EXEN").Total += CLS_COLLECTION_CONCEPTOS("EX49").Total
            ' Continuing the example, PGR1 grows by 2000 - 1507 = 493. When the total is under the
            ' cap, it grows by 0.
            CLS_COLLECTION_CONCEPTOS("PGR1").Total += CLS_COLLECTION_CONCEPTOS("49").Total - CLS_COLLECTION_CONCEPTOS("EX49").Total
            CLS_COLLECTION_CONCEPTOS("49").Exento = mTOTALMEN3
            CLS_COLLECTION_CONCEPTOS("49").Gravado = CLS_COLLECTION_CONCEPTOS("49").Total - CLS_COLLECTION_CONCEPTOS("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured non-zero Cap1 sets the vacation days. A captured entry with Cap1 zero keeps its
    ''' prior total. An uncaptured entry takes the worker's vacation days only when they are
    ''' positive. DVIG and the provisions read this value, so it should run before them.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDIAN As Integer = 0, mDIASVAC As Integer
        Dim mPERI As CLS_PERIODO
        Dim mTRABA As CLS_TRABAJADORc
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mTRABA = mTRABAJADOR
            mPERI = mPERIODO
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'aqui obtengo las formulas creadas en la tabla de colciones
            If CLS_COLLECTION_CONCEPTOS("DIAS").Capturado Then
                If CLS_COLLECTION_CONCEPTOS("DIAS").Cap1 <> 0 Then
                    CLS_COLLECTION_CONCEPTOS("DIAS").Total = CLS_COLLECTION_CONCEPTOS("DIAS").Cap1
                End If
            Else
                mDIASVAC = mTRABA.DiasVacaciones
                If mDIASVAC > 0 Then
                    CLS_COLLECTION_CONCEPTOS("DIAS").Total = mDIASVAC
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When DVIG has a non-zero Cap1 or is captured, Cap1 is used even if it is zero. Otherwise the
    ''' worked days are reduced by the DIAS vacation total, so DIAS must be computed first.
    ''' </summary>
    Public Overridable Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIAN As Integer = 0, mDIASVAC As Integer
        Dim mPERI As CLS_PERIODO
        Dim mTRABA As CLS_TRABAJADORc = Nothing
        Try
            mTRABA = mTRABAJADOR
            mPERI = mPERIODO
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CLS_COLLECTION_CONCEPTOS("DVIG").Cap1 <> 0 Or CLS_COLLECTION_CONCEPTOS("DVIG").Capturado Then
                CLS_COLLECTION_CONCEPTOS("DVIG").Total = CLS_COLLECTION_CONCEPTOS("DVIG").Cap1
            Else
                'esto es para los que no lo marcaron ya que en kardexbasico se encuentra dicho campo
                If gPARAMS02.PagoConfianza = True Then
                    ' Only workers whose trimmed type starts with "C" get the 15-day treatment,
                    ' and only when the trust-payment parameter is on.
                    If Mid(mTRABA.TipoTrabajador.Trim, 1, 1) = "C" Then
                        ' A 13- or 14-day period fully worked counts as 15; for example, 14 worked
                        ' with 2 vacation days gives DVIG 13.
                        If (mPERI.Dias = 13 And mTRABA.DiasTrabajados = 13) Or (mPERI.Dias = 14 And mTRABA.DiasTrabajados = 14) Then
                            CLS_COLLECTION_CONCEPTOS("DVIG").Total = (15 - CLS_COLLECTION_CONCEPTOS("DIAS").Total)
                        ElseIf mPERI.Dias >= 15 And mTRABA.DiasTrabajados > 15 Then
                            CLS_COLLECTION_CONCEPTOS("DVIG").Total = (15 - CLS_COLLECTION_CONCEPTOS("DIAS").Total)
                        Else
                            ' Partial attendance uses the actual worked days; for example, 10
                            ' worked with 0 vacation days gives 10.
                            CLS_COLLECTION_CONCEPTOS("DVIG").Total = (mTRABA.DiasTrabajados - CLS_COLLECTION_CONCEPTOS("DIAS").Total)
                        End If
                    Else
                        CLS_COLLECTION_CONCEPTOS("DVIG").Total = (mTRABA.DiasTrabajados - CLS_COLLECTION_CONCEPTOS("DIAS").Total)
                    End If
                Else
                    CLS_COLLECTION_CONCEPTOS("DVIG").Total = (mTRABA.DiasTrabajados - CLS_COLLECTION_CONCEPTOS("DIAS").Total)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured or non-zero Cap1 sets absence days to Cap1 plus the worker's recorded absences.
    ''' Only the captured Cap1 is taken off DVIG, so DVIG must be computed earlier. For example,
    ''' Cap1 2 and 1 recorded absence give DAUS 3 and reduce DVIG by 2.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABA As CLS_TRABAJADORc
        Try
            mTRABA = mTRABAJADOR
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("DAUS").Cap1 <> 0 Or CLS_COLLECTION_CONCEPTOS("DAUS").Capturado Then
                CLS_COLLECTION_CONCEPTOS("DAUS").Total = CLS_COLLECTION_CONCEPTOS("DAUS").Cap1 + mTRABA.DiasAusentismo
                CLS_COLLECTION_CONCEPTOS("DVIG").Total -= CLS_COLLECTION_CONCEPTOS("DAUS").Cap1
            Else
                ' Without a capture, only the worker's recorded absences are used, and DVIG is
                ' left unchanged.
                CLS_COLLECTION_CONCEPTOS("DAUS").Total = mTRABA.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's rest days into DDESC without consulting any captured values.
    ''' </summary>
    Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            CLS_COLLECTION_CONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured or non-zero Cap1 becomes the disability days and is subtracted from DVIG.
    ''' Otherwise the worker's recorded disability days are used, and DVIG is left unchanged.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CLS_COLLECTION_CONCEPTOS("DINCAP").Cap1 <> 0 Or CLS_COLLECTION_CONCEPTOS("DINCAP").Capturado Then
                CLS_COLLECTION_CONCEPTOS("DINCAP").Total = CLS_COLLECTION_CONCEPTOS("DINCAP").Cap1
                CLS_COLLECTION_CONCEPTOS("DVIG").Total -= CLS_COLLECTION_CONCEPTOS("DINCAP").Cap1

            Else
                CLS_COLLECTION_CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Looks up the bonus days for the worker's type and seniority, then prorates them over 365
    ''' days by the days counted and the daily salary. When no table row matches, AGUI is set to 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIASMES As Integer, mANTIGUEDAD As Integer, mMONTO As Double
        Dim rParametro() As DataRow
        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, not full years. A hire
            ' late in one year with a period ending early the next gives 1, plus 1, which makes 2.
            mANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Doubling single quotes keeps a worker type containing an apostrophe from breaking
            ' the filter expression.
            rParametro = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If rParametro.Length > 0 Then
                'LA FORMULA ANTERIO USABA EL SALARIO INTEGRADOR COMO LO MENCIONA EL CONTADOR FUE HECHO EL 1OCT2011
                mDIASMES = rParametro(0).Item("dias_aguinaldo")
                ' For example, 15 bonus days, 15 days counted and a daily salary of 200 give
                ' 15/365 × 15 × 200 ≈ 123.29. DVIG, DIAS and DPEND must already be computed.
                mMONTO = (mDIASMES / 365) * (CLS_COLLECTION_CONCEPTOS("DVIG").Total + CLS_COLLECTION_CONCEPTOS("DIAS").Total + _
                CLS_COLLECTION_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CLS_COLLECTION_CONCEPTOS("AGUI").Total = mMONTO

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup and proration as the bonus provision, but it reads the vacation-days column and
    ''' writes PVAC. When no row matches, PVAC is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIASMES As Integer, mANTIGUEDAD As Integer, mMONTO As Double
        Dim rParametro() As DataRow

        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The filter uses the same worker type and year-boundary seniority as the bonus
            ' provision, with single quotes doubled.
            rParametro = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If rParametro.Length > 0 Then
                'LA FORMULA ANTERIO USABA EL SALARIO INTEGRADOR COMO LO MENCIONA EL CONTADOR FUE HECHO EL 1OCT2011
                mDIASMES = rParametro(0).Item("dias_vacaciones")
                ' For example, 12 vacation days, 15 days counted and a daily salary of 200 give
                ' 12/365 × 15 × 200 ≈ 98.63.
                mMONTO = (mDIASMES / 365) * (CLS_COLLECTION_CONCEPTOS("DVIG").Total + CLS_COLLECTION_CONCEPTOS("DIAS").Total + _
               CLS_COLLECTION_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CLS_COLLECTION_CONCEPTOS("PVAC").Total = mMONTO

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies 2% to the integrated salary for the period days minus absence days. For example, 300
    ''' × (15 - 2) × 0.02 = 78. DAUS must be computed first, and its total is stored in an Integer,
    ''' so a fractional value is rounded on assignment.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CLS_COLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDias As Integer, mDiasMes As Integer
        Dim mSAR As Double
        Dim rParametro() As DataRow

        Try
            CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mDias = CLS_COLLECTION_CONCEPTOS("DAUS").Total
            mSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDias) * (2 / 100)
            CLS_COLLECTION_CONCEPTOS("SAR").Total = mSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

End Class
