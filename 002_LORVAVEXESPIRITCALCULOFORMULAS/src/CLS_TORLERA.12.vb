' Payroll formulas that each take a worker, a period and the collection of concepts, and write
' their results into the Total of named concepts in that collection. None of them returns a value,
' so they pass data only through that shared collection. The aguinaldo, vacation and
' vacation-premium provisions look up days and a percentage in dbTIPOSINTEGRACION by worker type
' and seniority. They scale that by the DNOM, SEPD and DPEND totals and the daily wage. Later
' steps read totals that earlier ones write: payment routing needs PERC and DEDU, EXDED/EXNDE need
' EXEN, and SAR reads DAUS, so the calls must run in that order. Every method catches its own
' exceptions and shows the message, which leaves any concept not yet written unchanged.
Imports ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.HR_FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.HR_FORMULAS_CALNEDEX

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Aguinaldo provision: the yearly aguinaldo days for the worker's type and seniority, prorated
    ''' over 365 and applied to the days paid in this period times SueldoDiario. With 15 table days,
    ''' DNOM+SEPD+DPEND = 15, no extra day and SueldoDiario 300, it gives 15/365*15*300 = 184.93.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '************************************************************************
        'PROVISION DE AGUINALDO
        '************************************************************************
        Try
            Dim cCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO

            cCONCEPTO = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO

            Dim mValor1, mDias, mAntiguedad, mDias2 As Integer
            Dim mSem As Integer = IIf(Mid$(cPERIODO.Categoria, 1, 1) = "S", 1, 0)
            ' Days in the month of the period's start date; the extra-day test below looks only at
            ' this month, not at the month of FechaFinal.
            mDias2 = Date.DaysInMonth(Year(cPERIODO.FechaInicial), Month(cPERIODO.FechaInicial))

            mValor1 = 0
            ' Adds one paid day when a fortnight ('Q' category) closes a 31-day month and the
            ' worker type starts with 'C' and PagoConfianza is on. VB's And does not
            ' short-circuit, so every operand is evaluated, and a Nothing TipoTrabajador throws
            ' even when an earlier test is false.
            If mDias2 = 31 And Mid$(cPERIODO.Categoria, 1, 1) = "Q" And cPERIODO.IsMesFin And Mid$(cTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mValor1 = 1
            End If


            ' Completed years of service, and the +1 makes the first year 1. A hire in December
            ' with a period ending the following January gives 0 + 1 = 1.
            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Single quotes in the worker type are doubled so the filter expression stays valid.
            ' Seniority is compared as a quoted string against the antiguedad column, and when
            ' several rows match, only the first is used.
            Dim mrwTIPOSINT() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")

            Dim mValor_ As Double
            ' When no row matches the type and seniority, mValor_ keeps its default 0, and AGUI is
            ' then overwritten with 0 rather than left as it was.
            If mrwTIPOSINT.Length > 0 Then
                ' The column value is converted implicitly to Integer. A DBNull here throws, the
                ' catch shows the message, and AGUI keeps its previous total.
                mDias = mrwTIPOSINT(0).Item("dias_aguinaldo")
                ' VB's / is floating-point division, so mDias/365 is a fraction (15/365 = 0.041)
                ' and not truncated to 0.
                mValor_ = (mDias / 365) * (cCONCEPTO.Item("DNOM").Total + cCONCEPTO.Item("SEPD").Total + cCONCEPTO.Item("DPEND").Total + mValor1) * mTRABAJADOR.SueldoDiario
            End If
            cCONCEPTO.Item("AGUI").Total = mValor_

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: the same steps as the aguinaldo provision, including the extra 31st-day
    ''' rule, but it takes dias_vacaciones from the table and writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************************************
        'PROVISION DE VACACIONES
        '************************************************************************
        Try
            Dim cCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO
            cCONCEPTO = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO

            Dim mValor1, mDias, mAntiguedad, mDias2 As Integer
            Dim mSem As Integer = IIf(Mid$(cPERIODO.Categoria, 1, 1) = "S", 1, 0)
            mDias2 = Date.DaysInMonth(Year(cPERIODO.FechaInicial), Month(cPERIODO.FechaInicial))

            mValor1 = 0
            If mDias2 = 31 And Mid$(cPERIODO.Categoria, 1, 1) = "Q" And cPERIODO.IsMesFin And Mid$(cTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mValor1 = 1
            End If

            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim mrwTIPOSINT() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
            Dim mValor_ As Double
            If mrwTIPOSINT.Length > 0 Then
                ' With 12 vacation days, 15 paid days and SueldoDiario 300, the provision is
                ' 12/365*15*300 = 147.95.
                mDias = mrwTIPOSINT(0).Item("dias_vacaciones")
                mValor_ = (mDias / 365) * (cCONCEPTO.Item("DNOM").Total + cCONCEPTO.Item("SEPD").Total + cCONCEPTO.Item("DPEND").Total + mValor1) * mTRABAJADOR.SueldoDiario
            End If

            cCONCEPTO.Item("PVAC").Total = mValor_

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: it uses vacation days like PVAC, but without the extra 31st-day
    ''' rule, and scales the result by the table's porcentaje_prima.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim cCONCEPTO As CLS_COLLECTION_CONCEPTOS
            cCONCEPTO = mCONCEPTOS

            Dim mDias, mAntiguedad As Integer
            Dim mSem As Integer = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim mrwTIPOSINT() As DataRow

            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mrwTIPOSINT = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
            Dim mPorcentaje As Double
            Dim mValor_ As Double
            If mrwTIPOSINT.Length > 0 Then
                mDias = mrwTIPOSINT(0).Item("dias_vacaciones")
                mPorcentaje = mrwTIPOSINT(0).Item("porcentaje_prima")
                ' With 12 days, 15 paid days, SueldoDiario 300 and a 25 percent premium,
                ' 12/365*15*300*0.25 = 36.99. A missing table row leaves mValor_ at 0, and PROPV
                ' is then set to 0.
                mValor_ = (mDias / 365) * (cCONCEPTO.Item("DNOM").Total + cCONCEPTO.Item("SEPD").Total + cCONCEPTO.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcentaje / 100)
            End If
            cCONCEPTO.Item("PROPV").Total = mValor_

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision: 2 percent of SueldoIntegrado times the days in the period, adjusted for
    ''' weekly periods, the 31st-day rule and absences. Nothing is read from dbTIPOSINTEGRACION.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim cCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO
            cCONCEPTO = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO

            Dim mValor, mFaltas, mValor1 As Integer
            Dim mValor_ As Double
            Dim mSem As Integer = IIf(Mid$(cPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim mDias, mDias2 As Integer
            Dim mrwTIPOSINT() As DataRow
            Dim mPorcentaje As Double
            mDias2 = Date.DaysInMonth(Year(cPERIODO.FechaInicial), Month(cPERIODO.FechaInicial))

            mValor1 = 0
            If mDias2 = 31 And Mid$(cPERIODO.Categoria, 1, 1) = "Q" And cPERIODO.IsMesFin And Mid$(cTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mValor1 = 1
            End If
            ' DAUS holds absence days, which c_NO_CALCULADO_INCAPACITADO fills from
            ' DiasAusentismo, so that must run first for absences to count. CInt rounds to even,
            ' so 2.5 becomes 2.
            mFaltas = CInt(cCONCEPTO.Item("DAUS").Total)
            ' A weekly period ('S') adds one day. With SueldoIntegrado 400, 7 days, mSem 1 and 1
            ' absence, 400*(7+1+0-1)*0.02 = 56. Absences larger than the days make the result
            ' negative.
            mValor_ = (mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + mSem + mValor1 - mFaltas) * 0.02)

            cCONCEPTO.Item("SAR").Total = mValor_

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type SAB in company 003, branch 043.
    ''' For any other worker, AYDE keeps whatever total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc

            cCONCEPTO = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR


            Dim mValor As Double

            If cTRABAJADOR.Activo = True Then
                If cTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If cTRABAJADOR.ClaveCompania.Trim = "003" And cTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        cCONCEPTO.Item("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sum of perceptions: PERC adds every perception ('P') concept flagged Totaliza. NOGR
    ''' separately adds every perception whose ClaseCon is AJUSTE, whether or not it is flagged
    ''' Totaliza.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************************************
        'SUMATORIA DE PERCEPCIONES
        '************************************************************************
        Try
            Dim uCONCEPTO As CLS_CONCEPTO

            ' Both accumulators are reset first, so repeated runs over the same collection don't
            ' add onto the previous result.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each uCONCEPTO In mCONCEPTOS
                If uCONCEPTO.TipoConcepto.Trim = "P" And uCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += uCONCEPTO.Total
                End If
                If uCONCEPTO.TipoConcepto.Trim = "P" And uCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += uCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sum of deductions: DEDU is reset and then adds every deduction ('D') concept flagged
    ''' Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************************************
        'SUMATORIA DE DEDUCCIONES
        '************************************************************************
        Try
            Dim uCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS.Item("DEDU").Total = 0
            For Each uCONCEPTO In mCONCEPTOS
                If uCONCEPTO.TipoConcepto.Trim = "D" And uCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += uCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes the net pay (PERC minus DEDU) to exactly one of TARJ, CHEQ or TOTA by payment type,
    ''' compared case-insensitively. It needs PERC and DEDU computed first.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is taken before the three payment totals are reset, and it may be
                ' negative; a negative net is routed as is.
                Dim mNETO As Double = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' A payment type other than these three leaves all three payment totals at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mNETO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, but first, when there are deductions, it
    ''' registers an overdraft through CLS_CONCEPTO.CreaSobreGiro and sets SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim cPERIODO As CLS_PERIODO = mPERIODO
                Dim mvarDATO As Integer
                Dim mNETO As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' With DEDU equal to 0 the overdraft step is skipped entirely, and SGIRO keeps its
                ' previous total.
                If .Item("DEDU").Total <> 0 Then
                    mvarDATO = CLS_CONCEPTO.CreaSobreGiro(cTRABAJADOR.Clave.Trim, cPERIODO.SecuenciaActual, mNETO, cPERIODO.Clave.Trim) 'se manda a llamar para que genere el sobre giro
                    'se modifico porque generaba el excel mal con valores negativos en sobre giro
                    If mNETO < 0 Then
                        ' SGIRO stores the shortfall as a positive amount. A net of -120 gives
                        ' SGIRO 120, while the payment concept below still receives -120.
                        Dim cSOBRE_GIRO As Double = mNETO * -1
                        .Item("SGIRO").Total = cSOBRE_GIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                ' Same reset and routing as the single-pass version; an unrecognised payment type
                ' leaves all three at 0.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mNETO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' For card or cheque payments, CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and REDO.
    ''' For any other payment type, CHEQ1 is left untouched rather than zeroed.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + _
                                                                 .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash net pay: only for EFECTIVO workers, TOTA becomes PERC minus DEDU.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Non-cash workers keep their existing TOTA; nothing here resets it.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Exempt total: EXEN sums the Exento part of every nonzero perception, plus concept 49.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim uCONCEPTO As CLS_CONCEPTO
            Dim mEXENTOS As Double
            mEXENTOS = 0

            For Each uCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads (perception And nonzero) Or key 49.
                ' Concept 49 is therefore counted whatever its type or total.
                If uCONCEPTO.TipoConcepto.Trim = "P" And uCONCEPTO.Total <> 0 Or uCONCEPTO.Clave.Trim = "49" Then
                    mEXENTOS += uCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mEXENTOS

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part, FactorSubcidio percent of it, and the remainder. It must
    ''' run after c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With a zero factor, EXDED and EXNDE are not written and keep their previous
                ' totals.
                If gPARAMS02.FactorSubcidio <> 0 Then

                    Dim mMULTIPLICADOR As Double
                    mMULTIPLICADOR = gPARAMS02.FactorSubcidio / 100
                    Dim mEXENTO_DEDUCIBLE As Double
                    ' With EXEN 1000 and FactorSubcidio 53, EXDED is 530 and EXNDE is 470; the two
                    ' always add back to EXEN.
                    mEXENTO_DEDUCIBLE = .Item("EXEN").Total * mMULTIPLICADOR
                    Dim mEXENTO_NO_DEDUCIBLE As Double
                    mEXENTO_NO_DEDUCIBLE = .Item("EXEN").Total - mEXENTO_DEDUCIBLE

                    .Item("EXDED").Total = mEXENTO_DEDUCIBLE
                    .Item("EXNDE").Total = mEXENTO_NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxable perception: after GENERA_PERCEPCION_GRAVADA_ runs, PGR1 is reduced by the total of
    ''' RPGR1.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' If the call above throws, this subtraction is skipped, and PGR1 keeps whatever that
            ' call had written.
            mCONCEPTOS.Item("PGR1").Total -= mCONCEPTOS.Item("RPGR1").Total

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds three totals: the 2 percent payroll charge (2%SN), its base (B2%N), and the IETU base
    ''' (BIETU), each from a key list in gPARAMS02.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim uCONCEPTO As CLS_CONCEPTO
            Dim mCLAVE As String

            ' All three are reset first, so each run is a fresh sum over the collection.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each uCONCEPTO In mCONCEPTOS

                ' The trailing comma makes the key match a whole list entry; with the comma prefix
                ' in the test, 1 can't match 10 or 21.
                mCLAVE = uCONCEPTO.Clave.Trim & ","
                ' InStr returns a position, and the Boolean terms become -1 or 0, so the bitwise
                ' And is non-zero only when the key is found and every test holds. The key is
                ' matched between commas in Conceptos2pSn, with its blanks removed, so only a
                ' whole listed key counts.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mCLAVE) And uCONCEPTO.TipoConcepto.Trim = "P" And uCONCEPTO.Total <> 0 And uCONCEPTO.Totaliza) Then
                    ' The factor is applied to each concept's total. With a factor of 0.03, a
                    ' listed perception of 1000 adds 30 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += uCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += uCONCEPTO.Total
                End If

                ' The key is matched between commas, so only a whole key listed in
                ' ConceptosIETU adds its total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & uCONCEPTO.Clave.Trim & ",") > 0 Then
                    ' Unlike the 2 percent test, this accepts any concept type, total or Totaliza
                    ' flag, so a listed deduction or a zero total is added as well.
                    mCONCEPTOS.Item("BIETU").Total += uCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    '************************************************************************
    'NO CALCULADO FINCAPACIDAD
    '************************************************************************
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Copies the worker's incapacity and absence days into DINCAP and DAUS, and clears the
        ' payment total for the worker's payment type.
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque workers both get CHEQ cleared; any other payment type, including an
            ' empty one, gets TOTA cleared.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Foreign-currency pay: from the captures of 01A it derives 01A, then 61, then 50. It runs
    ''' only when 01A has at least one nonzero capture; otherwise no concept is changed.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cPERIODO As CLS_PERIODO 'esta opcion no va completa por complicacion

            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO

            Dim _01A As Double
            'ahora vamos a obtener los dias del mes que nos piden 
            Dim mDiasMes As Integer = Date.DaysInMonth(Microsoft.VisualBasic.Year(cPERIODO.FechaInicial), Microsoft.VisualBasic.Month(cPERIODO.FechaInicial)) 'devuelve 28,29, 30 o 31 de acuerdo al mes  

            With mCONCEPTOS
                Dim mchq As Double
                mchq = .Item("50").Total
                Dim mMITAD As Double

                'primero hace el search en la tabla y si no localiza el 61 la utilidad pasa al calculo en pesos, como esta el 61 ejecuta este codigo:
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    ' Cap1 is converted with TipoCambio and Cap3 is taken as is. If only Cap2 is
                    ' set, 01A.Total is not recalculated and mMITAD is half of the current total.
                    If .Item("01A").Cap1 <> 0 Then
                        ' With Cap1 100 and TipoCambio 17.5, 01A becomes 1750 and mMITAD 875.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        mMITAD = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        mMITAD = .Item("01A").Total / 2
                    Else
                        mMITAD = .Item("01A").Total / 2
                    End If

                    'aqui p-voy a hacer lo mismo que en el 17SUB pero aqui con el 65-optimizado
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' With mMITAD 875 and 65A at 100, 61 becomes 775. Saving it as Cap1 with
                        ' Capturado and an incidence makes later runs take the Cap1 branch instead
                        ' of recomputing it.
                        .Item("61").Total = mMITAD - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' A Cap1 value marks 50 as captured and inserts an incidence again, while the
                    ' Cap2 and Cap3 branches only copy the value.
                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 already holds the saved amount net of CHEQ, so it is taken as is.
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' 50 is 61 minus CHEQ, so it depends on the CHEQ total already in the
                        ' collection. With 61 at 775 and CHEQ at 500, 50 becomes 275 and is saved
                        ' as Cap1.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

End Class
