' Computes payroll formula concepts for one worker and period by reading and writing totals in a
' concept collection looked up by concept code. The c_ functions each fill specific result
' concepts: the exempt sum and its deductible split, the 2% payroll and IETU bases, absence days,
' and foreign-currency salary. Some of them read totals that others write, such as EXEN before its
' split and CHEQ before concept 50 is adjusted. The helper subs set perception and deduction
' totals from captured values, add taxable amounts into PGR buckets by reglamento number, and find
' the latest hire anniversary. Except fnUltimoAniversario, each routine shows any exception in a
' message box and returns without rethrowing, so a failing step can leave the collection partly
' updated.
Imports System.Windows.Forms
Imports System.Globalization
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

#Region "    METODOS DE INTEERFAZ"

#Region "    FORMULAS DE CRYSTAL"
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lcCONCEPTOS As CLS_CONCEPTO
            Dim lnTOTALef As Double
            lnTOTALef = 0
            For Each lcCONCEPTOS In mCONCEPTOS
                ' And binds tighter than Or, so a concept counts when it is a perception with a
                ' nonzero total, or when its key is 49 whatever its type and total.
                If lcCONCEPTOS.TipoConcepto.Trim = "P" And lcCONCEPTOS.Total <> 0 Or lcCONCEPTOS.Clave.Trim = "49" Then
                    lnTOTALef = lnTOTALef + lcCONCEPTOS.Exento
                End If
            Next
            'El 100% es exento
            mCONCEPTOS("EXEN").Total = lnTOTALef
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the EXEN total by FactorSubcidio. It reads EXEN as c_EXEN_EXENTOS_NOMINA_ last left
    ''' it, so this needs to run after that function to see the current sum.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCn As CLS_COLLECTION_CONCEPTOS
            mCn = mCONCEPTOS
            ' With a factor of zero, EXDED and EXNDE keep whatever totals they already had.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim lnPOR, lnDEDUCIBLE, lnNO_DEDUCIBLE As Double
                'ES PARTE DEL VALOR DE SAT QUE ES PARA CALCULAR SUBSIDIO
                lnPOR = gPARAMS02.FactorSubcidio / 100
                ' FactorSubcidio is a percentage. With factor 40 and EXEN 1,000, EXDED becomes 400
                ' and EXNDE becomes 600, so the two always add back to EXEN.
                lnDEDUCIBLE = mCn("EXEN").Total * lnPOR
                lnNO_DEDUCIBLE = mCn("EXEN").Total - lnDEDUCIBLE
                mCn("EXDED").Total = lnDEDUCIBLE
                mCn("EXNDE").Total = lnNO_DEDUCIBLE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Hay que validar que SI sea un concepto que totaliza para ISR
            'vamos a considerar base del 2% unicamente lo que cae en 2%SN y sus variantes
            'validando adicionalmente si es percepcion, tiene total y totaliza
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim strCLAVE As String
            For Each mCONCEPTO In mCONCEPTOS
                strCLAVE = mCONCEPTO.Clave.Trim & ","
                ' The key and Conceptos2pSn (blanks removed) are both wrapped in commas, so only
                ' a whole key matches, and the last key needs no trailing comma.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & strCLAVE) _
                And mCONCEPTO.TipoConcepto.Trim = "P" _
                And mCONCEPTO.Total <> 0 _
                And mCONCEPTO.Totaliza = True Then
                    ' With a concept total of 5,000 and a rate of 0.02, 2%SN grows by 100 and B2%N
                    ' by 5,000, so B2%N keeps the untaxed base.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' The IETU list is matched by whole key in the same way. IETU also
                ' ignores type and the Totaliza flag.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Copies the worker's incapacity and absence days into concepts so later formulas can
            ' read them as totals.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' TipoPago is compared trimmed and upper-cased, so any letter case of tarjeta or
            ' cheque clears CHEQ. Every other payment type clears TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CAPTURAN EN DOLARES Y EN EL PERIODO SE MULTIPLICA POR EL TIPO DE CAMBIO.
            Dim mTRABAJADOR01 As CLS_TRABAJADORc
            Dim mPERIODO01 As CLS_PERIODO
            Dim mCONCEPTOS01 As CLS_COLLECTION_CONCEPTOS
            mTRABAJADOR01 = mTRABAJADOR
            mPERIODO01 = mPERIODO
            mCONCEPTOS01 = mCONCEPTOS
            Dim lnDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO01.FechaInicial), Month(mPERIODO01.FechaInicial))
            Dim lnSUELDO_PERIODO, lnPROPORCION As Double
            lnSUELDO_PERIODO = mCONCEPTOS01("50").Total
            ' Nothing is changed unless 01A has at least one nonzero capture. Otherwise concepts
            ' 01A, 61 and 50 keep their current totals.
            If mCONCEPTOS01("01A").Cap1 <> 0 Or mCONCEPTOS01("01A").Cap2 <> 0 Or mCONCEPTOS01("01A").Cap3 <> 0 Then
                'MULTIPLICAMOS LA DE "01A" POR EL TIPO DE CAMBIO
                If mCONCEPTOS01("01A").Cap1 <> 0 Then
                    ' Cap1 is converted with TipoCambio, while Cap2 and Cap3 are taken as is. With
                    ' Cap1 1,000 and rate 17, the total is 17,000 and the proportion is 8,500.
                    mCONCEPTOS01("01A").Total = (mCONCEPTOS01("01A").Cap1 * gPARAMS02.TipoCambio)
                    lnPROPORCION = mCONCEPTOS01("01A").Total / 2
                ElseIf mCONCEPTOS01("01A").Cap2 <> 0 Then
                    mCONCEPTOS01("01A").Total = mCONCEPTOS01("01A").Cap2
                    lnPROPORCION = mCONCEPTOS01("01A").Total / 2
                ElseIf mCONCEPTOS01("01A").Cap3 <> 0 Then
                    mCONCEPTOS01("01A").Total = mCONCEPTOS01("01A").Cap3
                    lnPROPORCION = mCONCEPTOS01("01A").Total / 2
                End If
                If mCONCEPTOS01("61").Cap1 <> 0 Then
                    mCONCEPTOS01("61").Total = mCONCEPTOS01("61").Cap1
                ElseIf mCONCEPTOS01("61").Cap2 <> 0 Then
                    mCONCEPTOS01("61").Total = mCONCEPTOS01("61").Cap2
                ElseIf mCONCEPTOS01("61").Cap3 <> 0 Then
                    mCONCEPTOS01("61").Total = mCONCEPTOS01("61").Cap3
                Else
                    ' With no capture, concept 61 gets half of 01A minus 65A. With a proportion of
                    ' 8,500 and 65A at 500, 61 becomes 8,000.
                    mCONCEPTOS01("61").Total = lnPROPORCION - mCONCEPTOS01("65A").Total
                    ' The computed value is stored back as a capture and marked as captured, so a
                    ' later run takes the Cap1 branch above and keeps this amount instead of
                    ' recomputing it.
                    mCONCEPTOS01("61").Cap1 = mCONCEPTOS01("61").Total
                    mCONCEPTOS01("61").Capturado = True
                    mCONCEPTOS01("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                'PARA PODER CAPTURAR
                If mCONCEPTOS01("50").Cap1 <> 0 Then
                    ' CHEQ must already be computed here. Cap1 keeps the captured amount, and
                    ' each run subtracts CHEQ from it into Total.
                    mCONCEPTOS01("50").Total = mCONCEPTOS01("50").Cap1 - mCONCEPTOS01("CHEQ").Total
                    mCONCEPTOS01("50").Capturado = True
                    mCONCEPTOS01("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mCONCEPTOS01("50").Cap2 <> 0 Then
                    mCONCEPTOS01("50").Total = mCONCEPTOS01("50").Cap2
                ElseIf mCONCEPTOS01("50").Cap3 <> 0 Then
                    mCONCEPTOS01("50").Total = mCONCEPTOS01("50").Cap3
                Else
                    ' Concept 50 then takes concept 61's total as its capture. With 61 at 8,000
                    ' and CHEQ at 3,000, concept 50 becomes 5,000.
                    mCONCEPTOS01("50").Cap1 = mCONCEPTOS01("61").Total
                    mCONCEPTOS01("50").Total = mCONCEPTOS01("50").Cap1 - mCONCEPTOS01("CHEQ").Total
                    mCONCEPTOS01("50").Capturado = True
                    mCONCEPTOS01("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "    FUNCIONES"

    ''' <summary>
    ''' Only perceptions whose total is still zero are touched, so totals that earlier formulas
    ''' already set are kept. Captured ones take their first nonzero capture, checked in the order
    ''' Cap1, Cap2, Cap3.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal Operacion As String)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            'APLICA AUTOMATICOS PERCEPCIONES
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    'PERCEPCION CAPTURADO? YA CAPTURADO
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
                    ' Exento is reset for every matching perception, captured or not. Gravado
                    ' takes the full total only when ClaseCon is exactly NORMAL, compared
                    ' untrimmed and case-sensitively.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Adds the taxable part, total minus exempt, into PGR1 for reglamento 80, PGR2 for 86 and PGR3
    ''' for 79. Other values add nothing. With a total of 1,200, an exempt amount of 200 and
    ''' reglamento 86, PGR2 grows by 1,000.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    ' The bucket is added to rather than assigned, so totals build up over every
                    ' call until something clears them.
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
    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current total. A captured one
    ''' takes its first nonzero capture, otherwise its existing total may be replaced through the
    ''' balance routine.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            'APLICA AUTOMATICOS DEDUCCIONES
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    'DEDUCCION CAPTURADO? YA CAPTURADO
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
                    Else
                        'NO CAPTURADO?
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are never split into exempt and taxed parts, so both are zeroed
                    ' for every deduction.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of the hire date relative to the current system date. It
    ''' builds this year's anniversary and steps back one year when the day count from that date to
    ''' now is not positive.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        ' Descomponemos la fecha de ingreso en sus partes
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim D As Integer
        ' Componemos la fecha en el año actual
        Dim AniversarioActual As Date
        Dim FechaConverter As String
        ' A hire date of 29 February becomes 28 February in a non-leap year, because that day does
        ' not exist and ParseExact would otherwise throw.
        If mes = 2 And dia = 29 AndAlso Not DateTime.IsLeapYear(Date.Now.Year) Then
            FechaConverter = dia - 1 & "/" & mes & "/" & Date.Now.Year.ToString
        Else
            FechaConverter = dia & "/" & mes & "/" & Date.Now.Year.ToString
        End If
        ' The string is day/month/year and is parsed with that exact pattern.
        ' The current culture does not change the order of day and month.
        AniversarioActual = DateTime.ParseExact(FechaConverter, "d/M/yyyy", CultureInfo.InvariantCulture)

        ' A negative count means this year's anniversary is still ahead. For a hire day of 15/3
        ' checked in January, the result is 15/3 of the previous year.
        D = DateDiff(DateInterval.Day, AniversarioActual, Date.Now)
        If D > 0 Then
            Return AniversarioActual
        Else
            ' The leap-year check is repeated against the previous year, since that year's
            ' February decides whether day 29 exists there.
            If mes = 2 And dia = 29 AndAlso Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                FechaConverter = dia - 1 & "/" & mes & "/" & Date.Now.Year - 1
            Else
                FechaConverter = dia & "/" & mes & "/" & Date.Now.Year - 1
            End If
            Return DateTime.ParseExact(FechaConverter, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If
    End Function

#End Region

End Class
