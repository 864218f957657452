' Computes payroll concept totals for one worker in one period. Each method reads and writes
' entries of the concept collection, keyed by code strings such as "DVIG", "DAUS" or "PIMSP", and
' its result lives only in that collection; the Functions declare no return type and return
' Nothing. Many methods read totals that others write: DVIG feeds SEPD, DINCAP and DAUS feed
' PIMSP, and DNOM and DPEND feed the provisions. The caller must therefore run the producers
' first. Rates and factors come from the global tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION and from gPARAMS02. Each method catches its own exceptions and shows them in
' a message box, so a failure leaves that concept's previous Total in place.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports Microsoft.VisualBasic.Strings
Imports System.Runtime.InteropServices
Partial Public Class CLS_CRYSTAL_SHAM

    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' A captured DVIG keeps Cap1 as its total. Otherwise DVIG is the worker's DiasTrabajados minus
    ''' the DVAC, DIASC and DPXP totals, so those three concepts must already hold this period's
    ''' values. For example, 15 worked days less 3 DVAC gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias_vacaciones As Double = 0.0#
        Dim dias_pago_vacaciones As Double = 0.0#
        Dim mCONCEPTOSl As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOSl = mCONCEPTOS
            If mCONCEPTOSl("DVIG").Capturado Then
                mCONCEPTOSl("DVIG").Total = mCONCEPTOSl("DVIG").Cap1
            Else


                dias_vacaciones = mCONCEPTOSl("DVAC").Total + mCONCEPTOSl("DIASC").Total + mCONCEPTOSl("DPXP").Total
                ' This sum of five day concepts is only used to decide the 15-day override below.
                dias_pago_vacaciones = mCONCEPTOSl("DIASF").Total + mCONCEPTOSl("DIASO").Total + mCONCEPTOSl("DIASP").Total + mCONCEPTOSl("DIASR").Total + mCONCEPTOSl("DIASS").Total
                mCONCEPTOSl("DVIG").Total = mTRABAJADOR_.DiasTrabajados - dias_vacaciones

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Mid(...,1,1) takes the first character of the category. Both operands of And
                    ' are always evaluated. Example: with a category starting "Q", DIASF 10 and
                    ' DIASO 5 reach 15, so DVIG becomes 15 whatever the subtraction gave.
                    If Mid(mPERIODO_.Categoria, 1, 1) = "Q" And dias_pago_vacaciones >= 15 Then
                        mCONCEPTOSl("DVIG").Total = 15
                    End If
                End If
                ' The floor keeps DVIG from going negative when the deducted days exceed
                ' DiasTrabajados, e.g. 15 worked and 20 deducted gives -5, stored as 0.
                If mCONCEPTOSl("DVIG").Total < 0 Then
                    mCONCEPTOSl("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives SEPD from DNOM and DVIG, which must be computed first, and then overwrites DAUS.
    ''' c_DAUS_DiasAusentismos also writes DAUS, so whichever of the two runs later decides the
    ''' value the provisions read.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim septimo As Integer
        Dim mCONCEPTOSl As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Dim dias_vigentes

        septimo = 0
        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOSl = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                dias_vigentes = mCONCEPTOSl("DNOM").Total / 6
            Else
                dias_vigentes = mCONCEPTOSl("DVIG").Total / 6
            End If
            ' Cap1 holds one sixth of DNOM and Total one sixth of DVIG. For example, DNOM 15 gives
            ' Cap1 2.5 and DVIG 12 gives Total 2.
            mCONCEPTOSl("SEPD").Cap1 = mCONCEPTOSl("DNOM").Total / 6   'DNOM
            mCONCEPTOSl("SEPD").Total = mCONCEPTOSl("DVIG").Total / 6 ' DVIG
            ' A period of exactly 7 days zeroes both values, whatever DNOM and DVIG hold.
            If mPERIODO_.Dias = 7 Then
                mCONCEPTOSl("SEPD").Cap1 = 0 ' DNOM
                mCONCEPTOSl("SEPD").Total = 0 ' DVIG
            End If
            ' The "NO" branch sums eight day concepts, including DINCAP, so DINCAP must already be
            ' calculated for it to count. Any other PagoVigencia value stores a fixed 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCONCEPTOSl("DAUS").Total = mCONCEPTOSl("DIASF").Total + mCONCEPTOSl("DINCAP").Total + mCONCEPTOSl("DIASM").Total + mCONCEPTOSl("DIAST").Total + mCONCEPTOSl("DIASO").Total + mCONCEPTOSl("DIASP").Total + mCONCEPTOSl("DIASR").Total + mCONCEPTOSl("DIASS").Total
            Else
                mCONCEPTOSl("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            ' Because Or is used, a nonzero Cap1 is taken even when Capturado is False. A captured
            ' zero also wins over the worker's DiasAusentismo.
            If mCONCEPTOS_("DAUS").Cap1 <> 0 Or mCONCEPTOS_("DAUS").Capturado Then
                mCONCEPTOS_("DAUS").Total = mCONCEPTOS_("DAUS").Cap1
            Else
                mCONCEPTOS_("DAUS").Total = mTRABAJADOR_.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period, both ends inclusive,
    ''' and stores the count in DPE. Each matching row adds one day, so two rows for the same date
    ''' count twice.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim tAUSENTISMOS As DataTable
        Dim CondicionAUSENTISMO As String
        Dim mAUSENTISMOS_() As DataRow
        Dim dias_permiso_especial As Integer
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO

            tAUSENTISMOS = mTRABAJADOR_.GetAusentismos

            ' When GetAusentismos returns Nothing, the Integer keeps its default of 0, so DPE is
            ' still written as 0.
            If tAUSENTISMOS IsNot Nothing Then
                ' The #...# literals in MM/dd/yyyy form are the DataColumn expression syntax for
                ' dates. A row whose fecha_ausentismo carries a time later than midnight on
                ' FechaFinal compares greater than the literal and is not counted.
                CondicionAUSENTISMO = "(fecha_ausentismo>=#" & Format(mPERIODO_.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO_.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                mAUSENTISMOS_ = tAUSENTISMOS.Select(CondicionAUSENTISMO)
                dias_permiso_especial = mAUSENTISMOS_.Length
            End If
            mCONCEPTOS_("DPE").Total = dias_permiso_especial

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies DiasDescanso straight into DDESC. Unlike DAUS and DINCAP, there is no capture
    ''' override here.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try

            mCONCEPTOS_ = mCONCEPTOS
            mCONCEPTOS_("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

        Try

            mCONCEPTOS_ = mCONCEPTOS

            ' This follows the same override rule as DAUS: a nonzero Cap1 or a captured flag
            ' replaces the worker's DiasIncapacidad.
            If mCONCEPTOS_("DINCAP").Cap1 <> 0 Or mCONCEPTOS_("DINCAP").Capturado Then
                mCONCEPTOS_("DINCAP").Total = mCONCEPTOS_("DINCAP").Cap1
            Else
                mCONCEPTOS_("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds PIMSP as the sum of eight contributions. Each one is a rate percentage from the
    ''' latest dbPORCIMSS row, times a salary base, times a day count. PROIV and PROCV are stored
    ''' separately as well. It reads the DAUS, DINCAP, DNOM and DPEND totals, so those must be
    ''' computed before this runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim cuota_fija_enfermedad_y_maternidad_imss As Double
        Dim excedente_enfermedad_y_maternidad_imss As Double
        Dim prestaciones_en_dinero_enfermedad_y_maternidad_imss As Double
        Dim invalidez_y_vida_imss As Double
        Dim cesantia_y_vejez_imss As Double
        Dim guarderias_y_prestaciones_sociales_imss As Double
        Dim riesgo_trabajo_imss As Double
        Dim cuota_infonavit_imss As Double
        Dim cantidad_bimestral_infonavit As Double
        Dim dias_incapacidad As Integer
        Dim dias_ausentismo As Integer
        Dim dias_ajuste As Integer
        Dim mes As Integer
        Dim dt As DataTable
        Dim dr As DataRow
        Dim mc_dr As System.Data.DataRow()
        Dim mi_click_condicion As String
        Dim SMGV As Double
        Dim UMF As Double
        Dim tope As Double
        Dim RP As Double
        Dim siaff As Double
        Dim APINF As Double
        Try

            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            ' Both thresholds scale from the same parameter. For example, SalarioMinimoDf 100
            ' gives tope 2500 and UMF 300.
            SMGV = gPARAMS02.SalarioMinimoDf
            tope = SMGV * 25
            UMF = SMGV * 3

            mes = System.DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

            'Hay un bug al sumar las vacaiones a los dias marcados si se pasa de mes
            dias_ajuste = 0
            'obtener porcentaje actual
            mi_click_condicion = "FECHA<='" & Now & "'"

            dt = dbPORCIMSS

            ' Sorting by FECHA DESC puts the most recent row not after the cutoff first. If no row
            ' qualifies, every rate stays 0 and all eight parts come out 0.
            mc_dr = dt.Select(mi_click_condicion, "FECHA DESC")

            If mc_dr.Length > 0 Then
                dr = mc_dr(0)
                cuota_fija_enfermedad_y_maternidad_imss = dr("cfp")
                excedente_enfermedad_y_maternidad_imss = dr("cpp")
                invalidez_y_vida_imss = dr("pdp")
                cesantia_y_vejez_imss = dr("crpp")
                cuota_infonavit_imss = dr("ivp")
                guarderias_y_prestaciones_sociales_imss = dr("guard")
                RP = dr("ivst")
                ' The three nullable columns default to 0; the other seven are assigned directly
                ' from the row.
                siaff = IIf(IsDBNull(dr("retiro")), 0, dr("retiro"))
                cantidad_bimestral_infonavit = IIf(IsDBNull(dr("cvp")), 0, dr("cvp"))
                APINF = IIf(IsDBNull(dr("APINF")), 0, dr("APINF"))
            End If
            ' The names run opposite to their sources: dias_ausentismo holds DINCAP, and
            ' dias_incapacidad holds DAUS minus DINCAP. Their sum is therefore DAUS. So "Dias -
            ' dias_ausentismo" means period days less DINCAP, and "Dias - (both)" means period
            ' days less DAUS.
            dias_incapacidad = mCONCEPTOS_("DAUS").Total - mCONCEPTOS_("DINCAP").Total
            dias_ausentismo = mCONCEPTOS_("DINCAP").Total

            ' The first matching row wins. A worker with no row gets a rate of 0, which makes the
            ' RIESGO_TRABAJO part 0.
            mc_dr = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If mc_dr.Length > 0 Then
                dr = mc_dr(0)
                riesgo_trabajo_imss = dr("RIESGO_TRABAJO")
            Else
                riesgo_trabajo_imss = 0.0#
            End If

            ' Example: SMGV 100, Dias 15, DINCAP 2 and cfp 20 give 100 × 13 × 0.20 = 260. The base
            ' here is the parameter SMGV, not the worker's salary.
            cuota_fija_enfermedad_y_maternidad_imss = SMGV * (mPERIODO_.Dias + dias_ajuste - dias_ausentismo) * (cuota_fija_enfermedad_y_maternidad_imss / 100)

            ' Only the part of SueldoIntegrado above UMF is charged. For example, 500 against UMF
            ' 300 charges 200 per day over the 13 days.
            If mTRABAJADOR.SueldoIntegrado > UMF Then
                excedente_enfermedad_y_maternidad_imss = ((mTRABAJADOR.SueldoIntegrado - UMF) * (mPERIODO_.Dias + dias_ajuste - dias_ausentismo) * (excedente_enfermedad_y_maternidad_imss / 100))
            Else
                excedente_enfermedad_y_maternidad_imss = 0.0#
            End If

            invalidez_y_vida_imss = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias + dias_ajuste - dias_ausentismo) * (invalidez_y_vida_imss / 100)
            cesantia_y_vejez_imss = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias + dias_ajuste - dias_ausentismo) * (cesantia_y_vejez_imss / 100)
            ' This part and the guard part below deduct the full DAUS, while the three parts above
            ' deduct only DINCAP.
            riesgo_trabajo_imss = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias + dias_ajuste - (dias_ausentismo + dias_incapacidad)) * (riesgo_trabajo_imss / 100)

            ' At or above tope, the ivp-based part uses SMGV × RP as its daily base instead of
            ' SueldoIntegrado. RP comes from column ivst. This branch leaves dias_ajuste out of
            ' the day count, which changes nothing since dias_ajuste is 0 in this method.
            If mTRABAJADOR.SueldoIntegrado >= tope Then
                cuota_infonavit_imss = SMGV * RP * (mPERIODO_.Dias - (dias_ausentismo + dias_incapacidad)) * (cuota_infonavit_imss / 100)
            Else
                cuota_infonavit_imss = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias + dias_ajuste - (dias_ausentismo + dias_incapacidad)) * (cuota_infonavit_imss / 100)
            End If

            guarderias_y_prestaciones_sociales_imss = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias + dias_ajuste - (dias_ausentismo + dias_incapacidad)) * (guarderias_y_prestaciones_sociales_imss / 100)

            ' The cvp-based part follows the same cap rule. APINF is counted over DNOM plus DPEND
            ' rather than the period's Dias.
            If mTRABAJADOR.SueldoIntegrado >= tope Then
                prestaciones_en_dinero_enfermedad_y_maternidad_imss = SMGV * RP * (mPERIODO_.Dias + dias_ajuste - (dias_ausentismo + dias_incapacidad)) * (cantidad_bimestral_infonavit / 100)
                APINF = SMGV * RP * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total + dias_ajuste) * (APINF / 100)
            Else
                prestaciones_en_dinero_enfermedad_y_maternidad_imss = mTRABAJADOR.SueldoIntegrado * (mPERIODO_.Dias + dias_ajuste - (dias_ausentismo + dias_incapacidad)) * (cantidad_bimestral_infonavit / 100)
                APINF = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total + dias_ajuste) * (APINF / 100)
            End If

            ' PROIV and PROCV receive the ivp-based and cvp-based amounts, and both amounts are
            ' also included in the PIMSP sum below.
            mCONCEPTOS_("PROIV").Total = cuota_infonavit_imss
            mCONCEPTOS_("PROCV").Total = prestaciones_en_dinero_enfermedad_y_maternidad_imss

            mCONCEPTOS_("PIMSP").Total = cuota_fija_enfermedad_y_maternidad_imss + excedente_enfermedad_y_maternidad_imss + invalidez_y_vida_imss + cesantia_y_vejez_imss + riesgo_trabajo_imss + cuota_infonavit_imss + guarderias_y_prestaciones_sociales_imss + prestaciones_en_dinero_enfermedad_y_maternidad_imss

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores 5 percent of SueldoIntegrado over the period days plus any adjustment, less DAUS. For
    ''' example, SueldoIntegrado 400, Dias 15, adjustment 1 and DAUS 2 give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim dias_ajuste As Integer
        Dim mes As Integer
        Dim dias_ausentismo As Integer
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO

            mes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
            'Hay un bug al sumar las vacaiones a los dias marcados si se pasa de mes
            dias_ajuste = 0
            ' The extra day applies only when all five conditions hold: a 31-day month at
            ' FechaInicial, a category starting "Q", IsMesFin, a worker type starting "C", and
            ' PagoConfianza. And evaluates every operand, so a Nothing TipoTrabajador raises an
            ' exception and lands in the Catch.
            If mes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin = True And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dias_ajuste = 1
            End If
            dias_ausentismo = mCONCEPTOS_("DAUS").Total

            mCONCEPTOS_("PINFP").Total = (mTRABAJADOR_.SueldoIntegrado) * (mPERIODO_.Dias + dias_ajuste - dias_ausentismo) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROAG accrues dias_aguinaldo/365 of the DNOM plus DPEND days at SueldoDiario. For example,
    ''' 15 days, DNOM 15 and SueldoDiario 300 give 15/365 × 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim antiguedad As Integer
        Dim c_aguinaldo As Integer
        Dim c_proporcional As Double
        Dim dr_t_i As DataRow() 'tipos_integracion

        Try

            mCONCEPTOS_ = mCONCEPTOS

            ' Seniority counts full anniversaries reached by the period end, not calendar-year
            ' boundaries. A worker hired in December stays in row 1 until the next December.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' antiguedad is written into the filter as a quoted literal, and CLAVE_FACTOR must
            ' equal the trimmed TipoTrabajador exactly. With no matching row, c_proporcional stays
            ' 0 and PROAG is written as 0.
            dr_t_i = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dr_t_i.Length > 0 Then
                ' c_aguinaldo is an Integer, so a fractional dias_aguinaldo in the table is
                ' rounded on assignment.
                c_aguinaldo = dr_t_i(0).Item("dias_aguinaldo")
                c_proporcional = (c_aguinaldo / 365) * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS_("PROAG").Total = c_proporcional

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical to the PROAG calculation except that the month-end adjustment day is added to the
    ''' accrued days, and the result goes to AGUI. In the example above, the adjustment makes 16
    ''' days, ≈ 197.26.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim antiguedad As Integer
        Dim c_aguinaldo As Integer
        Dim c_proporcional As Double
        Dim dias_ajuste As Integer
        Dim mes As Integer
        Dim dr_t_i As DataRow() 'tipos_integracion
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
            dias_ajuste = 0
            If mes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin = True And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                dias_ajuste = 1
            End If
            ' Seniority here is computed the same way as in c_PROAG_PROVISION_AGUINALDO_, so both
            ' methods look up the same table row.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr_t_i = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dr_t_i.Length > 0 Then
                c_aguinaldo = dr_t_i(0).Item("dias_aguinaldo")
                c_proporcional = (c_aguinaldo / 365) * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total + dias_ajuste) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS_("AGUI").Total = c_proporcional

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues dias_vacaciones/365 of DNOM plus DPEND plus the adjustment day at SueldoDiario into
    ''' PVAC. It uses the same seniority row lookup as the aguinaldo methods.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim antiguedad As Integer
        Dim c_vacaciones As Integer
        Dim c_proporcional As Double
        Dim dias_ajuste As Integer
        Dim mes As Integer
        Dim mPERIODO_ As CLS_PERIODO
        Dim dr_t_i As DataRow()
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
            dias_ajuste = 0
            If mes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin = True And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                dias_ajuste = 1
            End If
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr_t_i = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dr_t_i.Length > 0 Then
                c_vacaciones = dr_t_i(0).Item("dias_vacaciones")
                ' Example: 12 vacation days, DNOM 15, no adjustment and SueldoDiario 300 give
                ' 12/365 × 15 × 300 ≈ 147.95. A missing table row leaves PVAC at 0.
                c_proporcional = (c_vacaciones / 365) * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total + dias_ajuste) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS_("PVAC").Total = c_proporcional

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like PVAC, but scaled by porcentaje_prima/100 and without the month-end adjustment day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim antiguedad As Integer
        Dim c_vacaciones As Integer
        Dim porcentaje_prima_vacacionles As Double
        Dim c_proporcional As Double
        Dim dr_t_i As DataRow() 'tipos_integracion

        Try

            mCONCEPTOS_ = mCONCEPTOS

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr_t_i = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If dr_t_i.Length > 0 Then
                c_vacaciones = dr_t_i(0).Item("dias_vacaciones")
                porcentaje_prima_vacacionles = dr_t_i(0).Item("porcentaje_prima")
                ' Example: 12 days, prima 25, DNOM 15 and SueldoDiario 300 give 147.95 × 0.25 ≈
                ' 36.99.
                c_proporcional = (c_vacaciones / 365) * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima_vacacionles / 100)
            End If
            mCONCEPTOS_("PROPV").Total = c_proporcional

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2 percent of SueldoIntegrado over the same adjusted day count as PINFP. For example,
    ''' 400 × 14 × 0.02 = 112. It reads DAUS, so it depends on whichever method last set that
    ''' concept.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim dias_ajuste As Integer
        Dim mes As Integer
        Dim dias_ausentismo As Integer
        Dim sar As Double
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
            dias_ajuste = 0
            If mes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin = True And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dias_ajuste = 1
            End If
            dias_ausentismo = mCONCEPTOS_("DAUS").Total
            sar = (mTRABAJADOR.SueldoIntegrado) * (mPERIODO_.Dias + dias_ajuste - dias_ausentismo) * 0.02
            mCONCEPTOS_("SAR").Total = sar

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes a fixed 210 to AYDE only for an active worker of type "SAB" with ClaveCompania "003"
    ''' and ClaveSucursal "043".
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc

        Try

            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR

            With mTRABAJADOR_
                ' No Else branch resets AYDE, so for every other worker the concept keeps whatever
                ' Total it already had.
                If .Activo = True Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                            mCONCEPTOS_("AYDE").Total = 210
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

End Class 'CLS_CRYSTAL_SHAM
