' Computes the deduction concepts of one worker's payroll period by reading and writing the Total,
' Exento and Gravado of items in the shared CLS_COLLECTION_CONCEPTOS, keyed by concept code. Most
' methods let a captured value (Capturado with Cap1, or the first nonzero of Cap1 to Cap3) win
' over a computed one, and several also reset Exento and Gravado to zero. Results pass from one
' method to another through that collection, so call order matters: 51G and 51J read 01A, 51F
' reads the Total left by 51J, 52 writes 52A, 53 reads or writes 45, and 54 copies 42. Each method
' catches its own exception and shows it in a message box, and any Totals it had already written
' stay in place.
Imports MinetraLogic
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO


#Region "CALCULO DESCUENTOS"


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the 51E Total without checking Capturado;
    ''' when all three are zero the Total keeps its earlier value. d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_
    ''' writes the same 51E item, so whichever of the two runs later decides the Total.
    ''' </summary>
    Function d_51E_ComplementoSubsidioEmpleo( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51E_ComplementoSubsidioEmpleo

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS


            ' Example: Cap1 = 0, Cap2 = 250 and Cap3 = 90 give a Total of 250; Cap3 is only
            ' reached when both earlier captures are zero.
            If mCTO.Item("51E").Cap1 <> 0 Then
                mCTO.Item("51E").Total = mCTO.Item("51E").Cap1

            ElseIf mCTO.Item("51E").Cap2 <> 0 Then
                mCTO.Item("51E").Total = mCTO.Item("51E").Cap2

            ElseIf mCTO.Item("51E").Cap3 <> 0 Then
                mCTO.Item("51E").Total = mCTO.Item("51E").Cap3

            End If


        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' When 51B is captured, its Total becomes Cap1, even when Cap1 is zero; otherwise the Total
    ''' set by earlier steps stays. Exento and Gravado are zeroed in either case, so this item never
    ''' carries an exempt or taxable split.
    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51B_ISR_RLISR_ART_148142_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("51B").Capturado Then mCTO.Item("51B").Total = mCTO.Item("51B").Cap1

            mCTO.Item("51B").Exento = 0
            mCTO.Item("51B").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the 51B pattern for item 51C: a captured Cap1 replaces the Total, and the exempt and
    ''' taxable parts are always cleared.
    ''' </summary>
    Function d_51C_ISR_INDEM_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51C_ISR_INDEM_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("51C").Capturado Then mCTO.Item("51C").Total = mCTO.Item("51C").Cap1

            mCTO.Item("51C").Exento = 0
            mCTO.Item("51C").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same pattern for 51D; an uncaptured item keeps whatever Total it already had.
    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51D_ISR_AJUSTE_ANUAL_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("51D").Capturado Then mCTO.Item("51D").Total = mCTO.Item("51D").Cap1

            mCTO.Item("51D").Exento = 0
            mCTO.Item("51D").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Writes the same 51E item as d_51E_ComplementoSubsidioEmpleo, but honours only Cap1 and only
    ''' when Capturado is set, and it also clears Exento and Gravado.
    ''' </summary>
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("51E").Capturado Then mCTO.Item("51E").Total = mCTO.Item("51E").Cap1

            mCTO.Item("51E").Exento = 0
            mCTO.Item("51E").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets 51G to a tenth of the 01A Total on every call and ignores any capture of 51G, so 01A
    ''' has to be final before this runs. Example: an 01A Total of 5000 gives 500.
    ''' </summary>
    Function d_51G_ISR_HONORARIOS_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51G_ISR_HONORARIOS_


        Try

            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim ANUALES = mANUALES

            Dim dtCPTOCALC As DataTable
            Dim mISRMES, mISRFINALMES, mISS, mCUOTAFIJA, mEXCEDENTE, mTASA, mSALARIOMENSUAL As Double
            Dim mLIMSUPERIR As Double
            Dim TASAISR As CLS_TABLAS_IMPUESTOS, SUBEMPL As CLS_TABLAS_IMPUESTOS, CREDITOEMPL As CLS_TABLAS_IMPUESTOS

            Dim BASEGRAVADA As Double
            Dim mSUBEMPLEOACUMULADO, mISRACUMULADO, mISSACUMULADO, mCREDITOACUMULADO As Double
            Dim mAGUINALDO As Double
            Dim mSUBMCAHONO, mISSHONO, mSOCIEDADCON As Double

            Dim TOT As Double
            TOT = CONCEPTOS.Item("01A").Total

            mSUBMCAHONO = TOT * 0.1

            CONCEPTOS.Item("51G").Total = mSUBMCAHONO

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51H takes Cap1; Exento and Gravado are always zeroed.
    ''' </summary>
    Function d_51H_ISR_RET_HON_ASIMILABL_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51H_ISR_RET_HON_ASIMILABL_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("51H").Capturado Then mCTO.Item("51H").Total = mCTO.Item("51H").Cap1

            mCTO.Item("51H").Exento = 0
            mCTO.Item("51H").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies the same capture-or-keep rule to 51I and always clears its exempt and taxable parts.
    ''' </summary>
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("51I").Capturado Then mCTO.Item("51I").Total = mCTO.Item("51I").Cap1

            mCTO.Item("51I").Exento = 0
            mCTO.Item("51I").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Unless it is captured, 51J is 16 percent of the 01A Total with the sign flipped, so a
    ''' positive 01A gives a negative 51J. Example: 01A = 1000 gives -160.
    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51J_IVA_CAUSADO_HONORARIOS_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("51J").Capturado Then
                mCTO.Item("51J").Total = mCTO.Item("51J").Cap1
            Else
                mCTO.Item("51J").Total = mCTO.Item("01A").Total * 0.16 * -1
            End If

            mCTO.Item("51J").Exento = 0
            mCTO.Item("51J").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Unless it is captured, 51F is two thirds of the current 51J Total with the sign flipped, so
    ''' d_51J_IVA_CAUSADO_HONORARIOS_ must run first or a stale value is used. Example: 51J = -160
    ''' gives (-160 / 3) * 2 * -1 = 106.67; a captured 51J feeds in the same way.
    ''' </summary>
    Function d_51F_IVA_RETENIDO_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_51F_IVA_RETENIDO_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("51F").Capturado Then
                mCTO.Item("51F").Total = mCTO.Item("51F").Cap1
            Else
                mCTO.Item("51F").Total = (mCTO.Item("51J").Total / 3) * 2 * -1
            End If

            mCTO.Item("51F").Exento = 0
            mCTO.Item("51F").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 52 from day counts built out of the period's concept totals and from
    ''' percentage rates read from dbPORCIMSS, and also sets 52A to two of its five components. A
    ''' captured 52 skips all of that and leaves 52A untouched.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_52_Imss

        Try

            Dim concepto As CLS_CONCEPTO
            Dim TraCelular As String
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS, ANUALES As CLS_COLLECTION_CONCEPTOS

            Dim dr() As DataRow, rw As DataRow
            Dim mSUELDODIARIO As Double
            Dim mBIMESTRAL As Double
            Dim mSUELDOINTEGRADO As Double

            Dim MDCUOTAFIJA, MDEXCEDENTE, MDPRESTACIONES, MDRIESGOTRABAJO, MDINVALIDEZ As Double

            Dim MDDNOM, MDDIASAUSENCIAS, ADDIASINCAPACIDAD, MDIAS_IMSS, MDIAS_PATRONALES, MDIAS_IMSS_OBRERA, MDIAS_PATRONALES_OBRERA, MDDIAS_A_RESTAR, MDFALTASPERMISOS, MDIAS_MES, EnOctubre, mMDFALTASINJUSTIFICADAS As Integer

            Dim mFALTASAplicadas As Integer

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES

            ' An AplicaUma of exactly "SI" selects the UMA daily value from gPARAMS02 as the unit;
            ' any other value selects SalarioMinimoDf. IIf evaluates both branches and returns
            ' Object, which is converted to Double here.
            Dim UMA As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UMA_ORIGINAL As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Gives the number of days in the month of the period's start date; it is only used to
            ' detect a 31-day month for EnOctubre.
            MDIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            mMDFALTASINJUSTIFICADAS = ANUALES.Item("DAUS").AcumuladoMensual

            ' Monthly accumulated DAUS days are reduced by the monthly accumulated DINCAP, DIASM
            ' and DIAST days.
            mMDFALTASINJUSTIFICADAS = mMDFALTASINJUSTIFICADAS - (ANUALES.Item("DINCAP").AcumuladoMensual + ANUALES.Item("DIASM").AcumuladoMensual + ANUALES.Item("DIAST").AcumuladoMensual)

            ' Seven days are taken off the monthly count only when mFALTASAplicadas is 7 or more;
            ' otherwise the monthly count is set to zero before it is added to the period's count.
            If mFALTASAplicadas >= 7 Then
                mMDFALTASINJUSTIFICADAS = mMDFALTASINJUSTIFICADAS - 7
            Else
                mMDFALTASINJUSTIFICADAS = 0
            End If

            Dim DIASFALTASINJUSTIFICADAS As Integer = CONCEPTOS.Item("DAUS").Total

            ' Gives the period's absences net of its DINCAP, DIASM and DIAST days. The result can
            ' be negative, and it is used unclamped below. Example: DAUS 5 and DINCAP 2 give 3.
            DIASFALTASINJUSTIFICADAS = DIASFALTASINJUSTIFICADAS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)

            Dim mDIAS_A_RESTAR_FALTAS As Integer = mMDFALTASINJUSTIFICADAS + DIASFALTASINJUSTIFICADAS

            mDIAS_A_RESTAR_FALTAS = IIf(mDIAS_A_RESTAR_FALTAS < 0, 0, mDIAS_A_RESTAR_FALTAS)

            ' The sum of the DVIG, DPEND, SEPD and DVAC totals is the base day count for every
            ' contribution component.
            MDFALTASPERMISOS = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DVAC").Total

            EnOctubre = 0

            ' EnOctubre adds one day when the month has 31 days, the period category starts with
            ' Q, the period ends the month, the worker type starts with C and PagoConfianza is on.
            ' And does not short-circuit, so every operand is evaluated even after an earlier one
            ' is False.
            If MDIAS_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And (mPERIODO.IsMesFin) And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then EnOctubre = 1


            concepto = mCONCEPTOS.Item("52")

            ' These three counts subtract only the DINCAP, DIASM and DIAST days; the next two also
            ' subtract the period's net absences. Example: base 15, DINCAP 2, DAUS 5 and EnOctubre
            ' 0 give 13 here and 15 - 3 - 2 = 10 for the other two.
            MDIAS_IMSS = MDFALTASPERMISOS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total) + EnOctubre
            MDIAS_PATRONALES = MDFALTASPERMISOS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total) + EnOctubre

            MDIAS_IMSS_OBRERA = MDFALTASPERMISOS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total) + EnOctubre

            MDIAS_PATRONALES_OBRERA = MDFALTASPERMISOS - DIASFALTASINJUSTIFICADAS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total) + EnOctubre

            MDDIAS_A_RESTAR = MDFALTASPERMISOS - DIASFALTASINJUSTIFICADAS - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total) + EnOctubre

            ' Each day count is floored at zero, so no component can turn negative through its day
            ' factor.
            MDIAS_IMSS = IIf(MDIAS_IMSS < 0, 0, MDIAS_IMSS)
            MDIAS_PATRONALES = IIf(MDIAS_PATRONALES < 0, 0, MDIAS_PATRONALES)
            MDIAS_IMSS_OBRERA = IIf(MDIAS_IMSS_OBRERA < 0, 0, MDIAS_IMSS_OBRERA)
            MDIAS_PATRONALES_OBRERA = IIf(MDIAS_PATRONALES_OBRERA < 0, 0, MDIAS_PATRONALES_OBRERA)
            MDDIAS_A_RESTAR = IIf(MDDIAS_A_RESTAR < 0, 0, MDDIAS_A_RESTAR)


            ' A captured 52 uses the first nonzero of Cap1 to Cap3, or zero when all three are
            ' zero. Only the Cap1 case also adds Cap1 to the DNOM Total, so running this twice on
            ' the same collection adds it twice.
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1

                    Dim CTOTOT As CLS_CONCEPTO
                    CTOTOT = mCONCEPTOS.Item("DNOM")
                    CTOTOT.Total += concepto.Cap1

                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2

                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3

                Else
                    concepto.Total = 0
                End If
            Else

                ' A worker whose daily salary is below 1.0452 times SalarioMinimoDf gets a 52 of
                ' zero and keeps the previous 52A. Example: a SalarioMinimoDf of 100 makes the
                ' threshold 104.52.
                If TRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    CONCEPTOS.Item("52").Total = 0
                Else


                    mSUELDODIARIO = ((CONCEPTOS.Item("DVAC").Total * CONCEPTOS.Item("21").Total) + CONCEPTOS.Item("30").Total) / 365

                    mBIMESTRAL = (CONCEPTOS.Item("10").Total + CONCEPTOS.Item("19").Total + CONCEPTOS.Item("18").Total + CONCEPTOS.Item("17").Total + CONCEPTOS.Item("45").Total) / MDFALTASPERMISOS

                    mSUELDOINTEGRADO = TRABAJADOR.SueldoIntegrado

                    ' The row used is the latest one dated on or before the period's start date,
                    ' so recalculating an old period uses the rates in force for that period.
                    dr = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")

                    ' All rates default to zero. If no dbPORCIMSS row is dated on or before the
                    ' period start, every component works out to zero, because MIVST and MCVST of
                    ' zero also zero the capped branches.
                    Dim MCPT As Double = 0, MPDT As Double = 0, MCRPT As Double = 0, MIVT As Double = 0, MCVT As Double = 0, MCVST As Integer = 0, MIVST As Integer = 0

                    If dr.Length > 0 Then
                        rw = dr(0)

                        MCPT = IIf(Not IsDBNull(rw("cpt")), rw("cpt"), 0)
                        MPDT = IIf(Not IsDBNull(rw("pdt")), rw("pdt"), 0)
                        MCRPT = IIf(Not IsDBNull(rw("crpt")), rw("crpt"), 0)
                        MIVT = IIf(Not IsDBNull(rw("ivt")), rw("ivt"), 0)
                        MCVT = IIf(Not IsDBNull(rw("cvt")), rw("cvt"), 0)

                        ' MCVST and MIVST are Integer, so a fractional value in cvst or ivst is
                        ' rounded when it is assigned; null columns read as zero.
                        MCVST = IIf(Not IsDBNull(rw("cvst")), rw("cvst"), 0)
                        MIVST = IIf(Not IsDBNull(rw("ivst")), rw("ivst"), 0)

                    End If


                    MDDNOM = CONCEPTOS.Item("DNOM").Total
                    ADDIASINCAPACIDAD = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total


                    If PERIODO.Categoria = "QUINCENAL" And ADDIASINCAPACIDAD >= 15 Then
                        MDDNOM = MDDNOM - EnOctubre
                    End If

                    MDDIASAUSENCIAS = CONCEPTOS.Item("DAUS").Total - ADDIASINCAPACIDAD


                    MDDNOM = IIf(MDDNOM <= 0, 0, MDDNOM)
                    ADDIASINCAPACIDAD = IIf(ADDIASINCAPACIDAD <= 0, 0, ADDIASINCAPACIDAD)
                    MDDIASAUSENCIAS = IIf(MDDIASAUSENCIAS <= 0, 0, MDDIASAUSENCIAS)


                    If (MDDNOM < (ADDIASINCAPACIDAD + MDDIASAUSENCIAS)) Then
                        ADDIASINCAPACIDAD = 0
                    End If


                    ' The fixed portion applies only to integrated salary above three times UMA; a
                    ' salary at or below that gives a product that is not positive, and a negative
                    ' result is clamped to zero. Example: integrated salary 500, UMA 100, MCPT 1.1
                    ' and 15 days give (500 - 300) * 0.011 * 15 = 33.
                    MDCUOTAFIJA = (((mSUELDOINTEGRADO - UMA * 3) * (MCPT / 100)) * MDIAS_IMSS)

                    If MDCUOTAFIJA < 0 Then MDCUOTAFIJA = 0 '"Cuota Fija Patron Construcción"

                    ' This and the next component use the whole integrated salary, with MPDT
                    ' applied over MDIAS_PATRONALES and MCRPT over MDIAS_IMSS_OBRERA. Example: 500
                    ' * 0.5 / 100 * 15 = 37.5.
                    MDEXCEDENTE = mSUELDOINTEGRADO * (MPDT / 100) * MDIAS_PATRONALES

                    MDINVALIDEZ = mSUELDOINTEGRADO * (MCRPT / 100) * MDIAS_IMSS_OBRERA


                    ' The base is capped at MIVST times UMA. Example: MIVST 25 and UMA 100 cap it
                    ' at 2500, so an integrated salary of 3000 is charged on 2500 and one of 2000
                    ' on 2000.
                    If TRABAJADOR.SueldoIntegrado >= MIVST * UMA Then
                        MDPRESTACIONES = UMA * MIVST * (MIVT / 100) * MDIAS_PATRONALES_OBRERA
                    Else
                        MDPRESTACIONES = TRABAJADOR.SueldoIntegrado * (MIVT / 100) * MDIAS_PATRONALES_OBRERA
                    End If


                    ' Applies the same cap with MCVST and MCVT, multiplied by MDDIAS_A_RESTAR,
                    ' which already excludes net absences.
                    If TRABAJADOR.SueldoIntegrado >= MCVST * UMA Then
                        MDRIESGOTRABAJO = UMA * MCVST * (MCVT / 100) * MDDIAS_A_RESTAR
                    Else
                        MDRIESGOTRABAJO = TRABAJADOR.SueldoIntegrado * (MCVT / 100) * MDDIAS_A_RESTAR
                    End If


                    If MDCUOTAFIJA < 0 Then MDCUOTAFIJA = 0

                    ' Sets 52 to the sum of all five components. 52A gets only the last two, so
                    ' when 52 is computed here, d_52A_IMSS_CESENTIA_VEJEZ_ has to run afterwards
                    ' for a captured 52A to survive.
                    CONCEPTOS.Item("52").Total = MDCUOTAFIJA + MDEXCEDENTE + MDINVALIDEZ + MDPRESTACIONES + MDRIESGOTRABAJO

                    CONCEPTOS.Item("52A").Total = MDPRESTACIONES + MDRIESGOTRABAJO

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Only a captured 52A replaces the Total computed by d_52_Imss; Exento and Gravado are always
    ''' reset.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_52A_IMSS_CESENTIA_VEJEZ_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("52A").Capturado Then mCTO.Item("52A").Total = mCTO.Item("52A").Cap1

            mCTO.Item("52A").Exento = 0
            mCTO.Item("52A").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 52D is never computed here; it is only taken from Cap1 when captured.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_52D_DEVOLUCION_IMSS_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("52D").Capturado Then mCTO.Item("52D").Total = mCTO.Item("52D").Cap1

            mCTO.Item("52D").Exento = 0
            mCTO.Item("52D").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Takes three parameters, unlike the six-parameter methods. A captured 53 overwrites both 53
    ''' and 45 with Cap1, which replaces any 45 computed earlier; otherwise 53 mirrors the current
    ''' 45 Total.
    ''' </summary>
    Function d_53_VALES_DESPENSA_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_53_VALES_DESPENSA_

        Try

            Dim CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO

            If CONCEPTOS.Item("53").Capturado Then
                CONCEPTOS.Item("53").Total = CONCEPTOS.Item("53").Cap1
                CONCEPTOS.Item("45").Total = CONCEPTOS.Item("53").Cap1
            Else
                CONCEPTOS.Item("53").Total = CONCEPTOS.Item("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured 53A takes Cap1; Exento and Gravado are always zeroed.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.d_53A_CUOTA_SIND_EXTRAORD_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            If mCTO.Item("53A").Capturado Then mCTO.Item("53A").Total = mCTO.Item("53A").Cap1

            mCTO.Item("53A").Exento = 0
            mCTO.Item("53A").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies only a captured Cap1; unlike the 51 and 52 items, Exento and Gravado are left as
    ''' they were.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_53B_CUOTA_SINDICAL_DEFUNCION_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            Dim PERIODO = mPERIODO
            Dim TRABAJADOR = mTRABAJADOR

            If mCTO.Item("53B").Capturado Then mCTO.Item("53B").Total = mCTO.Item("53B").Cap1


        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same capture-only rule for 53C.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_53C_SEGURO_DEFUNCION_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            Dim PERIODO = mPERIODO
            Dim TRABAJADOR = mTRABAJADOR

            If mCTO.Item("53C").Capturado Then mCTO.Item("53C").Total = mCTO.Item("53C").Cap1

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same capture-only rule for 53D; unlike d_53_VALES_DESPENSA_, it neither reads nor
    ''' writes 45.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_53D_VALES_DESPENSA_

        Dim mCTO As CLS_COLLECTION_CONCEPTOS

        Try

            mCTO = mCONCEPTOS

            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO

            If mCTO.Item("53D").Capturado Then mCTO.Item("53D").Total = mCTO.Item("53D").Cap1

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The parameter order puts mSALDOS before mANUALES, the reverse of the six-parameter methods,
    ''' so callers must pass them in this order. A captured 54 with a zero Cap1 changes nothing,
    ''' while a nonzero Cap1 sets both 54 and 54A.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_54_FONDO_AHORRO_

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS.Item("54").Capturado Then
                If CONCEPTOS.Item("54").Cap1 <> 0 Then
                    CONCEPTOS.Item("54").Total = CONCEPTOS.Item("54").Cap1
                    CONCEPTOS.Item("54A").Total = CONCEPTOS.Item("54").Cap1
                End If
            Else
                ' When 54 is not captured, 54 and 54A copy the 42 Total, but a TipoNomina of 6
                ' then zeroes both.
                CONCEPTOS.Item("54").Total = CONCEPTOS.Item("42").Total
                CONCEPTOS.Item("54A").Total = CONCEPTOS.Item("42").Total

                If PERIODO.TipoNomina = 6 Then
                    CONCEPTOS.Item("54").Total = 0
                    CONCEPTOS.Item("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

#End Region


End Class
