' Fills in payroll concept totals for a worker, concept by concept, with one routine per concept
' type. Percepciones ("P") and conceptos ("C") whose total is still zero take their first nonzero
' captured amount. Deducciones ("D") are always recalculated, either from captured amounts or
' through the balance routine. fnREGLAMENTO_IMPUESTOS adds a concept's taxable part into one of
' the PGR1 to PGR3 accumulators, and c_SOBRESUELDO turns a looked-up weekly remainder into a
' day-proportional SOBRE amount. Every routine catches its own exceptions and only reports them in
' a message box, so the caller keeps going with whatever totals were already written.
#Region "IMPORTS"
Imports LORVAVEX.ESPIRIT.DAO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

#Region "CONCEPTOS"


    ''' <summary>
    ''' Walks every concept and tests whether its trimmed key appears anywhere inside the configured
    ''' IETU key text, since InStr gives a position and a nonzero position counts as True; the
    ''' function returns no value.
    ''' </summary>
    Public Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Public Function c_SOBRESUELDO(mTRABAJADOR As CLS_TRABAJADORc, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both values start at zero, so a null REMANENTE still produces a SOBRE of zero.
            Dim mremanente As Double = 0 : Dim mdias As Double = 0
            With mTRABAJADOR
                ' The returned table's first row supplies REMANENTE; when the table is Nothing or
                ' has no rows, SOBRE is left exactly as it was.
                Dim t As DataTable = CLS_CALCULO.AfectaRemanenteExtras(.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, 0, "T")
                If Not (t Is Nothing) Then
                    If Not t.Rows.Count = 0 Then
                        If Not IsDBNull(t.Rows(0).Item("REMANENTE")) Then mremanente = t.Rows(0).Item("REMANENTE")
                        ' Paid days are DVIG + SEPD + DVAC minus DAUS, and all four keys must
                        ' exist in the collection or the exception path is taken.
                        mdias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAC").Total - mCONCEPTOS("DAUS").Total
                        ' Treats the remainder as a seven-day amount prorated by days, e.g.
                        ' remanente 700 with DVIG 7 and DAUS 1 gives (700 / 7) * 6 = 600.
                        mCONCEPTOS("SOBRE").Cap1 = (mremanente / 7) * mdias
                        mCONCEPTOS("SOBRE").Total = mCONCEPTOS("SOBRE").Cap1
                    End If
                End If
            End With
        Catch mEx As Exception
            MessageBox.Show("c_SOBRESUELDO() : " & mEx.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Only percepciones whose Total is still zero are touched, so totals computed earlier in the
    ''' run are kept.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                         ByVal Operacion As String)
        Try
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then
                    ' Captured amounts take precedence in the order Cap1, Cap2, Cap3. With Cap1 =
                    ' 0 and Cap2 = 250 the Total becomes 250, and if all three are zero the Total
                    ' stays zero.
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    ' Every matching percepcion, captured or not, has its exempt part reset here.
                    mConcepto.Exento = 0
                    ' Only ClaseCon "NORMAL" is fully taxable. Any other class gets Gravado 0, so
                    ' a NORMAL total of 250 yields Gravado 250.
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub
    Protected Sub fnAplicaConceptos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal Operacion As String)
        Try
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Requires type "C", a zero Total and a captured flag, so uncaptured conceptos
                ' keep their values untouched.
                If mConcepto.TipoConcepto.Trim.ToUpper = "C" And mConcepto.Total = 0 And mConcepto.Capturado Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaConceptos : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Adds the concept's taxable part, Total minus Exento, into the accumulator picked by its
    ''' Reglamento code. Because it uses +=, calling it twice for the same concept counts that
    ''' concept twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A Reglamento value other than 80, 86 or 79 adds nothing.
            Select Case mCONCEPTO.Reglamento
                Case 80 '/[P]/ IMPUESTO AL PRODUCTO DEL TRABAJO
                    ' A Total of 1000 with Exento 200 adds 800 to PGR1.
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 '/[V]/ IMPUESTO A LA VENTA
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 '/[O]/ IMPUESTO SOBRE ARRENDAMIENTO
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Unlike the percepcion and concepto routines, this one does not check Total, so every
    ''' deduccion is recalculated on each call.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal AplicaSaldos As Boolean, _
                                     ByVal Operacion As String)
        Try
            For Each mConcepto As CLS_CONCEPTO In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    Else
                        ' Uncaptured deducciones are handed to the balance routine together with
                        ' the balances and Operacion, and only when AplicaSaldos is set and the
                        ' concept keeps a balance; otherwise their Total is not changed.
                        If AplicaSaldos Then
                            If mConcepto.IsManejaSaldo Then MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deducciones are never split into exempt and taxable parts.
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0

                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso relative to the machine clock, checking
    ''' the current year first and then the previous year.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim mDias As Integer
        Dim mFecha1 As Date
        Dim mFecha As String
        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day

        ' A 29 February hire date moves to 28 February in a non-leap year, so the text always
        ' parses to a real date.
        If mMes = 2 And mDia = 29 Then       'CASO 29 DE FEBRERO
            If Not Date.IsLeapYear(Date.Now.Year) Then
                mFecha = CStr(mDia - 1) & "/" & CStr(mMes) & "/" & Date.Now.Year.ToString
            Else
                mFecha = CStr(mDia) & "/" & CStr(mMes) & "/" & Date.Now.Year.ToString
            End If
        Else
            mFecha = CStr(mDia) & "/" & CStr(mMes) & "/" & Date.Now.Year.ToString
        End If

        ' The text is built as day/month/year and parsed with that exact pattern.
        mFecha1 = DateTime.ParseExact(mFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' A positive day count means this year's anniversary has already passed, e.g. hire
        ' 15/3/2010 on 20/5/2024 gives 15/3/2024. A date later than today gives a negative count
        ' and falls back to the previous year.
        mDias = DateDiff(DateInterval.Day, mFecha1, Date.Now)
        If mDias > 0 Then
            Return mFecha1
        Else
            '---------------OBTIENE EL AÑO MENOS UNO-------------
            If mMes = 2 And mDia = 29 Then       'CASO 29 DE FEBRERO
                ' Applies the same leap-year check to the previous year, e.g. hire 29/2/2012
                ' evaluated early in 2024 gives 28/2/2023.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    mFecha = CStr(mDia - 1) & "/" & CStr(mMes) & "/" & CStr(Date.Now.Year - 1)
                Else
                    mFecha = CStr(mDia) & "/" & CStr(mMes) & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                mFecha = CStr(mDia) & "/" & CStr(mMes) & "/" & CStr(Date.Now.Year - 1)
            End If

            Return DateTime.ParseExact(mFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
