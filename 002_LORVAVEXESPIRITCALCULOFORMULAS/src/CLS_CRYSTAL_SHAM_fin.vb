' Computes a worker's leaving-settlement concept amounts on top of CLS_CRYSTAL_SHAM. Each function
' reads the worker, the period and, where passed, the CLS_FINIQUITO record, then writes Total,
' Exento, Gravado or Cap1 into entries of a shared concept collection keyed by codes such as "10",
' "EX10", "PGR1" and "EXEN". No function returns a value, so results pass between steps only
' through that collection, and several functions add into running totals such as PGR1, PGR2, PGR3
' and EXEN. ProcesarCalculoFiniquito fixes the order: day counters, perceptions with exemptions,
' aggregates, tax and deductions, then provisions and totals. Each function catches its own
' errors, shows them in a message box and keeps whatever it had already written.
Imports System.Data
Imports System.Data.OleDb.OleDbConnection
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_CRYSTAL_SHAM_fin
    Inherits CLS_CRYSTAL_SHAM
    Dim OPERACION As String

#Region "PERCEPCIONES DE FINIQUITO"


    ''' <summary>
    ''' Prices the overtime concepts 10, 11, 17 and 18 and splits each into exempt and taxable
    ''' parts. Concepts 10, 17 and 18 share one exempt cap of minimum wage × 5 × mFACTOR, and each
    ''' later concept only gets what EX10 (and then EX17) left of it, so the order 10, 17, 18
    ''' matters. Taxable parts are added to PGR1, and EX10, EX17 and EX18 are added to EXEN at the
    ''' end. Example: a wage of 400, a minimum of 250 and 10.Cap1 = 4 give 400 / 8 × 2 × 4 = 400;
    ''' the factor is 1 and the cap 1250, so 200 is exempt and 200 goes to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORa As CLS_TRABAJADOR
        Dim mDIAS_PERIODO As Integer
        Dim mSALARIO_MINIMO As Double
        Dim mTOPE_MONTO As Double
        Dim mFACTOR As Integer
        Dim mPERIODOa As CLS_PERIODO

        Try

            mPERIODOa = mPERIODO
            mCONCEPTOSa = mCONCEPTOS
            mTRABAJADORa = mTRABAJADOR
            ' 10, 11 and EX10 start from zero, so the sums below and the cap checks of 17 and 18
            ' against EX10 see only this call's values; 10 and EX10 stay at zero when 10 is not
            ' captured.
            mCONCEPTOSa.Item("10").Total = 0
            mCONCEPTOSa.Item("11").Total = 0
            mCONCEPTOSa.Item("EX10").Total = 0

            ' 10.Cap1 is read as hours here. Below 9 the factor is 1, and from 9 up it is 2, which
            ' doubles the exempt cap. Example: a minimum of 250 and 10 hours give a cap of 250 × 5
            ' × 2 = 2500. The same factor also serves 17 and 18.
            mFACTOR = IIf(mCONCEPTOSa.Item("10").Cap1 < 9, 1, 2)

            If mCONCEPTOSa.Item("10").Capturado = True Then
                mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADORa, mPERIODOa)
                mTOPE_MONTO = mSALARIO_MINIMO * 5 * mFACTOR
                ' A nonzero Cap1 is priced as hours at double rate on an 8-hour day, wage / 8 × 2
                ' × hours; otherwise Cap2 is taken as the amount itself.
                If mCONCEPTOSa.Item("10").Cap1 <> 0 Then
                    mCONCEPTOSa.Item("10").Total = mTRABAJADORa.SueldoDiario / 8 * 2 * mCONCEPTOSa.Item("10").Cap1
                Else
                    mCONCEPTOSa.Item("10").Total = mCONCEPTOSa.Item("10").Cap2
                End If
                ' There are three cases. A daily wage at or below the minimum makes the whole
                ' amount exempt and adds nothing to PGR1. Otherwise half is exempt while that half
                ' fits in the cap. Otherwise the exempt part is the cap itself.
                If mTRABAJADORa.SueldoDiario <= mSALARIO_MINIMO Then
                    mCONCEPTOSa.Item("EX10").Total = mCONCEPTOSa.Item("10").Total
                    mCONCEPTOSa.Item("10").Exento = mCONCEPTOSa.Item("10").Total
                    mCONCEPTOSa.Item("10").Gravado = mCONCEPTOSa.Item("10").Total - mCONCEPTOSa.Item("10").Exento
                ElseIf mCONCEPTOSa.Item("10").Total / 2 <= mTOPE_MONTO Then
                    ' Half is exempt and the other half is added to PGR1. Example: a total of 400
                    ' with a cap of 1250 gives 200 exempt and 200 taxable.
                    mCONCEPTOSa.Item("EX10").Total = mCONCEPTOSa.Item("10").Total / 2
                    mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("10").Total / 2)
                    mCONCEPTOSa.Item("10").Exento = mCONCEPTOSa.Item("10").Total / 2
                    mCONCEPTOSa.Item("10").Gravado = mCONCEPTOSa.Item("10").Total - mCONCEPTOSa.Item("10").Exento
                Else
                    ' Example: a total of 3000 with a cap of 1250 gives 1250 exempt and 3000 −
                    ' 1250 = 1750 added to PGR1.
                    mCONCEPTOSa.Item("EX10").Total = mTOPE_MONTO
                    mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("10").Total - mTOPE_MONTO)
                    mCONCEPTOSa.Item("10").Exento = mTOPE_MONTO
                    mCONCEPTOSa.Item("10").Gravado = mCONCEPTOSa.Item("10").Total - mCONCEPTOSa.Item("10").Exento
                End If
            End If

            If mCONCEPTOSa.Item("11").Capturado = True Then
                ' 11 is paid at triple rate, wage / 8 × 3 × Cap1. It is fully taxable, so all of
                ' it goes to PGR1. Example: a wage of 400 and 2 hours give 300.
                mCONCEPTOSa.Item("11").Total = mTRABAJADORa.SueldoDiario / 8 * 3 * mCONCEPTOSa.Item("11").Cap1
                mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + mCONCEPTOSa.Item("11").Total
                mCONCEPTOSa.Item("11").Exento = 0
                mCONCEPTOSa.Item("11").Gravado = mCONCEPTOSa.Item("11").Total - mCONCEPTOSa.Item("11").Exento
            End If

            ' 17 prices Cap1 as days at double the daily wage, or takes Cap2 as the amount, and is
            ' limited by whatever EX10 left of the shared cap.
            If mCONCEPTOSa.Item("17").Capturado = True Then
                mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADORa, mPERIODOa)
                mTOPE_MONTO = mSALARIO_MINIMO * 5 * mFACTOR
                If mCONCEPTOSa.Item("17").Cap1 <> 0 Then
                    mCONCEPTOSa.Item("17").Total = mTRABAJADORa.SueldoDiario * 2 * mCONCEPTOSa.Item("17").Cap1
                Else
                    mCONCEPTOSa.Item("17").Total = mCONCEPTOSa.Item("17").Cap2
                End If
                If mTRABAJADORa.SueldoDiario <= mSALARIO_MINIMO Then
                    mCONCEPTOSa.Item("EX17").Total = mCONCEPTOSa.Item("17").Total
                    mCONCEPTOSa.Item("17").Exento = mCONCEPTOSa.Item("17").Total
                    mCONCEPTOSa.Item("17").Gravado = mCONCEPTOSa.Item("17").Total - mCONCEPTOSa.Item("17").Exento
                ElseIf (mCONCEPTOSa.Item("17").Total / 2) + mCONCEPTOSa.Item("EX10").Total <= mTOPE_MONTO Then
                    mCONCEPTOSa.Item("EX17").Total = mCONCEPTOSa.Item("17").Total / 2
                    mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("17").Total / 2)
                    mCONCEPTOSa.Item("17").Exento = mCONCEPTOSa.Item("17").Total / 2
                    mCONCEPTOSa.Item("17").Gravado = mCONCEPTOSa.Item("17").Total - mCONCEPTOSa.Item("17").Exento
                Else
                    ' Example: a cap of 1250, EX10 of 1000 and 17 of 800 give 400 + 1000 above
                    ' 1250, so this branch makes 250 exempt and adds 800 − 250 = 550 to PGR1.
                    mCONCEPTOSa.Item("EX17").Total = mTOPE_MONTO - mCONCEPTOSa.Item("EX10").Total
                    mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("17").Total - mCONCEPTOSa.Item("EX17").Total)
                    mCONCEPTOSa.Item("17").Exento = mTOPE_MONTO - mCONCEPTOSa.Item("EX10").Total
                    mCONCEPTOSa.Item("17").Gravado = mCONCEPTOSa.Item("17").Total - mCONCEPTOSa.Item("17").Exento
                End If
            End If

            ' 18 repeats the rules of 17, with EX10 and EX17 both counted against the shared cap.
            If mCONCEPTOSa.Item("18").Capturado = True Then
                mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADORa, mPERIODOa)
                mTOPE_MONTO = mSALARIO_MINIMO * 5 * mFACTOR
                If mCONCEPTOSa.Item("18").Cap1 <> 0 Then
                    mCONCEPTOSa.Item("18").Total = mTRABAJADORa.SueldoDiario * 2 * mCONCEPTOSa.Item("18").Cap1
                Else
                    mCONCEPTOSa.Item("18").Total = mCONCEPTOSa.Item("18").Cap2
                End If
                If mTRABAJADORa.SueldoDiario <= mSALARIO_MINIMO Then
                    mCONCEPTOSa.Item("EX18").Total = mCONCEPTOSa.Item("18").Total
                    mCONCEPTOSa.Item("18").Exento = mCONCEPTOSa.Item("18").Total
                    mCONCEPTOSa.Item("18").Gravado = mCONCEPTOSa.Item("18").Total - mCONCEPTOSa.Item("18").Exento
                ElseIf (mCONCEPTOSa.Item("18").Total / 2) + mCONCEPTOSa.Item("EX10").Total + mCONCEPTOSa.Item("EX17").Total <= mTOPE_MONTO Then
                    mCONCEPTOSa.Item("EX18").Total = mCONCEPTOSa.Item("18").Total / 2
                    mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("18").Total / 2)
                    mCONCEPTOSa.Item("18").Exento = mCONCEPTOSa.Item("18").Total / 2
                    mCONCEPTOSa.Item("18").Gravado = mCONCEPTOSa.Item("18").Total - mCONCEPTOSa.Item("18").Exento
                Else
                    ' Example: a cap of 1250, EX10 of 600, EX17 of 400 and 18 of 800 give 400 +
                    ' 600 + 400 = 1400 above the cap, so 250 is exempt and 550 goes to PGR1.
                    mCONCEPTOSa.Item("EX18").Total = mTOPE_MONTO - mCONCEPTOSa.Item("EX10").Total - mCONCEPTOSa.Item("EX17").Total
                    mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("18").Total - mCONCEPTOSa.Item("EX18").Total)
                    mCONCEPTOSa.Item("18").Exento = mTOPE_MONTO - mCONCEPTOSa.Item("EX10").Total - mCONCEPTOSa.Item("EX17").Total
                    mCONCEPTOSa.Item("18").Gravado = mCONCEPTOSa.Item("18").Total - mCONCEPTOSa.Item("18").Exento
                End If
            End If

            ' EXEN is a running total that other functions in this class, such as those for 19 and
            ' 45, also add to, so it is increased here rather than set.
            mCONCEPTOSa.Item("EXEN").Total = mCONCEPTOSa.Item("EXEN").Total + mCONCEPTOSa.Item("EX10").Total
            mCONCEPTOSa.Item("EXEN").Total = mCONCEPTOSa.Item("EXEN").Total + mCONCEPTOSa.Item("EX17").Total
            mCONCEPTOSa.Item("EXEN").Total = mCONCEPTOSa.Item("EXEN").Total + mCONCEPTOSa.Item("EX18").Total

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 19 from the first nonzero of Cap3, Cap2 and Cap1 and gives it an exempt limit of
    ''' one minimum wage per counted unit. Cap3 is a fixed amount, while Cap2 and Cap1 are counts
    ''' multiplied by the daily wage and gPARAMS02.PrimaDominical. Example: Cap2 = 4, a wage of 400
    ''' and PrimaDominical 0.25 give 400; with a minimum of 250 the limit is 1000, so all 400 is
    ''' exempt. Any excess over the limit is added to PGR1, and EX19 is added to EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mACUM_DIAS As Double
        Dim mTOPE_MONTO As Double
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOa As CLS_PERIODO
        Dim mTRABAJADORa As CLS_TRABAJADORc

        Try
            mTRABAJADORa = mTRABAJADOR
            mPERIODOa = mPERIODO
            mCONCEPTOSa = mCONCEPTOS
            mACUM_DIAS = mCONCEPTOSa.Item("DVIG").Total - mCONCEPTOSa.Item("DAUS").Total
            ' The block runs when any Cap is nonzero or the concept is flagged captured. A
            ' captured 19 with all three Caps at zero takes no inner branch, so only EX19's
            ' current value reaches EXEN.
            If mCONCEPTOSa.Item("19").Cap1 <> 0 Or mCONCEPTOSa.Item("19").Cap2 <> 0 Or mCONCEPTOSa.Item("19").Cap3 <> 0 _
                   Or mCONCEPTOSa.Item("19").Capturado = True Then
                If mCONCEPTOSa.Item("19").Cap3 <> 0 Then
                    mCONCEPTOSa.Item("19").Total = mCONCEPTOSa.Item("19").Cap3
                    mTOPE_MONTO = GetSalarioMinimo_(mTRABAJADORa, mPERIODOa)
                    ' With a fixed amount, the limit still uses Cap2 as the count. Cap3 with Cap2
                    ' at zero therefore gives a limit of 0, and the whole amount is taxable.
                    If mCONCEPTOSa.Item("19").Total > mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap2 Then
                        mCONCEPTOSa.Item("EX19").Total = mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap2
                        mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("19").Total - (mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap2))
                        mCONCEPTOSa.Item("19").Exento = mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap2
                        mCONCEPTOSa.Item("19").Gravado = mCONCEPTOSa.Item("19").Total - mCONCEPTOSa.Item("19").Exento
                    Else
                        mCONCEPTOSa.Item("EX19").Total = mCONCEPTOSa.Item("19").Total
                        mCONCEPTOSa.Item("19").Exento = mCONCEPTOSa.Item("19").Total
                        mCONCEPTOSa.Item("19").Gravado = mCONCEPTOSa.Item("19").Total - mCONCEPTOSa.Item("19").Exento
                    End If
                ElseIf mCONCEPTOSa.Item("19").Cap2 <> 0 Then
                    mCONCEPTOSa.Item("19").Total = mCONCEPTOSa.Item("19").Cap2 * mTRABAJADORa.SueldoDiario * gPARAMS02.PrimaDominical
                    mTOPE_MONTO = GetSalarioMinimo_(mTRABAJADORa, mPERIODOa)
                    ' Example over the limit: Cap2 = 2, a wage of 1200 and PrimaDominical 0.25
                    ' give 600 against 2 × 250 = 500, so 500 is exempt and 100 goes to PGR1.
                    If mCONCEPTOSa.Item("19").Total > mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap2 Then
                        mCONCEPTOSa.Item("EX19").Total = mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap2
                        mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("19").Total - (mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap2))
                        mCONCEPTOSa.Item("19").Exento = mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap2
                        mCONCEPTOSa.Item("19").Gravado = mCONCEPTOSa.Item("19").Total - mCONCEPTOSa.Item("19").Exento
                    Else
                        mCONCEPTOSa.Item("EX19").Total = mCONCEPTOSa.Item("19").Total
                        mCONCEPTOSa.Item("19").Exento = mCONCEPTOSa.Item("19").Total
                        mCONCEPTOSa.Item("19").Gravado = mCONCEPTOSa.Item("19").Total - mCONCEPTOSa.Item("19").Exento
                    End If
                ElseIf mCONCEPTOSa.Item("19").Cap1 <> 0 Then
                    ' Only a whole entry of the parameter list excludes the worker, and a blank
                    ' code never does. GoTo FIN leaves 19 as it came in and skips adding EX19 to
                    ' EXEN.
                    If mTRABAJADORa.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & mTRABAJADORa.TipoTrabajador.Trim & ",") <> 0 Then GoTo FIN
                    ' Each list is stripped of spaces and wrapped in commas before the search.
                    ' Example: the list "A1, B2" becomes ",A1,B2,", so the code A1 matches but the
                    ' code A does not.
                    If mTRABAJADORa.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & mTRABAJADORa.ClaveDepartamento.Trim & ",") <> 0 Then GoTo FIN
                    If mTRABAJADORa.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & mTRABAJADORa.ClavePuesto.Trim & ",") <> 0 Then GoTo FIN
                    ' A worker whose Descanso1 or Descanso2 is "DOMINGO" also gets nothing from
                    ' the Cap1 route, and EX19 is not added to EXEN.
                    If mTRABAJADORa.Descanso1.Trim = "DOMINGO" Or mTRABAJADORa.Descanso2.Trim = "DOMINGO" Then GoTo FIN
                    mCONCEPTOSa.Item("19").Total = mCONCEPTOSa.Item("19").Cap1 * mTRABAJADORa.SueldoDiario * gPARAMS02.PrimaDominical
                    mTOPE_MONTO = GetSalarioMinimo_(mTRABAJADORa, mPERIODOa)
                    ' Cap1 is both the count being priced and the number of minimum wages in the
                    ' limit, just as Cap2 is in the branch above.
                    If mCONCEPTOSa.Item("19").Total > mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap1 Then
                        mCONCEPTOSa.Item("EX19").Total = mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap1
                        mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + (mCONCEPTOSa.Item("19").Total - (mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap1))
                        mCONCEPTOSa.Item("19").Exento = mTOPE_MONTO * mCONCEPTOSa.Item("19").Cap1
                        mCONCEPTOSa.Item("19").Gravado = mCONCEPTOSa.Item("19").Total - mCONCEPTOSa.Item("19").Exento
                    Else
                        mCONCEPTOSa.Item("EX19").Total = mCONCEPTOSa.Item("19").Total
                        mCONCEPTOSa.Item("19").Exento = mCONCEPTOSa.Item("19").Total
                        mCONCEPTOSa.Item("19").Gravado = mCONCEPTOSa.Item("19").Total - mCONCEPTOSa.Item("19").Exento
                    End If
                End If
            End If

            mCONCEPTOSa.Item("EXEN").Total = mCONCEPTOSa.Item("EXEN").Total + mCONCEPTOSa.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " + ex.Message)
        End Try
FIN:
    End Function

    ''' <summary>
    ''' Fills 20A with vacation pay and DVAC with its day count, then hands those days to 21 for
    ''' p_21_PRIMA_VACACIONAL_FIN_. A captured 20A uses Cap1 days × wage or the Cap2 amount.
    ''' Otherwise, for any ClaveFiniquito but F09, days accrue from the last anniversary to
    ''' FechaBaja at PrestacionVacaciones / 365 per day. For F09, the day count comes from the
    ''' FactoresDiferentes table, looked up by whole years of service.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim m_FECHA As Date
        Dim mDIAS_PERIODO As Integer
        Dim mDIAS_PROPORCIONAL As Integer
        Dim mDiasVacacionesDif As Double = 0
        Dim mVACACIONES_PROP As Double
        Dim mVACACIONES_DEV As Double
        Dim mPRIMA_VAC As Double
        Dim mTABLE As DataTable
        Dim mROW As DataRow
        Dim m_DIAS_DIF As Double

        Try
            If mCONCEPTOSa.Item("20A").Capturado = True Then
                If mCONCEPTOSa.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOSa.Item("20A").Total = mCONCEPTOSa.Item("20A").Cap1 * mTRABAJADORa.SueldoDiario
                Else
                    mCONCEPTOSa.Item("20A").Total = mCONCEPTOSa.Item("20A").Cap2
                End If
                ' A captured 20A is fully taxable and its whole amount is added to PGR1.
                mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + mCONCEPTOSa.Item("20A").Total
                mCONCEPTOSa.Item("20A").Exento = 0
                mCONCEPTOSa.Item("20A").Gravado = mCONCEPTOSa.Item("20A").Total - mCONCEPTOSa.Item("20A").Exento
            Else
                If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    m_DIAS_DIF = 0
                    ' fnUltimoAniversario gives the anniversary of FechaIngreso to count from.
                    ' When FechaBaja falls before that date, the count starts from the anniversary
                    ' one year earlier.
                    m_FECHA = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    If mFINIQUITO.FechaBaja < m_FECHA Then
                        m_FECHA = DateAdd(DateInterval.Year, -1, m_FECHA)
                    End If
                    ' Both ends count, hence the + 1. Example: PrestacionVacaciones 12 and 73 days
                    ' give 12 / 365 × 73 = 2.4 days; at a daily wage of 400 that is 960, all
                    ' taxable and added to PGR1.
                    mDIAS_PERIODO = DateDiff(DateInterval.Day, m_FECHA, mFINIQUITO.FechaBaja) + 1
                    mVACACIONES_DEV = mTRABAJADOR.PrestacionVacaciones / 365
                    mDiasVacacionesDif = m_DIAS_DIF
                    mDiasVacacionesDif = mDiasVacacionesDif + (mVACACIONES_DEV * mDIAS_PERIODO)

                    mVACACIONES_PROP = mDiasVacacionesDif * mTRABAJADORa.SueldoDiario
                    mPRIMA_VAC = (mVACACIONES_PROP + mCONCEPTOSa.Item("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                    ' Cap1 keeps the fractional day count, which DVAC and 21.Cap1 take further
                    ' down.
                    mCONCEPTOSa.Item("20A").Cap1 = mDiasVacacionesDif
                    mCONCEPTOSa.Item("20A").Total = mVACACIONES_PROP
                    mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + mVACACIONES_PROP
                    mCONCEPTOSa.Item("20A").Exento = 0
                    mCONCEPTOSa.Item("20A").Gravado = mCONCEPTOSa.Item("20A").Total - mCONCEPTOSa.Item("20A").Exento
                    ' 21 is cleared here so that the block at the end copies these days into it
                    ' and marks it captured.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mDIAS_PROPORCIONAL = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' Integer division drops the partial year before the Truncate below runs.
                    ' Example: 547 days and 548 days both give 1 year.
                    ' A result of zero or less is then raised to 1 year.
                    mDIAS_PROPORCIONAL = mDIAS_PROPORCIONAL \ 365
                    mDIAS_PROPORCIONAL = Convert.ToInt32(Decimal.Truncate(mDIAS_PROPORCIONAL))
                    mDIAS_PROPORCIONAL = IIf(mDIAS_PROPORCIONAL <= 0, 1, mDIAS_PROPORCIONAL)
                    mDiasVacacionesDif = 0
                    ' The lookup takes the company, the fixed keys "SAE" and "SA", and the whole
                    ' years. Only its first row is read, and a null VACACIONES_DIF gives 0 days.
                    ' This branch writes only 20A's own fields and does not change PGR1.
                    mTABLE = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDIAS_PROPORCIONAL)
                    If Not mTABLE Is Nothing Then
                        mROW = mTABLE.Rows(0)
                        mDiasVacacionesDif = IIf(Not IsDBNull(mROW.Item("VACACIONES_DIF")), mROW.Item("VACACIONES_DIF"), 0)
                    End If

                    mCONCEPTOSa.Item("20A").Cap1 = mDiasVacacionesDif
                    mCONCEPTOSa.Item("20A").Total = mDiasVacacionesDif * mTRABAJADORa.SueldoDiario
                    mCONCEPTOSa.Item("20A").Exento = 0
                    mCONCEPTOSa.Item("20A").Gravado = mCONCEPTOSa.Item("20A").Total - mCONCEPTOSa.Item("20A").Exento
                End If
            End If

            ' DVAC takes 20A.Cap1 as a day count, which p_45A_ComplementoVales_FIN_ and
            ' d_51_ISPT_ProyectaSUBSMen_FIN read later. When 20A was captured as a Cap2 amount,
            ' this is whatever Cap1 holds.
            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOSa.Item("20A").Cap1

            ' 21 receives the 20A days only when it has no Cap3, no Cap1 and is not captured.
            ' Setting Capturado makes p_21_PRIMA_VACACIONAL_FIN_ take its captured route with
            ' those days, so this function must run first.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mCONCEPTOSa.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured route when 21 is flagged captured or has a Cap3, and the proportional
    ''' route otherwise. p_20A_VacacionesProporcion can set the flag, with the vacation days in
    ''' Cap1, before this runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIODOa As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOANUALESa As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
        Try
            If mCONCEPTOSa.Item("21").Capturado = True Or mCONCEPTOSa.Item("21").Cap3 <> 0 Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORa, mPERIODOa, mCONCEPTOSa, mCONCEPTOANUALESa)
            Else
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORa, mPERIODOa, mCONCEPTOSa, mCONCEPTOANUALESa)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 30 and splits it against a yearly exempt cap, adding the taxable part to PGR2.
    ''' A captured 30 takes Cap1 or Cap2 as the amount itself, not as days. Otherwise, for any
    ''' ClaveFiniquito but F09, days run from 1 January of the leaving year (or FechaIngreso if
    ''' later) to FechaBaja, less absence rows of types F, P, X and S, and each earns
    ''' PrestacionAguinaldo / 365 days. F09 takes a whole-day count from the FactoresDiferentes
    ''' table.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mINICIO_ANIO As Date
        Dim mDIAS_PERIODO As Integer
        Dim mINCAPACIDAD As Integer
        Dim mTable As DataTable
        Dim mROW As DataRow
        Dim mROWS_INCAP As DataRow()
        Dim mFILTRO As String
        Dim mTRABAJADORa As CLS_TRABAJADOR
        Dim mPERIODOa As CLS_PERIODO
        Dim mTOPE_MONTO As Double
        Dim mDIAS_AGUI_DIF As Double
        Dim mMONTO_AGUINALDO As Double
        Dim mAGUINALDO_DIF As Integer = 0

        Try
            mTRABAJADORa = mTRABAJADOR
            mPERIODOa = mPERIODO
            If mCONCEPTOSa.Item("30").Capturado = True Then
                ' Cap1 is an amount here, unlike 20A where it is a number of days.
                If mCONCEPTOSa.Item("30").Cap1 <> 0 Then
                    mCONCEPTOSa.Item("30").Total = mCONCEPTOSa.Item("30").Cap1
                Else
                    If mCONCEPTOSa.Item("30").Cap2 <> 0 Then
                        mCONCEPTOSa.Item("30").Total = mCONCEPTOSa.Item("30").Cap2
                    Else
                        mCONCEPTOSa.Item("30").Total = 0
                    End If
                End If
            Else
                If Not mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    ' The count starts on 1 January of the leaving year.
                    mINICIO_ANIO = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)
                    If mFINIQUITO.FechaIngreso >= mINICIO_ANIO Then
                        mINICIO_ANIO = mFINIQUITO.FechaIngreso
                    End If
                    mTable = mTRABAJADORa.GetAusentismos()
                    If Not mTable Is Nothing Then
                        ' Dates go into the filter as #MM/dd/yyyy# because DataTable.Select reads
                        ' date literals in that form whatever the culture. Each matching row
                        ' counts as one day, and with no table the count stays 0.
                        mFILTRO = "(fecha_ausentismo>=#" & Format(mINICIO_ANIO, "MM/dd/yyyy") & "#) AND " & _
                             "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                             "(tipo_ausentismo IN ('F','P','X','S'))"
                        mROWS_INCAP = mTable.Select(mFILTRO)
                        mINCAPACIDAD = mROWS_INCAP.Length
                    End If

                    ' Example: 1 January to 31 March of a non-leap year is 89 days; 2 absence rows
                    ' make it 87, and 1 more for the inclusive end gives 88. PrestacionAguinaldo
                    ' 15 then gives 15 / 365 × 88 ≈ 3.62 days, about 1446.58 at a wage of 400. A
                    ' FechaBaja before the start date gives 0 days.
                    mDIAS_PERIODO = DateDiff(DateInterval.Day, mINICIO_ANIO, mFINIQUITO.FechaBaja)
                    mDIAS_PERIODO = mDIAS_PERIODO - mINCAPACIDAD
                    If mFINIQUITO.FechaBaja >= mINICIO_ANIO Then
                        mDIAS_PERIODO = mDIAS_PERIODO + 1
                    Else
                        mDIAS_PERIODO = 0
                    End If
                    mDIAS_AGUI_DIF = mTRABAJADORa.PrestacionAguinaldo / 365
                    mAGUINALDO_DIF = mDIAS_PERIODO
                    mMONTO_AGUINALDO = mDIAS_AGUI_DIF * mAGUINALDO_DIF * mTRABAJADORa.SueldoDiario
                    mCONCEPTOSa.Item("30").Cap1 = mDIAS_AGUI_DIF * mAGUINALDO_DIF
                    mCONCEPTOSa.Item("30").Total = mMONTO_AGUINALDO
                Else

                    mDIAS_PERIODO = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    ' As in p_20A_VacacionesProporcion, integer division drops the partial year
                    ' before Truncate. Example: 548 days counts as 1 year. Zero years is
                    ' raised to 1 before the table lookup.
                    mDIAS_PERIODO = mDIAS_PERIODO \ 365
                    mDIAS_PERIODO = Convert.ToInt32(Decimal.Truncate(mDIAS_PERIODO))
                    mDIAS_PERIODO = IIf(mDIAS_PERIODO <= 0, 1, mDIAS_PERIODO)
                    mAGUINALDO_DIF = 0
                    mTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDIAS_PERIODO)


                    If Not mTable Is Nothing Then
                        mROW = mTable.Rows(0)
                        ' The table value is stored in an Integer, so a fractional AGUINALDO_DIF
                        ' is converted to a whole number of days, and a null gives 0.
                        mAGUINALDO_DIF = IIf(Not IsDBNull(mROW.Item("AGUINALDO_DIF")), mROW.Item("AGUINALDO_DIF"), 0)
                    End If

                    mCONCEPTOSa.Item("30").Cap1 = mAGUINALDO_DIF
                    mCONCEPTOSa.Item("30").Total = mAGUINALDO_DIF * mTRABAJADORa.SueldoDiario
                End If
            End If

            ' The exempt cap is 30 minimum wages less the EX30 already accumulated this year, and
            ' is never below 0. Example: a minimum of 250 gives 7500; with 2000 already exempt the
            ' cap is 5500, so a 30 of 6000 gives 5500 exempt and 500 added to PGR2.
            mTOPE_MONTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mTOPE_MONTO = mTOPE_MONTO - mANUALES.Item("EX30").AcumuladoAnual
            mTOPE_MONTO = IIf(mTOPE_MONTO < 0, 0, mTOPE_MONTO)
            If mCONCEPTOSa.Item("30").Total > mTOPE_MONTO Then
                mCONCEPTOSa.Item("EX30").Total = mTOPE_MONTO
                mCONCEPTOSa.Item("PGR2").Total = mCONCEPTOSa.Item("PGR2").Total + (mCONCEPTOSa.Item("30").Total - mCONCEPTOSa.Item("EX30").Total)
                mCONCEPTOSa.Item("30").Exento = mTOPE_MONTO
                mCONCEPTOSa.Item("30").Gravado = mCONCEPTOSa.Item("30").Total - mCONCEPTOSa.Item("30").Exento
            Else
                ' Within the cap the whole amount is exempt, and what is added to PGR2 is zero.
                mCONCEPTOSa.Item("EX30").Total = mCONCEPTOSa.Item("30").Total
                mCONCEPTOSa.Item("PGR2").Total = mCONCEPTOSa.Item("PGR2").Total + (mCONCEPTOSa.Item("30").Total - mCONCEPTOSa.Item("EX30").Total)
                mCONCEPTOSa.Item("30").Exento = mCONCEPTOSa.Item("30").Total
                mCONCEPTOSa.Item("30").Gravado = mCONCEPTOSa.Item("30").Total - mCONCEPTOSa.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fills concept 32 from captured values or from the CLS_FINIQUITO amounts, storing a day count
    ''' in Cap1 where there is one. F05 never takes the captured route and prices days at Cap3
    ''' instead of SueldoDiario. Exento and Gravado are not set here; c_EXENTOS_INDEMNIZACION_ sets
    ''' them once 32A and 33 are also known.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("32")
            ' Captured: Cap1 is days at the daily wage; otherwise Cap2 or Cap3 is the amount
            ' itself, and all three at zero give 0.
            If mCONCEPTO.Capturado = True And Not mFINIQUITO.ClaveFiniquito = "F05" Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mFINIQUITO.ClaveFiniquito = "F05" Then
                    ' The first nonzero source wins: AntiguedadMonto as an amount, then
                    ' IndemnizacionMeses at 30 days each, then IndeminizacionDias, then
                    ' AntiguedadDias. Example: 3 months at a wage of 400 give Cap1 90 and Total
                    ' 36000. With all four at zero, Total keeps its incoming value.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' The same order applies, with Cap3 as the daily rate. Example: 20 days and a
                    ' Cap3 of 500 give 10000.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTO.Cap3
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCONCEPTO.Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTO.Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mCONCEPTO.Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 32A and adds it to PGR3, first as fully taxable; c_EXENTOS_INDEMNIZACION_ later
    ''' replaces Exento and Gravado. A captured 32A takes Cap1 or Cap2 as the amount. Otherwise it
    ''' is computed for ClaveFiniquito F03, or for a worker whose Antiguedad is 15 or more. The two
    ''' blocks compute the same value, so when both apply the second just repeats it. When neither
    ''' applies, Total keeps its incoming value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mTOPE_MONTO As Double
        Dim mDIAS_AGUI_DIF As Double

        Try
            mTOPE_MONTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            mCONCEPTOSa = mCONCEPTOS
            If mCONCEPTOS.Item("32A").Capturado = True Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                Else
                    If mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mDIAS_AGUI_DIF = mFINIQUITO.AntiguedadDias
                    mDIAS_AGUI_DIF = mDIAS_AGUI_DIF / 365
                    ' Years of service round up to the next whole year when the fraction is 0.49
                    ' or more, and otherwise keep the fraction. Example: 2010 days is 5.507 years
                    ' and becomes 6; 2000 days is 5.479 years and stays 5.479.
                    If (mDIAS_AGUI_DIF - Decimal.Truncate(mDIAS_AGUI_DIF)) >= 0.49 Then
                        mDIAS_AGUI_DIF = Decimal.Truncate(mDIAS_AGUI_DIF) + 1
                    Else
                        mDIAS_AGUI_DIF = mFINIQUITO.AntiguedadDias / 365
                    End If
                    ' Cap1 multiplies those years by the worker's Antiguedad × 365, and Total
                    ' prices Cap1 at the daily wage.
                    mCONCEPTOS.Item("32A").Cap1 = mDIAS_AGUI_DIF * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                ' This runs after the F03 block, so when both conditions hold, these values are
                ' the ones kept.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mDIAS_AGUI_DIF = mFINIQUITO.AntiguedadDias
                    mDIAS_AGUI_DIF = mDIAS_AGUI_DIF / 365
                    If (mDIAS_AGUI_DIF - Decimal.Truncate(mDIAS_AGUI_DIF)) >= 0.49 Then
                        mDIAS_AGUI_DIF = Decimal.Truncate(mDIAS_AGUI_DIF) + 1
                    Else
                        mDIAS_AGUI_DIF = mFINIQUITO.AntiguedadDias / 365
                    End If
                    mCONCEPTOS.Item("32A").Cap1 = mDIAS_AGUI_DIF * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            mCONCEPTOSa.Item("PGR3").Total = mCONCEPTOSa.Item("PGR3").Total + mCONCEPTOSa.Item("32A").Total
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 32B takes Cap1 or Cap2 as the amount; otherwise Total keeps its incoming value.
    ''' Either way, the amount is added to PGR2 and marked fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS

        Try

            mCONCEPTOSa = mCONCEPTOS
            If mCONCEPTOS.Item("32B").Capturado = True Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                Else
                    If mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
            End If

            mCONCEPTOSa.Item("PGR2").Total = mCONCEPTOSa.Item("PGR2").Total + mCONCEPTOSa.Item("32B").Total
            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 33 using a daily base limited to twice gPARAMS02.SalarioMinimoZona. A captured 33
    ''' prices Cap1 days at that base or takes Cap2 as the amount. Otherwise, for ClaveFiniquito F03
    ''' or a worker with Antiguedad of 15 or more, Total is base × PrimaAntiguedad × whole years,
    ''' and Cap1 keeps PrimaAntiguedad; with neither, Total is unchanged. Exento and Gravado are
    ''' left to c_EXENTOS_INDEMNIZACION_.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mANTIGUEDADDIF As Double
        Dim mANTIGUEDAD As Date
        Dim mDIAS_DIF As Double
        Dim mMONTO_MINIMO As Double


        Try
            mMONTO_MINIMO = gPARAMS02.SalarioMinimoZona
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: with a minimum of 250, a wage of 600 exceeds 500, so 10 days give
                    ' 10 × 500 = 5000; a wage of 400 gives 10 × 400 = 4000.
                    If mTRABAJADOR.SueldoDiario > (mMONTO_MINIMO * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mMONTO_MINIMO * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    If mCONCEPTOS.Item("33").Cap2 <> 0 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                    Else
                        mCONCEPTOS.Item("33").Total = 0
                    End If
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then

                    ' Years come from mFINIQUITO.Antiguedad, while the condition of the second
                    ' block reads mTRABAJADOR.Antiguedad. A fraction of 0.49 or more rounds up and
                    ' anything less rounds down, whereas 32A keeps the fraction. Example: 7.6
                    ' gives 8 and 7.4 gives 7.
                    mDIAS_DIF = mFINIQUITO.Antiguedad

                    If (mDIAS_DIF - Decimal.Truncate(mDIAS_DIF)) >= 0.49 Then
                        mDIAS_DIF = Decimal.Truncate(mDIAS_DIF) + 1
                    Else
                        mDIAS_DIF = Decimal.Truncate(mDIAS_DIF)
                    End If

                    ' Example: a base capped at 500, PrimaAntiguedad 12 and 8 years give 500 × 12
                    ' × 8 = 48000.
                    If mTRABAJADOR.SueldoDiario > (mMONTO_MINIMO * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mMONTO_MINIMO * 2) * mFINIQUITO.PrimaAntiguedad * mDIAS_DIF
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mDIAS_DIF
                    End If

                End If

                ' This runs after the F03 block with the same formula, so when both conditions
                ' hold, the result is the same.
                If mTRABAJADOR.Antiguedad >= 15 Then

                    mDIAS_DIF = mFINIQUITO.Antiguedad

                    If (mDIAS_DIF - Decimal.Truncate(mDIAS_DIF)) >= 0.49 Then
                        mDIAS_DIF = Decimal.Truncate(mDIAS_DIF) + 1
                    Else
                        mDIAS_DIF = Decimal.Truncate(mDIAS_DIF)
                    End If

                    If mTRABAJADOR.SueldoDiario > (mMONTO_MINIMO * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mMONTO_MINIMO * 2) * mFINIQUITO.PrimaAntiguedad * mDIAS_DIF
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mDIAS_DIF
                    End If

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 40B takes Cap1 as the amount; otherwise Total keeps whatever earlier steps left.
    ''' The amount is added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mimss As Double
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Try
            mCONCEPTOSa = mCONCEPTOS
            mTRABAJADORa = mTRABAJADOR
            If mCONCEPTOSa.Item("40B").Capturado = True Then
                mCONCEPTOSa.Item("40B").Total = mCONCEPTOSa.Item("40B").Cap1
            End If
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + mCONCEPTOSa.Item("40B").Total
            mCONCEPTOSa.Item("40B").Exento = 0
            mCONCEPTOSa.Item("40B").Gravado = mCONCEPTOSa.Item("40B").Total - mCONCEPTOSa.Item("40B").Exento
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41A takes Cap2 if it is nonzero, else Cap1, and the amount is also copied to 53E.
    ''' The amount is added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Try
            mCONCEPTOSa = mCONCEPTOS
            mTRABAJADORa = mTRABAJADOR
            If mCONCEPTOSa.Item("41A").Capturado = True Then
                If mCONCEPTOSa.Item("41A").Cap2 <> 0 Then
                    mCONCEPTOSa.Item("41A").Total = mCONCEPTOSa.Item("41A").Cap2
                Else
                    mCONCEPTOSa.Item("41A").Total = mCONCEPTOSa.Item("41A").Cap1
                End If
                mCONCEPTOSa.Item("53E").Total = mCONCEPTOSa.Item("41A").Total
            End If
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + mCONCEPTOSa.Item("41A").Total
            mCONCEPTOSa.Item("41A").Exento = 0
            mCONCEPTOSa.Item("41A").Gravado = mCONCEPTOSa.Item("41A").Total - mCONCEPTOSa.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 41C is Cap1 days at the daily wage and is also copied into 40B as fully taxable.
    ''' 41C itself is added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Try
            mCONCEPTOSa = mCONCEPTOS
            mTRABAJADORa = mTRABAJADOR
            If mCONCEPTOSa.Item("41C").Capturado = True Then
                mCONCEPTOSa.Item("41C").Total = mCONCEPTOSa.Item("41C").Cap1 * mTRABAJADORa.SueldoDiario
                mCONCEPTOSa.Item("40B").Total = mCONCEPTOSa.Item("41C").Total
                mCONCEPTOSa.Item("40B").Exento = 0
                mCONCEPTOSa.Item("40B").Gravado = mCONCEPTOSa.Item("40B").Total - mCONCEPTOSa.Item("40B").Exento
            End If

            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + mCONCEPTOSa.Item("41C").Total
            mCONCEPTOSa.Item("41C").Exento = 0
            mCONCEPTOSa.Item("41C").Gravado = mCONCEPTOSa.Item("41C").Total - mCONCEPTOSa.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 44 as a fully exempt amount and sets EX44 to it. On its uncaptured route,
    ''' p_44A_LiquidacionFondoAhorroEmpresa adds its own exempt part to EX44, so this function must
    ''' run first. A captured 44 takes the first nonzero of Cap1, Cap2 and Cap3.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTOSa As CLS_CONCEPTO
        Dim mCONCEPTOSab As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSa = mCONCEPTOS.Item("44")
            mCONCEPTOSab = mCONCEPTOS
            If mCONCEPTOSa.Capturado = True Then
                If mCONCEPTOSa.Cap1 <> 0 Then
                    mCONCEPTOSa.Total = mCONCEPTOSa.Cap1
                Else
                    If mCONCEPTOSa.Cap2 <> 0 Then
                        mCONCEPTOSa.Total = mCONCEPTOSa.Cap2
                    Else
                        If mCONCEPTOSa.Cap3 <> 0 Then
                            mCONCEPTOSa.Total = mCONCEPTOSa.Cap3
                        Else
                            mCONCEPTOSa.Total = 0
                        End If
                    End If
                End If
                mCONCEPTOSa.Exento = mCONCEPTOSa.Total
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOSa.Exento
            Else
                ' Uncaptured: the balance of saldo "54" plus this run's 42, so p_42_FondoAhorro
                ' must run before this. Example: a balance of 5000 and a 42 of 200 give 5200, all
                ' exempt. Without a saldo entry, 42 is added onto Total's incoming value.
                If Not mSALDOS.Item("54") Is Nothing Then
                    mCONCEPTOSa.Total = mSALDOS.Item("54").Saldo
                    mCONCEPTOSa.Exento = mSALDOS.Item("54").Saldo
                End If
                mCONCEPTOSa.Total += mCONCEPTOSab.Item("42").Total
                mCONCEPTOSa.Exento += mCONCEPTOSab.Item("42").Total
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOSa.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors p_44_LiquidacionFondoAhorroTrabajador for concept 44A, using saldo "54A" instead of
    ''' "54".
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim mCONCEPTOSa As CLS_CONCEPTO
        Dim mCONCEPTOSab As CLS_COLLECTION_CONCEPTOS
        Try

            mCONCEPTOSa = mCONCEPTOS.Item("44A")
            mCONCEPTOSab = mCONCEPTOS
            If mCONCEPTOSa.Capturado = True Then
                If mCONCEPTOSa.Cap1 <> 0 Then
                    mCONCEPTOSa.Total = mCONCEPTOSa.Cap1
                Else
                    If mCONCEPTOSa.Cap2 <> 0 Then
                        mCONCEPTOSa.Total = mCONCEPTOSa.Cap2
                    Else
                        If mCONCEPTOSa.Cap3 <> 0 Then
                            mCONCEPTOSa.Total = mCONCEPTOSa.Cap3
                        Else
                            mCONCEPTOSa.Total = 0
                        End If
                    End If
                End If
                mCONCEPTOSa.Exento = mCONCEPTOSa.Total
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOSa.Exento
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    mCONCEPTOSa.Total = mSALDOS.Item("54A").Saldo
                    mCONCEPTOSa.Exento = mSALDOS.Item("54A").Saldo
                End If
                mCONCEPTOSa.Total += mCONCEPTOSab.Item("42").Total
                mCONCEPTOSa.Exento += mCONCEPTOSab.Item("42").Total
                ' Adding rather than setting makes EX44 hold the exempt parts of 44 and 44A
                ' together.
                mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("EX44").Total + mCONCEPTOSa.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fills 45 from a day count and writes its exempt part to EX49 and concept 49. Days are DVIG
    ''' or DNOM plus SEPD and DPEND, and the cap is one gPARAMS02.SalarioMinimoZona per day, less
    ''' what 45 already accumulated this month. A captured 45 takes Cap1 as the amount. Otherwise it
    ''' is wage × days × ValesDespensaSp when TipoTrabajador starts with "S", or ValesDespensaCp for
    ''' any other type. A nonzero Cap2, or a zero amount, skips the exempt split.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mSALARIOMIN As Double
        Dim mTOPE_MONTO As Double
        Dim mDIAS_MES As Integer
        Dim mTOPE_DIA As Double
        Dim mFACTOR_VD As Double
        Dim mEXENTO_VD As Double
        Dim mAcuVales As Double
        Dim mPERIODOa As CLS_PERIODO = mPERIODO
        Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSaa As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim mANUALESa As CLS_COLLECTION_CONCEPTOS = mANUALES
        Dim mLIJA As Double

        Try
            mAcuVales = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADORa.Clave.Trim, mPERIODOa.Ejercicio, mPERIODOa.MesAcumula)
            mAcuVales = mAcuVales + CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADORa.Clave.Trim, mPERIODOa.Ejercicio, mPERIODOa.MesAcumula)


            ' DNOM wins whenever it is nonzero, DVIG is used only when DNOM is zero, and both at
            ' zero leave the count at 0. Example: DVIG 15, DNOM 0, SEPD 2 and DPEND 0 give 17
            ' days.
            If mCONCEPTOSaa.Item("DVIG").Total <> 0 And mCONCEPTOSaa.Item("DNOM").Total = 0 Then
                mDIAS_MES = mCONCEPTOSaa.Item("DVIG").Total
            ElseIf mCONCEPTOSaa.Item("DVIG").Total = 0 And mCONCEPTOSaa.Item("DNOM").Total <> 0 Then
                mDIAS_MES = mCONCEPTOSaa.Item("DNOM").Total
            ElseIf mCONCEPTOSaa.Item("DVIG").Total <> 0 And mCONCEPTOSaa.Item("DNOM").Total <> 0 Then
                mDIAS_MES = mCONCEPTOSaa.Item("DNOM").Total
            End If

            mDIAS_MES = mDIAS_MES + mCONCEPTOSaa.Item("SEPD").Total + mCONCEPTOSaa.Item("DPEND").Total

            mSALARIOMIN = gPARAMS02.SalarioMinimoZona

            mTOPE_MONTO = mSALARIOMIN * 30

            ' Thirty minimum wages per 30 days come to one per day. Example: a minimum of 250 and
            ' 17 days give 4250.
            mTOPE_DIA = mTOPE_MONTO / 30 * mDIAS_MES

            mLIJA = 0

            mCONCEPTOS.Item("45").Total = mLIJA

            If mCONCEPTOSaa.Item("45").Capturado = True Then
                mLIJA = mCONCEPTOSaa.Item("45").Cap1
            Else
                If Mid(mTRABAJADORa.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mFACTOR_VD = gPARAMS02.ValesDespensaSp
                Else
                    mFACTOR_VD = gPARAMS02.ValesDespensaCp
                End If
                mLIJA = mTRABAJADORa.SueldoDiario * mDIAS_MES * mFACTOR_VD
            End If

            ' 45.Total is written here, and the exempt split below is computed from it.
            mCONCEPTOS.Item("45").Total = mLIJA

            If mLIJA <> 0 And mCONCEPTOSaa.Item("45").Cap2 = 0 Then
                If mTOPE_DIA > 0 Then
                    If mLIJA + mANUALESa.Item("45").AcumuladoMensual > mTOPE_DIA Then
                        mLIJA = mTOPE_DIA
                    End If
                End If

                If (mLIJA - Decimal.Truncate(mLIJA)) > 0.5 Then
                    mLIJA = Decimal.Truncate(mLIJA) + 1
                Else
                    mLIJA = Decimal.Truncate(mLIJA)
                End If

                ' The whole amount is exempt while it plus month-to-date 45 stays within the cap,
                ' otherwise what is left of the cap, never below 0, is exempt. Example: 3500 with
                ' nothing paid so far and a cap of 3000 gives 3000 exempt and 500 to PGR1.
                mEXENTO_VD = IIf((mCONCEPTOS.Item("45").Total + mANUALESa.Item("45").AcumuladoMensual) <= mTOPE_DIA, _
                             mCONCEPTOS.Item("45").Total, Math.Max(0, mTOPE_DIA - mANUALESa.Item("45").AcumuladoMensual))


                ' The exempt part is written to EX49 and concept 49 and added to EXEN, while the
                ' rest of 45 goes to PGR1. The Gravado of 49 uses 49's own Total.
                mCONCEPTOSaa.Item("EX49").Total = mEXENTO_VD
                mCONCEPTOSaa.Item("EXEN").Total = mCONCEPTOSaa.Item("EXEN").Total + mCONCEPTOSaa.Item("EX49").Total
                mCONCEPTOSaa.Item("PGR1").Total = mCONCEPTOSaa.Item("PGR1").Total + (mCONCEPTOSaa.Item("45").Total - mCONCEPTOSaa.Item("EX49").Total)

                mCONCEPTOSaa.Item("49").Exento = mEXENTO_VD
                mCONCEPTOSaa.Item("49").Gravado = mCONCEPTOSaa.Item("49").Total - mCONCEPTOSaa.Item("49").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 45A from Cap1, taken as a 30-day amount prorated by this run's days and capped at 30
    ''' minimum wages, or takes Cap2 as the amount; an uncaptured 45A stays 0. Days are DVIG + DVAC
    ''' + SEPD + DPEND − DAUS + DIASO, so the vacation days that p_20A_VacacionesProporcion put in
    ''' DVAC count here. Example: a Cap1 of 3000 and 15 days give 1500, below a cap of 7500 at a
    ''' minimum of 250. The amount is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mANUALESa As CLS_COLLECTION_CONCEPTOS
        Dim mDiasMesFueraQuincena As Double
        Dim mVALES_VAC As Double
        Dim mDiasMesTMP As Double
        Dim mSueldoDia As Double
        Dim mPERIODOa As CLS_PERIODO = mPERIODO
        Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR

        Try
            mCONCEPTOSa = mCONCEPTOS
            mANUALESa = mANUALES


            ' 45A is reset first, so an uncaptured 45A adds 0 to PGR1.
            mCONCEPTOSa.Item("45A").Total = 0
            mTRABAJADORa.LoadKardexBasico()

            mDiasMesTMP = Date.DaysInMonth(Year(mPERIODOa.FechaInicial), Month(mPERIODOa.FechaInicial))
            ' This day count is the one used for prorating; it replaces the month length set just
            ' before it.
            mDiasMesTMP = mCONCEPTOSa.Item("DVIG").Total + mCONCEPTOSa.Item("DVAC").Total + mCONCEPTOSa.Item("SEPD").Total + mCONCEPTOSa.Item("DPEND").Total

            mDiasMesTMP = mDiasMesTMP - mCONCEPTOSa.Item("DAUS").Total
            mDiasMesTMP = mDiasMesTMP + mCONCEPTOSa.Item("DIASO").Total

            mDiasMesFueraQuincena = mANUALESa.Item("DVIG").AcumuladoMensual + mANUALESa.Item("DVAC").AcumuladoMensual + mANUALESa.Item("SEPD").AcumuladoMensual + mANUALESa.Item("DPEND").AcumuladoMensual
            mDiasMesFueraQuincena = mDiasMesFueraQuincena - mANUALESa.Item("DAUS").AcumuladoMensual
            mDiasMesFueraQuincena = mDiasMesFueraQuincena + mANUALESa.Item("DIASO").AcumuladoMensual

            mDiasMesFueraQuincena = mDiasMesTMP + mDiasMesFueraQuincena

            mSueldoDia = GetSalarioMinimo_(mTRABAJADORa, mPERIODOa)

            mVALES_VAC = mSueldoDia * 30
            ' The cap is rounded to whole units before the comparison.
            mVALES_VAC = Math.Round(mVALES_VAC, 0)

            If mCONCEPTOSa.Item("45A").Capturado = True Then
                If mCONCEPTOSa.Item("45A").Cap2 <> 0 Then
                    mCONCEPTOSa.Item("45A").Total = mCONCEPTOSa.Item("45A").Cap2
                Else

                    ' Example: Cap1 9000 and 30 days give 9000, which a cap of 7500 lowers to
                    ' 7500.
                    mCONCEPTOSa.Item("45A").Total = mCONCEPTOSa.Item("45A").Cap1 / 30 * mDiasMesTMP
                    If mCONCEPTOSa.Item("45A").Total > mVALES_VAC Then
                        mCONCEPTOSa.Item("45A").Total = mVALES_VAC
                    End If
                End If
            End If

            mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Total + mCONCEPTOSa.Item("45A").Total
            mCONCEPTOSa.Item("45A").Exento = 0
            mCONCEPTOSa.Item("45A").Gravado = mCONCEPTOSa.Item("45A").Total - mCONCEPTOSa.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 49Y takes the first nonzero Cap as the amount. Otherwise it takes the saldo "64"
    ''' balance if there is one, and if not, Total keeps its incoming value. Nothing is added to
    ''' PGR1 or EXEN here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTOSa As CLS_CONCEPTO
        Dim mCONCEPTOSAb As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSa = mCONCEPTOS.Item("49Y")
            mCONCEPTOSAb = mCONCEPTOS
            If mCONCEPTOSa.Capturado = True Then
                If mCONCEPTOSa.Cap1 <> 0 Then
                    mCONCEPTOSa.Total = mCONCEPTOSa.Cap1
                Else
                    If mCONCEPTOSa.Cap2 <> 0 Then
                        mCONCEPTOSa.Total = mCONCEPTOSa.Cap2
                    Else
                        If mCONCEPTOSa.Cap3 <> 0 Then
                            mCONCEPTOSa.Total = mCONCEPTOSa.Cap3
                        Else
                            mCONCEPTOSa.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mSALDOS.Item("64") Is Nothing Then
                    mCONCEPTOSa.Total = mSALDOS.Item("64").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured 49Z is set, from the first nonzero of Cap1, Cap2 and Cap3; otherwise Total
    ''' is left as it came in.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTOSa As CLS_CONCEPTO
        Dim mCONCEPTOSab As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSa = mCONCEPTOS.Item("49Z")
            mCONCEPTOSab = mCONCEPTOS
            If mCONCEPTOSa.Capturado = True Then
                If mCONCEPTOSa.Cap1 <> 0 Then
                    mCONCEPTOSa.Total = mCONCEPTOSa.Cap1
                Else
                    If mCONCEPTOSa.Cap2 <> 0 Then
                        mCONCEPTOSa.Total = mCONCEPTOSa.Cap2
                    Else
                        If mCONCEPTOSa.Cap3 <> 0 Then
                            mCONCEPTOSa.Total = mCONCEPTOSa.Cap3
                        Else
                            mCONCEPTOSa.Total = 0
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51 or 51A from PGR1. The base is this run's PGR1 plus the PGR1 accumulated this
    ''' month, or PGR1.Cap1 alone when PGR1 is captured. The amount from the GetTablaImpuestos113
    ''' row, less IMP1 accumulated this month, is set against CRED, which is the CuotaFija of the
    ''' GetTablaImpuestos115 row less CRED accumulated this month. A positive net goes to 51;
    ''' otherwise 51A takes it prorated by days. Captured 51 or 51A override the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mACUMULADO_ANUAL As Double
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mANUALESA As CLS_COLLECTION_CONCEPTOS
        Dim ISPT As Double
        Dim ACUMULADO_ISPT As Double
        Dim BASE_CALCULO As Double
        Dim CUOTA_FIJA As Double
        Dim TABLA_IMPUESTO As CLS_TABLAS_IMPUESTOS
        Dim TABLA_CREDITO_SALARIO As CLS_TABLAS_IMPUESTOS
        Dim TABLA_IMPUESTO_IMSS As CLS_TABLAS_IMPUESTOS
        Dim mPERIODOa As CLS_PERIODO
        Dim mMONTO_FINAL As Double
        Dim mPORCENTAJE_ISPT As Double
        Dim mPERIODO_FACTOR As Integer
        Dim mTRABAJADORa As CLS_TRABAJADORc

        Try
            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSa = mCONCEPTOS
            mPERIODOa = mPERIODO
            mANUALESA = mANUALES
            mPERIODO_FACTOR = mPERIODOa.SecuenciasMes - mPERIODOa.SecuenciaActual + 1
            ' mACUMULADO_ANUAL holds a day count, DVIG + DVAC + SEPD + DPEND, and is used only to
            ' prorate a negative result.
            mACUMULADO_ANUAL = mCONCEPTOSa.Item("DVIG").Total + mCONCEPTOSa.Item("DVAC").Total + mCONCEPTOSa.Item("SEPD").Total + mCONCEPTOSa.Item("DPEND").Total
            If mPERIODO_FACTOR <= 0 Then
                mPERIODO_FACTOR = 1
            End If
            If mCONCEPTOSa.Item("PGR1").Capturado = True Then
                mCONCEPTOSa.Item("PGR1").Total = mCONCEPTOSa.Item("PGR1").Cap1
                BASE_CALCULO = mCONCEPTOSa.Item("PGR1").Total
            Else
                ' PGR1 must already hold every taxable part added by the perception steps and the
                ' PGR1 aggregate before this runs.
                BASE_CALCULO = mCONCEPTOSa.Item("PGR1").Total + mANUALESA.Item("PGR1").AcumuladoMensual
            End If
            TABLA_IMPUESTO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BASE_CALCULO)
            TABLA_CREDITO_SALARIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BASE_CALCULO)
            TABLA_IMPUESTO_IMSS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BASE_CALCULO)
            If mCONCEPTOSa.Item("IMP1").Capturado = True Then
                mCONCEPTOSa.Item("IMP1").Total = mCONCEPTOSa.Item("IMP1").Cap1
            Else
                ACUMULADO_ISPT = TABLA_IMPUESTO.LimiteInferior
                CUOTA_FIJA = TABLA_IMPUESTO.CuotaFija
                mPORCENTAJE_ISPT = TABLA_IMPUESTO.Excedente / 100
                ' Example: a base of 10000 in a row with LimiteInferior 8000, Excedente 20 and
                ' CuotaFija 500 gives 2000 × 0.20 + 500 = 900; with 300 of IMP1 already
                ' accumulated this month, IMP1 is 600.
                ISPT = (BASE_CALCULO - ACUMULADO_ISPT) * (mPORCENTAJE_ISPT) + CUOTA_FIJA
                mCONCEPTOSa.Item("IMP1").Total = ISPT - mANUALESA.Item("IMP1").AcumuladoMensual
            End If

            If mCONCEPTOSa.Item("CRED").Capturado = True Then
                mCONCEPTOSa.Item("CRED").Total = mCONCEPTOSa.Item("CRED").Cap1
            Else
                BASE_CALCULO = TABLA_IMPUESTO_IMSS.CuotaFija
                mCONCEPTOSa.Item("CRED").Total = BASE_CALCULO - mANUALESA.Item("CRED").AcumuladoMensual
            End If

            ' Example: IMP1 600 and CRED 200 give 400 in 51. IMP1 100 and CRED 250 give −150,
            ' which becomes −150 / 30 × 15 = −75 in 51A for 15 days.
            mMONTO_FINAL = mCONCEPTOSa.Item("IMP1").Total - mCONCEPTOSa.Item("CRED").Total
            If mMONTO_FINAL > 0 Then
                mCONCEPTOSa.Item("51").Total = mMONTO_FINAL
                mCONCEPTOSa.Item("51A").Total = 0
            Else
                mCONCEPTOSa.Item("51").Total = 0
                mMONTO_FINAL = (mMONTO_FINAL / 30) * mACUMULADO_ANUAL
                mCONCEPTOSa.Item("51A").Total = mMONTO_FINAL
            End If

            ' Captured values override in this order, so when both are captured, 51A wins and 51
            ' ends at 0.
            If mCONCEPTOSa.Item("51").Capturado = True Then
                mCONCEPTOSa.Item("51").Total = mCONCEPTOSa.Item("51").Cap1
                mCONCEPTOSa.Item("51A").Total = 0
            End If
            If mCONCEPTOSa.Item("51A").Capturado = True Then
                mCONCEPTOSa.Item("51A").Total = mCONCEPTOSa.Item("51A").Cap1
                mCONCEPTOSa.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN (" + mTRABAJADORa.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53 takes Cap1; otherwise 53 mirrors 45's Total, with a negative value raised to
    ''' 0. It must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOSa = mCONCEPTOS
            If mCONCEPTOSa.Item("53").Capturado = True Then
                mCONCEPTOSa.Item("53").Total = mCONCEPTOSa.Item("53").Cap1
            Else
                If mCONCEPTOSa.Item("45").Total < 0 Then
                    mCONCEPTOSa.Item("53").Total = 0
                Else
                    mCONCEPTOSa.Item("53").Total = mCONCEPTOSa.Item("45").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 54B from the captured Caps, first nonzero of Cap1, Cap2 and Cap3. Otherwise, when
    ''' saldo "54" exists, it is saldo 54 + saldo 54A + twice this run's 42, less 54B accumulated
    ''' this year; without saldo "54", Total is unchanged. Example: 5000 + 5000 + 2 × 200 − 1000 =
    ''' 9400.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTOSa As CLS_CONCEPTO
        Dim mCONCEPTOSab As CLS_COLLECTION_CONCEPTOS
        Dim mAGUINALDO As Double
        Try
            mAGUINALDO = mANUALES.Item("54B").AcumuladoAnual
            mCONCEPTOSa = mCONCEPTOS.Item("54B")
            mCONCEPTOSab = mCONCEPTOS
            If mCONCEPTOSa.Capturado = True Then
                If mCONCEPTOSa.Cap1 <> 0 Then
                    mCONCEPTOSa.Total = mCONCEPTOSa.Cap1
                Else
                    If mCONCEPTOSa.Cap2 <> 0 Then
                        mCONCEPTOSa.Total = mCONCEPTOSa.Cap2
                    Else
                        If mCONCEPTOSa.Cap3 <> 0 Then
                            mCONCEPTOSa.Total = mCONCEPTOSa.Cap3
                        Else
                            mCONCEPTOSa.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    mCONCEPTOSa.Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + mCONCEPTOSab.Item("42").Total * 2 - mAGUINALDO
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fills 58, starting from 0. A captured 58 takes Cap1. Otherwise nothing is charged unless
    ''' DVIG is nonzero. Then a flat gPARAMS02.CuotaSindicalMonto applies to CategoriaFactor "S"
    ''' outside the listed company codes when that amount is nonzero, or to company 005 outside
    ''' branch 005. Any other "S" worker pays 3% of the daily wage per day of DVIG + DPEND − DAUS.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mANUALESa As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS_INC As Double
        Dim mTOPE_MONTO As Double
        Dim mPERIODOa As CLS_PERIODO = mPERIODO
        Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
        Try
            mCONCEPTOSa = mCONCEPTOS
            mANUALESa = mANUALES


            mTOPE_MONTO = gPARAMS02.SalarioMinimoZona

            mCONCEPTOSa.Item("58").Total = 0
            If mCONCEPTOSa.Item("58").Capturado = True Then
                mCONCEPTOSa.Item("58").Total = mCONCEPTOSa.Item("58").Cap1
            Else

                If mCONCEPTOSa.Item("DVIG").Total <> 0 Then
                    ' The second group applies to company 005 outside branch 005 whatever its
                    ' CategoriaFactor, because it is joined by Or to the first.
                    If ((mTRABAJADORa.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                        And mTRABAJADORa.ClaveCompania.Trim <> "001" And mTRABAJADORa.ClaveCompania.Trim <> "002" _
                        And mTRABAJADORa.ClaveCompania.Trim <> "003" And mTRABAJADORa.ClaveCompania.Trim <> "004" _
                        And mTRABAJADORa.ClaveCompania.Trim <> "006" And mTRABAJADORa.ClaveCompania.Trim <> "012" _
                        And mTRABAJADORa.ClaveCompania.Trim <> "009") _
                      Or (mTRABAJADORa.ClaveCompania.Trim = "005" And mTRABAJADORa.ClaveSucursal.Trim <> "005")) Then

                        mCONCEPTOSa.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADORa.CategoriaFactor.Trim = "S" Then
                        ' Example: a wage of 400 with DVIG 15, DPEND 0 and DAUS 1 gives 400 × 0.03
                        ' × 14 = 168.
                        mDIAS_INC = mCONCEPTOSa.Item("DVIG").Total + mCONCEPTOSa.Item("DPEND").Total - mCONCEPTOSa.Item("DAUS").Total
                        mCONCEPTOSa.Item("58").Total = mTRABAJADORa.SueldoDiario * 0.03 * mDIAS_INC
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only applies to companies 009 and 012 with CategoriaFactor "S" and a DNOM of at least 1. For
    ''' those, 58A is Cap1 when captured, or otherwise tops the monthly accumulated 58A up to 69.
    ''' Any other worker keeps the incoming Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mANUALESa As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOa As CLS_PERIODO
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Try
            mCONCEPTOSa = mCONCEPTOS
            mANUALESa = mANUALES
            mPERIODOa = mPERIODO
            mTRABAJADORa = mTRABAJADOR
            If mTRABAJADORa.ClaveCompania.Trim = "009" Or mTRABAJADORa.ClaveCompania.Trim = "012" Then
                If mTRABAJADORa.CategoriaFactor.Trim = "S" And mCONCEPTOSa.Item("DNOM").Total >= 1 Then
                    If mCONCEPTOSa.Item("58A").Capturado = True Then
                        mCONCEPTOSa.Item("58A").Total = mCONCEPTOSa.Item("58A").Cap1
                    Else
                        ' Example: 40 already taken this month gives 29; 69 or more leaves Total
                        ' unchanged.
                        If mANUALESa.Item("58A").AcumuladoMensual < 69 Then
                            mCONCEPTOSa.Item("58A").Total = 69 - mANUALESa.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same rule as 58A, for the same companies and category, with a monthly target of
    ''' 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mANUALESa As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOa As CLS_PERIODO
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Try
            mCONCEPTOSa = mCONCEPTOS
            mANUALESa = mANUALES
            mPERIODOa = mPERIODO
            mTRABAJADORa = mTRABAJADOR
            If mTRABAJADORa.ClaveCompania.Trim = "009" Or mTRABAJADORa.ClaveCompania.Trim = "012" Then
                If mTRABAJADORa.CategoriaFactor.Trim = "S" And mCONCEPTOSa.Item("DNOM").Total >= 1 Then
                    If mCONCEPTOSa.Item("58B").Capturado = True Then
                        mCONCEPTOSa.Item("58B").Total = mCONCEPTOSa.Item("58B").Cap1
                    Else
                        ' Example: 2 already taken this month gives 3; 5 or more leaves Total
                        ' unchanged.
                        If mANUALESa.Item("58B").AcumuladoMensual < 5 Then
                            mCONCEPTOSa.Item("58B").Total = 5 - mANUALESa.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 66 is charged only when 56 has a nonzero Total, and ProcesarCalculoFiniquito also calls this
    ''' only when DVIG is above 0. A captured 66 takes the first nonzero Cap, or 0. Otherwise it
    ''' tops the bimonthly accumulated 66 up to gPARAMS02.PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mANUALESa As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOa As CLS_PERIODO
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Try

            mTRABAJADORa = mTRABAJADOR
            mPERIODOa = mPERIODO
            mCONCEPTOSa = mCONCEPTOS
            mANUALESa = mANUALES

            If mCONCEPTOSa.Item("56").Total <> 0 Then
                If mCONCEPTOSa.Item("66").Capturado = True Then
                    If mCONCEPTOSa.Item("66").Cap1 <> 0 Then
                        mCONCEPTOSa.Item("66").Total = mCONCEPTOSa.Item("66").Cap1
                    Else
                        If mCONCEPTOSa.Item("66").Cap2 <> 0 Then
                            mCONCEPTOSa.Item("66").Total = mCONCEPTOSa.Item("66").Cap2
                        Else
                            If mCONCEPTOSa.Item("66").Cap3 <> 0 Then
                                mCONCEPTOSa.Item("66").Total = mCONCEPTOSa.Item("66").Cap3
                            Else
                                mCONCEPTOSa.Item("66").Total = mCONCEPTOSa.Item("66").Cap1
                            End If
                        End If
                    End If
                Else
                    ' Example: a policy of 100 with 60 accumulated gives 40; 100 or more gives 0.
                    If mANUALESa.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        mCONCEPTOSa.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESa.Item("66").AcumuladoBimestral
                    Else
                        mCONCEPTOSa.Item("66").Total = 0
                    End If
                End If
            Else
                mCONCEPTOSa.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 99 takes Cap1; otherwise Total keeps its incoming value.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOa As CLS_PERIODO
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Try
            mCONCEPTOSa = mCONCEPTOS
            mTRABAJADORa = mTRABAJADOR
            mPERIODOa = mPERIODO
            If mCONCEPTOSa.Item("99").Capturado = True Then
                mCONCEPTOSa.Item("99").Total = mCONCEPTOSa.Item("99").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " + ex.Message)
        End Try
    End Function

#Region "diferencias"
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mTable As DataTable
        Dim mINICIO, mFIN As Date
        Dim mCONTADOR_DIAS As Integer
        Dim mCONTADOR_DIAAS_DEVUELTOS As Integer
        Dim mRESTO_DIAS As Integer
        Dim mROWS_INCAP As DataRow()
        Dim mFILTRO As String
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Dim mPERIODOa As CLS_PERIODO
        Try
            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSa = mCONCEPTOS
            mPERIODOa = mPERIODO

            mCONTADOR_DIAS = 0
            mRESTO_DIAS = 0
            mCONTADOR_DIAAS_DEVUELTOS = 0

            If mCONCEPTOSa.Item("DINCAP").Capturado = True Then
                mCONCEPTOSa.Item("DINCAP").Total = mCONCEPTOSa.Item("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mINICIO = mPERIODOa.FechaCorteInicial
                    mFIN = mPERIODOa.FechaCorteFinal
                Else
                    mINICIO = mPERIODOa.FechaInicial
                    mFIN = mPERIODOa.FechaFinal
                End If

                ' Example: a window from the 1st to the 15th with FechaUltimoMov on the 10th
                ' counts only the 10th to the 15th.
                If mTRABAJADORa.FechaUltimoMov >= mINICIO And mTRABAJADORa.FechaUltimoMov <= mFIN Then
                    mINICIO = mTRABAJADORa.FechaUltimoMov
                End If

                mTable = mTRABAJADOR.GetAusentismos()
                If Not mTable Is Nothing Then
                    ' Each matching row counts as one day, with dates written as #MM/dd/yyyy#
                    ' literals for DataTable.Select.
                    mFILTRO = "(fecha_ausentismo>=#" & Format(mINICIO, "MM/dd/yyyy") & "#) AND " & _
                         "(fecha_ausentismo<=#" & Format(mFIN, "MM/dd/yyyy") & "#) AND " & _
                         "(tipo_ausentismo IN ('I'))"
                    mROWS_INCAP = mTable.Select(mFILTRO)
                    mCONTADOR_DIAS = mROWS_INCAP.Length
                End If
                mCONCEPTOSa.Item("DINCAP").Total = mCONTADOR_DIAS
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DIASF from Cap1 when it is captured. Otherwise, only when gPARAMS02.PagoVigencia is
    ''' "NO", it counts rows of the shared gdtFALTAS table and writes the count to both Cap1 and
    ''' Total. Any other PagoVigencia leaves DIASF as it came in.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mAUXINICIO As Date
        Dim mAUXFIN As Date
        Dim mCONTADOR_FALTAS As Integer
        Dim mROWS_FALTAS As DataRow()
        Dim mFILTRO As String
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Dim mPERIODOa As CLS_PERIODO
        Try
            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSa = mCONCEPTOS
            mPERIODOa = mPERIODO
            mCONTADOR_FALTAS = 0
            If mCONCEPTOSa.Item("DIASF").Capturado = True Then
                mCONCEPTOSa.Item("DIASF").Total = mCONCEPTOSa.Item("DIASF").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mAUXINICIO = mPERIODOa.FechaCorteInicial
                        mAUXFIN = mPERIODOa.FechaCorteFinal
                    Else
                        mAUXINICIO = mPERIODOa.FechaInicial
                        mAUXFIN = mPERIODOa.FechaFinal
                    End If

                    If mTRABAJADORa.FechaUltimoMov >= mAUXINICIO And mTRABAJADORa.FechaUltimoMov <= mAUXFIN Then
                        mAUXINICIO = mTRABAJADORa.FechaUltimoMov
                    End If
                    ' Rows are matched on the worker's Clave in column cve146.
                    mFILTRO = "(cve146='" & mTRABAJADORa.Clave.Trim & "')"

                    mROWS_FALTAS = gdtFALTAS.Select(mFILTRO)
                    mCONTADOR_FALTAS = mROWS_FALTAS.Length
                    ' Example: 8 matching rows give 8, or 6 when ClaveTipoNomina is "1".
                    If mTRABAJADORa.ClaveTipoNomina.Trim = "1" And mCONTADOR_FALTAS > 6 Then
                        mCONTADOR_FALTAS = 6
                    End If
                    mCONCEPTOSa.Item("DIASF").Cap1 = mCONTADOR_FALTAS
                    mCONCEPTOSa.Item("DIASF").Total = mCONTADOR_FALTAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVIG to DiasTrabajados less DVAC, or to Cap1 when DVIG is captured or Cap1 is nonzero.
    ''' With gPARAMS02.PagoConfianza, a TipoTrabajador other than "SA" in a month-end period of 15
    ''' days or more is limited to 15 when DiasTrabajados exceeds 15. Negative results become 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim TOTAL As Integer = 0
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Dim mPERIODOa As CLS_PERIODO
        Try
            mTRABAJADORa = mTRABAJADOR
            mPERIODOa = mPERIODO
            mCONCEPTOSa = mCONCEPTOS
            If mCONCEPTOSa.Item("DVIG").Cap1 <> 0 Or mCONCEPTOSa.Item("DVIG").Capturado = True Then
                mCONCEPTOSa.Item("DVIG").Total = mCONCEPTOSa.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    If mTRABAJADORa.TipoTrabajador.Trim <> "SA" And mPERIODOa.IsMesFin = True Then
                        ' Example: 16 worked days and 3 vacation days give 15 − 3 = 12 under this
                        ' rule, and 16 − 3 = 13 otherwise.
                        If mPERIODOa.Dias >= 15 And mTRABAJADORa.DiasTrabajados > 15 Then
                            mCONCEPTOSa.Item("DVIG").Total = 15 - mCONCEPTOSa.Item("DVAC").Total
                        Else
                            mCONCEPTOSa.Item("DVIG").Total = mTRABAJADORa.DiasTrabajados - mCONCEPTOSa.Item("DVAC").Total
                        End If
                    Else
                        mCONCEPTOSa.Item("DVIG").Total = mTRABAJADORa.DiasTrabajados - mCONCEPTOSa.Item("DVAC").Total
                    End If

                Else
                    mCONCEPTOSa.Item("DVIG").Total = mTRABAJADORa.DiasTrabajados - mCONCEPTOSa.Item("DVAC").Total
                End If
            End If

            If mCONCEPTOSa.Item("DVIG").Total < 0 Then
                mCONCEPTOSa.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADORa.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut dates into
    ''' DAUS and subtracts them from DVIG, with a floor of 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mTABLA As DataTable
        Dim mFECHA_INICIO As Date
        Dim mFECHA_FIN As Date
        Dim mCONTADORDIAS As Integer
        Dim mMESDESGLOSE As Integer
        Dim mANODESGLOSE As Integer
        Dim mROWS_INCAP As DataRow()
        Dim mFILTRO As String
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Dim mPERIODOa As CLS_PERIODO
        Try
            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSa = mCONCEPTOS
            mPERIODOa = mPERIODO

            mMESDESGLOSE = mPERIODOa.FechaCorteFinal.Month.ToString - 1
            mANODESGLOSE = mPERIODOa.FechaCorteFinal.Year.ToString

            If mMESDESGLOSE <= 0 Then
                mMESDESGLOSE = 12
                mANODESGLOSE = mANODESGLOSE - 1
            End If
            mFECHA_INICIO = CDate("23/" & mMESDESGLOSE & "/" & mANODESGLOSE)

            mFECHA_FIN = CDate("22/" & mPERIODOa.FechaCorteFinal.Month.ToString & "/" & mPERIODOa.FechaCorteFinal.Year.ToString)

            mTABLA = mTRABAJADOR.GetAusentismos()
            If Not mTABLA Is Nothing Then
                ' Each matching row counts as one day, with dates written as #MM/dd/yyyy# literals
                ' for DataTable.Select; with no absence table DAUS becomes 0.
                mFILTRO = "(fecha_ausentismo>=#" & Format(mPERIODOa.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                     "(fecha_ausentismo<=#" & Format(mPERIODOa.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                     "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mROWS_INCAP = mTABLA.Select(mFILTRO)
                mCONTADORDIAS = mROWS_INCAP.Length
            End If

            mCONCEPTOSa.Item("DAUS").Total = 0
            mCONCEPTOSa.Item("DAUS").Total = mCONTADORDIAS
            ' DVIG is reduced rather than recomputed, so DVIG must already be set, and running
            ' this twice would subtract the absences twice. Example: DVIG 15 and 2 rows give DAUS
            ' 2 and DVIG 13.
            mCONCEPTOSa.Item("DVIG").Total = mCONCEPTOSa.Item("DVIG").Total - mCONCEPTOSa.Item("DAUS").Total
            If mCONCEPTOSa.Item("DVIG").Total < 0 Then
                mCONCEPTOSa.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net PERC − DEDU to a whole amount in TOTA and books the difference as REDO,
    ''' adding it to DEDU so that PERC − DEDU again equals TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
        Dim mREDONDEO As Double
        Dim mTOTAL As Double
        Try
            mCONCEPTOSa = mCONCEPTOS
            mCONCEPTOSa.Item("TOTA").Total = mCONCEPTOSa.Item("PERC").Total - mCONCEPTOSa.Item("DEDU").Total
            ' Example: 8000.40 gives TOTA 8000 and REDO 0.40; 8000.60 gives 8001 and REDO −0.40.
            ' Math.Round rounds halves to even, so 8000.50 gives 8000.
            mTOTAL = Math.Round(mCONCEPTOSa.Item("TOTA").Total, 0)
            mREDONDEO = mCONCEPTOSa.Item("TOTA").Total - mTOTAL
            mREDONDEO = Math.Round(mREDONDEO, 2)
            mCONCEPTOSa.Item("REDO").Total = mREDONDEO
            mCONCEPTOSa.Item("TOTA").Total = mTOTAL
            ' Adding REDO keeps DEDU consistent with the rounded TOTA: 10000.40 − 2000.40 = 8000.
            mCONCEPTOSa.Item("DEDU").Total = mCONCEPTOSa.Item("DEDU").Total + mCONCEPTOSa.Item("REDO").Total
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits 32, 32A and 33 into exempt and taxable parts under one cap of
    ''' gPARAMS02.SalarioMinimoDf × 90 × years of service, with years rounded from the worker's
    ''' Antiguedad. It overwrites the Exento and Gravado that p_32A set, so it must run after 32,
    ''' 32A and 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mANTIGUEDAD As Integer
        Dim MINDEMNIZACION As Double
        Dim MAN As Double
        Dim MPNA As Double
        Dim TOPE As Double
        Dim INDEMNIZACION As Double
        Dim PNA As Double
        Dim MP As Double
        Dim EXINDEM As Double
        Dim EXPNA As Double
        Dim EXMP As Double
        Dim mSM As Double

        Try

            ' Math.Round rounds halves to even: 2.5 years give 2 and 3.5 give 4. Zero years make
            ' the cap 0, so everything is taxable.
            mANTIGUEDAD = Math.Round(mTRABAJADOR.Antiguedad, 0)


            mSM = gPARAMS02.SalarioMinimoDf
            ' Example: a minimum of 250 and 3 years give 250 × 90 × 3 = 67500.
            TOPE = mSM * 90 * mANTIGUEDAD

            INDEMNIZACION = mCONCEPTOS.Item("32").Total
            PNA = mCONCEPTOS.Item("32A").Total
            MP = mCONCEPTOS.Item("33").Total

            MINDEMNIZACION = mCONCEPTOS.Item("32").Total
            MPNA = mCONCEPTOS.Item("32A").Total
            MAN = mCONCEPTOS.Item("33").Total

            EXINDEM = 0
            EXPNA = 0
            EXMP = 0
            If INDEMNIZACION + PNA + MP > 0 Then


                ' Within the cap, all three are fully exempt. Otherwise the cap is filled in the
                ' order 32, 32A, 33. Example: with a cap of 67500, 32 = 50000, 32A = 10000 and 33
                ' = 20000 exceed it, so 50000, 10000 and the remaining 7500 are exempt.
                If MINDEMNIZACION + MPNA + MAN <= TOPE Then
                    EXINDEM = MINDEMNIZACION
                    EXPNA = MPNA
                    EXMP = MAN
                    GoTo GRABACION
                End If

                ' When 32 alone reaches the cap, 32A and 33 get no exemption.
                If MINDEMNIZACION >= TOPE Then
                    EXINDEM = TOPE
                Else
                    EXINDEM = MINDEMNIZACION
                    If MPNA >= TOPE - EXINDEM Then
                        EXPNA = TOPE - EXINDEM
                    Else
                        EXPNA = MPNA
                        If MAN >= TOPE - EXINDEM - EXPNA Then
                            EXMP = TOPE - EXINDEM - EXPNA
                        Else
                            EXMP = MAN

                        End If
                    End If
                End If

            Else
                EXINDEM = 0
                EXPNA = 0
                EXMP = 0
            End If
GRABACION:
            ' The exempt parts go to EX32, EX32A and EX33 and to each concept's Exento, and
            ' Gravado is what is left of each Total.
            mCONCEPTOS.Item("EX32").Total = EXINDEM
            mCONCEPTOS.Item("EX32A").Total = EXPNA
            mCONCEPTOS.Item("EX33").Total = EXMP
            mCONCEPTOS.Item("32").Exento = EXINDEM
            mCONCEPTOS.Item("32A").Exento = EXPNA
            mCONCEPTOS.Item("33").Exento = EXMP

            mCONCEPTOS.Item("32").Gravado = mCONCEPTOS.Item("32").Total - mCONCEPTOS.Item("32").Exento
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            mCONCEPTOS.Item("33").Gravado = mCONCEPTOS.Item("33").Total - mCONCEPTOS.Item("33").Exento


        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " + ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "ProcesarCalculoFiniquito"

    ''' <summary>
    ''' Runs every step of one worker's settlement on the shared concept collection, in an order
    ''' where each step finds the totals it reads already written. The order is: day counters;
    ''' perceptions with their exempt splits; the PERC, EXEN and PGR1 aggregates; the tax choice and
    ''' deductions; then provisions, a second PERC and DEDU. Most steps come from CLS_CRYSTAL_SHAM,
    ''' and the FIN ones from this class. LiqPrestamos is passed only to fnAplicaSaldoSyDeducciones,
    ''' and the literal "F" goes to p_42_FondoAhorro and to both fnAplica steps.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        ' A step that catches its own errors shows a message and lets the chain continue; an
        ' exception that escapes a step lands here and skips every step after it.
        Try
            With Me
                ' Day counters come first because the perception steps read DIASF, DINCAP, DAUS,
                ' DVAC, DVIG and DNOM.
                .c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The seventh-day counter runs only for a SEMANAL period whose TipoNomina is not
                ' 6.
                If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                    .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' Perceptions start here, each adding its taxable part to PGR1, PGR2 or PGR3 and,
                ' for some, its exempt part to EXEN.
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Overtime prices 10 before 17 and 18 because their shares of the exempt cap
                ' depend on EX10.
                .p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' p_20A_VacacionesProporcion writes DVAC and may flag 21 as captured with the
                ' vacation days. It must therefore stay before p_21_PRIMA_VACACIONAL_FIN_, and
                ' before p_45A_ComplementoVales_FIN_, which reads DVAC.
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 30 compares itself with EX30 already accumulated this year, which comes from
                ' mANUALES.
                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
                .p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                ' c_EXENTOS_INDEMNIZACION_ needs 32, 32A and 33 already priced and overwrites
                ' their exempt parts, so it comes right after them.
                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' p_42_FondoAhorro fills 42 before p_44 and p_44A add it to their balances, and
                ' p_44 sets EX44 before p_44A adds to it.
                .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                ' 45 must be priced here, before d_53_VALES_DESPENSA_FIN copies it further down.
                .p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' The PERC, EXEN and PGR1 aggregates run only after every perception has added its
                ' parts, and before the tax step reads PGR1.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Saldos and deductions are applied before the tax step.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
                ' Values 1 and 3 both use this class's d_51_ISPT_ProyectaSUBSMen_FIN and 2 uses
                ' d_51_ISPT_Proyecta; any other value computes no 51 here.
                Select Case gPARAMS02.ISPTProyectaPeriodo
                    Case 1
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 2
                        .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Case 3
                        .d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End Select
                .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 56 is processed only for a worker with days in DVIG.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                End If
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' 66 is processed only with days in DVIG, and d_66_SEGURO_VIVIENDA_FIN_ further
                ' requires a nonzero 56.
                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                    .d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                End If
                .d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The provision steps run after all perceptions and deductions are settled.
                .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' PERC is aggregated a second time, after the deductions and provisions, before
                ' DEDU and the closing steps.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub

#End Region
End Class
