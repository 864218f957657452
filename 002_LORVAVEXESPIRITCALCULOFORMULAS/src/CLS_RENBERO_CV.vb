' Computes payroll concept amounts for one worker in one pay period. Each method reads and writes
' entries in a shared concept collection keyed by short codes, setting Total, Exento and Gravado
' on its own concept. Several methods also feed shared entries: PGR1 accumulates the salary, fee,
' commission and extra-quarter totals, and day counters such as DNOM, DIASF or SEPD are read or
' written. The counters a method reads need their values before it runs, and PGR1 must start from
' its intended value because every call adds to it. Any exception inside a method is shown in a
' message box and swallowed, so the calculation carries on.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
''' <summary>
''' Clave de Formulario: RENBERO_CV
''' </summary>
''' <remarks></remarks>
Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


    Dim OPERACION As String
    ''' <summary>
    ''' Works out the salary concept "01" along one of three paths. A captured concept uses its own
    ''' day count or amount. A captured DVIG concept supplies the day count. Otherwise the kardex is
    ''' loaded, and the salary may come from the worker's dated-salary calculation.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object

        Try


            Dim mTRAB = mTRABAJADOR
            Dim mCONC = mCONCEPTOS
            Dim mPER = mPERIODO
            ' In the captured path Cap1 is a day count and Cap2 a ready amount, with Cap1 taking
            ' priority. For example, Cap1 = 15 and SueldoDiario = 300 give Total = 4500. If both
            ' are zero, Total is 0.
            If mCONC("01").Capturado Then
                If mCONC("01").Cap1 <> 0 Then
                    ' DNOM is overwritten here, while p_02_SeptimoDia adds to it with +=. This
                    ' method therefore has to run before the seventh-day method, or the
                    ' seventh-day days would be lost from DNOM.
                    mCONC("DNOM").Total = mCONC("01").Cap1
                    mCONC("01").Total = mTRAB.SueldoDiario * mCONC("01").Cap1

                ElseIf mCONC("01").Cap2 <> 0 Then
                    mCONC("01").Total = mCONC("01").Cap2
                Else
                    mCONC("01").Total = 0

                End If
            Else
                ' The DVIG total is taken as the number of days to pay and copied into Cap1, so
                ' the captured days are visible on concept "01".
                If mCONC("DVIG").Capturado Then
                    mCONC("01").Cap1 = mCONC("DVIG").Total
                    mCONC("01").Total = mTRAB.SueldoDiario * mCONC("01").Cap1
                Else
                    ' Cap1 gets the DVIG total here too, even though the dated-salary branch below
                    ' does not use it. Only the fallback multiplication depends on this value.
                    mCONC("01").Cap1 = mCONC("DVIG").Total
                    mTRAB.LoadKardexBasico()
                    ' VB's And evaluates both operands, so the validation call always runs, even
                    ' when modo is not "N". The dated-salary path is taken only when the
                    ' validation returns true and modo equals "N".
                    If mTRAB.GetValidaSueldosVigenciaMovimiento(mTRAB.ClaveCompania.Trim(), mPER.TipoNomina.ToString().Trim()) And modo = "N" Then
                        mTRAB.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRAB, mPER.TipoNomina.ToString().Trim())

                        ' The value left in vig_sueldo_diario becomes the whole Total as it
                        ' stands, without being multiplied by Cap1.
                        mCONC("01").Total = mTRAB.vig_sueldo_diario
                    Else

                        mCONC("01").Total = mTRAB.SueldoDiario * mCONC("01").Cap1
                    End If
                End If
            End If
            ' Exento is always zero, so Gravado equals Total. Every concept in this class follows
            ' the same rule.
            mCONC("01").Exento = 0
            mCONC("01").Gravado = mCONC("01").Total - mCONC("01").Exento

            ' PGR1 is accumulated with +=, never reset here. Running this method twice in one
            ' calculation adds the salary twice.
            mCONC("PGR1").Total += mCONC("01").Total


        Catch er As Exception
            ' The exception is shown and swallowed. Fields assigned before the failure keep their
            ' new values, and if the failure happens before the PGR1 step, this amount never
            ' reaches PGR1.
            MessageBox.Show("p_01_SUELDO_ : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets fees concept "01A". A captured Cap1 is taken as the amount; otherwise the worker's full
    ''' monthly salary is used. Either way the amount is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' Inside the inner With, a leading dot refers to mTRABAJADOR, so
                    ' .SueldoMensual is the worker's field. After End With, .Item refers back to
                    ' mCONCEPTOS.
                    If mCONCEPTOS("01A").Capturado Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1
                    Else
                        mCONCEPTOS("01A").Total = .SueldoMensual
                    End If
                    mCONCEPTOS("PGR1").Total += mCONCEPTOS("01A").Total
                End With
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_01A_Honorarios : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured concept "01B" gets a new Total from Cap1. When it is not captured, whatever
    ''' Total already holds is still added to PGR1 and marked fully taxable.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If mCONCEPTOS("01B").Capturado Then
                    mCONCEPTOS("01B").Total = mCONCEPTOS("01B").Cap1
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes seventh-day pay, concept "02". Unlike the salary concepts, its Total is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02")
                If .Capturado Then
                    ' The first nonzero of Cap1, Cap2 and Cap3, checked in that order, decides the
                    ' result. Cap1 is a day count and the other two are amounts used as entered.
                    ' When all are zero, Total is 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' The captured days are added on top of the DNOM value set by p_01_Sueldo.
                        ' SEPD.Total is replaced with the same count. For example, 15 salary days
                        ' plus 1 seventh day leave DNOM at 16.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1

                    ElseIf .Cap2 <> 0 Then

                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else


                    ' The PagoVigencia setting chooses which SEPD field holds the day count: Cap1
                    ' when it is "NO", Total for any other value. With 1 day and SueldoDiario =
                    ' 300, Total becomes 300.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02_SeptimoDia : " & er.Message)
        End Try
    End Function



    ''' <summary>
    ''' Deducts unjustified absences using the pattern shared by the absence, disability and leave
    ''' methods below. Cap1 days are valued at the daily salary with a negative sign. A captured day
    ''' count is also written back into the DIASF counter, so later consumers see the captured days.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'Faltas Injustificadas
        Try

            With mCONCEPTOS("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' The -1 makes the amount a deduction. For example, 2 days at SueldoDiario
                        ' = 300 give Total = -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Captured Cap2 or Cap3 amounts are used with the sign they were entered with;
                    ' no -1 is applied to them.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the DIASF counter supplies the days and is copied into
                    ' Cap1, so the concept shows the day count it was valued with.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, using the DINCAP counter for disability days.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02B_IncapEG : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern, using the DIASM counter. The captured day count replaces
    ''' DIASM.Total.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern, using the DIAST counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02D_IncapRT : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern, using the DIASO counter for the day count.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        'se ocultan las percepciones de los permisos d solidarios
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'se ocultan las percepciones de los permisos d solidarios
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern, using the DIASP counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern, using the DIASR counter. Cap1 is still multiplied by the full daily
    ''' salary.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02G_Retardos : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern, using the DIASS counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02H_Suspendido : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same day-count pattern with the DIASC counter, but the Total stays positive. For
    ''' example, 2 days at 300 give 600 instead of -600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario 'NOTA: los permisos con goce no se descuentan
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario 'NOTA: los permisos con goce no se descuentan
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Differs from the other leave methods when captured. Cap1 is taken as a ready amount, not a
    ''' day count, Cap2 and Cap3 are ignored, and DPXP is not updated. When not captured, DPXP days
    ''' times the daily salary give a positive Total.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario 'NOTA: los permisos con goce no se descuentan
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same negative day-count pattern as p_02A_FaltaInjust, using the DIASX counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch er As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & er.Message)
        End Try
    End Function
    ''' <summary>
    ''' Commissions do not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes Total.
    ''' If all three are zero, Total keeps its previous value, and that value is still added to
    ''' PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch er As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Values extra quarters, concept "04", at the rate gPARAMS02.CuartosExtras. A captured concept
    ''' is valued from its own fields; otherwise the quarters are fetched for the period through
    ''' CLS_CALCULO. The result is added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Dim lCuartos As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim r As DataRow
                        Dim ldbl_Importe As Double
                        Dim lint_Cuartos As Integer
                        ' Resetting Total first means a missing query result leaves the concept at
                        ' zero instead of a value from an earlier run.
                        mCONCEPTOS("04").Total = 0

                        If mCONCEPTOS("04").Capturado Then
                            ' Captured Cap1 is a count of quarters and Cap2 an extra amount. For
                            ' example, 3 quarters at a rate of 50 plus Cap2 = 20 give Total = 170.
                            mCONCEPTOS("04").Total = mCONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS("04").Total += mCONCEPTOS("04").Cap2
                        Else
                            ' The With blocks are nested, so .FechaInicial and .FechaFinal resolve
                            ' to mPERIODO, the innermost With. The form key is upper-cased and
                            ' trimmed before it is passed.
                            lCuartos = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim())

                            If lCuartos IsNot Nothing Then
                                ' Only the first row is read. With no rows the locals keep their
                                ' default of 0, so Cap1 and Total become 0. A Nothing table leaves
                                ' Cap1 unchanged and Total at the zero set above.
                                If lCuartos.Rows.Count > 0 Then
                                    r = lCuartos.Rows(0)
                                    ' Null database values are read as 0, so a row with missing
                                    ' figures yields no quarters and no amount.
                                    ldbl_Importe = CDbl(IIf(Not IsDBNull(r("COSTO_TOTAL")), r("COSTO_TOTAL"), 0))
                                    lint_Cuartos = CInt(IIf(Not IsDBNull(r("TOTAL_CUARTOS")), r("TOTAL_CUARTOS"), 0))
                                End If
                                mCONCEPTOS("04").Cap1 = lint_Cuartos
                                mCONCEPTOS("04").Total = ldbl_Importe
                            End If
                        End If

                        ' The total is accumulated into PGR1 even when it is zero. As with the
                        ' other PGR1 contributors, each call adds once more.
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("04").Total
                        mCONCEPTOS("04").Exento = 0
                        mCONCEPTOS("04").Gravado = mCONCEPTOS("04").Total - mCONCEPTOS("04").Exento

                    End With
                End With
            End With
        Catch er As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & er.Message)
        End Try

    End Function


End Class
