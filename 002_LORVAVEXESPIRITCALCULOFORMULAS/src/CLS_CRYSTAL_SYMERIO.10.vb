' Works out one worker's payroll day counts and the social-welfare exempt limit for one period,
' and writes each result into the Total, and sometimes the Cap1, of a concept keyed by code in the
' shared concept collection. Most routines first honour a captured value from Capturado or Cap1,
' and otherwise derive the figure from absence tables, worker fields or the Totals of other
' concepts. They read Totals that other routines set, so those must have run first for their
' inputs to be current; c_DNOM reads SEPD while c_SEPD reads DNOM, so the call order decides which
' values each one sees. Settings in gPARAMS02 choose between the PagoVigencia modes and the date
' window used. The functions return no value, and an exception is shown in a message box, which
' leaves the collection only partly updated.
Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows of type 'C' for the worker in gdtAUSENTISMOSc and stores the count in
    ''' DIASC.Total, one row per day. A captured Cap1 wins. When PagoVigencia is anything other than
    ''' "NO", nothing is written and the Total keeps its earlier value.
    ''' </summary>
    Overridable Function c_DIASC_DiasPermisoConSueldo _
       (ByVal mTRABAJADOR As CLS_TRABAJADORc _
       , ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim pResult As Object

      Dim FechaInicial As Date
      Dim FechaFinal As Date
      Dim mResult As Integer
      Dim gPeriodo As CLS_PERIODO
      Dim DataRows() As DataRow
      Dim Filtro As String
      Dim gTRABAJADOR As CLS_TRABAJADORc

      Try
        gTRABAJADOR = mTRABAJADOR
        gConceptos = mCONCEPTOS
        gPeriodo = mPERIODO
        mResult = 0
        If gConceptos.Item("DIASC").Capturado Then
          gConceptos.Item("DIASC").Total = gConceptos.Item("DIASC").Cap1
        Else
          If gPARAMS02.PagoVigencia = "NO" Then

            ' The value "A" selects the period's cut-off dates; any other value uses the period's
            ' own start and end dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
              FechaInicial = gPeriodo.FechaCorteInicial
              FechaFinal = gPeriodo.FechaCorteFinal
            Else
              FechaInicial = gPeriodo.FechaInicial
              FechaFinal = gPeriodo.FechaFinal
            End If

            ' A last movement inside the window moves the start forward, so earlier days are not
            ' counted. For example, a window of 01/01–15/01 with a movement on 05/01 becomes
            ' 05/01–15/01. A movement outside the window leaves it unchanged.
            If gTRABAJADOR.FechaUltimoMov >= FechaInicial And _
                gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
              FechaInicial = gTRABAJADOR.FechaUltimoMov
            End If

            ' The worker key is trimmed, and both dates are written into the filter as quoted
            ' day/month/year text.
            Filtro = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " & _
               "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
               "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
               "(tipo ='C')"

            DataRows = gdtAUSENTISMOSc.Select(Filtro)
            ' The number of matching rows is the day count; no match gives 0.
            mResult = DataRows.Length

            gConceptos.Item("DIASC").Total = mResult
          End If

        End If

      Catch ex As Exception
        ' The error is reported without being rethrown, so DIASC.Total keeps whatever it held
        ' before.
        MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Same steps as c_DIASC, but for rows of type 'D' written into DDESC. c_DDESC_DiasDescanso
    ''' also writes DDESC, so whichever runs last decides the value.
    ''' </summary>
    Overridable Function c_DDESC_DiasDeDescanso _
       (ByVal mTRABAJADOR As CLS_TRABAJADORc _
       , ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim pResult As Object

      Dim FechaInicial As Date
      Dim FechaFinal As Date
      Dim mResult As Integer
      Dim gPeriodo As CLS_PERIODO
      Dim DataRows() As DataRow
      Dim Filtro As String
      Dim gTRABAJADOR As CLS_TRABAJADORc

      Try
        gTRABAJADOR = mTRABAJADOR
        gConceptos = mCONCEPTOS
        gPeriodo = mPERIODO
        mResult = 0
        If gConceptos.Item("DDESC").Capturado Then
          gConceptos.Item("DDESC").Total = gConceptos.Item("DDESC").Cap1
        Else
          If gPARAMS02.PagoVigencia = "NO" Then

            If gPARAMS02.TipoCorteAusentismo = "A" Then
              FechaInicial = gPeriodo.FechaCorteInicial
              FechaFinal = gPeriodo.FechaCorteFinal
            Else
              FechaInicial = gPeriodo.FechaInicial
              FechaFinal = gPeriodo.FechaFinal
            End If

            If gTRABAJADOR.FechaUltimoMov >= FechaInicial And _
                gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
              FechaInicial = gTRABAJADOR.FechaUltimoMov
            End If

            Filtro = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " & _
               "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
               "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
               "(tipo ='D')"

            DataRows = gdtAUSENTISMOSc.Select(Filtro)
            mResult = DataRows.Length

            gConceptos.Item("DDESC").Total = mResult
          End If

        End If


      Catch ex As Exception
        MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Same steps as c_DIASC, but counts rows of type 'X' into DIASX.
    ''' </summary>
    Overridable Function c_DIASX_DiasDescansoXVacaciones _
     (ByVal mTRABAJADOR As CLS_TRABAJADORc _
     , ByVal mPERIODO As CLS_PERIODO _
     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim pResult As Object

      Dim FechaInicial As Date
      Dim FechaFinal As Date
      Dim mResult As Integer
      Dim gPeriodo As CLS_PERIODO
      Dim DataRows() As DataRow
      Dim Filtro As String
      Dim gTRABAJADOR As CLS_TRABAJADORc

      Try
        gTRABAJADOR = mTRABAJADOR
        gConceptos = mCONCEPTOS
        gPeriodo = mPERIODO
        mResult = 0
        If gConceptos.Item("DIASX").Capturado Then
          gConceptos.Item("DIASX").Total = gConceptos.Item("DIASX").Cap1
        Else
          If gPARAMS02.PagoVigencia = "NO" Then

            If gPARAMS02.TipoCorteAusentismo = "A" Then
              FechaInicial = gPeriodo.FechaCorteInicial
              FechaFinal = gPeriodo.FechaCorteFinal
            Else
              FechaInicial = gPeriodo.FechaInicial
              FechaFinal = gPeriodo.FechaFinal
            End If

            If gTRABAJADOR.FechaUltimoMov >= FechaInicial And _
                gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
              FechaInicial = gTRABAJADOR.FechaUltimoMov
            End If

            Filtro = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " & _
               "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
               "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
               "(tipo ='X')"

            DataRows = gdtAUSENTISMOSc.Select(Filtro)
            mResult = DataRows.Length

            gConceptos.Item("DIASX").Total = mResult
          End If

        End If


      Catch ex As Exception
        MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Unlike the absence counters, this runs whatever PagoVigencia holds. It takes its window from
    ''' TipoCorteVacaciones and counts 'V' rows in gdtVACACIONES, which uses different column names.
    ''' c_DIAS_DiasVacaciones also writes DVAC.
    ''' </summary>
    Overridable Function c_DVAC_DiasDeVacaciones _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim pResult As Object

      Dim FechaInicial As Date
      Dim FechaFinal As Date
      Dim mResult As Integer
      Dim gPeriodo As CLS_PERIODO
      Dim DataRows() As DataRow
      Dim Filtro As String
      Dim gTRABAJADOR As CLS_TRABAJADORc

      Try
        gTRABAJADOR = mTRABAJADOR
        gConceptos = mCONCEPTOS
        gPeriodo = mPERIODO
        mResult = 0
        If gConceptos.Item("DVAC").Capturado Then
          gConceptos.Item("DVAC").Total = gConceptos.Item("DVAC").Cap1
        Else

          If gPARAMS02.TipoCorteVacaciones = "A" Then
            FechaInicial = gPeriodo.FechaCorteInicial
            FechaFinal = gPeriodo.FechaCorteFinal
          Else
            FechaInicial = gPeriodo.FechaInicial
            FechaFinal = gPeriodo.FechaFinal
          End If

          If gTRABAJADOR.FechaUltimoMov >= FechaInicial And _
              gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
            FechaInicial = gTRABAJADOR.FechaUltimoMov
          End If

          Filtro = "(CLAVE_TRABAJADOR='" & gTRABAJADOR.Clave.Trim & "') and " & _
             "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
             "FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
             "(CLAVE_AUSENTISMO ='V')"

          DataRows = gdtVACACIONES.Select(Filtro)
          mResult = DataRows.Length

          gConceptos.Item("DVAC").Total = mResult

        End If

      Catch ex As Exception
        MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Priority order: a captured DNOM copies Cap1 into both DNOM and DVIG. Otherwise a captured
    ''' DVIG copies DVIG.Total, which c_DVIG must already have set. Otherwise the value is computed.
    ''' The clamp at the end applies to every branch.
    ''' </summary>
    Function c_DNOM_DiasDeNomina _
       (ByVal mTRABAJADOR As CLS_TRABAJADORc _
       , ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim gPeriodo As CLS_PERIODO
      Dim gTRABAJADOR As CLS_TRABAJADORc

      Dim pResult As Object

      Dim DiasVacaciones As Double = 0
      Dim Ausentismos As Double = 0
      Dim DiasNomina As Double = 0

      Try
        gTRABAJADOR = mTRABAJADOR
        gPeriodo = mPERIODO
        gConceptos = mCONCEPTOS
        If gConceptos.Item("DNOM").Capturado Then
          gConceptos.Item("DNOM").Total = gConceptos.Item("DNOM").Cap1
          gConceptos.Item("DVIG").Total = gConceptos.Item("DNOM").Cap1
        ElseIf gConceptos.Item("DVIG").Capturado Then
          gConceptos.Item("DNOM").Total = gConceptos.Item("DVIG").Total
        Else
          ' In this branch DiasVacaciones and Ausentismos are still 0, so the result is
          ' DiasTrabajados − DVAC + SEPD. For example, 15 − 3 + 2 = 14.
          If gPARAMS02.PagoVigencia = "SI" Then
            gConceptos.Item("DNOM").Total = _
              gTRABAJADOR.DiasTrabajados - gConceptos.Item("DVAC").Total
            DiasNomina = gConceptos.Item("DNOM").Total
            gConceptos.Item("DNOM").Total = _
              DiasNomina - (DiasVacaciones + Ausentismos) + _
              gConceptos.Item("SEPD").Total
          Else
            ' Worked example: DiasTrabajados 15 plus SEPD 2.5 gives 17.5. Subtracting DVAC 2 and
            ' DIASC 1 gives 14.5, and subtracting absences adding up to 4 gives 10.5.
            DiasNomina = gTRABAJADOR.DiasTrabajados + _
                         gConceptos.Item("SEPD").Total

            DiasVacaciones = gConceptos.Item("DVAC").Total + _
                             gConceptos.Item("DIASC").Total

            ' The absence days are taken off later through DAUS, not in the subtraction below.
            Ausentismos = gConceptos.Item("DIASF").Total + _
                          gConceptos.Item("DINCAP").Total + _
                          gConceptos.Item("DIASM").Total + _
                          gConceptos.Item("DIAST").Total + _
                          gConceptos.Item("DIASO").Total + _
                          gConceptos.Item("DIASP").Total + _
                          gConceptos.Item("DIASR").Total + _
                          gConceptos.Item("DIASS").Total

            gConceptos.Item("DNOM").Total = _
                    DiasNomina - (DiasVacaciones)

            ' The clamp comes before absences are subtracted. A vacation overflow of −1 becomes 0,
            ' then 0 − DAUS goes negative and is clamped again at the end.
            If gConceptos.Item("DNOM").Total < 0 Then
              gConceptos.Item("DNOM").Total = 0
            End If

            ' Copies each absence Total into its Cap1. c_DAUS and c_DINCAP treat a nonzero Cap1 as
            ' captured, so if they run later they pick up these values.
            gConceptos.Item("DIASF").Cap1 = gConceptos.Item("DIASF").Total
            gConceptos.Item("DINCAP").Cap1 = gConceptos.Item("DINCAP").Total
            gConceptos.Item("DIASM").Cap1 = gConceptos.Item("DIASM").Total
            gConceptos.Item("DIAST").Cap1 = gConceptos.Item("DIAST").Total
            gConceptos.Item("DIASO").Cap1 = gConceptos.Item("DIASO").Total
            gConceptos.Item("DIASP").Cap1 = gConceptos.Item("DIASP").Total
            gConceptos.Item("DIASR").Cap1 = gConceptos.Item("DIASR").Total
            gConceptos.Item("DIASS").Cap1 = gConceptos.Item("DIASS").Total

            ' Both DAUS.Cap1 and DAUS.Total hold the sum of the same eight absence codes. The
            ' second Total assignment adds them in a different order and gives the same value.
            gConceptos.Item("DAUS").Cap1 = gConceptos.Item("DINCAP").Cap1 + _
                 gConceptos.Item("DIASM").Cap1 + _
                 gConceptos.Item("DIAST").Cap1 + _
                 gConceptos.Item("DIASF").Cap1 + _
                 gConceptos.Item("DIASO").Cap1 + _
                 gConceptos.Item("DIASP").Cap1 + _
                 gConceptos.Item("DIASR").Cap1 + _
                 gConceptos.Item("DIASS").Cap1

            gConceptos.Item("DAUS").Total = gConceptos.Item("DINCAP").Total + _
                                            gConceptos.Item("DIASM").Total + _
                                            gConceptos.Item("DIAST").Total + _
                                            gConceptos.Item("DIASF").Total + _
                                            gConceptos.Item("DIASO").Total + _
                                            gConceptos.Item("DIASP").Total + _
                                            gConceptos.Item("DIASR").Total + _
                                            gConceptos.Item("DIASS").Total

            gConceptos.Item("DAUS").Total = gConceptos.Item("DIASF").Total + _
                                            gConceptos.Item("DINCAP").Total + _
                                            gConceptos.Item("DIASM").Total + _
                                            gConceptos.Item("DIAST").Total + _
                                            gConceptos.Item("DIASO").Total + _
                                            gConceptos.Item("DIASP").Total + _
                                            gConceptos.Item("DIASR").Total + _
                                            gConceptos.Item("DIASS").Total

            gConceptos.Item("DNOM").Total = gConceptos.Item("DNOM").Total - gConceptos.Item("DAUS").Total
          End If
        End If


        ' Keeps DNOM from going negative on every path, including captured Cap1 values.
        If gConceptos.Item("DNOM").Total < 0 Then
          gConceptos.Item("DNOM").Total = 0
        End If

      Catch ex As Exception
        ' The message includes the worker key, so the failing worker can be identified.
        MessageBox.Show("c_DNOM_DiasDeNomina(" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Adds the Totals of perception-type concepts named in ConceptosPrevisionSocial into concept
    ''' 49, then caps EX49 at a limit derived from the minimum salary and the paid days. The sum is
    ''' added onto whatever 49.Total holds on entry.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_ _
     (ByVal mTRABAJADOR As CLS_TRABAJADORc _
     , ByVal mPERIODO As CLS_PERIODO _
     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Dim gTRABAJADOR As CLS_TRABAJADORc
      Dim gPeriodo As CLS_PERIODO
      Dim gConceptos As CLS_COLLECTION_CONCEPTOS

      Dim DiasPeriodo As Integer
      Dim i As Integer
      Dim ss As String
      Dim PS As Double
      Dim SM As Double
      Dim pResult

      Try

        gTRABAJADOR = mTRABAJADOR
        gPeriodo = mPERIODO
        gConceptos = mCONCEPTOS

        ' Assigning to an Integer rounds fractional Totals to a whole number. For example, 14.5
        ' becomes 14 and 15.5 becomes 16.
        DiasPeriodo = gConceptos.Item("DNOM").Total + gConceptos.Item("DPEND").Total
        SM = GetSalarioMinimo_(gTRABAJADOR, gPeriodo)
        ' Worked example: SM 200.5 × 15 days = 3007.5, which truncates to 3007.
        PS = SM * DiasPeriodo
        ' Decimal.Truncate drops the fraction toward zero, and the result is stored back as a
        ' Double.
        PS = Decimal.Truncate(PS)

        ' mCONCEPTOS and gConceptos are the same collection, so concept 49 itself is visited in
        ' this loop.
        For Each concepto As CLS_CONCEPTO In mCONCEPTOS

          ss = concepto.Clave.Trim & ","
          ' InStr returns a position. And with the Boolean makes this a bitwise test that is
          ' nonzero only when the key is found and the type is "P". The list is wrapped in commas
          ' and loses its blanks, so a key matches only as a whole entry, the last one included,
          ' and a blank key never matches.
          If concepto.Clave.Trim <> "" AndAlso (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & ss) And concepto.TipoConcepto.Trim = "P") Then
            gConceptos.Item("49").Total += concepto.Total
          End If

        Next

        ' EX49 receives 49 up to the limit PS.
        gConceptos.Item("EX49").Total = Math.Min(gConceptos.Item("49").Total, PS)

      Catch ex As Exception
        MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Writes DVAC from Cap1 when captured and nonzero, or otherwise from the worker's
    ''' DiasVacaciones when that is positive. A captured zero, or zero or negative worker days,
    ''' leaves DVAC.Total untouched. c_DVAC also writes DVAC.
    ''' </summary>
    Function c_DIAS_DiasVacaciones _
             (ByVal mTRABAJADOR As CLS_TRABAJADORc _
             , ByVal mPERIODO As CLS_PERIODO _
             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                                 )

      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim gPeriodo As CLS_PERIODO
      Dim gTRABAJADOR As CLS_TRABAJADORc

      Dim pResult
      Dim DiasVacaciones As Integer = 0
      Dim DiasNomi As Integer

      Try
        gTRABAJADOR = mTRABAJADOR
        gPeriodo = mPERIODO
        gConceptos = mCONCEPTOS

        If gConceptos.Item("DVAC").Capturado Then
          If Not gConceptos.Item("DVAC").Cap1 = 0 Then
            gConceptos.Item("DVAC").Total = gConceptos.Item("DVAC").Cap1
          End If
        Else
          DiasVacaciones = gTRABAJADOR.DiasVacaciones
          If DiasVacaciones > 0 Then
            gConceptos.Item("DVAC").Total = DiasVacaciones
          End If
        End If

      Catch ex As Exception
        MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise DVIG is DiasTrabajados minus DVAC, DIASC and DPXP. For
    ''' example, 15 − (2 + 0 + 1) = 12. The absence sum is used only for the fifteen-day override.
    ''' </summary>
    Function c_DVIG_DiasTrabajados _
        (ByVal mTRABAJADOR As CLS_TRABAJADORc _
        , ByVal mPERIODO As CLS_PERIODO _
        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim gPeriodo As CLS_PERIODO
      Dim gTRABAJADOR As CLS_TRABAJADORc

      Dim pResult
      Dim DiasVacaciones As Double = 0
      Dim Ausentismos As Double = 0

      Try
        gTRABAJADOR = mTRABAJADOR
        gPeriodo = mPERIODO
        gConceptos = mCONCEPTOS

        If gConceptos.Item("DVIG").Capturado Then
          gConceptos.Item("DVIG").Total = gConceptos.Item("DVIG").Cap1
        Else

          DiasVacaciones = gConceptos.Item("DVAC").Total + _
                           gConceptos.Item("DIASC").Total + _
                           gConceptos.Item("DPXP").Total

          ' This sums five absence codes; DINCAP, DIASM and DIAST are not included in this test.
          Ausentismos = gConceptos.Item("DIASF").Total + _
                        gConceptos.Item("DIASO").Total + _
                        gConceptos.Item("DIASP").Total + _
                        gConceptos.Item("DIASR").Total + _
                        gConceptos.Item("DIASS").Total

          gConceptos.Item("DVIG").Total = gTRABAJADOR.DiasTrabajados - (DiasVacaciones)

          If gPARAMS02.PagoVigencia = "NO" Then
            ' Mid takes the first character of the category. Under "NO", a "Q" category with 15 or
            ' more absence days forces DVIG to 15, replacing the computed value.
            If Mid(gPeriodo.Categoria, 1, 1) = "Q" And Ausentismos >= 15 Then
              gConceptos.Item("DVIG").Total = 15
            End If

          End If

          ' Clamps a negative result to 0; for example, 10 worked days against 12 vacation days
          ' gives 0.
          If gConceptos.Item("DVIG").Total < 0 Then gConceptos.Item("DVIG").Total = 0

        End If

      Catch ex As Exception
        MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Sets SEPD.Cap1 to DNOM/6 and SEPD.Total to DVIG/6; for example, DVIG 12 gives SEPD 2. It
    ''' then sets DAUS, so it needs DNOM and DVIG already computed. c_DNOM reads SEPD.Total in turn.
    ''' </summary>
    Function c_SEPD_SeptimoDia _
       (ByVal mTRABAJADOR As CLS_TRABAJADORc _
       , ByVal mPERIODO As CLS_PERIODO _
       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim gPeriodo As CLS_PERIODO
      Dim gTRABAJADOR As CLS_TRABAJADORc
      Dim pResult
      Dim i As Integer
      Dim j As Integer
      Dim DiasAusentismo As Integer = 0
      Dim Valor
      Try
        gTRABAJADOR = mTRABAJADOR
        gPeriodo = mPERIODO
        gConceptos = mCONCEPTOS

        If gPARAMS02.PagoVigencia = "NO" Then
          Valor = gConceptos.Item("DNOM").Total / 6
        Else
          Valor = gConceptos.Item("DVIG").Total / 6
        End If

        gConceptos.Item("SEPD").Cap1 = gConceptos.Item("DNOM").Total / 6

        gConceptos.Item("SEPD").Total = gConceptos.Item("DVIG").Total / 6

        ' Periods of exactly 7 days zero both SEPD fields.
        If gPeriodo.Dias = 7 Then
          gConceptos.Item("SEPD").Cap1 = 0
          gConceptos.Item("SEPD").Total = 0
        End If


        ' Under "NO", DAUS is the sum of the eight absence Totals, the same sum c_DNOM uses.
        If gPARAMS02.PagoVigencia = "NO" Then
          gConceptos.Item("DAUS").Total = _
            gConceptos.Item("DIASF").Total + _
            gConceptos.Item("DINCAP").Total + _
            gConceptos.Item("DIASM").Total + _
            gConceptos.Item("DIAST").Total + _
            gConceptos.Item("DIASO").Total + _
            gConceptos.Item("DIASP").Total + _
            gConceptos.Item("DIASR").Total + _
            gConceptos.Item("DIASS").Total
        Else
          ' Any other PagoVigencia value stores a fixed 7, whatever the absences are.
          gConceptos.Item("DAUS").Total = 7

        End If

      Catch ex As Exception
        MessageBox.Show("c_SEPD_SeptimoDia (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' A nonzero Cap1 or a Capturado flag makes Cap1 the result. Otherwise the worker's
    ''' DiasAusentismo is used. Because c_DNOM writes DAUS.Cap1, a nonzero sum left there takes
    ''' priority when this runs afterward.
    ''' </summary>
    Function c_DAUS_DiasAusentismos _
     (ByVal mTRABAJADOR As CLS_TRABAJADORc _
     , ByVal mPERIODO As CLS_PERIODO _
     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Dim gConceptos As CLS_COLLECTION_CONCEPTOS

      Dim pResult As Object

      Try
        Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        gConceptos = mCONCEPTOS

        If gConceptos.Item("DAUS").Cap1 <> 0 Or gConceptos.Item("DAUS").Capturado Then
          gConceptos.Item("DAUS").Total = gConceptos.Item("DAUS").Cap1
        Else
          gConceptos.Item("DAUS").Total = gTRABAJADOR.DiasAusentismo
        End If

      Catch ex As Exception
        MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Counts the worker's own 'PE' absence rows within the period's own dates; cut-off dates and
    ''' the last movement are not used here. If GetAusentismos gives Nothing, mResult keeps its
    ''' default of 0 and DPE is written as 0.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial _
      (ByVal mTRABAJADOR As CLS_TRABAJADORc _
      , ByVal mPERIODO As CLS_PERIODO _
      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim gPeriodo As CLS_PERIODO
      Dim gTRABAJADOR As CLS_TRABAJADORc

      Dim pResult

      Dim dtAus As DataTable
      Dim DataRows() As DataRow
      Dim Filtro As String

      Dim mResult As Integer

      Try
        gTRABAJADOR = mTRABAJADOR
        gConceptos = mCONCEPTOS
        gPeriodo = mPERIODO

        dtAus = gTRABAJADOR.GetAusentismos

        If dtAus IsNot Nothing Then

          ' Dates inside #…# in a DataTable filter are read as month/day/year, which is why this
          ' format differs from the quoted day/month/year text used above.
          Filtro = "(fecha_ausentismo>=#" & Format(gPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
            "(fecha_ausentismo<=#" & Format(gPeriodo.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
            "(tipo_ausentismo IN ('PE'))"

          DataRows = dtAus.Select(Filtro)
          mResult = DataRows.Length

        End If

        gConceptos.Item("DPE").Total = mResult

      Catch ex As Exception
        MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Overwrites DDESC with the worker's DiasDescanso and does not check Capturado, replacing any
    ''' value c_DDESC_DiasDeDescanso wrote.
    ''' </summary>
    Function c_DDESC_DiasDescanso _
    (ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim pResult
      Try
        gConceptos = mCONCEPTOS

        gConceptos.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

      Catch ex As Exception
        MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
      End Try

    End Function

    ''' <summary>
    ''' Same rule as c_DAUS: a nonzero Cap1, which c_DNOM may have written, or a Capturado flag
    ''' makes Cap1 the result. Otherwise the worker's DiasIncapacidad is used.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad _
      (ByVal mTRABAJADOR As CLS_TRABAJADORc _
      , ByVal mPERIODO As CLS_PERIODO _
      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

      Dim gConceptos As CLS_COLLECTION_CONCEPTOS
      Dim pResult

      Try
        gConceptos = mCONCEPTOS

        If gConceptos.Item("DINCAP").Cap1 <> 0 Or gConceptos.Item("DINCAP").Capturado Then
          gConceptos.Item("DINCAP").Total = gConceptos.Item("DINCAP").Cap1
        Else
          gConceptos.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
        End If

      Catch ex As Exception
        MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
      End Try

    End Function
  End Class
