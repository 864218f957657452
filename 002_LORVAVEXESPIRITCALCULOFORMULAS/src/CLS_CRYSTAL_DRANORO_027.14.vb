' Payroll formulas that fill the Total of named concepts in a per-worker concept collection.
' Deductions are summed into DEDU, and net pay (PERC less DEDU) is routed to TARJ, CHEQ or TOTA by
' the worker's pay type. Exempt amounts are summed and split, and payroll-tax and IETU bases are
' accumulated. The formulas share state only through that collection and gPARAMS02, so order
' matters: DEDU must be summed before the net-pay formulas, EXEN before its split, and CHEQ before
' c_01A_DIVISAS_EXTRANJERAS_. Each formula catches its own exceptions, shows the message in a
' MessageBox and carries on, and the protected helpers load captured amounts into perceptions and
' deductions.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO_027
   Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "F_ ESPECIALES 1a. PARTE"
   ''' <summary>
   ''' Sums into DEDU the Total of each concept whose trimmed type is "D" and that has Totaliza set.
   ''' Zeroing DEDU first keeps a rerun from adding onto the previous sum. Example: deductions of
   ''' 800 and 1200 with Totaliza, plus one of 300 without it, give 2000.
   ''' </summary>
   Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim oConcepto As CLS_CONCEPTO
         mCONCEPTOS("DEDU").Total = 0

         For Each oConcepto In mCONCEPTOS
            If oConcepto.TipoConcepto.Trim = "D" And oConcepto.Totaliza Then
               mCONCEPTOS("DEDU").Total += oConcepto.Total
            End If
         Next
      Catch ex As Exception
         MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Net pay is PERC minus DEDU, so both must already be computed. All three pay concepts are
   ''' zeroed, and only the one matching the trimmed, upper-cased TipoPago receives the net; any
   ''' other pay type leaves all three at 0. Example: PERC 10000, DEDU 2500 and TipoPago "cheque "
   ''' put 7500 into CHEQ.
   ''' </summary>
   Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            Dim Percepciones_Netas As Double = .Item("PERC").Total - .Item("DEDU").Total
            .Item("CHEQ").Total = 0
            .Item("TOTA").Total = 0
            .Item("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
               .Item("TARJ").Total = Percepciones_Netas
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
               .Item("CHEQ").Total = Percepciones_Netas
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
               .Item("TOTA").Total = Percepciones_Netas
            End If
         End With
      Catch ex As Exception
         MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, with overdraft handling first. A negative net
   ''' still goes into the pay concept unchanged.
   ''' </summary>
   Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            Dim lintError As Integer
            Dim Percepciones_Netas As Double = .Item("PERC").Total - .Item("DEDU").Total
            ' Overdraft work runs only when DEDU is nonzero; with no deductions SGIRO keeps
            ' whatever it held. CreaSobreGiro receives the worker key, the period's current
            ' sequence, the net amount and the period key.
            If Not .Item("DEDU").Total = 0 Then
               lintError = LORVAVEX.ESPIRIT.CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Percepciones_Netas, mPERIODO.Clave.Trim)
               ' SGIRO holds the overdraft as a positive number: a net of -300 stores 300, and a
               ' net of zero or more clears it.
               If Percepciones_Netas < 0 Then
                  Dim Sobregiro As Double = Percepciones_Netas * -1
                  .Item("SGIRO").Total = Sobregiro
               Else
                  .Item("SGIRO").Total = 0
               End If
            End If
            .Item("CHEQ").Total = 0
            .Item("TOTA").Total = 0
            .Item("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
               .Item("TARJ").Total = Percepciones_Netas
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
               .Item("CHEQ").Total = Percepciones_Netas
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
               .Item("TOTA").Total = Percepciones_Netas
            End If
         End With
      Catch ex As Exception
         MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Only card and cheque workers get CHEQ1; for other pay types it keeps its previous value. The
   ''' amount subtracts concepts 51, 59, 65 and REDO from PERC instead of DEDU. Example: PERC 9000
   ''' with those four at 1000, 500, 250 and 250 gives 7000.
   ''' </summary>
   Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
            With mCONCEPTOS
               .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
            End With
         End If
      Catch ex As Exception
         MessageBox.Show("c_CHEQ1_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Sets TOTA to PERC minus DEDU for cash workers only and leaves it untouched otherwise, so DEDU
   ''' must be summed first.
   ''' </summary>
   Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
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
   ''' Sums the Exento of the selected concepts and stores the result in EXEN, replacing any
   ''' previous value.
   ''' </summary>
   Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim oConcepto As CLS_CONCEPTO
         Dim ExeNomina As Double = 0
         For Each oConcepto In mCONCEPTOS
            ' And binds tighter than Or, so this reads as (type "P" with a nonzero Total) or key
            ' "49"; concept 49 counts whatever its type or Total. Totaliza is not checked here.
            If oConcepto.TipoConcepto.Trim = "P" And Not oConcepto.Total = 0 Or oConcepto.Clave.Trim = "49" Then
               ExeNomina += oConcepto.Exento
            End If
         Next
         mCONCEPTOS("EXEN").Total = ExeNomina
      Catch ex As Exception
         MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Splits EXEN by FactorSubcidio, read as a percentage. Example: a factor of 40 gives 0.4, so
   ''' EXEN 1000 yields EXDED 400 and EXNDE 600. When the factor is 0, EXDED and EXNDE keep their
   ''' previous values. EXEN must be computed first.
   ''' </summary>
   Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
               Dim PorcSubsidio As Double = gPARAMS02.FactorSubcidio / 100
               Dim Deducible As Double = .Item("EXEN").Total * PorcSubsidio
               Dim NoDeducible As Double = .Item("EXEN").Total - Deducible
               .Item("EXDED").Total = Deducible
               .Item("EXNDE").Total = NoDeducible
            End If
         End With

      Catch ex As Exception
         MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
      End Try
   End Function

   Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         ' All work is delegated; any exception it throws is reported under this formula's name.
         Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      Catch ex As Exception
         MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Builds three bases in one pass: 2%SN and B2%N from listed perception concepts, and BIETU from
   ''' the concepts listed for IETU. All three are zeroed first so reruns do not accumulate.
   ''' </summary>
   Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim Concepto As CLS_CONCEPTO
         Dim ClaveBusqueda As String

         With mCONCEPTOS
            .Item("2%SN").Total = 0
            .Item("B2%N").Total = 0
            .Item("BIETU").Total = 0
            For Each Concepto In mCONCEPTOS
               ' The trailing comma, with the leading comma added below, makes the search text
               ' ",key,".
               ClaveBusqueda = Concepto.Clave.Trim + ","
               ' InStr gives a position, and a nonzero position And-ed with True stays nonzero,
               ' which If treats as True. The list is wrapped in commas and the key searched as
               ' ",key,", so only a whole listed key matches.
               If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & ClaveBusqueda) And (Concepto.TipoConcepto.Trim = "P") And (Not Concepto.Total = 0) And (Concepto.Totaliza)) Then
                  ' Each qualifying concept adds its Total times the rate to 2%SN and its plain
                  ' Total to B2%N. With a rate of 0.02, a concept of 5000 adds 100 and 5000.
                  .Item("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                  .Item("B2%N").Total += Concepto.Total
               End If
               ' Only a whole key listed in ConceptosIETU matches.
               If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Concepto.Clave.Trim & ",") Then
                  ' Unlike the 2% base, BIETU takes listed concepts of any type, including zero
                  ' totals and those with Totaliza off.
                  .Item("BIETU").Total += Concepto.Total
               End If

            Next
         End With

      Catch ex As Exception
         MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
      End Try
   End Function

   '-- 12/MARZO/2003 ...    ASENTAR LOS DIAS DE AUSENTISMO PARA EL REPORTE..
   Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            ' Records incapacity and absence days as the Totals of DINCAP and DAUS, then zeroes
            ' the pay concept: CHEQ for card or cheque, TOTA for any other pay type, cash or not.
            .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
               .Item("CHEQ").Total = 0
            Else
               .Item("TOTA").Total = 0
            End If
         End With
      Catch ex As Exception
         MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
      End Try
   End Function


   Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mTRABAJADOR
            With mPERIODO
               With mCONCEPTOS
                  ' Inside the nested With blocks the leading dot refers to the innermost one,
                  ' mCONCEPTOS, so each .Item reads a concept; the worker is reached by name.
                  Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                  Dim Quincena As Double
                  Dim TotPartirSemestr As Double = .Item("50").Total
                  Dim Partir As Double
                  ' Runs only when 01A has a nonzero Cap; otherwise 01A, 61 and 50 are left alone.
                  If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                     ' Cap1 is converted at TipoCambio; Cap2 and Cap3 are taken as they are. Example:
                     ' Cap1 500 at a rate of 20 gives 10000, and Partir is 5000.
                     If Not .Item("01A").Cap1 = 0 Then
                        .Item("01A").Total = (.Item("01A").Cap1 * gPARAMS02.TipoCambio)
                     ElseIf Not .Item("01A").Cap2 = 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                     ElseIf Not .Item("01A").Cap3 = 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                     End If
                     Partir = .Item("01A").Total / 2

                     ' 61 takes its first nonzero Cap, checked in the order Cap1, Cap2, Cap3.
                     If Not .Item("61").Cap1 = 0 Then
                        .Item("61").Total = .Item("61").Cap1
                     ElseIf Not .Item("61").Cap2 = 0 Then
                        .Item("61").Total = .Item("61").Cap2
                     ElseIf Not .Item("61").Cap3 = 0 Then
                        .Item("61").Total = .Item("61").Cap3
                     Else
                        ' With no captured 61 amount, it is derived as half of 01A minus 65A
                        ' (10000 with 65A at 500 gives 4500). The result is written back to Cap1
                        ' as captured, with an incidence, so later runs take the Cap1 branch and
                        ' keep that figure.
                        .Item("61").Total = Partir - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                     End If

                     If Not .Item("50").Cap1 = 0 Then
                        ' Cap1 keeps the amount before CHEQ, so each run subtracts the current
                        ' CHEQ from it once. CHEQ must be computed before this formula.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                     ElseIf Not .Item("50").Cap2 = 0 Then
                        ' Cap2 and Cap3 are used as given, without subtracting CHEQ or recording
                        ' an incidence.
                        .Item("50").Total = .Item("50").Cap2
                     ElseIf Not .Item("50").Cap3 = 0 Then
                        .Item("50").Total = .Item("50").Cap3
                     Else
                        ' The 61 amount becomes a captured Cap1 with an incidence, and the total
                        ' is that less CHEQ. Example: 61 at 4500 and CHEQ at 3000 give 1500.
                        .Item("50").Cap1 = .Item("61").Total
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                     End If
                  End If
               End With
            End With
         End With
      Catch ex As Exception
         MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
      End Try
   End Function

   Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim Concepto As CLS_CONCEPTO
         For Each Concepto In mCONCEPTOS
            If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
            End If
         Next
      Catch ex As Exception
         MessageBox.Show("c_IETU() : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Fills perceptions whose type is "P" (trimmed, any case) and whose Total is still 0, so
   ''' amounts already set by formulas are not overwritten. A captured concept takes its first
   ''' nonzero Cap, checked in the order Cap1, Cap2, Cap3.
   ''' </summary>
   Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
      Try
         Dim oConcepto As CLS_CONCEPTO

         For Each oConcepto In mCONCEPTOS
            If oConcepto.TipoConcepto.Trim.ToUpper = "P" And oConcepto.Total = 0 Then
               If oConcepto.Capturado Then
                  If Not oConcepto.Cap1 = 0 Then
                     oConcepto.Total = oConcepto.Cap1
                  ElseIf Not oConcepto.Cap2 = 0 Then
                     oConcepto.Total = oConcepto.Cap2
                  ElseIf Not oConcepto.Cap3 = 0 Then
                     oConcepto.Total = oConcepto.Cap3
                  Else
                     oConcepto.Total = 0
                  End If
               End If
               ' Exento is cleared, and Gravado equals Total only when ClaseCon is exactly
               ' "NORMAL", with case and spaces counting; any other class gets Gravado 0.
               ' Uncaptured zero-total perceptions also get both reset.
               oConcepto.Exento = 0
               oConcepto.Gravado = IIf(oConcepto.ClaseCon = "NORMAL", oConcepto.Total, 0)
            End If
         Next
      Catch ex As Exception
         MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
      End Try
   End Sub

   ''' <summary>
   ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 by its
   ''' Reglamento code; other codes add nothing. It adds rather than assigns, so the PGR totals must
   ''' be zeroed before a pass or repeated passes pile up. Example: Total 1000 with Exento 300 under
   ''' code 80 adds 700 to PGR1.
   ''' </summary>
   Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Select Case mCONCEPTO.Reglamento
            Case 80    '-- P
               mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            Case 86    '-- V
               mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            Case 79    '-- O
               mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
         End Select
      Catch ex As Exception
         MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
      End Try
   End Sub

   ''' <summary>
   ''' Processes every deduction ("D", trimmed, any case) whatever its current Total. A captured
   ''' deduction takes its first nonzero Cap. An uncaptured one that keeps a balance is computed
   ''' from mSALDOS with Operacion, but only when AplicaSaldos is True; other deductions keep their
   ''' Total.
   ''' </summary>
   Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
      Try
         Dim oConcepto As CLS_CONCEPTO

         For Each oConcepto In mCONCEPTOS
            If oConcepto.TipoConcepto.Trim.ToUpper = "D" Then
               If oConcepto.Capturado Then
                  If Not oConcepto.Cap1 = 0 Then
                     oConcepto.Total = oConcepto.Cap1
                  ElseIf Not oConcepto.Cap2 = 0 Then
                     oConcepto.Total = oConcepto.Cap2
                  ElseIf Not oConcepto.Cap3 = 0 Then
                     oConcepto.Total = oConcepto.Cap3
                  Else
                     oConcepto.Total = 0
                  End If
               Else
                  If AplicaSaldos Then
                     If oConcepto.IsManejaSaldo Then
                        Call fnCALCULaSALDoCONCEPTo(oConcepto, mSALDOS, Operacion)
                     End If
                  End If
               End If
               ' Deductions are neither exempt nor taxable, so both fields are cleared for each
               ' one.
               oConcepto.Exento = 0
               oConcepto.Gravado = 0
            End If
         Next
      Catch ex As Exception
         MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
      End Try
   End Sub

   ''' <summary>
   ''' Returns the hire anniversary in the current year if it has been reached, else the one in the
   ''' previous year, at midnight. There is no Try, so a parse failure reaches the caller.
   ''' </summary>
   Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
      Dim mes As Integer = FechaIngreso.Month
      Dim dia As Integer = FechaIngreso.Day
      Dim FechaAniversario As String
      Dim DifDias As Integer
      Dim Aniversario As Date
      '-- VERIFICAR QUE EL MES SEA FebREro - 29 
      '    Y QUE NO SEA ANO BISIESTO
      If Not mes = 2 Or Not dia = 29 Then
         FechaAniversario = dia & "/" & mes & "/" & Date.Now.Year.ToString
      Else
         If Date.IsLeapYear(Date.Now.Year) Then
            FechaAniversario = dia & "/" & mes & "/" & Date.Now.Year.ToString
         Else
            FechaAniversario = (dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
         End If
      End If
      ' The "day/month/year" text is parsed with that exact pattern, whatever the current
      ' culture.
      Aniversario = Date.ParseExact(FechaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
      DifDias = DateDiff(DateInterval.Day, Aniversario, Date.Now)
      ' DateDiff counts whole days from midnight of the anniversary, so on the anniversary day
      ' itself the result is 0 and that date is returned.
      If DifDias >= 0 Then
         Return Aniversario
      End If
      '-- Si es negativo, es porque aun no llega el aniversario,
      '   Tomo el Anterior.....
      If Not mes = 2 Or Not dia = 29 Then
         FechaAniversario = dia & "/" & mes & "/" & Date.Now.Year - 1
      Else
         If Date.IsLeapYear(Date.Now.Year - 1) Then
            FechaAniversario = dia & "/" & mes & "/" & Date.Now.Year - 1
         Else
            FechaAniversario = (dia - 1) & "/" & mes & "/" & Date.Now.Year - 1
         End If
      End If


      Return Date.ParseExact(FechaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
   End Function
#End Region

End Class
