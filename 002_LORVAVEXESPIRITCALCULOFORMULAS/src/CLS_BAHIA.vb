' Computes the payroll earnings ("01", "03" to "07") and day-based deductions ("02" to "02J") for
' one worker in one period, writing Total, Cap1, Exento and Gravado into items of a shared concept
' collection keyed by codes. Captured input comes first: Cap1 usually holds a day count priced at
' the worker's daily wage, and Cap2 or Cap3 hold amounts taken as entered. Without captured input,
' values come from counter items ("DNOM", "DVIG", "SEPD", "DIASF" and the like) filled before the
' call. Order matters: p_02_SeptimoDia folds its pay into item "01", so it must run after
' p_01_Sueldo, which overwrites "01" totals. Every function returns Nothing, and an error is shown
' in a message box and then swallowed.
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
Partial Public Class CLS_BAHIA : Implements I_FORMULARIO
    Dim OPERACION As String

#Region "NOMINA"

#Region "PERCEPCIONES"
#Region "P01 Sueldo"
    ''' <summary>
    ''' Computes the base salary in item "01". With captured input, Cap1 is a day count priced at
    ''' SueldoDiario, and it also overwrites DNOM. Otherwise Cap2 is taken as a fixed amount, or the
    ''' total is zero. Without captured input, the day count comes from DNOM or DVIG, depending on
    ''' gPARAMS02.PagoVigencia. If the worker had a movement inside the period, the days are split
    ''' between the current daily wage and the previous one. The whole amount is left gravado.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only the innermost With is in effect, so bare references such as
                    ' .FechaInicial, .Categoria, .Dias and .IsMesFin resolve against mPERIODO, not
                    ' the worker or the concept collection.
                    With mPERIODO
                        Dim dias As Integer
                        Dim montoVigente As Double
                        Dim montoAnterior As Double
                        ' Captured values take priority over any computed day count. Cap1 wins
                        ' over Cap2 when both are non-zero.
                        If mCONCEPTOS.Item("01").Capturado = True Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                ' DNOM is replaced, not added to, so the captured days become the
                                ' period's paid-day counter that p_02_SeptimoDia later increments.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                ' An amount in Cap2 is used as is, and DNOM is left untouched, so
                                ' the day counters do not reflect this payment.
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            ' PagoVigencia is compared as the text "NO". Any other value,
                            ' including empty, selects the DVIG day count.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DNOM").Total
                            Else
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            End If
                            ' The worker object is passed to its own method together with the
                            ' period bounds to decide whether a salary movement fell inside this
                            ' period.
                            If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, .FechaFinal) = True Then
                                dias = 0
                                ' One day is shifted from the new rate to the old rate only when
                                ' all five conditions hold: a 16-day quincenal period that ends a
                                ' month, category factor "C", and the PagoConfianza setting on.
                                ' Example: DiasMovimiento 6 becomes 5 days at the new wage, and
                                ' with DVIG 16 the old wage covers 11 days.
                                If .Categoria = "QUINCENAL" And .Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And .IsMesFin = True Then
                                    dias = 1
                                End If

                                ' Days from the movement onward are paid at the current daily
                                ' wage. Example: SueldoDiario 300 and 10 movement days give 3000.
                                montoVigente = (mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - dias))
                                ' The remaining days of DVIG are paid at the previous wage,
                                ' whatever PagoVigencia says. Example: DVIG 15, 10 movement days
                                ' and SalarioAnterior 250 give 5 × 250 = 1250, so item "01" totals
                                ' 4250.
                                montoAnterior = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - dias))

                                mCONCEPTOS.Item("01").Total = montoVigente + montoAnterior
                            Else
                                ' Cap1 was just loaded from DNOM or DVIG, so this is days × daily
                                ' wage. Example: 15 × 300 = 4500.
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            End If
                        End If
                        ' Base salary is treated as fully taxable, so Gravado mirrors Total.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception     'si algo salio mal
            ' On failure the message names the function and execution continues. Any concept
            ' fields already written keep their partial values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "DEDUCCIONES"
