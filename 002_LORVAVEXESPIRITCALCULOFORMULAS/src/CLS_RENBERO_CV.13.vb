' Payroll formula routines that read and write concept totals in a collection keyed by concept
' code, driven by the worker's payment type and parameters in gPARAMS02. Some routines depend on
' values written by others. c_EXEN_DEDUCIBLE_ splits the EXEN total that c_EXEN_EXENTOS_NOMINA_
' stores. c_01A_DIVISAS_EXTRANJERAS_ derives 50 from 61 and CHEQ. The protected helpers fill
' perception and deduction totals from captured amounts or balances and accumulate taxable amounts
' into PGR1 to PGR3. Every routine catches its own exceptions and shows them in a message box
' instead of passing them to the caller.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_RENBERO_CV : Implements I_FORMULARIO


    ''' <summary>
    ''' Routes net pay (PERC minus DEDU) to exactly one payment concept chosen by TipoPago, trimmed
    ''' and upper-cased. For example, PERC 10000, DEDU 2500 and TipoPago " cheque " give CHEQ 7500
    ''' and TARJ = TOTA = 0. A TipoPago matching none of the three leaves all three at zero, and a
    ''' negative net is routed as it is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim ImpPercepciones As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three targets are cleared before one is set, so a rerun after the payment
                ' type changes leaves no stale amount in the previously used concept.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = ImpPercepciones
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = ImpPercepciones
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = ImpPercepciones
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_. In addition, whenever DEDU is nonzero, it
    ''' records an overdraft through CLS_CONCEPTO.CreaSobreGiro, passing the worker key, the
    ''' period's current sequence, the signed net and the period key.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim rTrabajador As CLS_TRABAJADORc
                Dim rPeriodo As CLS_PERIODO
                rTrabajador = mTRABAJADOR
                rPeriodo = mPERIODO
                Dim mINSERTA As Integer

                Dim ImpPercepciones As Double = .Item("PERC").Total - .Item("DEDU").Total

                'Generación del sobregiro

                If .Item("DEDU").Total <> 0 Then
                    mINSERTA = CLS_CONCEPTO.CreaSobreGiro(
                    rTrabajador.Clave.Trim(), (rPeriodo.SecuenciaActual), ImpPercepciones, rPeriodo.Clave.Trim())

                    ' SGIRO holds the shortfall as a positive amount. For example, PERC 1000 and
                    ' DEDU 1300 give a net of -300, so SGIRO is 300, while CHEQ, TARJ or TOTA
                    ' still receives -300. When DEDU is zero, SGIRO is not touched at all.
                    If ImpPercepciones < 0 Then
                        Dim NvoImpPerc As Double = ImpPercepciones * -1
                        .Item("SGIRO").Total = NvoImpPerc
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                    .Item("TARJ").Total = ImpPercepciones
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = ImpPercepciones
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    .Item("TOTA").Total = ImpPercepciones
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for card or cheque payment, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO. For
    ''' example, 9000 - (500 + 200 + 300 + 0.5) = 7999.5. For any other payment type, CHEQ1 keeps
    ''' its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU only when payment is cash. Unlike the routing routines, it
    ''' never clears TOTA or the other payment concepts for other types.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums Exento over perceptions ("P") with a nonzero total, plus concept 49 regardless of its
    ''' type or total. EXEN is assigned rather than added to, so running this again gives the same
    ''' result.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim fDouble As Double = 0

            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim() = "49" Then
                    fDouble += mCONCEPTO.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = fDouble

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into deductible and non-deductible parts by FactorSubcidio read as a percentage.
    ''' For example, factor 30 and EXEN 2000 give EXDED 600 and EXNDE 1400. A zero factor leaves
    ''' both concepts unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim fFactorSubsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim fEXDED As Double = .Item("EXEN").Total * fFactorSubsidio
                    Dim fEXNDE As Double = .Item("EXEN").Total - fEXDED

                    .Item("EXDED").Total = fEXDED
                    .Item("EXNDE").Total = fEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' All of the work is delegated to MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_; this wrapper only
    ''' turns an exception into a message.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The three accumulators are reset because the loop adds to them with +=; without the reset,
    ''' each run would add on top of the previous one.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("2%SN").Total = 0d
                .Item("B2%N").Total = 0d
                .Item("BIETU").Total = 0d

                Dim mCONCEPTO As CLS_CONCEPTO
                Dim Tok As String

                For Each mCONCEPTO In mCONCEPTOS
                    '2% SOBRE NOMINA
                    Tok = "," & mCONCEPTO.Clave.Trim() & ","
                    ' The key is matched between commas so that it does not match a longer
                    ' key containing the same characters. Any nonzero InStr position counts as
                    ' found.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), Tok) And _
                        mCONCEPTO.TipoConcepto.Trim() = "P" And _
                        mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                        ' The rate parameter is applied as a plain factor, without the division by
                        ' 100 that FactorSubcidio gets. For example, a rate of 0.02 over listed
                        ' perceptions of 5000 and 3000 gives B2%N 8000 and 2%SN 160.
                        .Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += mCONCEPTO.Total
                    End If

                    'Conceptos sujetos a calculo del IETU
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim() & ",") <> 0 Then
                        .Item("BIETU").Total += mCONCEPTO.Total
                    End If

                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. It then zeroes CHEQ
    ''' for card or cheque payment and TOTA for every other type, including an unrecognised one.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo


                If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when at least one capture of 01A is nonzero. The cheque salary is half of 01A,
    ''' taken from Cap1 converted by the exchange rate or else from Cap3. If only Cap2 is set, 01A's
    ''' total is left unchanged and the half salary stays 0.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rTrabajador As CLS_TRABAJADORc
            Dim rPeriodo As CLS_PERIODO
            Dim rConceptos As CLS_COLLECTION_CONCEPTOS
            Dim dSueldoChequeNomina As Double
            Dim DiasMes As Integer
            Dim SumaSueldoDiasJornada As Double
            Dim NetoRedondeadoCheq As Double
            rTrabajador = mTRABAJADOR
            rPeriodo = mPERIODO
            rConceptos = mCONCEPTOS

            'Determina los días del mes siguiendo el periodo inicial
            DiasMes = DateTime.DaysInMonth(Year(rPeriodo.FechaInicial), Month(rPeriodo.FechaInicial))
            'determina la cantidad de cheque nomina
            NetoRedondeadoCheq = rConceptos.Item("50").Total

            With rConceptos
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                    If .Item("01A").Cap1 <> 0 Then
                        'El sueldo capturado en moneda extranjera se convierte con el tipo de cambio
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        ' For example, Cap1 1000 at TipoCambio 20 gives 01A 20000 and a cheque
                        ' salary of 10000.
                        dSueldoChequeNomina = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        dSueldoChequeNomina = .Item("01A").Total / 2
                    End If

                    ' Concept 61 takes the first nonzero capture. Otherwise it is the half salary
                    ' minus 65A, for example 10000 - 1750 = 8250. That value is then stored as
                    ' Cap1, marked captured and saved as an incidence for the worker, so a later
                    ' run takes the Cap1 branch.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = dSueldoChequeNomina - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    '*Neto redondeado a cheque

                    If .Item("50").Cap1 <> 0 Then
                        ' The total is Cap1 reduced by CHEQ, and the captured amount itself is
                        ' kept as the incidence.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        ' Only this branch and the computed branch subtract CHEQ; the Cap2 and
                        ' Cap3 branches take the captured amount as the total unchanged.
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' An uncaptured 50 is 61 minus CHEQ, for example 8250 - 3000 = 5250, and
                        ' 61 is stored as its capture.
                        .Item("50").Cap1 = .Item("61").Total
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        ' Once the derived amount is saved as Cap1 and marked captured, a later
                        ' run takes the first branch. That branch reuses the stored value instead
                        ' of recomputing it from 61.
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim()) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills only perceptions whose total is still zero: a captured one takes the first nonzero of
    ''' Cap1, Cap2 and Cap3. Perceptions that already have a total are skipped entirely, so amounts
    ''' computed earlier are kept along with their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    ' Every filled perception is treated as fully taxable or excluded, never
                    ' partly exempt. Gravado equals Total only when ClaseCon is exactly "NORMAL",
                    ' compared without trimming or case folding.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 for Reglamento 80, 86 or
    ''' 79; any other value has no effect. For example, Total 1500 and Exento 400 under 86 add 1100
    ''' to PGR2. Each call accumulates, so calling it twice for one concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Processes every deduction ("D"), whatever its current total. A captured one takes the first
    ''' nonzero capture. An uncaptured one with AplicaSaldos set and IsManejaSaldo true gets its
    ''' total from MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo using mSALDOS and Operacion. Any other
    ''' deduction keeps its total. Exento and Gravado are zeroed for all deductions.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos Then 'SI ES UNA NOMINA NORMAL O ESPECIAL, Y NO ES CRUCERO
                        If mCONCEPTO.IsManejaSaldo Then
                            MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date strictly before now. The date is
    ''' assembled as day/month/year text for the current year and parsed with Convert.ToDateTime. If
    ''' that date is not yet past, the same day of the previous year is used. For example, hired
    ''' 15/3/2010 and today 10/1 gives 15/3 of last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim vDias As Integer
        Dim DateMonthDayYear As DateTime
        Dim FechaTextoFormateado As String
        Dim MesFechaIngreso As Integer = FechaIngreso.Month
        Dim DiaFechaIngreso As Integer = FechaIngreso.Day

        If MesFechaIngreso = 2 And DiaFechaIngreso = 29 AndAlso Not System.DateTime.IsLeapYear(System.DateTime.Now.Year) Then
            ' A 29 February hire date becomes the 28th in a non-leap year, because 29/2 would not
            ' form a valid date for that year.
            FechaTextoFormateado = CStr(DiaFechaIngreso - 1) & "/" & MesFechaIngreso & "/" & System.DateTime.Now.Year.ToString()
        Else
            FechaTextoFormateado = CStr(DiaFechaIngreso) & "/" & MesFechaIngreso & "/" & System.DateTime.Now.Year.ToString()
        End If

        DateMonthDayYear = System.Convert.ToDateTime(FechaTextoFormateado)
        ' The difference is counted in whole days, so an anniversary falling today gives 0. It
        ' therefore falls to the previous-year branch.
        vDias = DateDiff(DateInterval.Day, DateMonthDayYear, System.DateTime.Now)

        If vDias > 0 Then
            Return DateMonthDayYear
        Else
            ' The leap-year check is repeated for the previous year, because that year's status
            ' can differ from the current one.
            If MesFechaIngreso = 2 And DiaFechaIngreso = 29 AndAlso Not System.DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                FechaTextoFormateado = CStr(DiaFechaIngreso - 1) & "/" & MesFechaIngreso & "/" & CStr(System.DateTime.Now.Year - 1)
            Else
                FechaTextoFormateado = CStr(DiaFechaIngreso) & "/" & MesFechaIngreso & "/" & CStr(System.DateTime.Now.Year - 1)
            End If

            Return System.Convert.ToDateTime(FechaTextoFormateado)
        End If
    End Function

End Class
