' Computes payroll earning concepts for one worker in one period. Each method reads and overwrites
' entries of a concept collection keyed by text codes. It sets an entry's Total either from
' captured values (Cap1, Cap2, Cap3) or from rules that use worker data, global parameters and day
' counts already stored in other entries (DNOM, DPEND, DVIG, DAUS, DIAST). It then splits Total
' into Exento and Gravado, and some methods add taxable amounts into the running accumulators PGR1
' or PGR2. Because those accumulators use +=, running a method twice in one calculation counts its
' amount twice. None returns a value, and any exception is shown in a message box, leaving entries
' partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.LOGICA
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_SYMERIO
        Implements I_FORMULARIO

#Region "PERCEPCIONES"

        ''' <summary>
        ''' Starts Total at zero so a concept that is not captured contributes nothing. When
        ''' captured, Total is Cap1. The whole amount is taxable and is added to the PGR1
        ''' accumulator.
        ''' </summary>
        Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            Try
                oCONCEPTOS = mCONCEPTOS
                oPERIODO = mPERIODO

                oCONCEPTOS("27E").Total = 0.0#
                If oCONCEPTOS("27E").Capturado Then
                    oCONCEPTOS("27E").Total = oCONCEPTOS("27E").Cap1
                End If

                oCONCEPTOS("PGR1").Total += oCONCEPTOS("27E").Total

                oCONCEPTOS("27E").Exento = 0.0#
                oCONCEPTOS("27E").Gravado = oCONCEPTOS("27E").Total - oCONCEPTOS("27E").Exento

            Catch ex As Exception
                MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
            End Try
        End Function

        Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            Try
                oCONCEPTOS = mCONCEPTOS
                oPERIODO = mPERIODO
                ' Same pattern as 27E: reset, take Cap1 when captured, add the full amount to PGR1
                ' and treat it all as taxable.
                oCONCEPTOS("28").Total = 0.0#
                If oCONCEPTOS("28").Capturado Then
                    oCONCEPTOS("28").Total = oCONCEPTOS("28").Cap1
                End If

                oCONCEPTOS("PGR1").Total += oCONCEPTOS("28").Total

                oCONCEPTOS("28").Exento = 0.0#
                oCONCEPTOS("28").Gravado = oCONCEPTOS("28").Total - oCONCEPTOS("28").Exento

            Catch ex As Exception
                MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Resets and fills concept 29 from Cap1 when captured and marks it fully taxable, but does
        ''' not add it to any accumulator.
        ''' </summary>
        Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            Try
                oCONCEPTOS = mCONCEPTOS
                oPERIODO = mPERIODO

                oCONCEPTOS("29").Total = 0.0#
                If oCONCEPTOS("29").Capturado Then
                    oCONCEPTOS("29").Total = oCONCEPTOS("29").Cap1
                End If

                oCONCEPTOS("29").Exento = 0.0#
                oCONCEPTOS("29").Gravado = oCONCEPTOS("29").Total - oCONCEPTOS("29").Exento

            Catch ex As Exception
                MessageBox.Show("p_29_BONO_ : " & ex.Message)
            End Try

        End Function

        Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            Try
                oCONCEPTOS = mCONCEPTOS
                oPERIODO = mPERIODO
                ' Same reset-then-Cap1 pattern as 27E, with the full amount added to PGR1 and
                ' treated as taxable.
                oCONCEPTOS("29B").Total = 0.0#
                If oCONCEPTOS("29B").Capturado Then
                    oCONCEPTOS("29B").Total = oCONCEPTOS("29B").Cap1
                End If

                oCONCEPTOS("PGR1").Total += oCONCEPTOS("29B").Total

                oCONCEPTOS("29B").Exento = 0.0#
                oCONCEPTOS("29B").Gravado = oCONCEPTOS("29B").Total - oCONCEPTOS("29B").Exento

            Catch ex As Exception
                MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Also writes concept 29. It picks the first nonzero of Cap1, Cap2, Cap3 regardless of
        ''' Capturado. Total is not reset first, so when all three are zero it keeps whatever value
        ''' it already had, and that value is still added to PGR1.
        ''' </summary>
        Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            Try
                oCONCEPTOS = mCONCEPTOS

                If oCONCEPTOS("29").Cap1 <> 0.0# Then
                    oCONCEPTOS("29").Total = oCONCEPTOS("29").Cap1
                ElseIf oCONCEPTOS("29").Cap2 <> 0.0# Then
                    oCONCEPTOS("29").Total = oCONCEPTOS("29").Cap2
                ElseIf oCONCEPTOS("29").Cap3 <> 0.0# Then
                    oCONCEPTOS("29").Total = oCONCEPTOS("29").Cap3
                End If

                oCONCEPTO = oCONCEPTOS("PGR1")
                oCONCEPTO.Total += oCONCEPTOS("29").Total

                oCONCEPTOS("29").Exento = 0.0#
                oCONCEPTOS("29").Gravado = oCONCEPTOS("29").Total - oCONCEPTOS("29").Exento

            Catch ex As Exception
                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Year-end bonus with an annual exemption. Captured Cap1 is a count of days multiplied by
        ''' the daily wage, while Cap2 is a direct amount. When not captured, Cap1 is still read as
        ''' days. The exempt part is capped by what is left of 30 zone minimum wages after the
        ''' exempt amount already accumulated this year in EX30.
        ''' </summary>
        Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim vAGUINALDO_EXENTO As Double
            Dim oCONCEPTO As CLS_CONCEPTO

            Try
                If mCONCEPTOS("30").Capturado Then
                    If mCONCEPTOS("30").Cap1 <> 0.0# Then
                        mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS("30").Cap2 <> 0.0# Then
                        mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                    Else
                        mCONCEPTOS("30").Total = 0.0#
                    End If
                Else
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Example: zone minimum 100 gives a cap of 3000. With 1000 already exempt this
                ' year, 2000 remains.
                vAGUINALDO_EXENTO = gPARAMS02.SalarioMinimoZona * 30
                ' The amounts are compared as strings, so a cap exactly used up becomes zero. Any
                ' other case subtracts the year's exempt total, which can go negative.
                If CStr(vAGUINALDO_EXENTO) = CStr(mANUALES("EX30").AcumuladoAnual) Then vAGUINALDO_EXENTO = 0.0# Else vAGUINALDO_EXENTO -= mANUALES("EX30").AcumuladoAnual
                ' A used-up or overdrawn exemption is floored at 0.01 rather than zero, so a
                ' payment above that still gets 0.01 exempt.
                vAGUINALDO_EXENTO = IIf(vAGUINALDO_EXENTO <= 0.0#, 0.01, vAGUINALDO_EXENTO)
                ' Example with 2000 remaining and a bonus of 2500: EX30 and Exento become 2000,
                ' Gravado 500, and PGR2 grows by 500. A bonus of 1500 falls to the else branch and
                ' is fully exempt, adding 0 to PGR2.
                If mCONCEPTOS("30").Total > vAGUINALDO_EXENTO Then
                    mCONCEPTOS("EX30").Total = vAGUINALDO_EXENTO
                    oCONCEPTO = mCONCEPTOS("PGR2")
                    oCONCEPTO.Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                    mCONCEPTOS("30").Exento = vAGUINALDO_EXENTO
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                Else
                    mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                    oCONCEPTO = mCONCEPTOS("PGR2")
                    oCONCEPTO.Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                    mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Payroll-time variant of the year-end bonus. It does not reduce the exemption by annual
        ''' accumulations and does not add to PGR2. The exempt limit is a flat 30 zone minimum
        ''' wages. The amount is either captured in Cap1 or prorated from the days-per-year
        ''' entitlement in the integration table.
        ''' </summary>
        Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vANTIGUEDAD As Integer
            Dim vFAC_AGUINALDO As Double
            Dim vDIAS_AGUINALDO As Integer
            Dim vBONIFICACION As Integer
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim vTOT_DIAS_MES As Integer
            Dim vSALARIO As Double
            Dim vSALARIO_MINIMO As Double

            Try
                oCONCEPTOS = mCONCEPTOS
                oTRABAJADOR = mTRABAJADOR
                oPERIODO = mPERIODO


                vSALARIO_MINIMO = gPARAMS02.SalarioMinimoZona
                vSALARIO = vSALARIO_MINIMO * 30

                ' Day count of the month in which the period starts. It is used only to decide the
                ' extra bonus day below.
                vTOT_DIAS_MES = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
                If oCONCEPTOS("30").Capturado = True Then
                    oCONCEPTOS("30").Total = oCONCEPTOS("30").Cap1
                    ' Below the limit the whole amount is exempt. At or above it, exactly the
                    ' limit is exempt and the excess is taxable. Example: limit 3000 and a Total
                    ' of 3500 give Exento 3000 and Gravado 500.
                    If vSALARIO > oCONCEPTOS("30").Total Then
                        oCONCEPTOS("30").Exento = oCONCEPTOS("30").Total
                        oCONCEPTOS("30").Gravado = 0
                    Else
                        oCONCEPTOS("30").Exento = vSALARIO

                        oCONCEPTOS("30").Gravado = oCONCEPTOS("30").Total - vSALARIO
                    End If
                    oCONCEPTOS("EX30").Total = oCONCEPTOS("30").Exento
                Else
                    ' One extra day is added only when all of these hold: a 31-day month, a period
                    ' category starting with Q, the period closes the month, the worker type
                    ' starts with C, and the global option PagoConfianza is on.
                    vBONIFICACION = 0
                    If vTOT_DIAS_MES = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        vBONIFICACION = 1
                    End If
                    ' DateDiff by year counts calendar-year boundaries crossed, not full years
                    ' worked. Adding one gives the seniority row to look up. Example: joined in
                    ' March of one year and the period ends in January of the next, giving 1 + 1 =
                    ' 2.
                    vANTIGUEDAD = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
                    Dim mROWS() As DataRow
                    ' Single quotes in the worker type are doubled so the value stays a valid
                    ' literal in the DataTable filter expression. Seniority is matched as text.
                    mROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vANTIGUEDAD & "'")
                    ' With no matching row the factor stays 0, so the computed bonus is 0.
                    If mROWS.Length > 0 Then
                        vDIAS_AGUINALDO = CInt(mROWS(0)("dias_aguinaldo"))
                        vFAC_AGUINALDO = vDIAS_AGUINALDO / 365
                    End If
                    ' The computed factor is written back into Cap1, replacing any captured value
                    ' for later readers of this entry.
                    oCONCEPTOS("30").Cap1 = vFAC_AGUINALDO
                    ' Example: 15 days per year gives 15/365 ≈ 0.041096. With DNOM 15, DPEND 0 and
                    ' a bonus day, 16 × 0.041096 × a daily wage of 500 ≈ 328.77, which is fully
                    ' exempt under a 3000 limit.
                    oCONCEPTOS("30").Total = vFAC_AGUINALDO * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + vBONIFICACION) * oTRABAJADOR.SueldoDiario
                    If vSALARIO > oCONCEPTOS("30").Total Then
                        oCONCEPTOS("30").Exento = oCONCEPTOS("30").Total
                        oCONCEPTOS("30").Gravado = 0
                    Else
                        oCONCEPTOS("30").Exento = vSALARIO

                        oCONCEPTOS("30").Gravado = oCONCEPTOS("30").Total - vSALARIO
                    End If
                    oCONCEPTOS("EX30").Total = oCONCEPTOS("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Profit-sharing payment. When captured, Total is the first nonzero of Cap1, Cap2, Cap3,
        ''' or zero. When not captured, Total keeps its existing value. The exempt part is capped at
        ''' 15 times the minimum wage returned by GetSalarioMinimo_ for this worker and period.
        ''' </summary>
        Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            Dim vPTU_EXENTO As Double
            Dim oCONCEPTO As CLS_CONCEPTO

            Try
                oTRABAJADOR = mTRABAJADOR
                oPERIODO = mPERIODO
                oCONCEPTOS = mCONCEPTOS

                If oCONCEPTOS("31").Capturado Then
                    If oCONCEPTOS("31").Cap1 <> 0.0# Then
                        oCONCEPTOS("31").Total = oCONCEPTOS("31").Cap1
                    ElseIf oCONCEPTOS("31").Cap2 <> 0.0# Then
                        oCONCEPTOS("31").Total = oCONCEPTOS("31").Cap2
                    ElseIf oCONCEPTOS("31").Cap3 <> 0.0# Then
                        oCONCEPTOS("31").Total = oCONCEPTOS("31").Cap3
                    Else
                        oCONCEPTOS("31").Total = 0.0#
                    End If
                End If

                vPTU_EXENTO = GetSalarioMinimo_(oTRABAJADOR, oPERIODO) * 15

                ' Only the portion above the 15-day cap is added to PGR2. EX31 mirrors the exempt
                ' part in both branches.
                If oCONCEPTOS("31").Total > vPTU_EXENTO Then
                    oCONCEPTOS("EX31").Total = vPTU_EXENTO
                    oCONCEPTO = oCONCEPTOS("PGR2")
                    oCONCEPTO.Total += (oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total)
                    oCONCEPTOS("31").Exento = vPTU_EXENTO
                    oCONCEPTOS("31").Gravado = oCONCEPTOS("31").Total - oCONCEPTOS("31").Exento
                Else
                    oCONCEPTOS("EX31").Total = oCONCEPTOS("31").Total
                    oCONCEPTO = oCONCEPTOS("PGR2")
                    oCONCEPTO.Total += (oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total)
                    oCONCEPTOS("31").Exento = oCONCEPTOS("31").Total
                    oCONCEPTOS("31").Gravado = oCONCEPTOS("31").Total - oCONCEPTOS("31").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Total is set only when captured, with no reset, so an uncaptured concept keeps its prior
        ''' value. Whatever Total holds is added to PGR1 and treated as fully taxable.
        ''' </summary>
        Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                oCONCEPTOS = mCONCEPTOS

                If oCONCEPTOS("31A").Capturado Then
                    oCONCEPTOS("31A").Total = oCONCEPTOS("31A").Cap1
                End If

                oCONCEPTOS("PGR1").Total += oCONCEPTOS("31A").Total

                oCONCEPTOS("31A").Exento = 0.0#
                oCONCEPTOS("31A").Gravado = oCONCEPTOS("31A").Total - oCONCEPTOS("31A").Exento
            Catch ex As Exception
                MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Retirement bonus: Cap1 if nonzero, else Cap2, else zero when captured. Otherwise the
        ''' existing Total is kept. The full amount goes to PGR2 with nothing exempt.
        ''' </summary>
        Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            Try
                oCONCEPTOS = mCONCEPTOS

                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0.0# Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0.0# Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0.0#
                    End If
                End If

                oCONCEPTO = oCONCEPTOS("PGR2")
                oCONCEPTO.Total += oCONCEPTOS("32B").Total

                mCONCEPTOS("32B").Exento = 0.0#
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
            End Try
        End Function


#End Region

        ''' <summary>
        ''' Punctuality bonus, with no accumulator update and no exempt part. A captured value is
        ''' taken as is, without the cap. Otherwise only workers with factor category C and one of
        ''' the four listed types earn it. A per-day rate set in PremioPuntualidadCp takes
        ''' precedence over the fixed amount PremioPuntualidadCc.
        ''' </summary>
        Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim vSALARIO_MINIMO_DF As Double
            Dim vSALARIO_MINIMO_ZN As Double
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim vTOTAL_PREMIO As Double
            Dim vDIAS_TRABAJADOS As Double

            Try
                oTRABAJADOR = mTRABAJADOR

                vSALARIO_MINIMO_DF = gPARAMS02.SalarioMinimoDf
                vSALARIO_MINIMO_ZN = gPARAMS02.SalarioMinimoZona
                vDIAS_TRABAJADOS = mCONCEPTOS("DNOM").Total
                ' Ceiling for the computed bonus: the general minimum wage times the payroll days
                ' in DNOM.
                vTOTAL_PREMIO = vSALARIO_MINIMO_DF * vDIAS_TRABAJADOS

                oCONCEPTO = mCONCEPTOS("40")
                If oCONCEPTO.Capturado Then
                    If oCONCEPTO.Cap1 <> 0.0# Then
                        oCONCEPTO.Total = oCONCEPTO.Cap1
                    ElseIf oCONCEPTO.Cap2 <> 0.0# Then
                        oCONCEPTO.Total = oCONCEPTO.Cap2
                    ElseIf oCONCEPTO.Cap3 <> 0.0# Then
                        oCONCEPTO.Total = oCONCEPTO.Cap3
                    Else
                        oCONCEPTO.Total = 0.0#
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ" Then
                            If gPARAMS02.PremioPuntualidadCp > 0.0# Then
                                ' Example: minimum wage 100, rate 0.1, DVIG 15 and DAUS 1 give 100
                                ' × 0.1 × 14 = 140.
                                oCONCEPTO.Total = vSALARIO_MINIMO_DF * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0.0# Then
                                oCONCEPTO.Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        End If
                    End If
                    ' Applies only to the non-captured path. If no rule above matched, the
                    ' existing Total is still capped here. Example: with DNOM 14 the cap is 1400,
                    ' so 140 stands.
                    If oCONCEPTO.Total >= vTOTAL_PREMIO Then oCONCEPTO.Total = vTOTAL_PREMIO
                End If

                oCONCEPTO.Exento = 0.0#
                oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
            Catch ex As Exception
                MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Punctuality bonus by company, branch and position-code prefix, added to PGR1 and fully
        ''' taxable. A captured Cap1 overrides the rules. If no rule matches, Total keeps its
        ''' existing value.
        ''' </summary>
        Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vOPCION As Double
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTO As CLS_CONCEPTO

            Try
                oCONCEPTOS = mCONCEPTOS
                oTRABAJADOR = mTRABAJADOR

                If oCONCEPTOS("40B").Capturado Then
                    oCONCEPTOS("40B").Total = oCONCEPTOS("40B").Cap1
                Else
                    ' Absence days in excess of DIAST, floored at zero. Any excess cancels the
                    ' company 001 amounts below.
                    vOPCION = oCONCEPTOS("DAUS").Total - oCONCEPTOS("DIAST").Total
                    vOPCION = IIf(vOPCION < 0, 0, vOPCION)

                    ' Position prefixes 188, 187 and 32 cannot match the same code, so at most one
                    ' of these three amounts is set.
                    If oTRABAJADOR.ClaveCompania.Trim = "001" And Mid(oTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        oCONCEPTOS("40B").Total = 300
                    End If
                    If oTRABAJADOR.ClaveCompania.Trim = "001" And Mid(oTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        oCONCEPTOS("40B").Total = 200
                    End If
                    If oTRABAJADOR.ClaveCompania.Trim = "001" And Mid(oTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        oCONCEPTOS("40B").Total = 200
                    End If
                    ' Runs after the amounts are set, so a worker with excess absences ends at 0.
                    ' Example: DAUS 2 and DIAST 1 leave 1, so a 300 bonus becomes 0.
                    If oTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(oTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If vOPCION > 0.0# Then oCONCEPTOS("40B").Total = 0.0#
                    End If

                    ' Company 005, branch 012 is not subject to the absence check.
                    If oTRABAJADOR.ClaveCompania.Trim = "005" And oTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(oTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        oCONCEPTOS("40B").Total = 100
                    End If

                End If

                oCONCEPTO = oCONCEPTOS("PGR1")
                oCONCEPTO.Total += oCONCEPTOS("40B").Total

                oCONCEPTOS("40B").Exento = 0.0#
                oCONCEPTOS("40B").Gravado = oCONCEPTOS("40B").Total - oCONCEPTOS("40B").Exento
            Catch ex As Exception
                MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Attendance bonus, built the same way as p_40_PremioPuntualidad but using the
        ''' PremioAsistenciaCp and PremioAsistenciaCc parameters and concept 41. It has no
        ''' accumulator update and nothing exempt.
        ''' </summary>
        Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim vSALARIO_MINIMO_DF As Double
            Dim vSALARIO_MINIMO_ZN As Double
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim vTOTAL_PREMIO As Double
            Dim vEXENTO As Double
            Dim vDIAS_TRABAJADOS As Double

            Try
                oTRABAJADOR = mTRABAJADOR

                vSALARIO_MINIMO_DF = gPARAMS02.SalarioMinimoDf
                vSALARIO_MINIMO_ZN = gPARAMS02.SalarioMinimoZona
                vDIAS_TRABAJADOS = mCONCEPTOS("DNOM").Total
                vTOTAL_PREMIO = vSALARIO_MINIMO_DF * vDIAS_TRABAJADOS

                oCONCEPTO = mCONCEPTOS("41")
                If oCONCEPTO.Capturado Then
                    If oCONCEPTO.Cap1 <> 0.0# Then
                        oCONCEPTO.Total = oCONCEPTO.Cap1
                    ElseIf oCONCEPTO.Cap2 <> 0.0# Then
                        oCONCEPTO.Total = oCONCEPTO.Cap2
                    ElseIf oCONCEPTO.Cap3 <> 0.0# Then
                        oCONCEPTO.Total = oCONCEPTO.Cap3
                    Else
                        oCONCEPTO.Total = 0.0#
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ" Then

                            If gPARAMS02.PremioAsistenciaCp > 0.0# Then
                                oCONCEPTO.Total = vSALARIO_MINIMO_DF * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0.0# Then
                                oCONCEPTO.Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        End If
                    End If
                    ' The DNOM-based ceiling applies only when the amount was computed rather than
                    ' captured.
                    If oCONCEPTO.Total >= vTOTAL_PREMIO Then oCONCEPTO.Total = vTOTAL_PREMIO
                End If

                oCONCEPTO.Exento = 0.0#
                oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento

            Catch ex As Exception
                MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Only a captured Cap1 sets Total, and Total is not reset otherwise. The amount is fully
        ''' taxable and is not added to any accumulator.
        ''' </summary>
        Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO

            Try
                oCONCEPTOS = mCONCEPTOS
                oTRABAJADOR = mTRABAJADOR
                oPERIODO = mPERIODO

                If oCONCEPTOS("41A").Capturado Then
                    oCONCEPTOS("41A").Total = oCONCEPTOS("41A").Cap1
                End If

                oCONCEPTOS("41A").Exento = 0.0#
                oCONCEPTOS("41A").Gravado = oCONCEPTOS("41A").Total - oCONCEPTOS("41A").Exento
            Catch ex As Exception
                MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Perfect-attendance bonus added to PGR1 and fully taxable. A captured Cap1 takes
        ''' priority.
        ''' </summary>
        Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTO As CLS_CONCEPTO

            Try
                oCONCEPTOS = mCONCEPTOS
                oTRABAJADOR = mTRABAJADOR

                If oCONCEPTOS("41B").Capturado Then
                    oCONCEPTOS("41B").Total = oCONCEPTOS("41B").Cap1
                Else
                    ' For company 005, branch 005, the amount is copied from concept 40B's
                    ' captured Cap1, not from the Total computed for 40B. Other workers keep their
                    ' existing Total.
                    If oTRABAJADOR.ClaveCompania.Trim = "005" And oTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        oCONCEPTOS("41B").Total = oCONCEPTOS("40B").Cap1
                    End If
                End If

                oCONCEPTO = oCONCEPTOS("PGR1")
                oCONCEPTO.Total += oCONCEPTOS("41B").Total

                oCONCEPTOS("41B").Exento = 0.0#
                oCONCEPTOS("41B").Gravado = oCONCEPTOS("41B").Total - oCONCEPTOS("41B").Exento
            Catch ex As Exception
                MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
            End Try

        End Function

    End Class

End Namespace
