' Payroll concept formulas in a partial class: each c_ function reads and writes the Total, Exento
' and Gravado of concepts looked up by string key in the shared collection, and the protected subs
' fill concept amounts from captured values or balances. Several steps depend on earlier ones: the
' TOTA and CHEQ steps need PERC and DEDU totals already set, and c_EXEN_DEDUCIBLE_ splits the EXEN
' total that c_EXEN_EXENTOS_NOMINA_ produces. Every routine catches its own exceptions and shows
' them in a message box, so a failing step leaves partial values and the run goes on. The
' functions declare no return type, so they return Object, and only Get_No_Primas_ assigns a
' value.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class CLS_GARDAZO
    'Implements I_FORMULARIO
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured TOTA takes the first non-zero of Cap1, Cap2 and Cap3. When TOTA is not
        ' captured, only a worker paid in cash gets the net of PERC minus DEDU, and any other pay
        ' type leaves TOTA unchanged.
        With mCONCEPTOS
            Try
                If .Item("TOTA").Capturado Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ' This branch is reached only when all three captures are zero, so TOTA
                    ' becomes 0.
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    ' TipoPago is trimmed and upper-cased, so "efectivo " also matches. A Nothing
                    ' TipoPago throws here and the handler below catches it.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
            End Try
        End With
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim NetoAPagar As Double
        With mCONCEPTOS
            Try
                ' The net comes from PERC and DEDU, which are not among the keys cleared next. For
                ' example, PERC 5000 and DEDU 1200 with TARJETA give TARJ 3800, while CHEQ and
                ' TOTA stay 0.
                NetoAPagar = .Item("PERC").Total - .Item("DEDU").Total

                ' All three targets are zeroed first so that only the one matching the pay type
                ' carries the net. A pay type outside the three listed leaves all of them at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NetoAPagar
                End If
            Catch ex As Exception
                MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
            End Try
        End With
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ExentoTotal As Double
        Try
            ExentoTotal = 0
            With mCONCEPTOS
                For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                    ' And binds tighter than Or, so this reads as (type "P" with a non-zero Total)
                    ' Or key "49". Key 49 adds its Exento whatever its type or Total. VB's And and
                    ' Or evaluate both sides, so TipoConcepto is trimmed even for key 49.
                    If Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 Or (Concepto.Clave.Trim = "49") Then
                        ExentoTotal = ExentoTotal + Concepto.Exento
                    End If
                Next
                .Item("EXEN").Total = ExentoTotal
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MontoExento As Double
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage. EXEN 1000 with factor 30 gives EXDED 300 and
                ' EXNDE 700. With a zero factor, both targets keep whatever they held before.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Factor As Double = gPARAMS02.FactorSubcidio / 100
                    Dim MontoExento2 As Double
                    MontoExento = .Item("EXEN").Total * Factor
                    MontoExento2 = .Item("EXEN").Total - MontoExento
                    .Item("EXDED").Total = MontoExento
                    .Item("EXNDE").Total = MontoExento2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Gravado As Double = 0
            Dim CalculoVales As Double = 0
            Dim Contemplados As Double = 0
            With mCONCEPTOS
                For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                    ' Only the first character of Reglamento counts, and it must be an upper-case
                    ' P, V or O. Other letters are ignored. An empty Reglamento makes Asc throw,
                    ' which ends the loop before the three totals are written.
                    Select Case Asc(Concepto.Reglamento)
                        Case Asc("P")
                            Gravado = Gravado + Concepto.Gravado
                        Case Asc("V")
                            CalculoVales = CalculoVales + Concepto.Gravado
                        Case Asc("O")
                            Contemplados = Contemplados + Concepto.Gravado
                    End Select
                Next
                ' The three buckets are overwritten, not added to, so running this again gives the
                ' same result. It also replaces any amounts fnREGLAMENTO_IMPUESTOS added to them.
                .Item("PGR1").Total = Gravado
                .Item("PGR2").Total = CalculoVales
                .Item("PGR3").Total = Contemplados
            End With
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Clave As String
            ' 2%SN is reset because the loop below adds to it.
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' The key wrapped in commas is searched for in Conceptos2pSn, also wrapped in
                ' commas with its spaces removed, so only a whole key matches and the last entry
                ' needs no comma of its own.
                Clave = Concepto.Clave.Trim & ","
                ' InStr returns a position, and Option Strict Off treats any non-zero position as
                ' True. With the list "1, 12", key "2" searches ",1,12," for ",2," and is skipped,
                ' while key "12" matches. The rate multiplies Total directly, so it must be stored
                ' as a multiplier, not a percentage.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & Clave) And (Concepto.TipoConcepto.Trim = "P") And (Not Concepto.Total = 0) And Concepto.Totaliza Then
                    With mCONCEPTOS.Item("2%SN")
                        .Total = .Total + (Concepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Incapacity and absence days are stored as negative counts and vacation days as
            ' positive.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad * -1
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo * -1
            ' A TARJETA or CHEQUE payment zeroes only CHEQ. Every other pay type, including an
            ' unrecognised one, zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                    If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Math.Round without a mode rounds halves to even, so 2.5 years of seniority gives 2.
            ' A seniority that rounds to 0 makes the cap 0, and then every positive amount is
            ' fully taxable.
            Dim antiguedad As Integer = Round(CDbl(mTRABAJADOR.Antiguedad), 0)
            Dim SdiDF As Double = gPARAMS02.SalarioMinimoDf
            ' The exempt cap is SalarioMinimoDf times 90 times the rounded years. A value of 100
            ' and 3 years gives 27000.
            Dim tDf As Double = (SdiDF * CDbl(90)) * antiguedad
            Dim i32AnosDf As Double
            Dim i33AnosDf As Double
            Dim SalariosMinimosDf As Double
            With mCONCEPTOS
                Dim t As Double = .Item("32").Total + .Item("32A").Total + .Item("33").Total
                i32AnosDf = .Item("32").Total
                ' Despite its name, i33AnosDf holds concept 32A, and SalariosMinimosDf holds
                ' concept 33.
                i33AnosDf = .Item("32A").Total
                SalariosMinimosDf = .Item("33").Total
                Dim iExento32Df As Double = CDbl(0)
                Dim iExento32AaniosDf As Double = CDbl(0)
                Dim iExento33AniosDf As Double = CDbl(0)
                ' A total of zero or below exempts nothing. If the total is within the cap, all
                ' three are fully exempt. Otherwise the cap is used up in order: 32 first, then
                ' 32A, then 33.
                If t > CDbl(0) Then
                    If t <= tDf Then
                        iExento32Df = i32AnosDf
                        iExento32AaniosDf = i33AnosDf
                        iExento33AniosDf = SalariosMinimosDf
                    Else
                        ' Tracing a cap of 27000 with 32 at 20000, 32A at 5000 and 33 at 4000
                        ' (total 29000): 32 is exempt for 20000. 32A fits in the remaining 7000,
                        ' so it is exempt for 5000. 33 gets the last 2000 as exempt, leaving 2000
                        ' of it taxable.
                        If i32AnosDf >= tDf Then
                            iExento32Df = tDf
                        Else
                            iExento32Df = i32AnosDf
                            If (CDbl(i33AnosDf)) >= (tDf - iExento32Df) Then
                                iExento32AaniosDf = tDf - iExento32Df
                            Else
                                iExento32AaniosDf = i33AnosDf
                                If (CDbl(SalariosMinimosDf)) >= (tDf - iExento32Df) - iExento32AaniosDf Then
                                    iExento33AniosDf = (tDf - iExento32Df) - iExento32AaniosDf
                                Else
                                    iExento33AniosDf = SalariosMinimosDf
                                End If
                            End If
                        End If
                    End If
                Else
                    iExento32Df = CDbl(0)
                    iExento32AaniosDf = CDbl(0)
                    iExento33AniosDf = CDbl(0)
                End If
                ' The exempt amounts are written both to the EX summary concepts and to each
                ' source concept. Gravado is then the remainder of each Total.
                .Item("EX32").Total = iExento32Df
                .Item("EX32A").Total = iExento32AaniosDf
                .Item("EX33").Total = iExento33AniosDf
                .Item("32").Exento = iExento32Df
                .Item("32A").Exento = iExento32AaniosDf
                .Item("33").Exento = iExento33AniosDf
                .Item("32").Gravado = .Item("32").Total - .Item("32").Exento
                .Item("32A").Gravado = .Item("32A").Total - .Item("32A").Exento
                .Item("33").Gravado = .Item("33").Total - .Item("33").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Only perception concepts still at zero are handled, so amounts set by earlier
                ' formulas are kept. An uncaptured concept stays at zero.
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If
                    Concepto.Exento = 0
                    ' Gravado equals Total only when ClaseCon is exactly "NORMAL", a
                    ' case-sensitive comparison. Otherwise it is 0, and Exento is always reset to
                    ' 0.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The taxable part, Total minus Exento, is added to the PGR bucket picked by the
                ' first letter of Reglamento. Because it uses +=, calling it twice for the same
                ' concept counts that concept twice.
                Select Case Asc(mCONCEPTO.Reglamento)
                    Case Asc("P")
                        .Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case Asc("V")
                        .Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case Asc("O")
                        .Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)
        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Unlike perceptions, deductions are handled whatever their current Total. A
                ' captured deduction is overwritten by its first non-zero capture, or by 0.
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        ' An uncaptured deduction changes only when balances apply and the concept
                        ' manages a balance. That work is passed to fnCALCULaSALDoCONCEPTo with
                        ' the same Operacion. Otherwise its Total is left as it was.
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are cleared for
                    ' every D concept.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim N_Mes_A As Integer = FechaIngreso.Month
        Dim N_Dia_A As Integer = FechaIngreso.Day
        Dim FA As String
        Dim PA As Integer
        ' A 29 February hire date moves to the 28th when the current year is not a leap year,
        ' because the string below would not parse otherwise.
        If N_Mes_A = 2 And N_Dia_A = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                PA = 1
            Else
                PA = 0
            End If
        Else
            PA = 0
        End If
        If PA = 1 Then
            FA = CStr(N_Dia_A - 1) & "/" & CStr(N_Mes_A) & "/" & Date.Now.Year.ToString
        Else
            FA = CStr(N_Dia_A) & "/" & CStr(N_Mes_A) & "/" & Date.Now.Year.ToString
        End If
        ' The string is built as day/month/year, and Convert.ToDateTime parses it with the current
        ' culture, so that culture must read the day first.
        Dim fechaAniversario As Date = Convert.ToDateTime(FA)
        Dim BIS As Integer
        BIS = DateDiff(DateInterval.Day, fechaAniversario, Date.Now)
        ' This year's anniversary is returned only once it is at least a day in the past.
        ' Otherwise the same day and month of the previous year is built, with the same 29
        ' February adjustment checked against that year.
        If BIS > 0 Then
            Return fechaAniversario
        Else
            If N_Mes_A = 2 And N_Dia_A = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    PA = 1
                Else
                    PA = 0
                End If
            Else
                PA = 0
            End If
            If PA = 1 Then
                FA = CStr(N_Dia_A - 1) & "/" & CStr(N_Mes_A) & "/" & CStr(Date.Now.Year - 1)
            Else
                FA = CStr(N_Dia_A) & "/" & CStr(N_Mes_A) & "/" & CStr(Date.Now.Year - 1)
            End If
            fechaAniversario = Convert.ToDateTime(FA)
            Return fechaAniversario
        End If
    End Function
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim cmd As SqlClient.SqlCommand
        Dim cnn As SqlClient.SqlConnection
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim dr As DataRow
        Dim tmp As Double
        Try
            'seteamos el sql a traer
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' The connection is opened before the command is built, and the Finally block disposes
            ' it on both success and failure.
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            cmd.Connection = cnn
            ' CommandTimeout is in seconds.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_Get_No_Prima_"
            cmd.Parameters.Add("@clave_trabajador", clave_trabajador)
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                ' Only cap1 of the first row is read. With no rows, tmp keeps its default of 0. A
                ' DBNull in cap1 fails the conversion to Double, so the message box is shown and
                ' Nothing is returned.
                tmp = dt.Rows(0).Item("cap1")
            End If
            Return tmp
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function
End Class
