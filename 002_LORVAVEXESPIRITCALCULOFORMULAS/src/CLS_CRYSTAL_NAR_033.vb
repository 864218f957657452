' Computes payroll concept amounts for one worker and one period, reading and writing entries of a
' shared concept collection keyed by codes such as "01", "02A", "DNOM" and "PGR1". Most methods
' pick between a hand-captured value (Cap1 as days times the daily salary, or Cap2/Cap3 as a ready
' amount) and a value derived from a counter concept such as DVIG, SEPD or DIASF. The counters are
' shared in both directions: a captured day count is written back into its counter, and an
' uncaptured concept reads its days from that counter. Calling order matters because p_01_Sueldo
' assigns DNOM while p_02_SeptimoDia adds to it, and several methods only ever add their total
' into PGR1. Every method sets Exento to zero so the whole total is taxable, shows any exception
' in a message box, and never assigns a return value, so each returns Nothing.
Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO
    Private OPERACION As String


#Region "NOMINA"


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Computes concept "01". When it is captured, Cap1 counts days, so 15 days at a daily salary
    ''' of 400 gives 6000, and Cap2 is a ready amount used only when Cap1 is zero. When it is not
    ''' captured, the days come from DVIG.Total. A salary validity path that applies only in mode
    ''' "N" may instead take the total from the worker's vig_sueldo_diario.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                  modo As String) As Object

        Try
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim cps As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim per As CLS_PERIODO = mPERIODO

            'GANANCIAS

            'SUELDOS Y SALARIOS
            If cps("01").Capturado Then
                ' Cap1 takes precedence, so a non-zero Cap1 ignores Cap2, and a captured concept
                ' with both at zero yields a total of 0.
                If cps("01").Cap1 <> 0 Then
                    ' DNOM is assigned here rather than added to. p_02_SeptimoDia later adds its
                    ' own days to DNOM, so if that method ran first its days would be overwritten.
                    cps("DNOM").Total = cps("01").Cap1
                    cps("01").Total = tra.SueldoDiario * cps("01").Cap1
                ElseIf cps("01").Cap2 <> 0 Then
                    cps("01").Total = cps("01").Cap2
                Else
                    cps("01").Total = 0
                End If

            Else
                ' Both branches set Cap1 from DVIG.Total. Capturing DVIG only decides whether the
                ' salary validity check below is skipped.
                If cps("DVIG").Capturado Then
                    cps("01").Cap1 = cps("DVIG").Total
                    cps("01").Total = tra.SueldoDiario * cps("01").Cap1
                Else
                    cps("01").Cap1 = cps("DVIG").Total
                    ' The basic kardex is loaded on every run that reaches this branch, before the
                    ' validity check on the next line.
                    tra.LoadKardexBasico()
                    ' The check uses And rather than AndAlso, so
                    ' GetValidaSueldosVigenciaMovimiento is evaluated even when modo is not "N".
                    ' Both the company key and the payroll type are trimmed before the call.
                    If tra.GetValidaSueldosVigenciaMovimiento(tra.ClaveCompania.Trim(), per.TipoNomina.ToString.Trim()) And modo = "N" Then
                        ' The worker is passed to its own method, which fills vig_sueldo_diario.
                        ' The next line then takes that value as the whole total, without
                        ' multiplying it by Cap1.
                        tra.MovimientoEnPeriodoActualVigenciasSueldoDiario(tra, per.TipoNomina.ToString.Trim())
                        cps("01").Total = tra.vig_sueldo_diario
                    Else
                        cps("01").Total = tra.SueldoDiario * cps("01").Cap1
                    End If
                End If
            End If

            ' An Exento of zero makes Gravado equal to the full total. The total is then added
            ' into PGR1, so calling this method twice would add it twice.
            cps("01").Exento = 0
            cps("01").Gravado = cps("01").Total - cps("01").Exento
            cps("PGR1").Total += cps("01").Total

        Catch ex As Exception
            ' After an exception, any concept fields already written stay as they are, and the
            ' function still returns Nothing.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "01A". A captured Cap1 is taken as the amount itself, not as days;
    ''' otherwise the worker's monthly salary is used whole.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim cps As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR

            'POR SUELDO MENSUAL
            If cps("01A").Capturado Then
                cps("01A").Total = cps("01A").Cap1
            Else
                cps("01A").Total = tra.SueldoMensual
            End If

            ' PGR1 depends only on Total, so adding it before setting Exento and Gravado does not
            ' change the result.
            cps("PGR1").Total += cps("01A").Total
            cps("01A").Exento = 0
            cps("01A").Gravado = cps("01A").Total - cps("01A").Exento

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "01B". Only the captured case assigns Total.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim cps As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cps("01B").Capturado Then
                cps("01B").Total = cps("01B").Cap1
            End If

            ' When "01B" is not captured, Total keeps whatever value the collection already held,
            ' and that value is still added into PGR1.
            cps("PGR1").Total += cps("01B").Total

            cps("01B").Exento = 0
            cps("01B").Gravado = cps("01B").Total - cps("01B").Exento

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seventh day concept "02". Unlike the salary concepts, its total is not added
    ''' into PGR1 here.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02")

            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    ' A captured day count does three things: it prices the days at the daily
                    ' salary, adds them to DNOM, and records them in SEPD.Total. For example, 1
                    ' day at 400 gives 400, and a DNOM of 15 set by p_01_Sueldo becomes 16.
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario : mCONCEPTOS("DNOM").Total += cps.Cap1 : mCONCEPTOS("SEPD").Total = cps.Cap1
                ElseIf cps.Cap2 <> 0 Then
                    ' Cap2, then Cap3, are ready amounts; each is used only when every earlier
                    ' field is zero.
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                ' The comparison is an exact string match against "NO". Any other value, including
                ' an empty one, reads the days from SEPD.Total instead of SEPD.Cap1.
                If gPARAMS02.PagoVigencia = "NO" Then
                    cps.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    cps.Cap1 = mCONCEPTOS("SEPD").Total
                End If
                cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

#End Region

#Region "NO PERCEPCIONES"

    ''' <summary>
    ''' Computes the unjustified absence concept "02A" as a negative amount. Captured days are
    ''' written into DIASF, and an uncaptured concept reads its days from DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02A")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = cps.Cap1
                    ' Multiplying by -1 makes the concept a deduction: 2 days at 400 gives -800.
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    ' Cap2 and Cap3 are stored without the -1, so the sign of the result is
                    ' whatever sign was captured.
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                ' Cap1 mirrors the counter's day count, so the concept shows the days it was
                ' priced on.
                cps.Cap1 = mCONCEPTOS("DIASF").Total
                If mCONCEPTOS("DIASF").Total >= 15 Then
                    cps.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)
                Else
                    cps.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the sickness incapacity concept "02B" on the same pattern, with DINCAP as its day
    ''' counter. Captured days overwrite DINCAP.Total rather than adding to it.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02B")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then

                    mCONCEPTOS("DINCAP").Total = cps.Cap1
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DINCAP").Total
                ' For example, 3 incapacity days at 400 gives -1200. Zero days gives 0.
                cps.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * (-1)
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the maternity incapacity concept "02C" on the same negative pattern, with DIASM as
    ''' its day counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02C")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = cps.Cap1
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DIASM").Total
                ' The result is negative days times the daily salary; 10 days at 400 gives -4000.
                cps.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * (-1)
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the work-risk incapacity concept "02D" on the same negative pattern, with DIAST as
    ''' its day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02D")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = cps.Cap1
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DIAST").Total
                ' The days read from DIAST are copied into Cap1 just above, so both the captured
                ' and uncaptured paths leave Cap1 holding the priced days.
                cps.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * (-1)
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "02E" on the same negative pattern, with DIASO as its day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02E")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = cps.Cap1
                    ' The day count is written to DIASO before pricing, so a later read of DIASO
                    ' sees the captured days.
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DIASO").Total
                cps.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * (-1)
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the unpaid leave concept "02F" on the same negative pattern, with DIASP as its day
    ''' counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02F")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = cps.Cap1
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DIASP").Total
                ' The result is negative: 1 day at 400 gives -400.
                cps.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * (-1)
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the late-arrival concept "02G" on the same negative pattern, with DIASR as its
    ''' count. Each counted unit is priced as a full daily salary.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02G")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = cps.Cap1
                    ' Captured units are written to DIASR and priced negatively; 2 units at 400
                    ' gives -800.
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DIASR").Total
                cps.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * (-1)
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the suspension concept "02H" on the same negative pattern, with DIASS as its day
    ''' counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02H")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = cps.Cap1
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DIASS").Total
                ' With DIASS at 0, the total is 0 and nothing is deducted.
                cps.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * (-1)
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the paid leave concept "02I" with DIASC as its day counter. Both day-based branches
    ''' give positive amounts, unlike the other concepts in this region.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02I")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    ' Captured days overwrite DIASC.Total; for example, 2 days at 400 gives +800.
                    mCONCEPTOS("DIASC").Total = cps.Cap1
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DIASC").Total
                ' This branch gives a positive amount, like the captured Cap1 branch above.
                cps.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario 'valores positivos
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the paternity leave concept "02P" as a positive amount. It has no Cap2 or Cap3
    ''' branch, and it reads DPXP without writing to it.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02P")

            If cps.Capturado Then
                If cps.Cap1 <> 0 Then

                    ' In the captured case Cap1 is a ready amount, not a day count, so it is not
                    ' multiplied by the daily salary.
                    cps.Total = cps.Cap1
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DPXP").Total
                ' When not captured, the DPXP days are priced at the daily salary, so 5 days at
                ' 400 gives 2000.
                cps.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "02J" on the same negative pattern, with DIASX as its day counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_CONCEPTO = mCONCEPTOS("02J")
            If cps.Capturado Then
                If cps.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = cps.Cap1
                    cps.Total = cps.Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                ElseIf cps.Cap2 <> 0 Then
                    cps.Total = cps.Cap2
                ElseIf cps.Cap3 <> 0 Then
                    cps.Total = cps.Cap3
                Else
                    cps.Total = 0
                End If
            Else
                cps.Cap1 = mCONCEPTOS("DIASX").Total
                ' The DIASX days copied into Cap1 just above are priced negatively; 3 days at 400
                ' gives -1200.
                cps.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * (-1)
            End If

            cps.Exento = 0
            cps.Gravado = cps.Total - cps.Exento

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Computes the commission concept "03" from the first non-zero of Cap1, Cap2 and Cap3, without
    ''' checking Capturado. For example, Cap1 = 0 and Cap2 = 1500 gives 1500.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim cps As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cps("03").Cap1 <> 0 Then
                cps("03").Total = cps("03").Cap1
            ElseIf cps("03").Cap2 <> 0 Then
                cps("03").Total = cps("03").Cap2
            ElseIf cps("03").Cap3 <> 0 Then
                cps("03").Total = cps("03").Cap3
            End If

            ' When all three are zero, Total keeps its prior value, and that value is still added
            ' into PGR1.
            cps("PGR1").Total += cps("03").Total

            cps("03").Exento = 0
            cps("03").Gravado = cps("03").Total - cps("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the extra rooms concept "04". Captured values are priced with the
    ''' gPARAMS02.CuartosExtras rate; otherwise room count and cost come from a calculation query
    ''' over the period's dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Declared before the Try, and then replaced by the query result rather than filled in
        ' place.
        Dim Tabla_CX As New DataTable
        Try : Dim Cps As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS : Dim Tra As CLS_TRABAJADORc = mTRABAJADOR : Dim Per As CLS_PERIODO = mPERIODO
            Dim dr_CE As DataRow
            Dim decCOSTO_TOTAL As Double = 0.0#
            Dim intTOTALCUARTOS As Integer = 0

            ' Total is reset first, so a missing query result leaves it at 0 rather than at a
            ' stale value.
            Cps("04").Total = 0
            If Cps("04").Capturado Then
                ' Cap1 counts rooms and Cap2 adds a fixed amount: 3 rooms at a rate of 200 plus a
                ' Cap2 of 50 gives 650.
                Cps("04").Total = Cps("04").Cap1 * gPARAMS02.CuartosExtras
                Cps("04").Total += Cps("04").Cap2
            Else
                ' The company key, worker key and form key are trimmed, and the form key is
                ' upper-cased before the query.
                Tabla_CX = CLS_CALCULO.CalculoCuartosExtras(Tra.ClaveCompania.Trim(), Tra.Clave.Trim(), Per.FechaInicial, Per.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim())
                If (Not Tabla_CX Is Nothing) Then
                    ' Only the first row is read. An empty table leaves both the cost and the
                    ' count at their 0 defaults, so Cap1 and Total become 0.
                    If Tabla_CX.Rows.Count > 0 Then
                        dr_CE = Tabla_CX.Rows(0)
                        ' A DBNull in COSTO_TOTAL or TOTAL_CUARTOS becomes 0 before conversion, so
                        ' a null column does not raise an error.
                        decCOSTO_TOTAL = CDbl(IIf(Not IsDBNull(dr_CE("COSTO_TOTAL")), dr_CE("COSTO_TOTAL"), 0))
                        intTOTALCUARTOS = CInt(IIf(Not IsDBNull(dr_CE("TOTAL_CUARTOS")), dr_CE("TOTAL_CUARTOS"), 0))
                    End If
                    ' These assignments sit inside the Nothing check. A Nothing table leaves Cap1
                    ' unchanged and Total at the 0 set above.
                    Cps("04").Cap1 = intTOTALCUARTOS
                    Cps("04").Total = decCOSTO_TOTAL
                End If
            End If
            ' The amount is added into PGR1 on both paths, including a result of 0.
            Cps("PGR1").Total += Cps("04").Total

            Cps("04").Exento = 0
            Cps("04").Gravado = Cps("04").Total - Cps("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region


End Class
