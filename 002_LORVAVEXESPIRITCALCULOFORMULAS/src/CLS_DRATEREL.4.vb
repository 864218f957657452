' A partial class of payroll calculation routines, one for each perception concept. Each routine
' reads concept entries from the concept collection by key and sets the concept's Total, either
' from captured values or from a formula. It then splits the Total into Exento and Gravado, and
' some routines add an amount to the accumulator concepts PGR1 or PGR2. Several routines read
' DNOM, DPEND, DVIG, DAUS or DIAST, so those totals have to be computed before these routines run.
' Any exception is caught and shown in a message box, and assignments made before the failure stay
' in place.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ESPIRIT.MOD_MENSAJE

Imports Microsoft.VisualBasic.FileIO


Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    'UTILES_ESCOLARES

#Region "UTILES_ESCOLARES"
    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured 27E yields zero. A captured one takes Cap1 as
    ''' a plain amount. The whole Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            'El total se calcula siempre
            CO("27E").Total = 0.0#
            If CO("27E").Capturado Then
                CO("27E").Total = CO("27E").Cap1
            End If
            ' PGR1 is only increased here, so its final value depends on what it held before this
            ' call. When 27E was not captured, this adds zero.
            CO("PGR1").Total += CO("27E").Total

            '------------------------------------------------------------------------------
            'EL MONTO EXENTO NORMALMENTE ES CERO
            CO("27E").Exento = 0.0#
            CO("27E").Gravado = CO("27E").Total - CO("27E").Exento

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "AYUDA_DEFUNCION"
    ''' <summary>
    ''' Same pattern as concept 27E, applied to key "28". The Total is reset, set from Cap1 when
    ''' captured, added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            'El total se calcula siempre
            CO("28").Total = 0.0#
            If CO("28").Capturado Then
                CO("28").Total = CO("28").Cap1
            End If
            CO("PGR1").Total += CO("28").Total

            '------------------------------------------------------------------------------
            'EL MONTO EXENTO NORMALMENTE ES CERO
            CO("28").Exento = 0.0#
            CO("28").Gravado = CO("28").Total - CO("28").Exento

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "BONO"
    ''' <summary>
    ''' Same pattern for key "29". p_29_OTRAS_PERCEPCIONES_ also writes concept "29" and adds it to
    ''' PGR1, so running both adds its Total to PGR1 twice.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            'El total se calcula siempre
            CO("29").Total = 0.0#
            If CO("29").Capturado Then
                CO("29").Total = CO("29").Cap1
            End If
            CO("PGR1").Total += CO("29").Total

            '------------------------------------------------------------------------------
            'EL MONTO EXENTO NORMALMENTE ES CERO
            CO("29").Exento = 0.0#
            CO("29").Gravado = CO("29").Total - CO("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function
#End Region


#Region "BONO_PRODUCTIVIDAD"
    ''' <summary>
    ''' Same reset, capture and PGR1 pattern, applied to key "29B".
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            'El total se calcula siempre
            CO("29B").Total = 0.0#
            If CO("29B").Capturado Then
                CO("29B").Total = CO("29B").Cap1
            End If
            CO("PGR1").Total += CO("29B").Total

            '------------------------------------------------------------------------------
            'EL MONTO EXENTO NORMALMENTE ES CERO
            CO("29B").Exento = 0.0#
            CO("29B").Gravado = CO("29B").Total - CO("29B").Exento

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "OTRAS_PERCEPCIONES"
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, whether or not the concept is flagged
    ''' Capturado. For example, Cap1=0, Cap2=500 and Cap3=200 give 500. If all three are zero, Total
    ''' is not reset and keeps its previous value, which is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CO("29").Cap1 <> 0 Then
                CO("29").Total = CO("29").Cap1
            ElseIf CO("29").Cap2 <> 0 Then
                CO("29").Total = CO("29").Cap2
            ElseIf CO("29").Cap3 <> 0 Then
                CO("29").Total = CO("29").Cap3
            End If
            CO("PGR1").Total += CO("29").Total

            'EL MONTO EXENTO
            CO("29").Exento = 0.0#
            CO("29").Gravado = CO("29").Total - CO("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "AGUINALDO"
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' When captured, Cap1 is a number of days paid at SueldoDiario, and Cap2 is a direct
            ' amount used only when Cap1 is zero. When not captured, Cap1 is always treated as
            ' days. For example, Cap1=15 with SueldoDiario=200 gives 3000.
            If mCONCEPTOS("30").Capturado Then '20211221
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0.0#
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            'CALCULANDO LA EXENCION
            Dim EXENTO As Double = gPARAMS02.SalarioMinimoZona * 30
            ' The yearly exemption limit is 30 zone minimum wages, reduced by what EX30 has
            ' already accumulated this year. The string comparison treats an accumulation equal to
            ' the full limit as nothing left. For example, with a minimum wage of 100 the limit is
            ' 3000; an accumulation of 3000 leaves 0, and one of 1000 leaves 2000.
            If CStr(EXENTO) = CStr(mANUALES("EX30").AcumuladoAnual) Then 'PARA EVITAR LA DUPLICIDAD
                EXENTO = 0.0#
            Else
                EXENTO -= mANUALES("EX30").AcumuladoAnual
            End If
            ' A zero or negative remaining exemption becomes 0.01, so at least one cent is always
            ' exempt.
            EXENTO = IIf((EXENTO <= 0), 0.01, EXENTO)
            ' The exempt part is capped at the remaining exemption, and only the excess goes to
            ' PGR2. For example, a Total of 3000 with 2000 remaining gives EX30=2000, PGR2 += 1000
            ' and Gravado=1000.
            If mCONCEPTOS("30").Total > EXENTO Then
                mCONCEPTOS("EX30").Total = EXENTO
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = EXENTO
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "AGUINALDONOM"
    ''' <summary>
    ''' Computes the year-end bonus from days paid instead of a captured day count. The exemption is
    ''' capped at 30 zone minimum wages per call without subtracting the annual accumulation, and
    ''' nothing is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO

            Dim smd As Double = gPARAMS02.SalarioMinimoZona 'cambio
            Dim smf As Double = smd * 30 'formula original
            Dim nr() As Data.DataRow
            'UTILIZO LA FECHA INICIAL PARA EL CALCULO DE LOS DIAS DEL PERIODO
            Dim NumDiasMes As Integer = Date.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

            ' A captured concept uses Cap1 directly as the amount. For example, with smf=3000 and
            ' Cap1=5000, Exento is 3000 and Gravado is 2000.
            If CO("30").Capturado Then '20211221
                CO("30").Total = CO("30").Cap1 'pdias aguinaldo
                CO("30").Exento = IIf(smf > CO("30").Total, CO("30").Total, smf)
                CO("30").Gravado = IIf(smf > CO("30").Total, 0.0#, CO("30").Total - smf)
                CO("EX30").Total = CO("30").Exento
            Else
                'CASO MARZO 2012
                Dim DIAS_EXTRA As Integer = 0
                ' One extra day is paid only when all five conditions hold: the month has 31 days,
                ' the period category starts with "Q", the period closes the month, the worker
                ' type starts with "C", and PagoConfianza is on.
                If NumDiasMes = 31 And Mid(P.Categoria, 1, 1) = "Q" And P.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    DIAS_EXTRA = 1
                End If

                Dim ANTIGUEDAD, DIAS_AGUINALDO As Integer
                Dim PORCENTAJE_AGUINALDO As Double
                ' DateDiff with DateInterval.Year counts calendar-year boundaries crossed, not
                ' completed years. A worker hired in the last month of one year already has
                ' ANTIGUEDAD 2 in the first month of the next year.
                ANTIGUEDAD = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                ' Single quotes in the worker type are doubled so the DataTable filter expression
                ' stays valid. ANTIGUEDAD is compared as a quoted value.
                nr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                ' If no row matches, DIAS_AGUINALDO and PORCENTAJE_AGUINALDO stay zero, so the
                ' Total below becomes zero.
                If nr.Length > 0 Then
                    DIAS_AGUINALDO = nr(0)("dias_aguinaldo")
                    ' The / operator divides as floating point. For example, 15 days gives 15/365,
                    ' about 0.0411.
                    PORCENTAJE_AGUINALDO = DIAS_AGUINALDO / 365
                End If


                ' Cap1 is overwritten with the daily factor, so any later reader of Cap1 sees the
                ' factor rather than a captured value.
                CO("30").Cap1 = PORCENTAJE_AGUINALDO
                ' For example, a factor of 15/365, DNOM 15, DPEND 0, one extra day and
                ' SueldoDiario 365 give 15/365 × 16 × 365 = 240.
                CO("30").Total = PORCENTAJE_AGUINALDO * (CO("DNOM").Total + CO("DPEND").Total + DIAS_EXTRA) * mTRABAJADOR.SueldoDiario
                CO("30").Exento = IIf(smf > CO("30").Total, CO("30").Total, smf)
                CO("30").Gravado = IIf(smf > CO("30").Total, 0.0#, CO("30").Total - smf)
                CO("EX30").Total = CO("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PTU_PAGO"
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' The first non-zero capture wins. When the concept is not captured, Total is left as
            ' it was before this call.
            If CO("31").Capturado Then
                If CO("31").Cap1 <> 0 Then
                    CO("31").Total = CO("31").Cap1
                ElseIf CO("31").Cap2 <> 0 Then
                    CO("31").Total = CO("31").Cap2
                ElseIf CO("31").Cap3 <> 0 Then
                    CO("31").Total = CO("31").Cap3
                Else
                    CO("31").Total = 0.0#
                End If
            End If

            'CALCULOS DEL EXCENTOS
            Dim EXENTO As Double = MOD_FUNCIONES.GetSalarioMinimo_(T, P) * 15
            If CO("31").Total > EXENTO Then
                CO("EX31").Total = EXENTO
                CO("PGR2").Total += (CO("31").Total - CO("EX31").Total)
                CO("31").Exento = EXENTO
                CO("31").Gravado = CO("31").Total - CO("31").Exento
            Else
                CO("EX31").Total = CO("31").Total
                CO("PGR2").Total += (CO("31").Total - CO("EX31").Total)
                CO("31").Exento = CO("31").Total
                CO("31").Gravado = CO("31").Total - CO("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "GRATIFICACION_ESPECIAL"
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Unlike 27E, Total is not reset when 31A is not captured, so a previous value is kept
            ' and added to PGR1 again.
            If CO("31A").Capturado Then
                CO("31A").Total = CO("31A").Cap1
            End If
            CO("PGR1").Total += CO("31A").Total

            '------------------------------------------------------------------------------
            'EL MONTO EXENTO NORMALMENTE ES CERO
            CO("31A").Exento = 0.0#
            CO("31A").Gravado = CO("31A").Total - CO("31A").Exento

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "GRATIF_RETIRO"
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When Cap1 is zero, Cap2 is used as the amount. When not captured, Total is left
            ' unchanged.
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0.0#
                End If
            End If

            ' The whole amount goes to PGR2 rather than PGR1 and is fully taxable.
            CO("PGR2").Total += CO("32B").Total
            mCONCEPTOS("32B").Exento = 0.0#
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PREMIO_PUNTUALIDAD"
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR

            Dim SMD As Double = gPARAMS02.SalarioMinimoDf
            Dim SMZ As Double = gPARAMS02.SalarioMinimoZona

            Dim DNom As Double = mCONCEPTOS("DNOM").Total
            ' The cap for the computed premium is the DF minimum wage times the days paid. For
            ' example, SMD 100 and DNOM 15 give 1500.
            Dim EXENTO As Double = SMD * DNom

            Dim CO As CLS_CONCEPTO = mCONCEPTOS("40")
            ' Captured values bypass both the formula and the cap.
            If CO.Capturado Then
                If CO.Cap1 <> 0 Then
                    CO.Total = CO.Cap1
                ElseIf CO.Cap2 <> 0 Then
                    CO.Total = CO.Cap2
                ElseIf CO.Cap3 <> 0 Then
                    CO.Total = CO.Cap3
                Else
                    CO.Total = 0.0#
                End If
            Else


                ' Category "C" workers use the Cp factor, in minimum wages per day actually worked
                ' (DVIG minus DAUS), or the flat amount Cc. Other workers use Sp, or Sc spread
                ' over 15 days. For example, Sc=300, DVIG 15 and DAUS 2 give 20 × 13 = 260. If no
                ' parameter is positive, Total keeps its prior value before the cap is applied.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                        CO.Total = SMD * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                        CO.Total = gPARAMS02.PremioPuntualidadCc
                    End If
                Else
                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                        CO.Total = SMD * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                        CO.Total = ((gPARAMS02.PremioPuntualidadSc) / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    End If
                End If

                If CO.Total >= EXENTO Then CO.Total = EXENTO
            End If

            ' The premium is left fully taxable and is not added to PGR1 or PGR2 here.
            CO.Exento = 0.0#
            CO.Gravado = CO.Total - CO.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR


            If CO("40B").Capturado Then
                CO("40B").Total = CO("40B").Cap1
            Else

                ' Absences minus DIAST, floored at zero, decide whether the fixed premium is
                ' forfeited.
                Dim DAUS As Double = CO("DAUS").Total - CO("DIAST").Total
                DAUS = IIf(DAUS < 0, 0, DAUS)
                ' The checks run in sequence, so a later matching rule overrides an earlier one.
                ' Position codes are matched by prefix. If no rule matches, Total keeps its
                ' previous value.
                If T.ClaveCompania.Trim = "001" And Mid(T.ClavePuesto.Trim, 1, 3) = "188" Then
                    CO("40B").Total = 300
                End If
                If T.ClaveCompania.Trim = "001" And Mid(T.ClavePuesto.Trim, 1, 3) = "187" Then
                    CO("40B").Total = 200
                End If
                If T.ClaveCompania.Trim = "001" And Mid(T.ClavePuesto.Trim, 1, 2) = "32" Then
                    CO("40B").Total = 200
                End If
                ' For company 001 positions starting with 188, 187 or 32, any remaining absence
                ' cancels the premium set above.
                If T.ClaveCompania.Trim = "001" And (Mid(T.ClavePuesto.Trim, 1, 3) = "188" Or Mid(T.ClavePuesto.Trim, 1, 2) = "32" Or Mid(T.ClavePuesto.Trim, 1, 3) = "187") Then
                    If DAUS > 0 Then
                        CO("40B").Total = 0
                    End If
                End If
                ' This rule runs after the absence check, so 100 is paid regardless of absences.
                If T.ClaveCompania.Trim = "005" And T.ClaveSucursal.Trim = "012" And Mid(T.ClavePuesto.Trim, 1, 3) = "188" Then
                    CO("40B").Total = 100
                End If

            End If

            ' Unlike p_40_PremioPuntualidad, this premium is added to PGR1.
            CO("PGR1").Total += CO("40B").Total
            CO("40B").Exento = 0.0#
            CO("40B").Gravado = CO("40B").Total - CO("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PREMIO_ASISTENCIA"
    ''' <summary>
    ''' Follows the same structure and cap as p_40_PremioPuntualidad but uses the attendance
    ''' parameters. For non-"C" workers the Sc amount is checked before the Sp factor, the reverse
    ''' of the punctuality order.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim T As CLS_TRABAJADORc = mTRABAJADOR

            Dim SMD As Double = gPARAMS02.SalarioMinimoDf

            Dim SMZ As Double = gPARAMS02.SalarioMinimoZona

            Dim DNom As Double = mCONCEPTOS("DNOM").Total
            Dim EXENTO As Double = SMD * DNom

            Dim CO As CLS_CONCEPTO = mCONCEPTOS("41")
            If CO.Capturado Then
                If CO.Cap1 <> 0 Then
                    CO.Total = CO.Cap1
                ElseIf CO.Cap2 <> 0 Then
                    CO.Total = CO.Cap2
                ElseIf CO.Cap3 <> 0 Then
                    CO.Total = CO.Cap3
                Else
                    CO.Total = 0.0#
                End If
            Else


                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        CO.Total = SMD * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                        CO.Total = gPARAMS02.PremioAsistenciaCc
                    End If
                Else

                    ' For example, Sc=450, DVIG 15 and DAUS 0 give 30 × 15 = 450, then capped at
                    ' SMD × DNOM.
                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                        CO.Total = ((gPARAMS02.PremioAsistenciaSc) / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                        CO.Total = SMD * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    End If

                End If

                ' The cap applies only to computed values. With SMD 100 and DNOM 15, any total of
                ' 1500 or more becomes 1500.
                If CO.Total >= EXENTO Then CO.Total = EXENTO
            End If

            CO.Exento = 0.0#
            CO.Gravado = CO.Total - CO.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region


End Class
