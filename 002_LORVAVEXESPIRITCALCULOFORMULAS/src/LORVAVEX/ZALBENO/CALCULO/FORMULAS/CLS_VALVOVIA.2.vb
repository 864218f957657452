' Computes payroll amounts for leave, lateness, suspension, commission, extra-quarter,
' pending-day, piecework, job-levelling and pantry concepts. Each concept is an item in the
' concept collection, keyed by a short code. Every method reads its item's capture fields Cap1,
' Cap2 and Cap3 and writes Total; in most methods it then sets Exento to zero unconditionally, so
' Gravado equals Total. Most 02 concepts share a day-count item with other code, writing it when
' Cap1 was captured and reading it back otherwise. The non-R methods for concepts 03, 04, 06, 07
' and 08 also add their Total into the PGR1 item, so PGR1 must already be set and each of them
' should run once per pass.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.DATOS.DAT_PRESTAMOS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_VALVOVIA : Implements I_FORMULARIO

        'Falta de Mes	02	Permisos	02F		Permiso sin sueldo
        'Retardos	02	Permisos	02G				Retardos
        'Suspendido	02	Permisos	02H				Suspendido
        'Permiso con Sueldo	02	Permisos	02I		Dias completos
        'Paternidad	02	Permisos	02P				Permiso por Paternidad
        'Descanso por Enfermedad	02	Permisos	02J				Permiso descanso por Vacaciones

        Public Function p_02F_R_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Works on the 02FR item. When the item was captured, the first nonzero of Cap1, Cap2
            ' and Cap3 decides the result. Cap1 is a day count that is copied into DIASPR and
            ' charged as a negative amount of daily wage. Cap2 or Cap3 is taken as a finished
            ' amount, with its sign as entered. Example: SueldoDiario 400 and Cap1 2 give DIASPR 2
            ' and Total -800; Cap1 0 and Cap2 -150 give Total -150.
            Try
                ' The With block resolves the 02FR item once, so every dotted member below refers
                ' to that one item; the DIASPR lookups inside it reach a separate item.
                With mCONCEPTOS("02FR")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' Writing DIASPR here lets the uncaptured branch, and other code
                            ' reading that item, see the captured day count.
                            mCONCEPTOS("DIASPR").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    ' A captured item with all three capture fields at zero clears
                                    ' Total, so no earlier value survives.
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' When nothing was captured, the day count flows the other way, from
                        ' DIASPR into Cap1. Cap1 then mirrors the count actually used, and Total
                        ' is that count times the daily wage, negated; a DIASPR of zero gives
                        ' zero.
                        .Cap1 = mCONCEPTOS("DIASPR").Total
                        .Total = mCONCEPTOS("DIASPR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    ' No part of this deduction is exempt, so Gravado equals Total, including its
                    ' negative sign.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                ' Like every method here, a failure is reported in a message box and then
                ' swallowed instead of raised. The item can be left with whatever fields were
                ' already assigned before the failing statement.
                MessageBox.Show("p_02F_R_PermisoSSueldo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as the 02FR method, applied to the 02G item with DIASR as its day counter.
        ''' The difference is that Cap2 is read as hours: the daily wage divided by 8, times Cap2,
        ''' negated. Example: SueldoDiario 400 and Cap2 3 give 400 / 8 = 50, times 3 = 150, so Total
        ''' is -150.
        ''' </summary>
        Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02G")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS("DIASR").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                ' Division and multiplication run left to right, so the daily wage
                                ' is divided by 8 before Cap2 scales it.
                                .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap2 * -1
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' An uncaptured item reads DIASR as whole days, so this branch never
                        ' applies the divide-by-8 hourly rate.
                        .Cap1 = mCONCEPTOS("DIASR").Total
                        .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02G_Retardos : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Counterpart of the 02G method for the 02GR item. It keeps its own day counter, DIASRR,
        ''' so the two lateness concepts do not overwrite each other's counts.
        ''' </summary>
        Public Function p_02G_R_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02GR")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS("DIASRR").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                ' Same hourly rule as 02G: for example, SueldoDiario 320 and Cap2
                                ' 2 give 320 / 8 × 2 = 80, so Total is -80.
                                .Total = mTRABAJADOR.SueldoDiario / 8 * .Cap2 * -1
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' With nothing captured, Cap1 is refreshed from DIASRR so that it shows
                        ' the count behind Total.
                        .Cap1 = mCONCEPTOS("DIASRR").Total
                        .Total = mCONCEPTOS("DIASRR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02G_R_Retardos : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Suspension applies the 02FR rules to the 02H item. Captured days go to DIASS and are
        ''' deducted at the daily wage, and Cap2 or Cap3 pass through as amounts. An uncaptured item
        ''' takes its days from DIASS.
        ''' </summary>
        Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02H")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS("DIASS").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    ' Clearing Total here keeps a captured item with no values
                                    ' from carrying over an older amount.
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        .Cap1 = mCONCEPTOS("DIASS").Total
                        .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02H_Suspendido : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The 02HR counterpart uses DIASSR for its days, so it can hold a count separate from 02H.
        ''' </summary>
        Public Function p_02H_R_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02HR")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS("DIASSR").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' DIASSR drives both Cap1 and Total here, so a change to DIASSR made
                        ' before this call decides the deduction.
                        .Cap1 = mCONCEPTOS("DIASSR").Total
                        .Total = mCONCEPTOS("DIASSR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02H_R_Suspendido : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Paid leave on the 02I item uses the same branches but without the minus sign, so days
        ''' produce a positive amount. Example: SueldoDiario 400 and Cap1 3 give DIASC 3 and Total
        ''' 1200.
        ''' </summary>
        Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02I")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS("DIASC").Total = .Cap1
                            ' Positive here, unlike the permit, lateness, suspension and rest
                            ' methods, which multiply by -1.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        .Cap1 = mCONCEPTOS("DIASC").Total
                        ' An uncaptured item pays DIASC days at the daily wage, positive; a DIASC
                        ' of zero gives zero.
                        .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The 02IR counterpart, with DIASCR as its day counter and the same positive sign.
        ''' </summary>
        Public Function p_02I_R_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02IR")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS("DIASCR").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        .Cap1 = mCONCEPTOS("DIASCR").Total
                        .Total = mCONCEPTOS("DIASCR").Total * mTRABAJADOR.SueldoDiario
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02I_R_PermisoCSueldo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Paternity on the 02P item differs from the other 02 concepts. A captured Cap1 is taken
        ''' as the amount itself, not as days, and Cap2 and Cap3 are ignored. This method only reads
        ''' DPXP and never writes it. Example: a captured Cap1 of 1500 gives Total 1500; an
        ''' uncaptured item with DPXP 5 and SueldoDiario 400 gives Cap1 5 and Total 2000.
        ''' </summary>
        Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02P")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            ' A captured item with Cap1 at zero ends at zero, even if Cap2 or Cap3
                            ' hold values.
                            .Total = 0
                        End If
                    Else
                        ' Cap1 is overwritten from DPXP, so a value typed into Cap1 on an
                        ' uncaptured item does not last.
                        .Cap1 = mCONCEPTOS("DPXP").Total
                        .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The 02PR counterpart, with DPXPR as its source of days when nothing was captured.
        ''' </summary>
        Public Function p_02P_R_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS("02PR")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    Else
                        .Cap1 = mCONCEPTOS("DPXPR").Total
                        .Total = mCONCEPTOS("DPXPR").Total * mTRABAJADOR.SueldoDiario
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02P_R_PermisoPaternidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Rest on the 02J item follows the deducting pattern, with DIASX as the day counter.
        ''' Captured days are written to DIASX and charged negatively at the daily wage. Example:
        ''' Cap1 2 at SueldoDiario 400 gives Total -800.
        ''' </summary>
        Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            Try
                With mCONCEPTOS("02J")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            mCONCEPTOS("DIASX").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else
                        .Cap1 = mCONCEPTOS("DIASX").Total
                        ' Without a capture, DIASX supplies both Cap1 and the days deducted.
                        .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
            End Try

        End Function

        Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' Commission on item 03 ignores Capturado and takes the first nonzero of Cap1, Cap2
            ' and Cap3 as the amount. When all three are zero, Total is not reassigned and keeps
            ' the value it had on entry. The resulting Total is then added into PGR1, which
            ' gathers several concepts, so each call adds again.
            Try
                With mCONCEPTOS
                    If .Item("03").Cap1 <> 0 Then
                        .Item("03").Total = .Item("03").Cap1
                    Else
                        If .Item("03").Cap2 <> 0 Then
                            .Item("03").Total = .Item("03").Cap2
                        Else
                            If .Item("03").Cap3 <> 0 Then
                                .Item("03").Total = .Item("03").Cap3
                            End If
                        End If
                    End If

                    'Importes
                    .Item("PGR1").Total += .Item("03").Total

                    .Item("03").Exento = 0
                    .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
            End Try
        End Function

        Public Function p_03_R_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' Picks the amount for 03R the same way, including keeping the prior Total when all
            ' capture fields are zero, but does not add the result to PGR1.
            Try
                With mCONCEPTOS
                    If .Item("03R").Cap1 <> 0 Then
                        .Item("03R").Total = .Item("03R").Cap1
                    Else
                        If .Item("03R").Cap2 <> 0 Then
                            .Item("03R").Total = .Item("03R").Cap2
                        Else
                            If .Item("03R").Cap3 <> 0 Then
                                .Item("03R").Total = .Item("03R").Cap3
                            End If
                        End If
                    End If

                    .Item("03R").Exento = 0
                    .Item("03R").Gravado = .Item("03R").Total - .Item("03R").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_03_R_Comisiones : " & ex.Message)
            End Try
        End Function

        Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' On a captured 04 item, Cap1 counts units priced at the global
            ' gPARAMS02.CuartosExtras, and Cap2 is an amount added on top. Example: Cap1 2,
            ' CuartosExtras 150 and Cap2 50 give 2 × 150 = 300, plus 50 = 350. An uncaptured item
            ' keeps its existing Total and still adds it to PGR1.
            Try
                With mCONCEPTOS
                    If .Item("04").Capturado Then
                        If .Item("04").Cap1 <> 0 Then
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                        End If

                        ' Cap2 is added even when Cap1 is zero. In that case Total is not cleared
                        ' first, so Cap2 lands on top of whatever Total already held.
                        .Item("04").Total += .Item("04").Cap2
                    End If

                    'Importes
                    .Item("PGR1").Total += .Item("04").Total

                    .Item("04").Exento = 0
                    .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
            End Try
        End Function

        Public Function p_04_R_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' The 04R counterpart prices units the same way but leaves PGR1 untouched.
            Try
                With mCONCEPTOS
                    If .Item("04R").Capturado Then
                        If .Item("04R").Cap1 <> 0 Then
                            .Item("04R").Total = .Item("04R").Cap1 * gPARAMS02.CuartosExtras
                        End If

                        .Item("04R").Total += .Item("04R").Cap2
                    End If

                    .Item("04R").Exento = 0
                    .Item("04R").Gravado = .Item("04R").Total - .Item("04R").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_04_R_CuartosExtras : " & ex.Message)
            End Try
        End Function

        Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Pending days come from DPEND. Its Total is cleared first. Then, only if DPEND was
            ' captured with a nonzero Cap1, that count becomes DPEND's Total, is mirrored into
            ' Cap1 of item 05, and is paid at the daily wage on 05. Example: DPEND Cap1 2 and
            ' SueldoDiario 400 give DPEND Total 2 and an 05 Total of 800.
            Try
                With mCONCEPTOS
                    Dim mPERIODOACTUAL = mPERIODO
                    ' Resetting DPEND first means an uncaptured or zero entry leaves DPEND at
                    ' zero. Item 05 is not cleared here and keeps any Total it already had.
                    .Item("DPEND").Total = 0
                    If .Item("DPEND").Capturado Then
                        If .Item("DPEND").Cap1 <> 0 Then
                            .Item("DPEND").Total = .Item("DPEND").Cap1
                            .Item("05").Cap1 = .Item("DPEND").Total

                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                    ' Exento and Gravado are set only for a nonzero 05 Total; at zero, both keep
                    ' their earlier values.
                    If .Item("05").Total <> 0 Then

                        .Item("05").Exento = 0
                        .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
            End Try
        End Function

        Public Function p_05_R_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' The 05R counterpart reads DPENDR. Unlike the 05 method, it sets Exento and Gravado
            ' on 05R whatever its Total.
            Try
                With mCONCEPTOS
                    Dim mPERIODOACTUAL = mPERIODO
                    .Item("DPENDR").Total = 0
                    If .Item("DPENDR").Capturado Then
                        If .Item("DPENDR").Cap1 <> 0 Then
                            .Item("DPENDR").Total = .Item("DPENDR").Cap1
                            .Item("05R").Cap1 = .Item("DPENDR").Total

                            .Item("05R").Total = .Item("DPENDR").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If


                    .Item("05R").Exento = 0
                    .Item("05R").Gravado = .Item("05R").Total - .Item("05R").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_05_R_DiasPendientes : " & ex.Message)
            End Try

        End Function

        Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Piecework on item 06 uses the same first-nonzero choice as commissions and ignores
            ' Capturado. The result is added into PGR1. With all capture fields zero, Total keeps
            ' its prior value, and that value is still added.
            Try
                With mCONCEPTOS
                    If .Item("06").Cap1 <> 0 Then
                        .Item("06").Total = .Item("06").Cap1
                    Else
                        If .Item("06").Cap2 <> 0 Then
                            .Item("06").Total = .Item("06").Cap2
                        Else
                            If .Item("06").Cap3 <> 0 Then
                                .Item("06").Total = .Item("06").Cap3
                            End If
                        End If
                    End If


                    'Importes
                    .Item("PGR1").Total += .Item("06").Total

                    .Item("06").Exento = 0
                    .Item("06").Gravado = .Item("06").Total - .Item("06").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
            End Try
        End Function

        Public Function p_06_R_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' The 06R counterpart copies Cap1 into Total only when the item was captured. Cap2 and
            ' Cap3 play no part, and PGR1 is left alone.
            Try
                With mCONCEPTOS
                    If .Item("06R").Capturado Then
                        .Item("06R").Total = .Item("06R").Cap1
                    End If

                    .Item("06R").Exento = 0
                    .Item("06R").Gravado = .Item("06R").Total - .Item("06R").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_06_R_Destajos : " & ex.Message)
            End Try
        End Function

        Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' On a captured 07 item, Cap1 is a day count paid at the daily wage and Cap2 is an
            ' added amount. Example: Cap1 3, SueldoDiario 400 and Cap2 200 give 3 × 400 + 200 =
            ' 1400. The Total, captured or not, is then added to PGR1.
            Try
                With mCONCEPTOS
                    If .Item("07").Capturado Then
                        ' Multiplication binds tighter than addition, so only Cap1 is scaled by
                        ' the wage.
                        .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                    End If

                    'Importes
                    .Item("PGR1").Total += .Item("07").Total

                    .Item("07").Exento = 0
                    .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
            End Try

        End Function


        Public Function p_07_R_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' Same formula on 07R, without touching PGR1; an uncaptured 07R keeps its existing
            ' Total.
            Try
                With mCONCEPTOS
                    If .Item("07R").Capturado Then
                        .Item("07R").Total = .Item("07R").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07R").Cap2
                    End If

                    .Item("07R").Exento = 0
                    .Item("07R").Gravado = .Item("07R").Total - .Item("07R").Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_07_R_NivelacionPuesto : " & ex.Message)
            End Try
        End Function

        Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

            ' On a captured 08 item, each unit of Cap1 is worth twice the daily wage, and Cap2 is
            ' added as a fixed amount. Example: Cap1 1, SueldoDiario 400 and Cap2 100 give 1 × 800
            ' + 100 = 900, which is then added to PGR1.
            Try
                With mCONCEPTOS
                    If .Item("08").Capturado Then
                        ' The parentheses double the wage before Cap1 multiplies it; Cap2 is added
                        ' afterwards and is not doubled.
                        .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                    End If

                    'Importes
                    .Item("PGR1").Total += .Item("08").Total

                    .Item("08").Exento = 0
                    .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
            End Try

        End Function


    End Class

End Namespace
