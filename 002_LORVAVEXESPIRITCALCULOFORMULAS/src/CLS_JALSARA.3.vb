' Calculates payroll perception concepts for one worker and period, reading captured values
' (Capturado, Cap1 to Cap3) from a concepts collection keyed by code and writing back Total,
' Exento and Gravado on the same concept objects. Many methods take the first nonzero capture as
' the total. Others derive it from day counts (DVIG, DVAC), the daily wage, GetSalarioMinimo_,
' annual accumulations in a second collection, or the shared gdtDATOsEXTRAS table. Several methods
' also add into running accumulator concepts (PGR1, PGR2, PGR3, EXEN), so running one twice in a
' calculation adds twice. Each method catches its own errors and shows a message box instead of
' rethrowing, so updates made before a failure remain.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_LOGICA_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

   ''' <summary>
   ''' When concept 23 is captured with a nonzero Cap1, its total is Cap1 prorated by valid days.
   ''' Otherwise the Total it already holds is kept and still added to PGR1. Example: category
   ''' "S...", Cap1 = 700 and DVIG total 6 give 700 / 7 * 6 = 600.
   ''' </summary>
   Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nD As Integer
        Dim nSUELDO As Double

        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc


        Try
            mCPTOS = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO

            ' Only the first character of the category decides the divisor: 7 for "S", 15 for
            ' anything else, including an empty category.
            nD = IIf(Mid(mPER.Categoria, 1, 1) = "S", 7, 15)

            With mCPTOS
                If .Item("23").Capturado = True Then
                    If .Item("23").Cap1 <> 0 Then .Item("23").Total = ((.Item("23").Cap1 / nD) * .Item("DVIG").Total)
                Else
                End If

                ' Exento is forced to zero, so the whole total is taxable, and the whole total is
                ' what goes into PGR1.
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
            Exit Try
Continuar:

        Catch ex As Exception
            ' A missing concept key ("23", "DVIG" or "PGR1") lands here, and any assignments
            ' already made stay in place.
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2, Cap3 becomes the total whether or not Capturado is set. If
    ''' all three are zero, Total is left unchanged rather than reset. Example: Cap1 = 0, Cap2 =
    ''' 250, Cap3 = 400 gives 250. The full amount is taxable and is added to PGR1.
    ''' </summary>
    Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nSUELDO As Double

        Try
            mCPTOS = mCONCEPTOS

            With mCPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same precedence and PGR1 accumulation as p_24_LIDER_DE_SERVICIO_, applied to concept 24A.
    ''' With all captures at zero, the prior Total is reused.
    ''' </summary>
    Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nSUELDO As Double

        Try
            mCPTOS = mCONCEPTOS

            With mCPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 precedence as the other fixed-amount concepts, for concept 27. The
    ''' result is fully taxable and added to PGR1.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nSUELDO As Double

        Try
            mCPTOS = mCONCEPTOS

            With mCPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 29: first nonzero capture, prior Total kept when all are zero,
    ''' whole amount added to PGR1 with no exemption.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nSUELDO As Double

        Try
            mCPTOS = mCONCEPTOS

            With mCPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Here Cap1 is a number of days multiplied by the daily wage, while Cap2 is a direct amount.
    ''' When the concept is not captured, Cap1 times SueldoDiario is still used. The exempt ceiling
    ''' is minimum wage times 30, reduced by what EX30 has already accumulated this year and floored
    ''' at zero. Only the part above it goes into PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'OBJETIVO : Calcualr Aguinaldo

        Dim nEXENTO As Double

        Try
            With mCONCEPTOS

                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = (.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = (.Item("30").Cap1 * mTRABAJADOR.SueldoDiario)
                End If


                ' Worked case: a minimum wage of 200 gives 6000; with 2500 already in EX30 the
                ' ceiling is 3500. A total of 5000 then splits into 3500 exempt and 1500 taxable,
                ' and PGR2 grows by 1500.
                nEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                nEXENTO -= mANUALES("EX30").AcumuladoAnual

                ' Without this floor, an annual accumulation above the ceiling would make Exento
                ' negative and Gravado larger than Total.
                nEXENTO = IIf(nEXENTO < 0, 0, nEXENTO)

                If .Item("30").Total > nEXENTO Then
                    .Item("EX30").Total = (nEXENTO)
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = (nEXENTO)
                    .Item("30").Gravado = ((.Item("30").Total) - .Item("30").Exento)


                Else
                    ' The total fits within the remaining ceiling, so all of it is exempt and PGR2
                    ' receives zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = ((.Item("30").Total) - .Item("30").Exento)

                End If

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, a captured Cap1 here is an amount, not days. When not captured, the
    ''' amount is prorated over the days worked from January 1 of the termination year (or the later
    ''' hire date) through FechaBaja, minus absences. That prorated day figure is written back into
    ''' Cap1. The exemption split into EX30 and PGR2 then follows the same rules as p_30_AGUINALDO_.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim nD, nDT As Integer
        Dim nDA As Integer
        Dim nSUELDO As Double
        Dim nEXENTO As Double
        Dim nPromedio As Double

        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADOR
        Dim mTable As DataTable
        Dim mROW() As DataRow
        Dim mFECHA As Date
        Dim mFILTRO As String
        Dim mMONTO As Double

        Try
            mCPTOS = mCONCEPTOS
            mTRA = mTRABAJADOR
            mPER = mPERIODO

            With mCPTOS

                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' January 1 is built directly as a Date. The year comes from the termination
                    ' date, not from the system clock.
                    mFECHA = New Date(mTRA.FechaBaja.Year, 1, 1) 'Inicio de Año
                    ' A hire date later in the year moves the start of the counted span to the
                    ' hire date.
                    If mTRA.FechaIngreso >= mFECHA Then mFECHA = mTRA.FechaIngreso

                    'Obtener Dias Ausentismo
                    mTable = mTRA.GetAusentismos
                    ' If the worker has no absence table, nDA stays zero and no days are
                    ' subtracted.
                    If Not mTable Is Nothing Then
                        ' The DataTable.Select filter brackets both dates inclusively using
                        ' #MM/dd/yyyy# literals and keeps only the listed absence types. Each
                        ' matching row counts as one absence day.
                        mFILTRO = "(fecha_ausentismo>=#" & Format(mFECHA, "MM/dd/yyyy") & "#) AND " & _
                                  "(fecha_ausentismo<=#" & Format(mTRA.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                  "(tipo_ausentismo IN ('F','P','X','S'))"
                        mROW = mTable.Select(mFILTRO)
                        nDA = mROW.Length
                    End If

                    'Obtener Dias del Empleado
                    nDT = DateDiff(DateInterval.Day, mFECHA, mTRA.FechaBaja)
                    nDT -= nDA
                    ' Adding 1 makes the span include both endpoints. A termination date before
                    ' the start yields zero days whatever the absences were. Example: Jan 1 to Mar
                    ' 31 of a non-leap year is a DateDiff of 89; minus 4 absences gives 85, plus 1
                    ' gives 86.
                    If mTRA.FechaBaja >= mFECHA Then
                        nDT += 1
                    Else
                        nDT = 0
                    End If

                    ' Example: PrestacionAguinaldo 15 gives 15 / 365 ≈ 0.041096 per day. Over 86
                    ' days that is about 3.534 days, and at a SueldoDiario of 300 about 1060.27.
                    nPromedio = mTRA.PrestacionAguinaldo / 365
                    nD = nDT
                    mMONTO = nPromedio * nD * mTRA.SueldoDiario
                    ' Cap1 is overwritten with the computed days, so anything reading Cap1
                    ' afterwards sees days, not a captured amount.
                    .Item("30").Cap1 = nPromedio * nD
                    .Item("30").Total = mMONTO
                End If

                ' Same ceiling as p_30_AGUINALDO_: minimum wage times 30, less the annual EX30
                ' accumulation, floored at zero.
                nEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                nEXENTO -= mANUALES("EX30").AcumuladoAnual

                nEXENTO = IIf(nEXENTO < 0, 0, nEXENTO)

                If .Item("30").Total > nEXENTO Then
                    .Item("EX30").Total = (nEXENTO)
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = (nEXENTO)
                    .Item("30").Gravado = ((.Item("30").Total) - .Item("30").Exento)

                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = ((.Item("30").Total) - .Item("30").Exento)

                End If

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero capture wins, or zero if none. When not captured, the Total
    ''' already held is kept. The exempt ceiling is minimum wage times 15 with no annual
    ''' accumulation subtracted, and only the excess goes to PGR3. Example: a minimum wage of 200
    ''' gives 3000; a total of 5000 puts 3000 in EX31 and adds 2000 to PGR3.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc, mPER As CLS_PERIODO
        Dim nEXE, nPTU, nD As Double

        Try
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCPTOS = mCONCEPTOS

            With mCPTOS
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                'Obtener Exento PTU
                nEXE = GetSalarioMinimo_(mTRA, mPER) * 15
                If .Item("31").Total > nEXE Then
                    .Item("EX31").Total = nEXE
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = nEXE
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed-amount pattern for concept 31A: first nonzero of Cap1 to Cap3, Total unchanged when
    ''' all are zero, no exemption, and the whole amount is added to PGR1.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nSUELDO As Double

        Try
            mCPTOS = mCONCEPTOS

            With mCPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same fixed-amount pattern for concept 31B, fully taxable and added to PGR1.
    ''' </summary>
    Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nSUELDO As Double

        Try
            mCPTOS = mCONCEPTOS

            With mCPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, only Cap1 then Cap2 are considered (Cap3 is ignored) and zero is the
    ''' fallback. When not captured, the existing Total is kept. The whole total is added to PGR2
    ''' rather than PGR1, with nothing exempt.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nSUELDO As Double

        Try
            mCPTOS = mCONCEPTOS

            With mCPTOS

                If .Item("32B").Capturado = True Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1

                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2

                    Else
                        .Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With
            Exit Try
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero capture or zero is used. Otherwise a per-day rate from the
    ''' p_puntualidad column of the worker's row in gdtDATOsEXTRAS is multiplied by DVIG plus DVAC
    ''' totals. Example: a rate of 20 with DVIG 6 and DVAC 1 gives 140. With no matching row the
    ''' total is 0. The amount is fully taxable and no accumulator is touched.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'OBJETIVO : Premio por Puntualidad (Checador)

        Dim CPTO As CLS_CONCEPTO
        Dim ROW() As DataRow
        Dim mTRA As CLS_TRABAJADORc
        Dim mMONTO As Double

        Try
            'VARIABLES DE TRABAJO
            mTRA = mTRABAJADOR
            CPTO = mCONCEPTOS("40")

            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    CPTO.Total = CPTO.Cap1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Total = 0
                ' The key is trimmed and its single quotes are doubled, so an apostrophe in the
                ' key cannot end the quoted literal in the Select expression.
                ROW = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRA.Clave.Trim.Replace("'", "''") & "'")
                If ROW.Length > 0 Then
                    ' Only the first matching row is read, and a DBNull rate becomes 0.
                    mMONTO = IIf(Not IsDBNull(ROW(0).Item("p_puntualidad")), ROW(0).Item("p_puntualidad"), 0)
                    mMONTO = mMONTO * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total)
                End If
                CPTO.Total = mMONTO
            End If

            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad for concept 41, reading the p_asistencia column instead. The
    ''' uncaptured amount is that per-day rate times DVIG plus DVAC.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CPTO As CLS_CONCEPTO
        Dim ROW() As DataRow
        Dim mTRA As CLS_TRABAJADORc
        Dim mMONTO As Double

        Try
            'VARIABLES DE TRABAJO
            mTRA = mTRABAJADOR
            CPTO = mCONCEPTOS("41")

            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    CPTO.Total = CPTO.Cap1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Total = 0
                ROW = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRA.Clave.Trim.Replace("'", "''") & "'")
                If ROW.Length > 0 Then
                    mMONTO = IIf(Not IsDBNull(ROW(0).Item("p_asistencia")), ROW(0).Item("p_asistencia"), 0)
                    mMONTO = mMONTO * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total)
                End If
                CPTO.Total = mMONTO
            End If

            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured concept takes Cap1 or zero, and Exento, Gravado and EXEN are left untouched on
    ''' that path. Otherwise the amount is the daily wage times a percentage times paid days, capped
    ''' by a ceiling derived from the minimum wage. The whole result is exempt and is added to EXEN.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'OBJETIVO : Calcular Fondo de Ahorro
        Dim mCPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mSUELDO As Double
        Dim mMONTO, mMAXIMO, mPORC As Double
        Dim mDT, mDA As Integer

        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc


        Try
            mPER = mPERIODO
            mTRA = mTRABAJADOR
            mCPTOS = mCONCEPTOS

            With mCPTOS
                If mCONCEPTOS("42").Capturado = True Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    Else
                        mCONCEPTOS("42").Total = 0
                    End If

                Else
                    mSUELDO = GetSalarioMinimo_(mTRA, mPER)
                    ' Example: a minimum wage of 100 gives 100 × 30.4166 × 10 × 0.13 = 3954.158,
                    ' halved to 1977.079.
                    mMAXIMO = mSUELDO * 30.4166 * 10 * 0.13
                    mMAXIMO = mMAXIMO / 2

                    mDT = mPER.Dias
                    ' CInt rounds the day total to an Integer using banker's rounding, so 14.5
                    ' becomes 14.
                    mDA = CInt(.Item("DVIG").Total + .Item("DVAC").Total)

                    ' The percentage comes from gPARAMS02 and depends only on whether the worker
                    ' type's first character is "S".
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPORC = gPARAMS02.FondoAhorroSp
                    Else
                        mPORC = gPARAMS02.FondoAhorroCp
                    End If

                    mMONTO = mTRA.SueldoDiario * mDA * mPORC
                    ' Within the ceiling, the full percentage applies. Above it, the ceiling is
                    ' spread over the period days and scaled by the days paid. Example: ceiling
                    ' 1977.079, period 15 days, 15 days paid, rate 0.13. A wage of 1000 gives
                    ' 1950, which is kept; a wage of 1200 gives 2340, which is replaced by
                    ' 1977.079 / 15 × 15 = 1977.079.
                    If mMONTO <= mMAXIMO Then
                        mMONTO = mTRA.SueldoDiario * mPORC * mDA
                    Else
                        mMONTO = (mMAXIMO / mDT) * mDA
                    End If

                    .Item("42").Total = mMONTO

                    ' The whole amount is recorded as exempt in EX42 and added to EXEN, leaving
                    ' Gravado at zero.
                    .Item("EX42").Total = mMONTO
                    .Item("EXEN").Total += .Item("EX42").Total

                    .Item("42").Exento = mMONTO
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero capture or zero is used. When not captured, the existing
    ''' Total is kept. Exento and Gravado are both forced to zero, and no accumulator is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCPTO As CLS_CONCEPTO

        Try
            mCPTO = mCONCEPTOS("42A")
            If mCPTO.Capturado Then
                If mCPTO.Cap1 <> 0 Then
                    mCPTO.Total = mCPTO.Cap1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            End If

            mCPTO.Exento = 0
            mCPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same handling as p_42A_InteresesFondoAhorro for concept 44: the total comes from the
    ''' captures when captured, is kept otherwise, and is reported as neither exempt nor taxable.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCPTO As CLS_CONCEPTO

        Try
            mCPTO = mCONCEPTOS("44")
            If mCPTO.Capturado Then
                If mCPTO.Cap1 <> 0 Then
                    mCPTO.Total = mCPTO.Cap1
                ElseIf mCPTO.Cap2 <> 0 Then
                    mCPTO.Total = mCPTO.Cap2
                ElseIf mCPTO.Cap3 <> 0 Then
                    mCPTO.Total = mCPTO.Cap3
                Else
                    mCPTO.Total = 0
                End If
            End If

            mCPTO.Exento = 0
            mCPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

End Class
