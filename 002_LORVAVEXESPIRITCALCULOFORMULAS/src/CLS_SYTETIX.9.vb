' Payroll formula routines that work on a collection of concepts indexed by key strings; each one
' reads the concepts' Total, Exento, Cap and type fields and writes results into fixed-key
' concepts such as "EXEN", "EXDED", "EXNDE", "2%SN", "CHEQ" and "TOTA". Order matters:
' c_EXEN_DEDUCIBLE_ reads the "EXEN" total that c_EXEN_EXENTOS_NOMINA_ writes, and
' fnREGLAMENTO_IMPUESTOS adds into "PGR1" to "PGR3" without clearing them first. Every routine
' catches its own exceptions and shows them in a message box, so a failure never reaches the
' caller. Two lookup functions read captured values from a stored procedure, and private helpers
' fill totals from captured amounts and work out the last anniversary of a start date.
Imports System.Data.SqlClient
Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO
#Region "   REGIMEN DE CAPITALES "
    ''' <summary>
    ''' Sums Exento over percepción concepts (type "P") with a nonzero total, plus key "49" whatever
    ''' its type or total, and overwrites the "EXEN" total. For example, P concepts with exento 100
    ''' and 50 plus key "49" with exento 20 give 170.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim muestraConcepto As CLS_CONCEPTO
            Dim TotalEXENexentos As Double

            TotalEXENexentos = 0
            For Each muestraConcepto In mCONCEPTOS
                If (muestraConcepto.TipoConcepto.Trim = "P" And muestraConcepto.Total <> 0) Or muestraConcepto.Clave.Trim = "49" Then
                    TotalEXENexentos += muestraConcepto.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = TotalEXENexentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the "EXEN" total by the FactorSubcidio percentage, so c_EXEN_EXENTOS_NOMINA_ must run
    ''' first. With a factor of 40 and EXEN 1000, Tasa is 0.4, EXDED gets 400 and EXNDE gets 600.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When the factor is 0, neither EXDED nor EXNDE is written, so both keep whatever
                ' values they already had.
                If (gPARAMS02.FactorSubcidio <> 0) Then
                    Dim Tasa As Double
                    Dim ImporteDeducible, ImporteNoDeducible As Double

                    Tasa = gPARAMS02.FactorSubcidio / 100

                    ImporteDeducible = .Item("EXEN").Total * Tasa
                    ImporteNoDeducible = .Item("EXEN").Total - ImporteDeducible

                    .Item("EXDED").Total = ImporteDeducible
                    .Item("EXNDE").Total = ImporteNoDeducible
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Any exception raised inside GENERA_PERCEPCION_GRAVADA_ is caught and reported here.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim muestraConcepto As CLS_CONCEPTO
            Dim Clave As String

            ' Cleared first because the loop below only adds, so running this twice gives the same
            ' result instead of a doubled one.
            mCONCEPTOS("2%SN").Total = 0

            For Each muestraConcepto In mCONCEPTOS
                ' The key wrapped in commas is searched for in Conceptos2pSn, also wrapped in
                ' commas with its blanks removed, so only a whole key matches.
                Clave = "," & muestraConcepto.Clave.Trim & ","
                ' InStr returns the match position, and a nonzero position counts as True in the
                ' And chain. The concept must also be type "P", have a nonzero total and have
                ' Totaliza set.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", Clave) And muestraConcepto.TipoConcepto.Trim = "P" And muestraConcepto.Total <> 0 And muestraConcepto.Totaliza Then
                    ' Each qualifying total is multiplied by the parameter as given. A total of
                    ' 1000 with a factor of 0.02 adds 20.
                    mCONCEPTOS("2%SN").Total += muestraConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The check ignores case and surrounding blanks. Pay types "TARJETA" and "CHEQUE" zero
            ' the "CHEQ" concept, and any other pay type zeroes "TOTA" instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miConcepto As CLS_CONCEPTO
            For Each miConcepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, miConcepto.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Any exception from EXENTOS_INDEMNIZACION_G_ is caught and reported here.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception

            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs sp_CAL_Get_No_Prima_ for the worker key and returns column cap1 of the first row. It
    ''' returns 0 when there are no rows. Because the function has no declared type, it returns
    ''' Nothing when an exception is caught.
    ''' </summary>
    Public Function Get_No_Primas_(clave_trabajador As String)
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim myReader As SqlDataAdapter
        Dim muestra_dt As New DataTable
        Dim myRow As DataRow
        Dim regreso As Double

        Try
            myConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            myConnection.Open()

            myCommand = New SqlCommand
            myCommand.Connection = myConnection
            myCommand.CommandTimeout = 30000
            myCommand.CommandType = CommandType.StoredProcedure
            myCommand.CommandText = "sp_CAL_Get_No_Prima_"
            myCommand.Parameters.Add("@clave_trabajador", clave_trabajador)
            myReader = New SqlDataAdapter(myCommand)
            myReader.Fill(muestra_dt)

            If muestra_dt.Rows.Count > 0 Then
                ' Assigning to a Double raises an exception if the column holds DBNull, and the
                ' Catch block then reports it.
                regreso = muestra_dt.Rows(0)("cap1")
            End If

            Return regreso
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same stored procedure as Get_No_Primas_ but returns column cap2. The empty-result
    ''' and error behaviour is the same.
    ''' </summary>
    Public Function Get_No_Primas2_(clave_trabajador As String)
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim myReader As SqlDataAdapter
        Dim muestra_dt As New DataTable
        Dim myRow As DataRow
        Dim regreso As Double

        Try
            myConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            myConnection.Open()

            myCommand = New SqlCommand
            myCommand.Connection = myConnection
            myCommand.CommandTimeout = 30000
            myCommand.CommandType = CommandType.StoredProcedure
            myCommand.CommandText = "sp_CAL_Get_No_Prima_"
            myCommand.Parameters.Add("@clave_trabajador", clave_trabajador)
            myReader = New SqlDataAdapter(myCommand)
            myReader.Fill(muestra_dt)

            If muestra_dt.Rows.Count > 0 Then
                regreso = muestra_dt.Rows(0)("cap2")
            End If

            Return regreso
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas2_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "FUNCIONES INTERNAS"

    ''' <summary>
    ''' Only handles percepción concepts whose Total is still 0, so totals that were already
    ''' computed stay as they are. For a captured concept, the first nonzero of Cap1, Cap2 and Cap3
    ''' becomes the total: Cap1 0 and Cap2 250 give 250.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim muestraConcepto As CLS_CONCEPTO
            For Each muestraConcepto In mCONCEPTOS
                If muestraConcepto.TipoConcepto.Trim.ToUpper = "P" And muestraConcepto.Total = 0 Then
                    If muestraConcepto.Capturado Then
                        If muestraConcepto.Cap1 <> 0 Then
                            muestraConcepto.Total = muestraConcepto.Cap1
                        ElseIf muestraConcepto.Cap2 <> 0 Then
                            muestraConcepto.Total = muestraConcepto.Cap2
                        ElseIf muestraConcepto.Cap3 <> 0 Then
                            muestraConcepto.Total = muestraConcepto.Cap3
                        Else
                            muestraConcepto.Total = 0
                        End If
                    End If

                    ' Exento is reset even for uncaptured concepts. Gravado equals the whole total
                    ' only when ClaseCon is exactly "NORMAL", a match that is case-sensitive and
                    ' does not trim.
                    muestraConcepto.Exento = 0
                    muestraConcepto.Gravado = IIf(muestraConcepto.ClaseCon = "NORMAL", muestraConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 for Reglamento 80, 86 or
    ''' 79. Any other code adds nothing. A total of 500 with exento 200 adds 300, and because it
    ''' accumulates, the caller must reset the targets.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim muestraConcepto As CLS_CONCEPTO
            For Each muestraConcepto In mCONCEPTOS
                ' Deductions (type "D") are handled whatever their current Total. Unlike
                ' percepciones, a captured value overwrites a total that has already been
                ' computed.
                If muestraConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If muestraConcepto.Capturado Then
                        If muestraConcepto.Cap1 <> 0 Then
                            muestraConcepto.Total = muestraConcepto.Cap1
                        ElseIf muestraConcepto.Cap2 <> 0 Then
                            muestraConcepto.Total = muestraConcepto.Cap2
                        ElseIf muestraConcepto.Cap3 <> 0 Then
                            muestraConcepto.Total = muestraConcepto.Cap3
                        Else
                            muestraConcepto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If muestraConcepto.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(muestraConcepto, mSALDOS, Operacion)
                        End If
                    End If

                    ' Deductions always end with Exento and Gravado at 0, so they never feed the
                    ' exempt or taxable sums.
                    muestraConcepto.Exento = 0
                    muestraConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns this year's anniversary of the start date if it falls strictly before today.
    ''' Otherwise it returns last year's, so an anniversary falling today gives the previous year's
    ''' date.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime
        Dim Aniversario As Date
        Dim dias As Integer

        Dim FechaStr As String

        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day

        ' A 29 February start date moves to the 28th in a non-leap year, so the built text is
        ' still a valid date.
        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                ' The text is built as day/month/year and read as such whatever the current
                ' culture.
                FechaStr = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
            Else
                FechaStr = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
            End If
        Else
            FechaStr = CStr(Dia) & "/" & CStr(Mes) & "/" & Date.Now.Year.ToString
        End If

        Aniversario = Date.ParseExact(FechaStr, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day counts calendar-day boundaries, so an anniversary on today's date gives
        ' 0 and goes to the previous-year branch.
        dias = DateDiff(DateInterval.Day, Aniversario, Date.Now)
        If dias > 0 Then
            Return Aniversario
        Else
            If Mes = 2 And Dia = 29 Then
                ' The previous year gets its own leap-year test, because a 29 February start needs
                ' the 28th when that year is not a leap year.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    FechaStr = CStr(Dia - 1) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    FechaStr = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                FechaStr = CStr(Dia) & "/" & CStr(Mes) & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Date.ParseExact(FechaStr, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function


#End Region

End Class