#Region "SEPTIMO DIA"
    ''' <summary>
    ''' Handles the rest day in item "02". Captured days are priced at SueldoDiario, added to DNOM
    ''' and stored in SEPD. Captured amounts in Cap2 or Cap3 are taken as entered. Without captured
    ''' input, the rest-day pay is merged into the base salary item "01" and then zeroed here, so it
    ''' appears only once. Because it adds to "01", it must run after p_01_Sueldo. Running it twice
    ''' would add the days and the amount twice.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to DNOM instead of replacing it, so days captured in "01" and here
                        ' accumulate.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Day source follows the same PagoVigencia switch as p_01_Sueldo:
                        ' SEPD.Cap1 when "NO", otherwise SEPD.Total.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: 1 rest day × 300 gives 300 here, before it is moved into "01".
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                    mCONCEPTOS.Item("DNOM").Total += .Cap1
                    ' The rest-day pay is added to both Total and Gravado of "01", because
                    ' p_01_Sueldo already set that item's Gravado and will not run again.
                    mCONCEPTOS.Item("01").Total += .Total
                    mCONCEPTOS.Item("01").Gravado += .Total
                    ' After DVIG was raised, "01".Cap1 is reset to the new vigent day count.
                    ' Example: DVIG 6 plus 1 rest day makes Cap1 7.
                    mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total

                    ' SEPD and "02" are zeroed so the day and the amount are not counted again
                    ' under their own codes.
                    mCONCEPTOS.Item("SEPD").Total = 0
                    .Total = 0
                End If
            End With
            ' Runs after the With block for both paths. On the merged path Total is already zero,
            ' so Gravado ends at zero.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region
#Region "FALTA INJUSTIFICADA"  'o Pension alimenticia Bono 150 o 200 pesos etc.
    ''' <summary>
    ''' Computes the unexcused-absence deduction in "02A". Captured Cap1 days are stored in DIASF
    ''' and priced as a negative amount at SueldoDiario. Without captured input, the days are read
    ''' back from DIASF. Example: 2 days × 300 gives -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Multiplying by -1 makes the day-based amount a deduction. Example: Cap1
                        ' 3 and wage 200 give -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are taken with the sign they were entered with, unlike the
                        ' Cap1 path, which negates.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors the DIASF counter so the captured-style day field shows the
                    ' days actually deducted.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
#End Region
#Region "INCAPACIDAD" 'EG ENFERMEDAD GENERAL"
    ''' <summary>
    ''' General-illness disability deduction in "02B". It follows the same rules as
    ''' p_02A_FaltaInjust, with DINCAP as the day counter it writes when captured and reads when
    ''' not.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    '02B Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        ' Example: 3 disability days at a 250 wage give -750.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' With DINCAP at zero, both Cap1 and Total end at zero.
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
#End Region
#Region "INCAPACIDAD MATERNIDAD"
    ''' <summary>
    ''' Maternity disability deduction in "02C". It works like p_02A_FaltaInjust, but its day
    ''' counter is DIASM.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    '02C Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        ' Negated so the captured days reduce pay. Cap2 and Cap3 below keep their
                        ' entered sign.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' Days come from DIASM, which must already hold this period's count. Otherwise
                    ' the deduction is zero.
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "INCAPACIDAD RT"
    ''' <summary>
    ''' Work-risk disability deduction in "02D". It works like p_02A_FaltaInjust, with DIAST as the
    ''' day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    '02D Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        ' Example: 4 days × 300 gives -1200.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    ' Reads DIAST, which the captured branch of this same function also writes.
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERMISO SOLIDARIO"
    ''' <summary>
    ''' Deduction in "02E" priced from days in the DIASO counter. It works like p_02A_FaltaInjust:
    ''' captured days are stored in DIASO and negated, and amounts in Cap2 or Cap3 are kept as
    ''' entered.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    '02E Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        ' Example: 1 day × 300 gives -300.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    ' Without captured input, DIASO drives both Cap1 and the negative Total.
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERMISO PAGADO S"
    ''' <summary>
    ''' Deduction in "02F" priced from days in DIASP. It works like p_02A_FaltaInjust, so the
    ''' day-based amount is always negative.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    '02F Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        ' Example: 2 days × 280 give -560.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    ' DIASP is read as a day count. Zero days give a zero deduction.
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
#End Region
#Region "RETARDOS"
    ''' <summary>
    ''' Late-arrival deduction in "02G". It uses the DIASR counter and the same capture-first,
    ''' negated-days rule as p_02A_FaltaInjust.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    '02G Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        ' Cap1 is read as whole or partial days. Example: 0.5 day × 300 gives
                        ' -150.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    ' Without captured input, the DIASR counter supplies the days.
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DEDUCCION PARA SUSPENDER EL PAGO (DIAS SUSPENDIDOS)"
    ''' <summary>
    ''' Suspended-days deduction in "02H". It uses the DIASS counter with the same rules as
    ''' p_02A_FaltaInjust.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    '02H Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        ' Example: 5 suspended days × 300 give -1500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    ' DIASS must be filled before this runs. Otherwise nothing is deducted.
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
#End Region
#Region "PERMISO PAGADO C"
    ''' <summary>
    ''' Computes "02I" from days in DIASC. Captured Cap1 days are negated, but days read back from
    ''' DIASC produce a positive amount.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    '02I Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' Example: Cap1 2 and wage 300 give -600 on this branch.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'se cambio a -1 no *1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' On this branch the same 2 days at 300 yield +600, because no sign change is
                    ' applied.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    'aqui tener cuidado lo normal es que se multiplique por -1  pero para este perdidio se hace esto asi
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                'se cambio en este parche solo para este perdido (como no se que truene con otros) 
                .Exento = 0
                ' Gravado follows the sign of Total, so it can be positive or negative depending
                ' on the branch taken.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            ' The error message names this function so failures can be told apart from the other
            ' concepts.
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Computes "02P". Unlike the other day-based concepts, a captured Cap1 is taken directly as an
    ''' amount, and Cap2 and Cap3 are ignored. Without captured input, days from DPXP are priced at
    ''' SueldoDiario as a positive value. Example: DPXP 5 and wage 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    '02P Captura del concepto 
                    If .Cap1 <> 0 Then
                        ' Example: Cap1 2500 makes Total 2500, not 2500 days.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' No sign change here, so this concept adds to pay.
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

