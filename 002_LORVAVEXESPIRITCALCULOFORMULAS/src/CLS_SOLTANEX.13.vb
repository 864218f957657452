' Computes one worker's payroll concepts for a period: vacation, worked, absence, special-leave,
' rest and incapacity days, the absence deductions in concepts 02A to 02J, the concept 49 sum, and
' the employer provisions PIMSP, PINFP, PROAG and AGUI. Each function takes the worker, the period
' and a concept collection indexed by key, writes its results into the Total (and sometimes Cap1,
' Exento or Gravado) of those items, and returns no value. Several day methods let a captured Cap1
' replace the computed figure. All of them share the global gPARAMS02 parameters and global
' DataTables. The provision methods read DAUS, SEPD, DNOM, DVAC and other day totals, so they see
' whatever the day methods, including c_SEPD_SeptimoDia's rewrite of DAUS, have stored before they
' run; exceptions are shown in a message box, not rethrown.
Imports System.Data.OleDb
Imports MINETRA


Partial Public Class CLS_SOLTANEX
        Implements I_FORMULARIO

        '45 PREVISION SOCIAL
        '45
        Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Concept 49 gathers every type P concept whose key is listed in
            ' gPARAMS02.ConceptosPrevisionSocial, and EX49 is then built from that sum plus the
            ' exempt part of concept 45.
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            'TOTAL PERCEPCIONES NORMALES Y PENDIENTES
                            Dim mTOTAL_DIAS As Integer = .Item("DNOM").Total + .Item("DPEND").Total

                            'UMA O SMG
                            Dim mSALARIO_BASE As Double = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim mTOTAL As Double = mSALARIO_BASE * mTOTAL_DIAS

                            'Se trunca el total a 0 decimales
                            mTOTAL = Convert.ToDouble(Decimal.Truncate(mTOTAL))

                            ' Every concept in the collection is checked, and each matching one
                            ' contributes its Total as it stands at the moment the loop reaches
                            ' it.
                            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                                ' The key is searched with a comma on both sides in
                                ' ConceptosPrevisionSocial, also wrapped in commas with its blanks
                                ' removed, so only a whole key matches, the last one included.
                                Dim ConceptoBuscado As String = mCONCEPTO.Clave.Trim & ","
                                ' InStr gives the 1-based match position or 0, and And with the
                                ' Boolean type test works bitwise against -1 or 0, so the If holds
                                ' only when the key is found and the type is P. Example: list "01,
                                ' 05" becomes ",01,05,"; key "05" searches ",05," and matches,
                                ' while key "5" searches ",5," and does not.
                                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & ConceptoBuscado) And mCONCEPTO.TipoConcepto.Trim = "P") Then
                                    ' Adds onto the Total that 49 already holds rather than
                                    ' starting from zero, so 49's value before the call is carried
                                    ' into the result.
                                    .Item("49").Total += mCONCEPTO.Total
                                End If
                            Next
                            ' EX49 reads concept 45's Exento, so 45 needs its Exento set before
                            ' this runs for the figure to include it.
                            .Item("EX49").Total = .Item("49").Total + .Item("45").Exento
                        End With
                    End With
                End With
            Catch ex As Exception
                ' Any exception is shown and swallowed, and concepts updated before the failure
                ' keep their new values.
                MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' DVAC days come from the capture when DVAC is captured, and otherwise from the worker's
        ''' DiasVacaciones. In the zero-capture case and the non-positive case, DVAC.Total is left
        ''' as it was.
        ''' </summary>
        Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Dim mDIAS_ANUALES_VACACIONES As Integer = 0
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS

                            ' A capture with Cap1 = 0 exits without touching Total, so a zero
                            ' capture does not clear an earlier value.
                            If (.Item("DVAC").Capturado = True) Then
                                If .Item("DVAC").Cap1 = 0 Then Exit Function
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                                Exit Function
                            End If
                            'DIAS CALENDARIO PARA CALCULAR DIAS DE VACACIONES
                            Dim mDiasVacaciones As Integer = mTRABAJADOR.DiasVacaciones

                            ' Zero or negative vacation days leave DVAC.Total unchanged.
                            If (mDiasVacaciones > 0) Then
                                .Item("DVAC").Total = mDiasVacaciones
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' DVIG is the worker's DiasTrabajados less the days counted elsewhere. It is capped for
        ''' S-category periods, then reduced or replaced by non-affecting absences when
        ''' gPARAMS02.PagoVigencia is NO, and finally floored at zero.
        ''' </summary>
        Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim mDIAS_TRABAJADOS As Double = 0
            Dim mDIAS_NO_AFECTA As Double = 0
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' A captured DVIG takes Cap1 as is, skipping the cap, the absence
                            ' rules and the zero floor below.
                            If (.Item("DVIG").Capturado = True) Then
                                .Item("DVIG").Total = .Item("DVIG").Cap1
                                Exit Function
                            End If

                            'DIAS TRABAJADOS
                            'SUMA INASISTENCIAS,, FALTAS INCAPACIDAD
                            mDIAS_TRABAJADOS = (.Item("DVAC").Cap1 + .Item("DIASC").Total + .Item("DIASX").Total + .Item("DPXP").Total + .Item("DIASZ").Total)
                            'DIAS NO AFECTA VACACIONES
                            mDIAS_NO_AFECTA = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASU").Total

                            ' Uses DVAC.Cap1, the captured vacation days, not DVAC.Total, together
                            ' with the Totals of DIASC, DIASX, DPXP and DIASZ. Example: 7 worked
                            ' days, 2 captured vacation days and the rest zero give 5.
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mDIAS_TRABAJADOS

                            'INSERTA EL 29/07/2021
                            'SI ES SUPERVISOR ACTIVO CON MAS DE 6 DIAS DE TRABAJO
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And .Item("DVIG").Total > 6 Then
                                ' The cap runs before any absence subtraction. An S period with 8
                                ' days becomes 6, and only then are absences applied.
                                .Item("DVIG").Total = 6
                            End If

                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            ' Absences are applied only when PagoVigencia is exactly NO; any other
                            ' value keeps the capped figure.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' Here an S period with 6 or more non-affecting days is set to 6
                                ' outright instead of being reduced.
                                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And mDIAS_NO_AFECTA >= 6 Then
                                    .Item("DVIG").Total = 6
                                Else
                                    ' A Q period with 15 or more such days is set to 15 only when
                                    ' PagoConfianza is True. In every other case the absence days
                                    ' are subtracted; for example, 5 days and 1 DIASF day on a
                                    ' period whose category starts with neither S nor Q give 4.
                                    If Mid(mPERIODO.Categoria.Trim, 1, 1) = "Q" And mDIAS_NO_AFECTA >= 15 And gPARAMS02.PagoConfianza = True Then
                                        .Item("DVIG").Total = 15
                                    Else
                                        .Item("DVIG").Total -= mDIAS_NO_AFECTA
                                    End If
                                End If
                            End If
                            '---------------------------------------------------------------------------------------
                            Dim mDIAS_VACACIONES As Integer = 0
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov

                            Dim mFILTRO As String = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            Dim mDatos() As DataRow = gdtVACACIONES.Select(mFILTRO)
                            mDIAS_VACACIONES = mDatos.Length

                            ' The floor keeps absence subtraction from leaving a negative day
                            ' count, so 3 − 5 ends as 0.
                            If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' SEPD is reset to zero. When PagoVigencia is NO and DAUS is under 7, a negative deduction
        ''' concept is written for each absence kind with at least one day, and DAUS is then
        ''' rewritten as the sum of the absence days.
        ''' </summary>
        Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim mDIVISOR As Integer = 0
            Try
                With mTRABAJADOR
                    With mPERIODO
                        ' Each absence day is weighted by 1.16 before pricing, except DIASO, which
                        ' is priced one to one.
                        Dim mFACTOR_SEPTIMO As Double = 1.16
                        With mCONCEPTOS
                            Dim mCOCIENTE As Object
                            .Item("SEPD").Total = 0
                            If gPARAMS02.PagoVigencia = "NO" Then
                                mCOCIENTE = .Item("DNOM").Total / 6
                            Else
                                mCOCIENTE = .Item("DVIG").Total / 6
                            End If

                            ' SEPD ends this method at zero on every path that completes, and that
                            ' is the SEPD value the provision methods add into their day counts.
                            .Item("SEPD").Cap1 = 0
                            .Item("SEPD").Total = 0

                            ' DAUS here is whatever c_DAUS_DiasAusentismos or a capture stored.
                            ' With 7 or more absence days every deduction below is skipped.
                            If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then

                                Dim consepto As Double
                                ' Example: 2 DIASF days give 2 × 1.16 = 2.32, which is passed to
                                ' TruncaDecimalesDos with 2. If the factor stays 2.32, a
                                ' SueldoDiario of 300 yields 696, stored as −696 in Total and
                                ' Gravado with Exento 0, while Cap1 keeps the raw 2.
                                If .Item("DIASF").Total >= 1 Then
                                    consepto = .Item("DIASF").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02A").Cap1 = .Item("DIASF").Total
                                    .Item("02A").Total = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                    .Item("02A").Exento = 0
                                    .Item("02A").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                ' Each block maps one absence source to its own deduction concept:
                                ' DIASJ to 02L, DIASM to 02C, DIAST to 02D, DIASO to 02E, DIASP to
                                ' 02F, DIASR to 02G, DIASS to 02H, DIASC to 02I and DIASX to 02J.
                                ' A source below 1 day leaves its concept untouched.
                                If .Item("DIASJ").Total >= 1 Then
                                    consepto = .Item("DIASJ").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02L").Cap1 = .Item("DIASJ").Total
                                    .Item("02L").Total = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                    .Item("02L").Exento = 0
                                    .Item("02L").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                If .Item("DIASM").Total >= 1 Then
                                    consepto = .Item("DIASM").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02C").Cap1 = .Item("DIASM").Total
                                    .Item("02C").Total = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                    .Item("02C").Exento = 0
                                    .Item("02C").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                If .Item("DIAST").Total >= 1 Then
                                    consepto = .Item("DIAST").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02D").Cap1 = .Item("DIAST").Total
                                    .Item("02D").Total = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                    .Item("02D").Exento = 0
                                    .Item("02D").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                ' DIASO days are neither multiplied by the factor nor passed
                                ' through TruncaDecimalesDos, so 3 days at 300 give −900.
                                If .Item("DIASO").Total >= 1 Then
                                    consepto = .Item("DIASO").Total
                                    .Item("02E").Cap1 = .Item("DIASO").Total
                                    .Item("02E").Total = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                    .Item("02E").Exento = 0
                                    .Item("02E").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                If .Item("DIASP").Total >= 1 Then
                                    consepto = .Item("DIASP").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02F").Cap1 = .Item("DIASP").Total
                                    .Item("02F").Total = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                    .Item("02F").Exento = 0
                                    .Item("02F").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                If .Item("DIASR").Total >= 1 Then
                                    consepto = .Item("DIASR").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02G").Cap1 = .Item("DIASR").Total
                                    .Item("02G").Total = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                    .Item("02G").Exento = 0
                                    .Item("02G").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                If .Item("DIASS").Total >= 1 Then
                                    consepto = .Item("DIASS").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02H").Cap1 = .Item("DIASS").Total
                                    .Item("02H").Total = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                    .Item("02H").Exento = 0
                                    .Item("02H").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                If .Item("DIASC").Total >= 1 Then
                                    consepto = .Item("DIASC").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02I").Cap1 = .Item("DIASC").Total
                                    .Item("02I").Total = (consepto * mTRABAJADOR.SueldoDiario)
                                    .Item("02I").Exento = 0
                                    .Item("02I").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                If .Item("DIASX").Total >= 1 Then
                                    consepto = .Item("DIASX").Total * mFACTOR_SEPTIMO
                                    consepto = CLS_TRABAJADORc.TruncaDecimalesDos(consepto, 2)
                                    .Item("02J").Cap1 = .Item("DIASX").Total
                                    .Item("02J").Total = (consepto * mTRABAJADOR.SueldoDiario)
                                    .Item("02J").Exento = 0
                                    .Item("02J").Gravado = (consepto * mTRABAJADOR.SueldoDiario * -1)
                                End If

                                ' This line is reached only inside the outer If with the same
                                ' test, and it replaces DAUS with the sum of nine sources. DINCAP
                                ' is counted here, while DIASC and DIASX are left out.
                                ' c_PIMSP_PROVISION_IMSS_ and c_PINFP_PROVISION_INFONAVIT_ read
                                ' this DAUS as their absence days.
                                If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total

                            End If
                        End With
                    End With
                End With
            Catch ex As Exception


                MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)


            End Try
        End Function
        '14 DIAS A USAR
        '14
        Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' A nonzero Cap1 or the Capturado flag makes the captured figure win; otherwise DAUS
            ' takes the worker's DiasAusentismo. c_SEPD_SeptimoDia overwrites DAUS with its own
            ' sum when it runs with PagoVigencia NO and DAUS below 7.
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        'DIAS CAPTURADOS
                        If (.Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado = True) Then
                            ' A Capturado concept with Cap1 = 0 stores 0 here, unlike
                            ' c_DIAS_DiasVacaciones, which exits and leaves the old Total in
                            ' place.
                            .Item("DAUS").Total = .Item("DAUS").Cap1
                            Exit Function
                        End If
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
            End Try
        End Function

        '13 DIAS PERMISO ESPECIAL
        Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' Stays 0 when GetAusentismos returns Nothing, so DPE is then written as 0.
            Dim mDIAS_PERMISOS_ESPECIALES As Integer
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mPERIODO
                            Dim dtSOLICITUD As DataTable
                            Dim drSOLICITUD() As DataRow
                            Dim mFILTRO As String

                            ' Debug.WriteLine output appears only in builds with DEBUG defined and
                            ' has no effect on the result.
                            System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal)

                            ' Counts rows of the worker's absence table that fall in the period
                            ' and are typed PE. Each matching row adds one day, so two rows on the
                            ' same date count twice.
                            dtSOLICITUD = mTRABAJADOR.GetAusentismos()
                            If Not dtSOLICITUD Is Nothing Then
                                ' DataTable.Select expressions wrap dates in # and read them month
                                ' first, which is why MM/dd/yyyy is used; both period ends are
                                ' inclusive.
                                mFILTRO = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                                   "(fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                                   "(tipo_ausentismo IN ('PE'))"
                                drSOLICITUD = dtSOLICITUD.Select(mFILTRO)
                                mDIAS_PERMISOS_ESPECIALES = drSOLICITUD.Length
                            End If
                            System.Diagnostics.Debug.WriteLine("FechaInicial : " & .FechaInicial & "   FechaFinal : " & .FechaFinal & "  total: " & mDIAS_PERMISOS_ESPECIALES)
                            mCONCEPTOS.Item("DPE").Total = mDIAS_PERMISOS_ESPECIALES
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
            End Try
        End Function

        '9 DIAS DE DESCANSO
        '9 DESCANSOS
        Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' DDESC has no capture override and is always overwritten with the worker's
            ' DiasDescanso.
            Try
                With mCONCEPTOS
                    .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
                End With
            Catch ex As Exception
                MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
            End Try
        End Function

        Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                With mCONCEPTOS
                    ' Uses the same capture rule as DAUS: a nonzero Cap1 or the Capturado flag
                    ' wins, even when Cap1 is 0 with Capturado set.
                    If (.Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True) Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Exit Function
                    End If

                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

                End With
            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
            End Try
        End Function

        ' PROVISION IMSS
        Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' The PIMSP provision is built from the rates in dbPORCIMSS, the worker's integrated
            ' salary and day counts from earlier concepts. The total goes to PIMSP, and two of its
            ' parts are also stored in PROIV and PROCV.
            Try

                With mPERIODO

                    With mCONCEPTOS
                        ' PIMSP's own AplicaUma flag chooses UMA or the minimum wage as the base.
                        ' The top limit is 25 times the base, and the fixed-fee threshold is 3
                        ' times the base.
                        Dim mSALARIO_BASE As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mTOPE_3_SMGDF As Double = mSALARIO_BASE * 25
                        Dim mCUOTA_FIJA_SMGDF = mSALARIO_BASE * 3

                        ' The newest rate row dated on or before the period's start is used.
                        Dim drPORCIMSS() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        Dim drPORC As DataRow
                        Dim mCFP As Double
                        Dim mCPP As Double
                        Dim mPDP As Double
                        Dim mCRPP As Double
                        Dim mIVP As Double
                        Dim mGUARD As Double
                        Dim mIVST As Double
                        Dim mRETIRO_P_PORC As Double
                        Dim mCVP As Double
                        Dim mAPINF As Double
                        If drPORCIMSS.Length > 0 Then
                            drPORC = drPORCIMSS(0)
                            ' The first seven columns are read without a DBNull check, while
                            ' retiro, cvp and APINF fall back to 0 when null.
                            mCFP = drPORC("cfp")
                            mCPP = drPORC("cpp")
                            mPDP = drPORC("pdp")
                            mCRPP = drPORC("crpp")
                            mIVP = drPORC("ivp")
                            mGUARD = drPORC("guard")
                            mIVST = drPORC("ivst")
                            mRETIRO_P_PORC = IIf(Not IsDBNull(drPORC("retiro")), drPORC("retiro"), 0)
                            mCVP = IIf(Not IsDBNull(drPORC("cvp")), drPORC("cvp"), 0)
                            mAPINF = IIf(Not IsDBNull(drPORC("APINF")), drPORC("APINF"), 0)
                        End If


                        ' Three day groups drive every component: absences from DAUS; incapacity
                        ' as DINCAP + DIASM + DIAST; and real days as DNOM + SEPD + DVAC + DPEND +
                        ' DIASC + DIASZ. Fixed fee, surplus, pdp and crpp parts subtract only
                        ' incapacity, while risk, disability-life, nursery and cvp parts subtract
                        ' absences as well.
                        Dim mDIAS_FALTAS As Integer = .Item("DAUS").Total
                        Dim mDIAS_INCAP As Integer = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                        Dim mTOTAL_DIAS_REAL As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total

                        Dim SQL As String = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"

                        Dim drREgPa() As DataRow = gdtREgPATRONALES.Select(SQL)
                        Dim drREg As DataRow
                        Dim mRIESGO_TRABAJO As Double

                        ' Only the first row found for the worker's key is used; without one the
                        ' work-risk premium is 0.
                        If drREgPa.Length > 0 Then
                            drREg = drREgPa(0)
                            mRIESGO_TRABAJO = drREg("RIESGO_TRABAJO")
                        Else
                            mRIESGO_TRABAJO = 0
                        End If

                        Dim mCUOTA_FIJA As Double = mSALARIO_BASE * (mTOTAL_DIAS_REAL - mDIAS_INCAP) * (mCFP / 100)
                        Dim mC_EXCEDENTE As Double
                        Dim mCF_3_SMGDF_P As Double
                        Dim mGASTOS_MEDICOS_IMSS As Double
                        Dim mRIESGO_TRABAJO_IMSS As Double
                        Dim mINV_VIDA_IMSS As Double
                        Dim mGUARDER_IMSS As Double
                        Dim mCUOTA_AD_PATRONALES As Double
                        Dim mCESANTIA As Double


                        ' The surplus fee applies only above 3 times the base. Example: base 100,
                        ' integrated salary 350, 7 real days, no incapacity and cpp 1.1 give (350
                        ' − 300) × 7 × 0.011 = 3.85.
                        If mTRABAJADOR.SueldoIntegrado > mCUOTA_FIJA_SMGDF Then
                            mC_EXCEDENTE = (mTRABAJADOR.SueldoIntegrado - mCUOTA_FIJA_SMGDF) * (mTOTAL_DIAS_REAL - mDIAS_INCAP) * (mCPP / 100)
                        Else
                            mC_EXCEDENTE = 0
                        End If
                        mCF_3_SMGDF_P = (mTRABAJADOR.SueldoIntegrado * (mTOTAL_DIAS_REAL - mDIAS_INCAP) * (mPDP / 100))

                        mGASTOS_MEDICOS_IMSS = (mTRABAJADOR.SueldoIntegrado * (mTOTAL_DIAS_REAL - mDIAS_INCAP) * (mCRPP / 100))
                        mRIESGO_TRABAJO_IMSS = mTRABAJADOR.SueldoIntegrado * (mTOTAL_DIAS_REAL - (mDIAS_FALTAS + mDIAS_INCAP)) * (mRIESGO_TRABAJO / 100)

                        'INVALIDEZ Y VIDA
                        If mTRABAJADOR.SueldoIntegrado >= mTOPE_3_SMGDF Then
                            ' From 25 times the base upward, the salary is replaced by base ×
                            ' ivst. The same switch is applied to the cvp part below.
                            mINV_VIDA_IMSS = mSALARIO_BASE * mIVST * (mTOTAL_DIAS_REAL - (mDIAS_FALTAS + mDIAS_INCAP)) * (mIVP / 100)
                        Else
                            mINV_VIDA_IMSS = mTRABAJADOR.SueldoIntegrado * (mTOTAL_DIAS_REAL - (mDIAS_FALTAS + mDIAS_INCAP)) * (mIVP / 100)
                        End If

                        mGUARDER_IMSS = mTRABAJADOR.SueldoIntegrado * (mTOTAL_DIAS_REAL - (mDIAS_FALTAS + mDIAS_INCAP)) * (mGUARD / 100)

                        If mTRABAJADOR.SueldoIntegrado >= mTOPE_3_SMGDF Then
                            mCESANTIA = (mSALARIO_BASE * mIVST * (mTOTAL_DIAS_REAL - (mDIAS_FALTAS + mDIAS_INCAP)) * (mCVP / 100))
                            mCUOTA_AD_PATRONALES = (mSALARIO_BASE * mIVST * mTOTAL_DIAS_REAL * (mAPINF / 100))
                        Else
                            mCESANTIA = (mTRABAJADOR.SueldoIntegrado * (mTOTAL_DIAS_REAL - (mDIAS_FALTAS + mDIAS_INCAP)) * (mCVP / 100))
                            mCUOTA_AD_PATRONALES = (mTRABAJADOR.SueldoIntegrado * mTOTAL_DIAS_REAL * (mAPINF / 100))
                        End If

                        .Item("PROIV").Total = mINV_VIDA_IMSS
                        .Item("PROCV").Total = mCESANTIA
                        ' PIMSP sums eight components. PROIV and PROCV repeat two of them, so they
                        ' are already included in PIMSP.
                        .Item("PIMSP").Total = mCUOTA_FIJA + mC_EXCEDENTE + mCF_3_SMGDF_P + mGASTOS_MEDICOS_IMSS + mRIESGO_TRABAJO_IMSS + mINV_VIDA_IMSS + mGUARDER_IMSS + mCESANTIA
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
            End Try
        End Function

        'PROISS PROVISION INFONAVIT
        Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' PINFP is a flat 5 percent of integrated salary over real days minus absence days. It
            ' uses the same real-day sum as PIMSP but does not subtract incapacity. Example:
            ' salary 400, 7 real days and 1 absence day give 400 × 6 × 0.05 = 120.
            Try
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mDIAS_FALTAS As Integer = .Item("DAUS").Total
                        Dim mTOTAL_DIAS_REAL As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                        .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado) * (mTOTAL_DIAS_REAL - mDIAS_FALTAS) * (5 / 100)
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
            End Try
        End Function

        Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Looks up the dias_aguinaldo value for the worker's type and seniority, then
            ' provisions days / 365 × (DNOM + DPEND + SEPD) × SueldoDiario. Example: 15 days, 7
            ' paid days and a daily pay of 300 give about 86.30.
            Try
                With mCONCEPTOS
                    ' Full years of service are counted, and 1 is added. A December hire with a
                    ' period ending the next January gets 0 + 1 = 1.
                    Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim mDIAS_AGUINALDO As Integer
                    ' Seniority is compared as a quoted string against the antiguedad column. With
                    ' no matching row, the days and the provision stay 0, and 0 is still written.
                    Dim dtTIPOS_INTEG() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    Dim drTIPOS_INTEG As DataRow
                    Dim PROVISION_DIARIA_AGUINALDO As Double
                    If dtTIPOS_INTEG.Length > 0 Then
                        drTIPOS_INTEG = dtTIPOS_INTEG(0)
                        mDIAS_AGUINALDO = drTIPOS_INTEG("dias_aguinaldo")
                        PROVISION_DIARIA_AGUINALDO = (mDIAS_AGUINALDO / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("PROAG").Total = PROVISION_DIARIA_AGUINALDO
                End With
            Catch ex As Exception
                MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
            End Try
        End Function

        Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            ' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes to AGUI
            ' instead of PROAG, so both concepts hold the same figure for the same inputs.
            Try
                With mCONCEPTOS
                    Dim mANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim mDIAS_AGUINALDO As Integer
                    Dim dtTIPOS_INTEG() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                    Dim drTIPOS_INTEG As DataRow
                    Dim PROVISION_DIARIA_AGUINALDO As Double
                    If dtTIPOS_INTEG.Length > 0 Then
                        drTIPOS_INTEG = dtTIPOS_INTEG(0)
                        mDIAS_AGUINALDO = drTIPOS_INTEG("dias_aguinaldo")
                        PROVISION_DIARIA_AGUINALDO = (mDIAS_AGUINALDO / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("AGUI").Total = PROVISION_DIARIA_AGUINALDO
                End With
            Catch ex As Exception
                MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
            End Try
        End Function
    End Class
