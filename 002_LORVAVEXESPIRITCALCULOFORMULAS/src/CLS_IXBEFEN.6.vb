' Computes payroll concepts for one worker: grocery vouchers, disability pay, several
' reimbursement and adjustment earnings, and income tax. The class is partial and implements
' I_FORMULARIO. Each method reads the worker, the period and keyed concept entries, then writes
' Total, Exento and Gravado back into the same concept collection, which is the state the methods
' share. Taxable earnings are added into the PGR1 entry and disability totals into EX46, so those
' methods must run before d_51_ISPT_SegunTabla reads PGR1. Likewise p_46A must run before p_46B to
' p_46D use the totals it sets. A captured (manual) concept usually replaces the computed value
' with its capture fields.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CALCULO_FORMULA

Partial Public Class CLS_IXBEFEN
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "CONCEPTOS CON PROGRAMA"
    ''' <summary>
    ''' Sets concept 45 to the voucher amount and concept 49 to its exempt part, capped at 30 times
    ''' a daily rate rounded to whole units. With a manual capture, 45 keeps Cap1 uncapped while 49
    ''' gets the lesser of Cap1 and the cap: Cap1 4000 with a cap of 3000 gives 45 = 4000 and 49 =
    ''' 3000. Without a capture, the amount comes from daily wage times days times a factor.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Dim StrFiltro As String
        Dim Drt() As DataRow
        Dim NumeroDias As Integer
        Dim TipoHoras As String
        Dim TipoHorasCodigo As String
        Dim iNumeroDia As Integer
        Dim TOTAL_DIAS As Integer
        Dim DLAB As Double
        Dim DFALT As Double
        Dim NumeroFaltas As Double
        Dim DFES_N As Double

        Dim iYear As Integer
        Dim iMonth As Integer
        Dim FechaInicio As Date
        Dim FechaFinal As Date
        Dim DiasMes As Integer
        Dim TOTAL_DIAS_SUELDO As Integer

        Dim NUDI As Double
        Dim FESGV As Double
        Dim DVIG As Double
        Dim DVAC As Double
        Dim DFXV As Double
        Dim DF1D As Double

        Dim nDias As Double

        Dim DFES As Double
        Dim DINC_1 As Double
        Dim DINC_2 As Double
        Dim DINC_3 As Double
        Dim DESP_ As Double
        Dim vDesp_ As Double
        Dim HExtDes_ As Double          'Horas Extras

        Dim mUMA_SMGDF As Double
        Dim vTope_ As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            If mCONCEPTOS.Item("45").Capturado Then
                                ' IIf evaluates both options, so both parameters are read whatever
                                ' the flag; only the exact text SI selects UMA_Diario, any other
                                ' value selects SalarioMinimoDf.
                                mUMA_SMGDF = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                vTope_ = mUMA_SMGDF * 30
                                vTope_ = System.Math.Round(vTope_, 0)

                                mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("45").Cap1
                                vDesp_ = IIf(mCONCEPTOS.Item("45").Total <= vTope_, mCONCEPTOS.Item("45").Total, vTope_)
                                mCONCEPTOS.Item("49").Total = vDesp_
                                mCONCEPTOS.Item("49").Exento = vDesp_
                                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                            Else
                                ' Days for the current period come from this period's DVIG, DVAC
                                ' and DFXV totals in mCONCEPTOS.
                                FESGV = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DFXV").Total

                                ' The leading dot binds to the innermost With block, mANUALES, so
                                ' these are monthly accumulations of the same three entries taken
                                ' from the annual collection, not from mCONCEPTOS.
                                DESP_ = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DFXV").AcumuladoMensual
                                '------------------------------------------------------------------------------------------

                                mUMA_SMGDF = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The cap is computed the same way as in the manual branch: a
                                ' daily rate of 100 gives a cap of 3000.
                                vTope_ = mUMA_SMGDF * 30
                                vTope_ = System.Math.Round(vTope_, 0)

                                vDesp_ = 0
                                mCONCEPTOS.Item("45").Total = 0

                                ' Accumulated days are dropped for categories starting with S and
                                ' for Q periods that open the month, so only the current period's
                                ' days count there; in other periods the month's accumulated days
                                ' are added to the current ones.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" Or (Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesInicio) Then
                                    DESP_ = 0
                                End If

                                Dim vFactorDespensa As Double
                                vFactorDespensa = 0
                                ' Only the first character of the trimmed worker type decides the
                                ' factor: S picks ValesDespensaSp, any other value picks
                                ' ValesDespensaCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    vFactorDespensa = gPARAMS02.ValesDespensaSp
                                Else
                                    vFactorDespensa = gPARAMS02.ValesDespensaCp
                                End If

                                ' Example: daily wage 300, 15 current days, no accumulated days
                                ' and factor 0.1 give 300 * 15 * 0.1 = 450, before the cap and
                                ' rounding.
                                vDesp_ = mTRABAJADOR.SueldoDiario * (FESGV + DESP_) * vFactorDespensa

                                ' The cap applies before rounding, and because the cap is already
                                ' a whole number, the rounding below cannot take a capped value
                                ' above it.
                                If vDesp_ > vTope_ Then
                                    vDesp_ = vTope_
                                End If

                                ' Rounds to a whole amount, going up only when the fraction is
                                ' above one half: 450.6 becomes 451, while 450.5 and 450.4 become
                                ' 450. Decimal.Truncate receives the Double through an implicit
                                ' Decimal conversion.
                                If vDesp_ - Convert.ToDouble(Decimal.Truncate(vDesp_)) > 0.5 Then
                                    vDesp_ = Decimal.Add(Decimal.Truncate(vDesp_), 1)
                                Else
                                    vDesp_ = Decimal.Truncate(vDesp_)
                                End If

                                mCONCEPTOS.Item("45").Total = vDesp_

                                ' vTope_ is reused to hold the lesser of the stored 45 total and
                                ' the cap; concept 49 takes that whole amount as exempt, so its
                                ' Gravado works out to zero.
                                vTope_ = IIf(mCONCEPTOS.Item("45").Total <= vTope_, mCONCEPTOS.Item("45").Total, vTope_)
                                mCONCEPTOS.Item("49").Total = vTope_
                                mCONCEPTOS.Item("49").Exento = vTope_
                                mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                            End If
                            '-----------------------------------------------------------------------------------------------------------
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception, for example from a concept lookup, is shown with the worker key and
            ' ends the method, leaving whatever totals were already written; the function returns
            ' no value either way.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 46 from the first nonzero capture: Cap1 counts days paid at 40 percent of the
    ''' daily wage, Cap2 counts days at the full daily wage, and Cap3 is a ready amount. With daily
    ''' wage 200, Cap1 = 5 gives 400 and Cap2 = 5 gives 1000. When all three are zero, the stored
    ''' Total is kept.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    '-------------------------------------------------------------------------------------------------------
                    If gPARAMS02.Subsidio_Incap = 0 Then Exit Function
                    '-------------------------------------------------------------------------------------------------------
                    If Not mCONCEPTOS.Item("46").Cap1 = 0 Then
                        mCONCEPTOS.Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                    ElseIf Not mCONCEPTOS.Item("46").Cap2 = 0 Then
                        mCONCEPTOS.Item("46").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("46").Cap2
                    ElseIf Not mCONCEPTOS.Item("46").Cap3 = 0 Then
                        mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                    End If
                    ' A Subsidio_Incap of zero has already returned before any change. A value of
                    ' 1 makes the whole total taxable, and any other nonzero value makes it all
                    ' exempt, so these two lines always split the total fully between Exento and
                    ' Gravado.
                    mCONCEPTOS.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS.Item("46").Total)
                    mCONCEPTOS.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS.Item("46").Total, 0)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Splits a worker's disability days into four totals: 46A and 46B for the 40 and 60 percent
    ''' shares, 46C for work risk and 46D for maternity-type codes. A manual 46A replaces only 46A
    ''' and leaves 46B to 46D untouched. The computed path overwrites all four, with zeros when the
    ''' worker has no row.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Dim Drt() As DataRow
        Dim drtINCAPACIDADES As DataRow
        Dim StrFiltro As String
        Dim DIAS_INCAP As Integer   'Dias de Permiso
        Dim TIPO_INCAP As String        'Tipo de Incapacidad
        Dim CLASIFICACION As String
        Dim iNumeroDia As Integer
        Dim DINC_AL_40 As Double    ' OBRERO
        Dim DINC_AL_60 As Double    ' EMPRESA
        Dim DINC_R_TRABAJO As Double ' POR RIESGO DE TRABAJO
        Dim DINC_MATERNIDAD As Double

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("46A").Capturado Then   'Checar si se captura como conepto manual
                        mCONCEPTOS.Item("46A").Total = mCONCEPTOS.Item("46A").Cap1
                    Else
                        ' Apostrophes in the worker key are doubled so the DataTable.Select filter
                        ' stays a valid string literal; only the first matching row is used, even
                        ' if several exist.
                        StrFiltro = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                        Drt = (MOD_TABLAS.gdtINCAPACIDADESANTI.Select(StrFiltro))

                        If Drt.Length > 0 Then
                            drtINCAPACIDADES = Drt(0)

                            ' These implicit conversions throw on a DBNull field, which lands in
                            ' the catch before any of the four totals is written.
                            DIAS_INCAP = drtINCAPACIDADES.Item("duracion")
                            TIPO_INCAP = drtINCAPACIDADES.Item("tipo")
                            CLASIFICACION = drtINCAPACIDADES.Item("clasificacion")

                            DINC_AL_40 = 0
                            DINC_AL_60 = 0
                            DINC_R_TRABAJO = 0
                            DINC_MATERNIDAD = 0

                            If TIPO_INCAP.Trim = "EG" Then
                                ' For EG with a classification starting with 2, three days are
                                ' dropped when more than three were given: 7 becomes 4, while 3
                                ' stays 3.
                                If Mid(CLASIFICACION, 1, 1) = "2" Then
                                    If DIAS_INCAP > 3 Then DIAS_INCAP = DIAS_INCAP - 3
                                End If
                            End If

                            ' InStr looks for the whole code between commas, and any nonzero
                            ' position counts as a match. For members, EG is paid on the daily wage split
                            ' 40/60, e.g. daily wage 250 for 7 days gives 700 and 1050. Others get
                            ' only the 60% share, on the integrated wage.
                            If InStr(",CB,CC,CD,CE,SA,", "," & mTRABAJADOR.TipoFactor.Trim & ",") Then
                                If TIPO_INCAP.Trim = "EG" Then
                                    DINC_AL_40 = mTRABAJADOR.SueldoDiario * DIAS_INCAP * 0.4
                                    DINC_AL_60 = mTRABAJADOR.SueldoDiario * DIAS_INCAP * 0.6
                                    DINC_R_TRABAJO = 0
                                    DINC_MATERNIDAD = 0
                                ElseIf TIPO_INCAP.Trim = "AT" Or TIPO_INCAP.Trim = "RT" Then
                                    DINC_AL_40 = 0
                                    DINC_AL_60 = 0
                                    DINC_R_TRABAJO = mTRABAJADOR.SueldoIntegrado * DIAS_INCAP
                                    DINC_MATERNIDAD = 0
                                ElseIf TIPO_INCAP.Trim = "POS" Or TIPO_INCAP.Trim = "ENL" Or TIPO_INCAP.Trim = "PRE" Or TIPO_INCAP.Trim = "MAT" Then
                                    DINC_AL_40 = 0
                                    DINC_AL_60 = 0
                                    DINC_R_TRABAJO = 0
                                    DINC_MATERNIDAD = mTRABAJADOR.SueldoIntegrado * DIAS_INCAP
                                End If
                            Else
                                If TIPO_INCAP.Trim = "EG" Then
                                    DINC_AL_40 = 0
                                    ' Outside the listed factor types, EG gets only the 60 percent
                                    ' share, on the integrated wage rather than the daily wage:
                                    ' integrated wage 300 for 4 days gives 720, and 46A stays
                                    ' zero.
                                    DINC_AL_60 = mTRABAJADOR.SueldoIntegrado * DIAS_INCAP * 0.6
                                    DINC_R_TRABAJO = 0
                                    DINC_MATERNIDAD = 0
                                ElseIf TIPO_INCAP.Trim = "AT" Or TIPO_INCAP.Trim = "RT" Then
                                    DINC_AL_40 = 0
                                    DINC_AL_60 = 0
                                    DINC_R_TRABAJO = mTRABAJADOR.SueldoIntegrado * DIAS_INCAP
                                    DINC_MATERNIDAD = 0
                                ElseIf TIPO_INCAP.Trim = "POS" Or TIPO_INCAP.Trim = "ENL" Or TIPO_INCAP.Trim = "PRE" Or TIPO_INCAP.Trim = "MAT" Then
                                    DINC_AL_40 = 0
                                    DINC_AL_60 = 0
                                    DINC_R_TRABAJO = 0
                                    DINC_MATERNIDAD = mTRABAJADOR.SueldoIntegrado * DIAS_INCAP
                                End If
                            End If
                        End If
                        mCONCEPTOS.Item("46A").Total = DINC_AL_40
                        mCONCEPTOS.Item("46B").Total = DINC_AL_60
                        mCONCEPTOS.Item("46C").Total = DINC_R_TRABAJO
                        mCONCEPTOS.Item("46D").Total = DINC_MATERNIDAD
                    End If

                    ' 46A is fully exempt in both paths, manual or computed, so its Gravado is
                    ' zero.
                    mCONCEPTOS.Item("46A").Exento = mCONCEPTOS.Item("46A").Total
                    mCONCEPTOS.Item("46A").Gravado = mCONCEPTOS.Item("46A").Total - mCONCEPTOS.Item("46A").Exento

                    ' EX46 is a running sum: each of p_46A to p_46E adds its own total to it, so
                    ' calling one of them twice in a run counts that amount twice.
                    mCONCEPTOS.Item("EX46").Total = mCONCEPTOS.Item("EX46").Total + mCONCEPTOS.Item("46A").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Takes 46B as set by p_46A unless it is captured manually, treats the whole amount as exempt
    ''' and adds it to EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46B").Capturado Then   'Checar si se captura como concepto manual
                    .Item("46B").Total = .Item("46B").Cap1
                End If
                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = .Item("46B").Total - .Item("46B").Exento

                .Item("EX46").Total = .Item("EX46").Total + .Item("46B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_46B, for the work-risk total 46C that p_46A computed.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado Then   'Checar si se captura como concepto manual
                    .Item("46C").Total = .Item("46C").Cap1
                End If
                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = .Item("46C").Total - .Item("46C").Exento

                .Item("EX46").Total = .Item("EX46").Total + .Item("46C").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_46B, for the maternity-type total 46D that p_46A computed.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado Then   'Checar si se captura como concepto manual
                    .Item("46D").Total = .Item("46D").Cap1
                End If
                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = .Item("46D").Total - .Item("46D").Exento

                .Item("EX46").Total = .Item("EX46").Total + .Item("46D").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Unlike 46B to 46D, 46E gets no value from p_46A; without a capture, its existing Total is
    ''' treated as exempt and added to EX46 as it is.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado Then   'Checar si se captura como concepto manual
                    .Item("46E").Total = .Item("46E").Cap1
                End If
                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = .Item("46E").Total - .Item("46E").Exento
                .Item("EX46").Total = .Item("EX46").Total + .Item("46E").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Treats concept 47 as fully taxable and adds it to PGR1, the taxable base that
    ''' d_51_ISPT_SegunTabla reads, so this must run before the tax is computed.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("47").Capturado Then   'Checar si se captura como concepto manual
                    .Item("47").Total = .Item("47").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("47").Total
                .Item("47").Exento = 0
                .Item("47").Gravado = .Item("47").Total - .Item("47").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Same taxable pattern as p_47 for concept 48: without a capture, the existing Total is added
    ''' to PGR1 unchanged.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("48").Capturado Then   'Checar si se captura como concepto manual
                    .Item("48").Total = .Item("48").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("48").Total
                .Item("48").Exento = 0
                .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Same taxable pattern as p_47, for concept 49Y.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado Then   'Checar si se captura como concepto manual
                    .Item("49Y").Total = .Item("49Y").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("49Y").Total
                .Item("49Y").Exento = 0
                .Item("49Y").Gravado = .Item("49Y").Total - .Item("49Y").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Same taxable pattern as p_47, for concept 49Z.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado Then   'Checar si se captura como concepto manual
                    .Item("49Z").Total = .Item("49Z").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("49Z").Total
                .Item("49Z").Exento = 0
                .Item("49Z").Gravado = .Item("49Z").Total - .Item("49Z").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Picks the first nonzero of Cap1, Cap2 and Cap3 as the total, keeping the stored Total when
    ''' all are zero, then adds it to PGR1 as fully taxable. A negative capture is accepted and
    ''' lowers PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mUltimaHoraOrd As Double
        Dim mDiasTrabajados As Double
        Dim iNumeroDia As Integer
        Dim pDiasDescanso As Double
        Dim TRetardos As Double
        Dim IFalta As Double
        Dim SUCD As Double
        Dim TASS As Double
        Dim AJST As Double
        Dim SNTR As Double
        Dim mCOUNT As Double

        Try
            With mCONCEPTOS
                If Not .Item("50").Cap1 = 0 Then
                    mCONCEPTOS.Item("50").Total = .Item("50").Cap1
                ElseIf Not .Item("50").Cap2 = 0 Then
                    mCONCEPTOS.Item("50").Total = .Item("50").Cap2
                ElseIf Not .Item("50").Cap3 = 0 Then
                    mCONCEPTOS.Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Same taxable pattern as p_47 for 50B, driven by the Capturado flag rather than by which
    ''' capture field is nonzero.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("50B").Capturado Then   'Checar si se captura como concepto manual
                    .Item("50B").Total = .Item("50B").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("50B").Total
                .Item("50B").Exento = 0
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule as p_50, with the result added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If Not .Item("56B").Cap1 = 0 Then
                    mCONCEPTOS.Item("56B").Total = .Item("56B").Cap1
                ElseIf Not .Item("56B").Cap2 = 0 Then
                    mCONCEPTOS.Item("56B").Total = .Item("56B").Cap2
                ElseIf Not .Item("56B").Cap3 = 0 Then
                    mCONCEPTOS.Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Computes into 51B the tax attributable to profit-sharing payments 31 and 31A, each only when
    ''' its Reglamento is 86. It uses a marginal method: one month's share of the payment is added
    ''' to a 30-day salary, and the extra tax over the salary alone gives a rate. That rate is then
    ''' applied to the whole payment.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PagoPTU As Double
        Dim SueldoMensual As Double
        Dim DoceMeses As Double
        Dim DiasMes As Integer
        Dim NumeroDiasProporcional As Double
        Dim SueldoAcumulado As Double
        Dim TotalPerPago As Double

        'Variables SOLO LOCALES
        Dim vCalcIsptBase113 As New CLS_IMPUESTOS
        Dim vCalcIsptProporcional As New CLS_IMPUESTOS
        Dim vIsptMensualBase As New CLS_IMPUESTOS
        Dim vdPagoProporcional As Double
        Dim vdIsptProporcional As Double
        Dim DiasAguinaldo As Double

        Try
            With mCONCEPTOS
                'PAGO POR PTU LEY
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The base month is always 30 days of daily wage, whatever the calendar length of
                ' the period's month.
                SueldoMensual = mTRABAJADOR.SueldoDiario * 30

                TotalPerPago = 0

                vCalcIsptBase113.CalculoReglamento113_(SueldoMensual)

                If .Item("31").Reglamento = 86 Then
                    ' For 31 the exempt part in EX31 is removed first, while 31A below uses its
                    ' full total. The monthly share is payment / 365 * 30.4, so 12000 gives about
                    ' 999.45.
                    PagoPTU = .Item("31").Total - .Item("EX31").Total
                    DoceMeses = PagoPTU / 365 * 30.4

                    vdPagoProporcional = SueldoMensual + DoceMeses
                    vCalcIsptProporcional.CalculoReglamento113_(vdPagoProporcional)

                    ' Example: if tax on salary plus share exceeds tax on salary alone by 150 for
                    ' a share of 1000, the rate is 0.15 and a payment of 12000 adds 1800. A zero
                    ' share skips the division and adds nothing.
                    vdIsptProporcional = vCalcIsptProporcional.ISPT - vCalcIsptBase113.ISPT

                    If DoceMeses <> 0 Then
                        TotalPerPago = TotalPerPago + (PagoPTU * (vdIsptProporcional / DoceMeses))
                    Else
                        TotalPerPago = TotalPerPago + 0
                    End If
                Else
                    TotalPerPago = TotalPerPago + 0
                End If

                If .Item("31A").Reglamento = 86 Then
                    PagoPTU = .Item("31A").Total
                    DoceMeses = PagoPTU / 365 * 30.4

                    vdPagoProporcional = SueldoMensual + DoceMeses
                    ' The same CLS_IMPUESTOS object is reused for 31A, and its ISPT is read right
                    ' after this call.
                    vCalcIsptProporcional.CalculoReglamento113_(vdPagoProporcional)

                    vdIsptProporcional = vCalcIsptProporcional.ISPT - vCalcIsptBase113.ISPT

                    If DoceMeses <> 0 Then
                        TotalPerPago = TotalPerPago + (PagoPTU * (vdIsptProporcional / DoceMeses))
                    Else
                        TotalPerPago = TotalPerPago + 0
                    End If
                Else
                    TotalPerPago = TotalPerPago + 0
                End If

                ' 51B is overwritten, not added to; it is zero when neither concept has Reglamento
                ' 86.
                .Item("51B").Total = TotalPerPago
                '----------------------------------------------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
            Exit Function
        End Try

    End Function

#End Region

#Region "ISPT"
    ''' <summary>
    ''' Computes income tax on the PGR1 base with the period's table. Tax minus subsidy goes to 51
    ''' when positive, or to 51A as a negative number when negative. Example: tax 500 and subsidy
    ''' 200 give 51 = 300, while tax 100 and subsidy 250 give 51A = -150. The method is Overridable,
    ''' so a derived formula class may replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iNumeroDia As Integer
        Dim TASS As Double
        Dim IMP1 As Double
        Dim CRED As Double
        Dim ISPT As Double

        Try
            With mCONCEPTOS
                TASS = .Item("PGR1").Total
                IMP1 = 0
                CRED = 0

                ' A zero or negative base skips both table lookups and leaves IMP1 and CRED at
                ' zero.
                If TASS > 0 Then
                    IMP1 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, TASS)
                    CRED = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, TASS)
                End If

                .Item("IMP1").Total = IMP1
                .Item("CRED").Total = CRED

                ISPT = .Item("IMP1").Total - .Item("CRED").Total

                ' When tax and subsidy are equal, neither 51 nor 51A is written, so both keep the
                ' totals they held before this call.
                If ISPT > 0 Then
                    .Item("51").Total = ISPT
                    .Item("51A").Total = 0
                ElseIf ISPT < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISPT
                End If

                ' A captured 51 zeroes 51A and takes its first nonzero capture; when all its
                ' captures are zero, it keeps the computed value.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If Not .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf Not .Item("51").Cap2 = 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf Not .Item("51").Cap3 = 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' This check runs last, so when both 51 and 51A are captured, 51A wins and 51 ends
                ' at zero.
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If Not .Item("51A").Cap1 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf Not .Item("51A").Cap2 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf Not .Item("51A").Cap3 = 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            Exit Function
        End Try

    End Function

#End Region

#Region "FUNCION DE FORMULAS DE LOS CONCEPTOS"
#End Region
End Class