#Region "DESCANSO POR EXTRA OBLIGATORIO O POR VACACIONES"
    ''' <summary>
    ''' Rest-day deduction in "02J" priced from the DIASX counter. It follows the same
    ''' capture-first, negated-days rule as p_02A_FaltaInjust.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    '02J Captura del concepto 
                    If .Cap1 <> 0 Then
                        'captura en dias (se deja pendiente)
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        ' de momento se va a capturar como la no.1 (Falta injustificada) sin embargo en el 01 (Sueldo), ya se esta registrando como los dias que tubo de descanso a lo largo de la semana por ser extra obligatorios ...
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Amounts in Cap2 or Cap3 replace the day calculation and keep their entered
                    ' sign.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    ' Example: DIASX 2 and wage 300 give -600.
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "COMISIONES"
    ''' <summary>
    ''' Commission pay in "03". It does not check Capturado: the first non-zero value among Cap1,
    ''' Cap2 and Cap3 becomes Total. If all three are zero, Total is left unchanged.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Example: Cap1 0, Cap2 1200 and Cap3 500 give Total 1200.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' Commissions are treated as fully taxable.
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "CUARTOS EXTRAS"
    ''' <summary>
    ''' Extra-quarters pay in "04" for captured input: Cap1 units are priced at
    ''' gPARAMS02.CuartosExtras, and Cap2 is added as an amount. Example: Cap1 3, a price of 50 and
    ''' Cap2 20 give 170. Without captured input, Total is left as it is.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Only a non-zero Cap1 resets Total. When Cap1 is zero, the next line adds
                        ' Cap2 to whatever Total already holds.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' Exento and Gravado are refreshed even when nothing was captured, so Gravado
                ' tracks the current Total.
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DIAS PENDIENTES"
    ''' <summary>
    ''' Pending-days pay in "05". It covers days between a hire or rehire in the previous period and
    ''' the start of this period, when the previous period paid nothing. Captured Cap1 days override
    ''' this. The count is kept in DPEND and priced at SueldoDiario.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' DPEND is cleared first so a day count left from an earlier run cannot carry
                ' over. "05".Total is not cleared, however.
                .Item("DPEND").Total = 0
                'Dias que fueron dados de baja como reins o altas y el p perc anterior era 0
                If .Item("DPEND").Capturado = True Then
                    ' A zero captured Cap1 leaves DPEND at zero and "05" untouched.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Applies only when nothing was paid last period and the last movement is "A"
                    ' or "R". The And operators evaluate both sides without short-circuiting.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall inside the previous period, bounds included.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts whole days. Example: a movement on
                            ' March 10 and a period starting March 16 give 6 days, which at a wage
                            ' of 300 gives 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            'Del Periodo anterior
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If

                ' Pending days are fully taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DESTAJOS"
    ''' <summary>
    ''' Piecework pay in "06", using the same first-non-zero rule as p_03_Comisiones. Total is left
    ''' unchanged when Cap1, Cap2 and Cap3 are all zero.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Example: Cap1 800 wins even if Cap2 is also set.
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                ' Piecework is treated as fully taxable.
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "NIVELACION DE PUESTO"
    ''' <summary>
    ''' Position-leveling pay in "07". Only captured input counts: Cap1 days at SueldoDiario plus
    ''' the Cap2 amount. Example: 2 × 300 + 100 gives 700. Without captured input, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado = True Then
                    '07 Captura del concepto 
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If
                ' Gravado is recomputed on every call so it matches whichever Total stands.
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            ' The message names the function. The error is not rethrown, so the payroll run
            ' continues.
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region
End Class
