' Each method fills in one payroll concept in the shared CLS_COLLECTION_CONCEPTOS, looked up by
' key. It sets the concept's Total either from its captured values (Cap1, Cap2, Cap3) or from a
' formula over the worker, the period, the global gPARAMS02 and day concepts such as DNOM, DPEND,
' DVIG and DAUS. It then splits Total into Exento and Gravado, and many methods also add into the
' running concepts PGR1 or PGR2 with +=, so calling a method twice in one calculation adds twice.
' The functions declare no return type and give back nothing useful; their only output is the
' change they make to the collections. Every exception is caught and shown in a MessageBox rather
' than passed up, so a missing key leaves the concepts partly updated.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO


    ''' <summary>
    ''' Total is reset and then takes Cap1 only when the concept is captured, so an uncaptured 27E
    ''' adds nothing to PGR1. The whole amount is Gravado: for example, Cap1 = 500 gives Total 500,
    ''' PGR1 +500, Exento 0 and Gravado 500.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO

            ' The reset must come before the PGR1 addition, because that addition reads Total;
            ' without it a Total left from an earlier run would be added again.
            mCONCEPTOS1.Item("27E").Total = 0
            If mCONCEPTOS1.Item("27E").Capturado = True Then
                mCONCEPTOS1.Item("27E").Total = mCONCEPTOS1.Item("27E").Cap1
            End If
            mCONCEPTOS1.Item("PGR1").Total += mCONCEPTOS1.Item("27E").Total
            mCONCEPTOS1.Item("27E").Exento = 0
            mCONCEPTOS1.Item("27E").Gravado = mCONCEPTOS1.Item("27E").Total - mCONCEPTOS1.Item("27E").Exento
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same captured-or-zero pattern as 27E: Cap1 becomes Total only when captured, the
    ''' full amount goes into PGR1, and none of it is exempt.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO

            mCONCEPTOS1.Item("28").Total = 0

            If mCONCEPTOS1.Item("28").Capturado = True Then
                mCONCEPTOS1.Item("28").Total = mCONCEPTOS1.Item("28").Cap1
            End If
            mCONCEPTOS1.Item("PGR1").Total += mCONCEPTOS1.Item("28").Total

            mCONCEPTOS1.Item("28").Exento = 0
            mCONCEPTOS1.Item("28").Gravado = mCONCEPTOS1.Item("28").Total - mCONCEPTOS1.Item("28").Exento
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-or-zero rule for concept 29, but it does not add to PGR1.
    ''' p_29_OTRAS_PERCEPCIONES_ also writes concept 29, so when both run, the one called last
    ''' decides Total.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                 Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                 Dim mPERIODO1 As CLS_PERIODO = mPERIODO

                mCONCEPTOS1.Item("29").Total = 0
                If mCONCEPTOS1.Item("29").Capturado = True Then
                    mCONCEPTOS1.Item("29").Total = mCONCEPTOS1.Item("29").Cap1
                End If
                mCONCEPTOS1.Item("29").Exento = 0
                mCONCEPTOS1.Item("29").Gravado = mCONCEPTOS1.Item("29").Total - mCONCEPTOS1.Item("29").Exento
            Catch ex As Exception
                MessageBox.Show("p_29_BONO_ : " & ex.Message)
            End Try
        End Function
    ''' <summary>
    ''' Applies the captured-or-zero pattern to 29B; the amount is added in full to PGR1 and is
    ''' wholly Gravado.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO

            mCONCEPTOS1.Item("29B").Total = 0

            If mCONCEPTOS1.Item("29B").Capturado = True Then
                mCONCEPTOS1.Item("29B").Total = mCONCEPTOS1.Item("29B").Cap1
            End If
            mCONCEPTOS1.Item("PGR1").Total += mCONCEPTOS1.Item("29B").Total
            mCONCEPTOS1.Item("29B").Exento = 0
            mCONCEPTOS1.Item("29B").Gravado = mCONCEPTOS1.Item("29B").Total - mCONCEPTOS1.Item("29B").Exento
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 whether or not the concept is captured. For
    ''' example, Cap1 = 0 and Cap2 = 120 give Total 120.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' If all three captures are zero, Total is not reset, so whatever value it already
            ' holds is still added to PGR1 below.
            If mCONCEPTOS1.Item("29").Cap1 <> 0 Then
                mCONCEPTOS1.Item("29").Total = mCONCEPTOS1.Item("29").Cap1
            ElseIf mCONCEPTOS1.Item("29").Cap2 <> 0 Then
                mCONCEPTOS1.Item("29").Total = mCONCEPTOS1.Item("29").Cap2
            ElseIf mCONCEPTOS1.Item("29").Cap3 <> 0 Then
                mCONCEPTOS1.Item("29").Total = mCONCEPTOS1.Item("29").Cap3
            End If
            mCONCEPTOS1.Item("PGR1").Total += mCONCEPTOS1.Item("29").Total
            mCONCEPTOS1.Item("29").Exento = 0
            mCONCEPTOS1.Item("29").Gravado = mCONCEPTOS1.Item("29").Total - mCONCEPTOS1.Item("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is computed first and then split against a yearly exempt limit. For a captured
    ''' concept, Cap1 counts as days times SueldoDiario, Cap2 counts as a direct amount, and zero in
    ''' both gives 0. For an uncaptured concept, Cap1 days times SueldoDiario is used regardless.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt limit is 30 zone minimum wages less the EX30 already gathered this year.
            ' For example, SalarioMinimoZona 100 gives 3000, and an accumulated 2500 leaves 500.
            Dim Exento As Double = gPARAMS02.SalarioMinimoZona * 30
            ' The equality test compares the two Doubles as strings. When they match, the
            ' remaining limit is taken as zero instead of subtracting.
            If CStr(Exento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                Exento = 0
            Else
                Exento -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' Zero or negative limits become 0.01, so Exento is never below 0.01. After the annual
            ' limit is used up, nearly all of any further payment falls in the first branch and is
            ' Gravado.
            Exento = IIf(Exento <= 0, 0.01, Exento)

            ' Using the 500 limit with Total 1200, EX30 becomes 500, PGR2 gains 700, Exento is 500
            ' and Gravado is 700. A Total equal to the limit goes to the Else branch and gives the
            ' same split.
            If mCONCEPTOS.Item("30").Total > Exento Then
                mCONCEPTOS.Item("EX30").Total = Exento
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = Exento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' In this branch the whole Total is exempt, so the PGR2 addition below is Total
                ' minus Total, which is zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' Como vamos a exentar la diferencia, solo los dias que se excedieron los que sumamos a la percepcion gravable
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured case uses Cap1 as an amount. Otherwise the amount is proportional: a day factor
    ''' from dbTIPOSINTEGRACION, chosen by worker type and seniority, is applied to the days paid
    ''' and the daily wage. Both cases split Total against the same remaining annual limit and
    ''' record the exempt part in EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO

            Dim VR As Double
            Dim VD As Double
            Dim AG As Integer
            Dim i As Integer = 0
            Dim tDias As Integer
            Dim tvIntegracion As Integer
            Dim Rows() As DataRow
            Dim AguinaldoMin As Double
            VD = gPARAMS02.SalarioMinimoZona
            ' This is the remaining exempt limit: 30 zone minimum wages less the EX30 accumulated
            ' this year, floored at zero (not at 0.01 as in p_30_AGUINALDO_). For example, 100 ×
            ' 30 − 2800 = 200.
            AguinaldoMin = VD * 30 - mANUALES.Item("EX30").AcumuladoAnual
            If AguinaldoMin < 0 Then AguinaldoMin = 0
            ' tDias is the number of days in the month of the period's start date; it is used only
            ' for the extra-day test below.
            tDias = Date.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
            If mCONCEPTOS1.Item("30").Capturado = True Then
                mCONCEPTOS1.Item("30").Total = mCONCEPTOS1.Item("30").Cap1

                ' In this version the exempt part is capped at 30 zone minimum wages a year, less what
                ' EX30 has already gathered this year, and nothing is added to PGR2.
                If AguinaldoMin > mCONCEPTOS1.Item("30").Total Then
                    mCONCEPTOS1.Item("30").Exento = mCONCEPTOS1.Item("30").Total
                    mCONCEPTOS1.Item("30").Gravado = 0
                Else
                    mCONCEPTOS1.Item("30").Exento = AguinaldoMin
                    mCONCEPTOS1.Item("30").Gravado = mCONCEPTOS1.Item("30").Total - AguinaldoMin
                End If
                mCONCEPTOS1.Item("EX30").Total = mCONCEPTOS1.Item("30").Exento
            Else

                ' One extra day is paid only when all five conditions hold: a 31-day month, a
                ' Categoria starting with Q, the month-end flag set, a TipoTrabajador starting
                ' with C, and PagoConfianza on. VB's And evaluates every operand even after one is
                ' False.
                If tDias = 31 And Mid(mPERIODO1.Categoria, 1, 1) = "Q" And mPERIODO1.IsMesFin = True And Mid(mTRABAJADOR1.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    i = 1
                End If

                ' Seniority counts full years served, not calendar-year boundaries crossed.
                ' A worker hired in December whose period ends the next January gets 0 + 1 = 1.
                AG = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                '/* aqui buscamos el tipo de intgraciÓn y el calculo del aguinaldo proporcional */
                Rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AG & "'")
                ' The filter matches antiguedad as a quoted value and doubles any apostrophe in
                ' the worker type for the DataTable expression. Only the first matching row is
                ' used. If no row matches, VR stays 0, which makes Total 0.
                If Rows.Length > 0 Then
                    ' tvIntegracion is an Integer, so with Option Strict Off a fractional
                    ' dias_aguinaldo is rounded when assigned.
                    tvIntegracion = Rows(0)("dias_aguinaldo")
                    VR = tvIntegracion / 365
                End If

                ' Cap1 is overwritten with the day factor, so any later code reading Cap1 of 30
                ' sees VR and not a captured value.
                mCONCEPTOS1.Item("30").Cap1 = VR
                ' For example, dias_aguinaldo 15 gives VR ≈ 0.041096. With DNOM 15, DPEND 0 and i
                ' = 1 that covers 16 days, and a SueldoDiario of 300 gives a Total of about
                ' 197.26.
                mCONCEPTOS1.Item("30").Total = (VR * (mCONCEPTOS1.Item("DNOM").Total + mCONCEPTOS1.Item("DPEND").Total + i)) * mTRABAJADOR1.SueldoDiario
                ' With a remaining limit of 200 and a Total of 197.26, the whole amount is exempt
                ' and Gravado is 0. A Total of 250 would give Exento 200 and Gravado 50.
                If AguinaldoMin > mCONCEPTOS1.Item("30").Total Then
                    mCONCEPTOS1.Item("30").Exento = mCONCEPTOS1.Item("30").Total
                    mCONCEPTOS1.Item("30").Gravado = 0
                Else
                    mCONCEPTOS1.Item("30").Exento = AguinaldoMin
                    mCONCEPTOS1.Item("30").Gravado = mCONCEPTOS1.Item("30").Total - AguinaldoMin
                End If
                mCONCEPTOS1.Item("EX30").Total = mCONCEPTOS1.Item("30").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0. An uncaptured
    ''' concept keeps whatever Total it already had, because no formula is applied.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS1.Item("31").Capturado = True Then
                If mCONCEPTOS1.Item("31").Cap1 <> 0 Then
                    mCONCEPTOS1.Item("31").Total = mCONCEPTOS1.Item("31").Cap1
                ElseIf mCONCEPTOS1.Item("31").Cap2 <> 0 Then
                    mCONCEPTOS1.Item("31").Total = mCONCEPTOS1.Item("31").Cap2
                ElseIf mCONCEPTOS1.Item("31").Cap3 <> 0 Then
                    mCONCEPTOS1.Item("31").Total = mCONCEPTOS1.Item("31").Cap3
                Else
                    mCONCEPTOS1.Item("31").Total = 0
                End If
            End If

            ' The exempt limit is 15 times the value GetSalarioMinimo_ returns for this worker and
            ' period. For example, 100 gives 1500, and a Total of 2000 then gives EX31 1500, PGR2
            ' +500 and Gravado 500.
            Dim mvExento As Double = GetSalarioMinimo_(mTRABAJADOR1, mPERIODO1) * 15
            If mCONCEPTOS1.Item("31").Total > mvExento Then
                mCONCEPTOS1.Item("EX31").Total = mvExento
                mCONCEPTOS1.Item("PGR2").Total += mCONCEPTOS1.Item("31").Total - mCONCEPTOS1.Item("EX31").Total
                mCONCEPTOS1.Item("31").Exento = mvExento
                mCONCEPTOS1.Item("31").Gravado = mCONCEPTOS1.Item("31").Total - mCONCEPTOS1.Item("31").Exento
            Else
                ' At or below the limit the whole Total is exempt, so PGR2 gains zero.
                mCONCEPTOS1.Item("EX31").Total = mCONCEPTOS1.Item("31").Total
                mCONCEPTOS1.Item("PGR2").Total += mCONCEPTOS1.Item("31").Total - mCONCEPTOS1.Item("EX31").Total
                mCONCEPTOS1.Item("31").Exento = mCONCEPTOS1.Item("31").Total
                mCONCEPTOS1.Item("31").Gravado = mCONCEPTOS1.Item("31").Total - mCONCEPTOS1.Item("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is replaced by Cap1 only when captured. Unlike 27E it is not reset first, so an
    ''' uncaptured 31A adds its existing Total to PGR1, all of it Gravado.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS1.Item("31A").Capturado = True Then
                mCONCEPTOS1.Item("31A").Total = mCONCEPTOS1.Item("31A").Cap1
            End If
            mCONCEPTOS1.Item("PGR1").Total += mCONCEPTOS1.Item("31A").Total
            mCONCEPTOS1.Item("31A").Exento = 0
            mCONCEPTOS1.Item("31A").Gravado = mCONCEPTOS1.Item("31A").Total - mCONCEPTOS1.Item("31A").Exento

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1 and Cap2, or 0. The whole amount goes to
    ''' PGR2, not PGR1, and nothing is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS.Item("32B").Capturado = True Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                Else : mCONCEPTOS.Item("32B").Total = 0
                End If
            End If
            mCONCEPTOS1.Item("PGR2").Total += mCONCEPTOS1.Item("32B").Total
            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero capture, with no upper bound. Otherwise the
    ''' amount comes from gPARAMS02 by CategoriaFactor and is capped at SalarioMinimoDf times DNOM.
    ''' The result is all Gravado and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim vSUELDO_MINIMODf As Double = gPARAMS02.SalarioMinimoDf
            Dim vSUELDO_MINIMOZona As Double = gPARAMS02.SalarioMinimoZona
            Dim vDNOM As Double = mCONCEPTOS.Item("DNOM").Total
            Dim vSumaDfxDnom As Double = (vSUELDO_MINIMODf * vDNOM)

            Dim vConcepto As CLS_CONCEPTO
            vConcepto = mCONCEPTOS.Item("40")

            If vConcepto.Capturado = True Then

                If vConcepto.Cap1 <> 0 Then
                    vConcepto.Total = vConcepto.Cap1
                ElseIf vConcepto.Cap2 <> 0 Then
                    vConcepto.Total = vConcepto.Cap2
                ElseIf vConcepto.Cap3 <> 0 Then
                    vConcepto.Total = vConcepto.Cap3
                Else
                    vConcepto.Total = 0
                End If

            Else

                ' For C workers, a nonzero Cp scales SalarioMinimoDf per counted day (DVIG − DAUS
                ' + DPEND); otherwise Cc is a fixed amount. If both are zero, Total keeps its
                ' previous value.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                        vConcepto.Total = vSUELDO_MINIMODf * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                    ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                        vConcepto.Total = gPARAMS02.PremioPuntualidadCc
                    End If
                Else

                    ' For other workers, Sp is tried before Sc. For example, SalarioMinimoDf 100,
                    ' Sp 0.1, DVIG 15 and DAUS 1 give 100 × 0.1 × 14 = 140. With Sp at 0 and Sc at
                    ' 300, the result is 300 / 15 × 14 = 280.
                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                        vConcepto.Total = vSUELDO_MINIMODf * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                    ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                        vConcepto.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                    End If
                End If

                ' The cap applies only to computed amounts. With DNOM 15 and SalarioMinimoDf 100
                ' the ceiling is 1500, so 140 passes unchanged.
                If vConcepto.Total >= vSumaDfxDnom Then
                    vConcepto.Total = vSumaDfxDnom
                End If

            End If

            vConcepto.Exento = 0
            vConcepto.Gravado = vConcepto.Total - vConcepto.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept uses Cap1. Otherwise fixed amounts are set by company, branch and
    ''' position-key prefixes, and the result is added to PGR1 as fully Gravado. A worker matching
    ''' no rule keeps whatever Total the concept already had, because it is not reset.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vDAUS As Double
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOS1.Item("40B").Capturado = True Then
                mCONCEPTOS1.Item("40B").Total = mCONCEPTOS1.Item("40B").Cap1

            Else

                ' Absences are counted as DAUS less DIAST, floored at zero. For example, DAUS 2
                ' with DIAST 2 gives 0, and DAUS 2 with DIAST 1 gives 1.
                vDAUS = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                vDAUS = IIf(vDAUS < 0, 0, vDAUS)
                ' Mid compares the first three or two characters of the trimmed position key. A
                ' position such as 18805 matches 188 and gets 300, and any key starting with 32
                ' matches the 32 rule.
                If mTRABAJADOR1.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR1.ClavePuesto.Trim, 1, 3) = "188" Then
                    mCONCEPTOS.Item("40B").Total = 300
                End If
                If mTRABAJADOR1.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR1.ClavePuesto.Trim, 1, 3) = "187" Then
                    mCONCEPTOS.Item("40B").Total = 200
                End If
                If mTRABAJADOR1.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR1.ClavePuesto.Trim, 1, 2) = "32" Then
                    mCONCEPTOS.Item("40B").Total = 200
                End If


                ' For the company-001 positions above, any remaining absence (vDAUS > 0) replaces
                ' the fixed amount with 0. This check must follow the assignments, or they would
                ' overwrite the zero.
                If mTRABAJADOR1.ClaveCompania.Trim = "001" And
                    (Mid(mTRABAJADOR1.ClavePuesto.Trim, 1, 3) = "188" Or
                     Mid(mTRABAJADOR1.ClavePuesto.Trim, 1, 2) = "32" Or
                      Mid(mTRABAJADOR1.ClavePuesto.Trim, 1, 3) = "187") Then
                    If vDAUS > 0 Then
                        mCONCEPTOS.Item("40B").Total = 0
                    End If
                End If

                ' This rule does not look at absences, so it pays 100 even when vDAUS is positive.
                If mTRABAJADOR1.ClaveCompania.Trim = "005" And mTRABAJADOR1.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR1.ClavePuesto.Trim, 1, 3) = "188" Then
                    mCONCEPTOS.Item("40B").Total = 100
                End If
            End If
            mCONCEPTOS1.Item("PGR1").Total += mCONCEPTOS1.Item("40B").Total
            mCONCEPTOS1.Item("40B").Exento = 0
            mCONCEPTOS1.Item("40B").Gravado = mCONCEPTOS1.Item("40B").Total - mCONCEPTOS1.Item("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like p_40_PremioPuntualidad, but uses the PremioAsistencia parameters and concept 41.
    ''' For non-C workers, Sc is tried before Sp here, which is the reverse of the order in
    ''' p_40_PremioPuntualidad.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim vSUELDO_MINIMODf As Double = gPARAMS02.SalarioMinimoDf
            Dim vSUELDO_MINIMOZona As Double = gPARAMS02.SalarioMinimoZona
            Dim vDNOM As Double = mCONCEPTOS.Item("DNOM").Total
            Dim vSumaDfxDnom As Double = (vSUELDO_MINIMODf * vDNOM)

            Dim vConcepto As CLS_CONCEPTO
            vConcepto = mCONCEPTOS.Item("41")

            If vConcepto.Capturado = True Then

                If vConcepto.Cap1 <> 0 Then
                    vConcepto.Total = vConcepto.Cap1
                ElseIf vConcepto.Cap2 <> 0 Then
                    vConcepto.Total = vConcepto.Cap2
                ElseIf vConcepto.Cap3 <> 0 Then
                    vConcepto.Total = vConcepto.Cap3
                Else
                    vConcepto.Total = 0
                End If

            Else

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        vConcepto.Total = vSUELDO_MINIMODf * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                    ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                        vConcepto.Total = gPARAMS02.PremioAsistenciaCc
                    End If
                Else

                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                        vConcepto.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                        vConcepto.Total = vSUELDO_MINIMODf * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                    End If

                End If

                ' When the concept is not captured, the computed amount is held to SalarioMinimoDf
                ' times DNOM. For example, with Sc 300, 14 counted days and DNOM 15, the 280 stays
                ' below the 1500 limit.
                If vConcepto.Total >= vSumaDfxDnom Then
                    vConcepto.Total = vSumaDfxDnom
                End If

            End If

            vConcepto.Exento = 0
            vConcepto.Gravado = vConcepto.Total - vConcepto.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

End Class
