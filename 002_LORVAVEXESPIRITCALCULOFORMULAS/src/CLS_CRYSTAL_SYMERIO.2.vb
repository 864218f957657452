' Computes payroll earnings concepts for one worker and period, reading captured inputs
' (Capturado, Cap1, Cap2, Cap3) and day counters from a concept collection keyed by code, setting
' each concept's Total and splitting it into Exento and Gravado. Most functions also add into
' shared accumulator concepts such as PGR1, EXEN, EX10 and EX19 with +=, so each extra call in the
' same calculation adds again. Call order matters: 10C reads the Exento already set on 10, 17 and
' 18, and 20A writes the factor and Capturado flag on concept 21. Each function catches its own
' errors and shows them in a message box, keeping whatever it had already written, and returns
' Nothing.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO

#Region "FUNCIONES PARA CONCEPTOS DE PERCEPCIONES"

    ''' <summary>
    ''' Fixed overtime, computed only when captured: Total is Cap1 hours times an hourly rate of one
    ''' seventh of SueldoDiario, doubled. For example, Cap1 = 3 and SueldoDiario = 700 give 3 × 100
    ''' × 2 = 600. When not captured, Total, Exento, Gravado and the accumulators are left
    ''' untouched.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS_("10C").Capturado = True Then
                        'Multiplica las 7 primeras horas 
                        mCONCEPTOS_("10C").Total = mCONCEPTOS_("10C").Cap1 * (.SueldoDiario / 7) * 2
                        'Resetea los calculos exentos y gravados
                        mCONCEPTOS_("10C").Exento = 0
                        mCONCEPTOS_("10C").Gravado = 0

                        ' The exempt ceiling is five times the minimum wage. With SM = 250 the
                        ' ceiling is 1250.
                        Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim mLimite As Double = SM * 5

                        If mCONCEPTOS_("10C").Total <> 0 Then
                            ' A worker earning no more than the minimum wage has the whole amount
                            ' exempt, whatever its size.
                            If .SueldoDiario <= SM Then
                                mCONCEPTOS_("10C").Exento = mCONCEPTOS_("10C").Total
                                mCONCEPTOS_("10C").Gravado = 0
                            Else
                                'calculo exento
                                If mCONCEPTOS_("10C").Total / 2 <= mLimite Then
                                    ' Half the total is exempt up to the ceiling. With ceiling
                                    ' 1250, Total 600 gives 300 exempt and 300 taxable, while
                                    ' Total 3000 has a half of 1500, above the ceiling, so 1250 is
                                    ' exempt and 1750 taxable.
                                    mCONCEPTOS_("10C").Exento = mCONCEPTOS_("10C").Total / 2
                                    mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total / 2
                                Else
                                    mCONCEPTOS_("10C").Exento = mLimite
                                    mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total - mLimite
                                End If

                                ' If the exemptions already given to concepts 10, 17 and 18 add up
                                ' to more than the ceiling, this concept becomes fully taxable.
                                ' Those concepts must already be computed for this period, or
                                ' stale values decide the outcome.
                                Dim mLimite2 As Double = mCONCEPTOS_("10").Exento + mCONCEPTOS_("17").Exento + mCONCEPTOS_("18").Exento
                                If mLimite2 > mLimite Then
                                    mCONCEPTOS_("10C").Exento = 0
                                    mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total
                                End If

                            End If

                            ' Adds to the running exempt totals, so Exento must be final before
                            ' this point.
                            mCONCEPTOS_("EX10").Total += mCONCEPTOS_("10C").Exento
                            mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("10C").Exento
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured amount in Cap1 becomes the Total. If not captured, the existing Total is kept and
    ''' still added to PGR1. The concept is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS_("12").Capturado = True Then
                    mCONCEPTOS_("12").Total = mCONCEPTOS_("12").Cap1
                End If

                mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("12").Total
                mCONCEPTOS_("12").Exento = 0
                mCONCEPTOS_("12").Gravado = mCONCEPTOS_("12").Total - mCONCEPTOS_("12").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation, limited to company keys 001 to 005. For any other company Total is
    ''' forced to zero and Exento and Gravado keep their previous values. A captured nonzero Cap1 is
    ''' paid as is. A captured zero with Cap3 = 1, or no capture at all, leads to a computed amount.
    ''' Any other captured zero yields zero.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mLIMITE As Double = 0
        Dim mCIENTO_VEINTISEIS As Double = 0
        Dim mCONTINUAR As Boolean = False

        Try

            With mPERIODO
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mSUELDODIARIO As Double
                Dim mDIASPAGO As Double
                Dim mTASA As Double = gPARAMS02.SalarioMinimoDf
                Dim mDias As Integer = .Dias
                Dim mVALOR As Double = 0
                Dim mFACTOR As String
                ' Total is cleared first, so any path that ends without assigning it leaves zero.
                mCONCEPTOS_("13").Total = mVALOR
                If mTRABAJADOR_.ClaveCompania.Trim = "001" Or mTRABAJADOR_.ClaveCompania.Trim = "002" Or mTRABAJADOR_.ClaveCompania.Trim = "003" Or mTRABAJADOR_.ClaveCompania.Trim = "004" Or mTRABAJADOR_.ClaveCompania.Trim = "005" Then

                    If mCONCEPTOS("13").Capturado = True Then
                        If mCONCEPTOS("13").Cap1 <> 0 Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            mVALOR = mCONCEPTOS("13").Total
                        Else
                            ' Cap3 = 1 lets a captured entry with no amount fall through to the
                            ' computed amount instead of paying zero.
                            If mCONCEPTOS("13").Cap3 = 1 Then  'PARA EVITAR LA DUPLICIDAD DE PAGOS
                                mCONTINUAR = True
                            Else
                                mVALOR = 0
                                mCONCEPTOS("13").Total = mVALOR
                            End If
                        End If
                    Else
                        mCONTINUAR = True
                    End If

                    If mCONTINUAR = True Then

                        ' The worker's extra-data row is found by trimmed Clave. Only the first
                        ' match is used, and a missing row or a DBNull flag means no compensation
                        ' is computed.
                        Dim lstDatos() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim & "'")
                        Dim vCOMP_EJECUTIVA As Boolean = False
                        If lstDatos.Length > 0 Then
                            vCOMP_EJECUTIVA = IIf(Not IsDBNull(lstDatos(0)("COMP_EJECUTIVA")), lstDatos(0)("COMP_EJECUTIVA"), False)
                        End If

                        If vCOMP_EJECUTIVA = True Then
                            ' The key is matched as a whole comma-separated entry of the parameter
                            ' text. Returning here leaves Total at zero and Exento and
                            ' Gravado as they were.
                            If mTRABAJADOR_.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR_.ClaveDepartamento.Trim & ",") <> 0 Then Return Nothing

                            If mTRABAJADOR_.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR_.ClavePuesto.Trim & ",") <> 0 Then Return Nothing

                            mDIASPAGO = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total

                            ' Paid days are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, clamped to
                            ' zero below. With DVIG 15, DAUS 1 and the rest zero, the result is 14
                            ' days.
                            mCIENTO_VEINTISEIS = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total
                            mLIMITE = mCONCEPTOS("DAUS").Total
                            mDIASPAGO = mCONCEPTOS("DVIG").Total + mCIENTO_VEINTISEIS - mLIMITE
                            mDIASPAGO += mCONCEPTOS("DIASO").Total

                            If mDIASPAGO <= 0 Then mDIASPAGO = 0.0#

                            Dim mPORCENTAJE As Double = 0.13
                            ' The cap works out to mTASA × 1.3 per paid day, and the amount is 13
                            ' % of the daily wage per day. With mTASA = 200, 15 days and
                            ' SueldoDiario = 2500, the amount is 4875, above the cap of 3900, so
                            ' 3900 is paid and also stored in Cap2.
                            Dim mCONCEPTO As Double = mTASA * 10 * 30 * 0.13 / 30 * mDIASPAGO
                            mVALOR = mTRABAJADOR_.SueldoDiario * 0.13 * mDIASPAGO

                            If mVALOR > mCONCEPTO Then mVALOR = mCONCEPTO
                            mCONCEPTOS_("13").Cap2 = mVALOR
                            mCONCEPTOS_("13").Total = mVALOR

                        End If
                    End If

                    ' For eligible companies the whole value is taxable, including a fixed
                    ' captured Cap1. The early returns for excluded departments or posts skip this
                    ' step.
                    mCONCEPTOS_("13").Exento = 0
                    mCONCEPTOS_("13").Gravado = mVALOR

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 becomes Total, otherwise the existing Total stands. The Total is added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS_("13A").Capturado = True Then
                    mCONCEPTOS_("13A").Total = mCONCEPTOS_("13A").Cap1
                End If

                mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("13A").Total
                mCONCEPTOS_("13A").Exento = 0
                mCONCEPTOS_("13A").Gravado = mCONCEPTOS_("13A").Total - mCONCEPTOS_("13A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Unlike the neighbouring concepts, this one is driven by Cap1 being nonzero rather than by
    ''' Capturado. A zero Cap1 keeps the previous Total, which is then added to PGR1 and taxed in
    ''' full.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If mCONCEPTOS_("14").Cap1 <> 0 Then
                    mCONCEPTOS_("14").Total = mCONCEPTOS_("14").Cap1
                End If
                mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("14").Total

                mCONCEPTOS_("14").Exento = 0
                mCONCEPTOS_("14").Gravado = mCONCEPTOS_("14").Total - mCONCEPTOS_("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts: Total is Cap1 shifts times twice SueldoDiario, plus the Cap2 amount. Cap1 =
    ''' 2, SueldoDiario = 500 and Cap2 = 100 give 2100. A captured zero Cap1 leaves only Cap2. The
    ''' Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    'TurnoDoble
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    'TurnoDoble
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund concept: when captured, Total is Cap1 days × SueldoDiario, or Cap2 as an amount if
    ''' Cap1 is zero. The whole Total is exempt, and it is not added to PGR1 or EXEN.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado = True Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If

                    End If

                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 sets Total. Cap2 is then added in every case, so when not captured Cap2 stacks
    ''' onto whatever Total already held. The Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS_("16A").Capturado = True Then
                    mCONCEPTOS_("16A").Total = mCONCEPTOS_("16A").Cap1
                End If

                mCONCEPTOS_("16A").Total += mCONCEPTOS_("16A").Cap2
                mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("16A").Total

                mCONCEPTOS_("16A").Exento = 0
                mCONCEPTOS_("16A").Gravado = mCONCEPTOS_("16A").Total - mCONCEPTOS_("16A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as 16A, applied to concept 16B.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS_("16B").Capturado = True Then
                    mCONCEPTOS_("16B").Total = mCONCEPTOS_("16B").Cap1
                End If
                mCONCEPTOS_("16B").Total += mCONCEPTOS_("16B").Cap2

                mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("16B").Total
                mCONCEPTOS_("16B").Exento = 0
                mCONCEPTOS_("16B").Gravado = mCONCEPTOS_("16B").Total - mCONCEPTOS_("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as 16A, applied to concept 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                If mCONCEPTOS_("17B").Capturado = True Then
                    mCONCEPTOS_("17B").Total = mCONCEPTOS_("17B").Cap1
                End If
                mCONCEPTOS_("17B").Total += mCONCEPTOS_("17B").Cap2

                mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("17B").Total
                mCONCEPTOS_("17B").Exento = 0
                mCONCEPTOS_("17B").Gravado = mCONCEPTOS_("17B").Total - mCONCEPTOS_("17B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked holiday pays double: Cap1 days × SueldoDiario × 2, plus Cap2. The full Total, exempt
    ''' part included, goes into PGR1.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim SM As Double
            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                With mPERIODO
                    SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    'FESTIVO NACIONAL = DOBLE PAGO                
                    mCONCEPTOS_("17").Total = mCONCEPTOS_("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS_("17").Cap2
                    mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("17").Total

                    mCONCEPTOS_("17").Exento = 0
                    ' Half the total is exempt, capped at 5 × SM for fewer than two days and at 10
                    ' × SM otherwise. With SM = 250 and SueldoDiario = 1000, Cap1 = 1 gives Total
                    ' 2000 with 1000 exempt. Cap1 = 3 gives Total 6000, half 3000 above 2500, so
                    ' 2500 is exempt and 3500 taxable.
                    If mCONCEPTOS_("17").Cap1 < 2 Then

                        If ((mCONCEPTOS_("17").Total / 2) > (SM * 5)) Then
                            mCONCEPTOS_("17").Exento = SM * 5
                        Else
                            mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total / 2
                        End If

                    Else

                        If ((mCONCEPTOS_("17").Total / 2) > (SM * 10)) Then
                            mCONCEPTOS_("17").Exento = SM * 10
                        Else
                            mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total / 2
                        End If

                    End If

                    ' EX17 is overwritten rather than accumulated, so it always holds only this
                    ' concept's exemption.
                    mCONCEPTOS_("EX17").Total = mCONCEPTOS_("17").Exento
                    mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worked rest day follows the same double-pay and half-exempt rules as concept 17, with caps
    ''' of 5 × SM or 10 × SM and the result written to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SM As Double
            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                With mPERIODO
                    SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    mCONCEPTOS_("18").Total = mCONCEPTOS_("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + mCONCEPTOS_("18").Cap2

                    mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("18").Total

                    mCONCEPTOS_("18").Exento = 0
                    If mCONCEPTOS_("18").Cap1 < 2 Then
                        If ((mCONCEPTOS_("18").Total / 2) > (SM * 5)) Then
                            mCONCEPTOS_("18").Exento = SM * 5
                        Else
                            mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total / 2
                        End If
                    Else
                        If ((mCONCEPTOS_("18").Total / 2) > (SM * 10)) Then
                            mCONCEPTOS_("18").Exento = SM * 10
                        Else
                            mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total / 2
                        End If
                    End If

                    ' EX18 is assigned rather than accumulated.
                    mCONCEPTOS_("EX18").Total = mCONCEPTOS_("18").Exento
                    mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sunday premium, computed only when DVIG − DAUS is nonzero. Cap3 nonzero uses Cap2 Sundays ×
    ''' SueldoDiario × Cap3 as the rate. Otherwise, Cap2 nonzero uses the PrimaDominical parameter,
    ''' and failing that Cap1 does with exclusion checks. Each Sunday exempts up to one minimum
    ''' wage, and only the taxable excess is added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    ' Net days worked in the period. Zero skips every calculation, but EXEN still
                    ' receives EX19.Total at the end.
                    Dim mDIAS As Double = mCONCEPTOS_("DVIG").Total - mCONCEPTOS_("DAUS").Total
                    Dim SM As Double

                    If mDIAS <> 0 Then

                        If mCONCEPTOS_("19").Cap1 <> 0 Or mCONCEPTOS_("19").Cap2 <> 0 Or mCONCEPTOS_("19").Cap3 <> 0 Or mCONCEPTOS_("19").Capturado = True Then
                            If mCONCEPTOS_("19").Cap3 <> 0 Then
                                ' With Cap2 = 2, SueldoDiario = 2000 and Cap3 = 0.25, Total is
                                ' 1000. SM = 250 allows 500 exempt, so Exento is 500, Gravado 500,
                                ' and PGR1 grows by 500. With SueldoDiario = 400, Total is 200 and
                                ' all of it is exempt.
                                mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap2 * mTRABAJADOR.SueldoDiario * mCONCEPTOS_("19").Cap3
                                SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                If mCONCEPTOS_("19").Total > (SM * mCONCEPTOS_("19").Cap2) Then
                                    mCONCEPTOS_("EX19").Total = SM * mCONCEPTOS_("19").Cap2
                                    mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("19").Total - SM * mCONCEPTOS_("19").Cap2
                                    mCONCEPTOS_("19").Exento = SM * mCONCEPTOS_("19").Cap2
                                    mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                                Else
                                    mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                                    mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                                    mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                                End If

                            Else

                                If mCONCEPTOS_("19").Cap2 <> 0 Then
                                    mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    If mCONCEPTOS_("19").Total > (SM * mCONCEPTOS_("19").Cap2) Then
                                        mCONCEPTOS_("EX19").Total = SM * mCONCEPTOS_("19").Cap2
                                        mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("19").Total - SM * mCONCEPTOS_("19").Cap2
                                        mCONCEPTOS_("19").Exento = SM * mCONCEPTOS_("19").Cap2
                                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                                    Else
                                        mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                                        mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                                    End If
                                Else

                                    If mCONCEPTOS_("19").Cap1 <> 0 Then

                                        ' These exclusion lists are searched for the key with a
                                        ' comma on each side, so a key matches only where the
                                        ' parameter text has commas around it. A nonzero InStr
                                        ' position is treated as True.
                                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then Return Nothing
                                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Return Nothing
                                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Return Nothing
                                        ' Workers with Sunday as either rest day get no premium.
                                        ' This return, like the three above, also skips the EXEN
                                        ' update.
                                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Return Nothing

                                        mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                        SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        If mCONCEPTOS_("19").Total > (SM * mCONCEPTOS_("19").Cap1) Then
                                            mCONCEPTOS_("EX19").Total = SM * mCONCEPTOS_("19").Cap1
                                            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("19").Total - SM * mCONCEPTOS_("19").Cap1
                                            mCONCEPTOS_("19").Exento = SM * mCONCEPTOS_("19").Cap1
                                            mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                                        Else
                                            mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                                            mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                                            mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                                        End If

                                    End If
                                End If

                            End If

                        End If
                    End If

                    ' EX19 is not cleared in this function, so when no branch assigns it, the
                    ' value it already held is added to EXEN.
                    mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("EX19").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay. A captured Cap1 pays that many days at SueldoDiario and copies the day count
    ''' into DVAC.Cap1, while a captured zero Cap1 pays Cap2 as an amount. Without a capture, the
    ''' DVAC balance in days is paid and recorded in Cap1. If that balance is not positive, Total
    ''' keeps its prior value. The Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim vCadena As String = ""
                Dim mLIMITE As Integer = 0

                If mCONCEPTOS_("20").Capturado = True Then

                    If mCONCEPTOS_("20").Cap1 <> 0 Then

                        mCONCEPTOS_("20").Total = mCONCEPTOS_("20").Cap1 * .SueldoDiario
                        mCONCEPTOS_("DVAC").Cap1 = mCONCEPTOS_("20").Cap1

                    Else
                        mCONCEPTOS_("20").Total = mCONCEPTOS_("20").Cap2
                    End If
                Else
                    'Toma el valor del saldo 
                    If mCONCEPTOS_("DVAC").Total > 0 Then
                        mCONCEPTOS_("20").Total = .SueldoDiario * mCONCEPTOS_("DVAC").Total
                        mCONCEPTOS_("20").Cap1 = mCONCEPTOS_("DVAC").Total
                    End If
                End If

                mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("20").Total

                mCONCEPTOS_("20").Exento = 0
                mCONCEPTOS_("20").Gravado = mCONCEPTOS_("20").Total - mCONCEPTOS_("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation accrual. The factor is the table's vacation days divided by 365,
    ''' applied to the nomina days plus pending days, plus one possible extra day, at SueldoDiario.
    ''' For example, 12 days gives about 0.032877, and with 15 + 0 + 1 = 16 days at 500 the Total is
    ''' about 263.01. The amount is fully taxable.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            With mPERIODO

                ' Number of days in the month where the period starts, used only to detect 31-day
                ' months.
                Dim mDIAS As Integer = DateTime.DaysInMonth(VB.Year(.FechaInicial), VB.Month(.FechaInicial))

                Dim mINGRESOS As Integer = 0

                Dim vINTEGRA As Integer = 0

                ' One extra day is added only when all of these hold: a 31-day month, a category
                ' starting with Q, the month-end period, a worker type starting with C, and the
                ' PagoConfianza parameter enabled.
                If mDIAS = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    mINGRESOS = 1
                End If


                ' Completed years up to the period end are counted. The result
                ' is then offset by one to match the table rows.
                Dim vAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The row is matched by worker type and seniority. No matching row leaves the
                ' factor at zero, which makes Total zero.
                Dim lstDatosFACTOR() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vAntiguedad & "'")
                Dim vDiasVac As Integer = 0
                Dim vPorcentjaeP As Double = 0
                Dim vFactor As Double = 0

                If lstDatosFACTOR.Length > 0 Then
                    vDiasVac = lstDatosFACTOR(0).Item("dias_vacaciones")
                    vPorcentjaeP = lstDatosFACTOR(0).Item("porcentaje_prima")
                    vFactor = vDiasVac / 365
                End If

                ' The same factor is written to concept 21 and it is marked captured, so concept
                ' 21 reads a captured factor after this call.
                mCONCEPTOS_("21").Cap1 = vFactor
                mCONCEPTOS_("21").Capturado = True
                mCONCEPTOS_("20A").Cap1 = vFactor
                mCONCEPTOS_("20A").Total = vFactor * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total + mINGRESOS) * mTRABAJADOR_.SueldoDiario
                mCONCEPTOS_("20A").Exento = 0
                mCONCEPTOS_("20A").Gravado = mCONCEPTOS_("20A").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function

#End Region

End Class
