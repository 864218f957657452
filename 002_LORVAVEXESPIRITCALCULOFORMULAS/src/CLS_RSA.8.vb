' Payroll formula methods that share one concept collection, keyed by concept code. Each method
' reads the Total, Cap1 or Capturado of other concepts and writes the Total of its own. The
' day-count methods come first, then provisions built from daily salary, period days and rate
' tables, then the sums of perceptions and deductions. Call order matters because later methods
' read totals that earlier ones write, and c_SEPD_SeptimoDia rescales several day totals in place.
' Errors are caught and shown in a message box, and no method assigns its Object return value, so
' each returns Nothing.
#Region " IMPORTS "

Imports LORVAVEX.ESPIRIT.Dts
Imports LORVAVEX.ESPIRIT.MOD_PROCESO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

#End Region

Partial Public Class CLS_RSA
    Implements I_FORMULARIO
#Region " DIAS_TRABAJADOR "

    ''' <summary>
    ''' Sets DVIG, the paid days in force. A captured Cap1 wins; otherwise the worker's worked days
    ''' are reduced by vacation and rest-type days. For example, DiasTrabajados 15 less DVAC 2 and
    ''' DDESC 2 gives 11.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim K_DI_TRA As Integer = 0
        Dim K_DI_TRA_REDUCIR As Integer = 0
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("DVIG").Capturado Then

                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DVIG").Cap1

            Else

                K_DI_TRA = lCONCEPTOS("DVAC").Total + lCONCEPTOS("DIASC").Total + lCONCEPTOS("DDESC").Total + lCONCEPTOS("DPXP").Total

                ' These absence and incapacity days are deducted only when PagoVigencia is "NO".
                ' The same eight concepts are the ones c_SEPD_SeptimoDia sums into DAUS.
                K_DI_TRA_REDUCIR = lCONCEPTOS("DIASF").Total + _
                                       lCONCEPTOS("DINCAP").Total + _
                                       lCONCEPTOS("DIASM").Total + _
                                       lCONCEPTOS("DIAST").Total + _
                                       lCONCEPTOS("DIASO").Total + _
                                       lCONCEPTOS("DIASP").Total + _
                                       lCONCEPTOS("DIASR").Total + _
                                       lCONCEPTOS("DIASS").Total

                lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - K_DI_TRA

                ' With DIASF 1 and DINCAP 3, the earlier result of 11 drops to 7 here.
                If gPARAMS02.PagoVigencia = "NO" Then
                    lCONCEPTOS("DVIG").Total -= K_DI_TRA_REDUCIR
                End If

                ' The clamp keeps heavy absence from producing negative days, so downstream
                ' multipliers of DVIG never go below zero.
                If lCONCEPTOS("DVIG").Total < 0 Then lCONCEPTOS("DVIG").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the seventh-day share from DVIG and DNOM. It must run after c_DVIG_DiasTrabajados
    ''' because it reads DVIG.Total.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim Variable_Tem As Integer = 0
        Dim SeptimoDia As Object
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                SeptimoDia = lCONCEPTOS("DNOM").Total / 6
            Else
                SeptimoDia = lCONCEPTOS("DVIG").Total / 6
            End If

            ' Cap1 keeps DNOM/6 and Total keeps DVIG/6, whatever PagoVigencia says.
            lCONCEPTOS("SEPD").Cap1 = lCONCEPTOS("DNOM").Total / 6
            lCONCEPTOS("SEPD").Total = lCONCEPTOS("DVIG").Total / 6

            ' SEPD below 1 means DVIG is under 6 days. In that case every day concept is scaled by
            ' 1.1666 in place, so running this method twice scales the values twice.
            If lCONCEPTOS("SEPD").Total < 1 Then

                ' Each IIf maps values of 1 or more to value × 1.1666 and anything below 1,
                ' including fractions, to 0. For example, 3 becomes 3.4998 and 0.5 becomes 0.
                lCONCEPTOS("DIASF").Total = IIf(lCONCEPTOS("DIASF").Total >= 1, lCONCEPTOS("DIASF").Total * 1.1666, 0)
                lCONCEPTOS("DINCAP").Total = IIf(lCONCEPTOS("DINCAP").Total >= 1, lCONCEPTOS("DINCAP").Total * 1.1666, 0)

                lCONCEPTOS("DIASM").Total = IIf(lCONCEPTOS("DIASM").Total >= 1, lCONCEPTOS("DIASM").Total * 1.1666, 0)
                lCONCEPTOS("DIAST").Total = IIf(lCONCEPTOS("DIAST").Total >= 1, lCONCEPTOS("DIAST").Total * 1.1666, 0)
                lCONCEPTOS("DIASO").Total = IIf(lCONCEPTOS("DIASO").Total >= 1, lCONCEPTOS("DIASO").Total * 1.1666, 0)
                lCONCEPTOS("DIASP").Total = IIf(lCONCEPTOS("DIASP").Total >= 1, lCONCEPTOS("DIASP").Total * 1.1666, 0)
                lCONCEPTOS("DIASR").Total = IIf(lCONCEPTOS("DIASR").Total >= 1, lCONCEPTOS("DIASR").Total * 1.1666, 0)
                lCONCEPTOS("DIASS").Total = IIf(lCONCEPTOS("DIASS").Total >= 1, lCONCEPTOS("DIASS").Total * 1.1666, 0)

                lCONCEPTOS("DIASC").Total = IIf(lCONCEPTOS("DIASC").Total >= 1, lCONCEPTOS("DIASC").Total * 1.1666, 0)
                lCONCEPTOS("DDESC").Total = IIf(lCONCEPTOS("DDESC").Total >= 1, lCONCEPTOS("DDESC").Total * 1.1666, 0)

                lCONCEPTOS("DIASX").Total = IIf(lCONCEPTOS("DIASX").Total >= 1, lCONCEPTOS("DIASX").Total * 1.1666, 0)
                lCONCEPTOS("DVAC").Total = IIf(lCONCEPTOS("DVAC").Total >= 1, lCONCEPTOS("DVAC").Total * 1.1666, 0)

                ' DAUS is rebuilt from the eight scaled absence concepts only. DIASC, DDESC, DIASX
                ' and DVAC are scaled but left out. If c_DAUS_DiasAusentismos runs later, it
                ' overwrites this value.
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DIASF").Total + lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total + lCONCEPTOS("DIASO").Total + lCONCEPTOS("DIASP").Total + lCONCEPTOS("DIASR").Total + lCONCEPTOS("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & lTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DAUS from the capture when Cap1 is nonzero or the Capturado flag is set; otherwise it
    ''' uses the worker's absence days.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("DAUS").Cap1 <> 0 Or lCONCEPTOS("DAUS").Capturado Then

                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DAUS").Cap1

            Else

                lCONCEPTOS("DAUS").Total = lTRABAJADOR.DiasAusentismo

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls inside the period, ends
    ''' included. It counts rows and does not sum any quantity column.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim show As Integer
        Dim query As DataTable
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            lPERIODO = mPERIODO
            ' Shows the period bounds in a message box before the count and again after it, so
            ' each call opens two dialogs.
            MessageBox.Show("FechaInicial : " & lPERIODO.FechaInicial & "   FechaFinal : " & lPERIODO.FechaFinal)
            query = lTRABAJADOR.GetAusentismos()
            Dim filter As String
            If Not query Is Nothing Then
                ' DataTable expressions take #...# date literals in month/day/year order, which is
                ' why the dates are formatted MM/dd/yyyy rather than with the current culture.
                filter = "(fecha_ausentismo>=#" + Format(lPERIODO.FechaInicial, "MM/dd/yyyy") + "#)" + _
                         " AND (fecha_ausentismo<=#" + Format(lPERIODO.FechaFinal, "MM/dd/yyyy") + "#)" + _
                         " AND (tipo_ausentismo IN ('PE'))"
                Dim ausentismos As DataRow() = query.Select(filter)

                show = ausentismos.Length
            End If
            ' When GetAusentismos returns Nothing, show keeps its default of 0, so DPE is set to
            ' 0.
            MessageBox.Show("FechaInicial : " & lPERIODO.FechaInicial & "   FechaFinal : " & lPERIODO.FechaFinal & "  total: " & show)
            lCONCEPTOS("DPE").Total = show

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC unconditionally. The capture fields are not
    ''' consulted.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lCONCEPTOS = mCONCEPTOS
            lCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the DINCAP capture when Cap1 is nonzero or Capturado is set; otherwise it uses the
    ''' worker's incapacity days. It has the same precedence rule as DAUS.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("DINCAP").Cap1 <> 0 Or lCONCEPTOS("DINCAP").Capturado Then

                lCONCEPTOS("DINCAP").Total = lCONCEPTOS("DINCAP").Cap1

            Else

                lCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Has de Dios....no pierdo nada"

    ''' <summary>
    ''' Builds the employer social-security provision from the daily integrated salary, the period
    ''' days and rates from the newest dbPORCIMSS row. It needs DAUS, DINCAP, DNOM and DPEND already
    ''' computed.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lle As Double, lGuarderias As Double, lCF As Double, lCP As Double, lCV As Double
        Dim CF1 As Double, CP1 As Double, PDP1 As Double, CRP1 As Double, IV1 As Double, Guard1 As Double, ivst As Double, retiro As Double, cv1 As Double
        Dim gvatra As DataRow()
        Dim gvatra2() As DataRow
        Dim retrcv As Double, iva As Double, Dias_A As Integer, dias_if As Integer, ll As Double, rt As Double
        Dim lPERIODO As CLS_PERIODO
        Dim RI As Double, SMG As Double, IVSS As Double, iv As Double
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pt, uma, ume, sdg As Double
        Try
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            SMG = gPARAMS02.SalarioMinimoDf
            ' uma is 25 minimum wages, the base cap used when SueldoIntegrado reaches it. ume is 3
            ' minimum wages, the threshold above which the lCP excess term applies.
            uma = SMG * 25
            ume = SMG * 3
            Dim Dato As DataRow
            ' The rows are sorted by FECHA descending, so gvatra(0) is the latest rate set dated
            ' no later than now. With no row, every rate stays 0 and each term becomes 0.
            gvatra = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If gvatra.Length > 0 Then
                Dato = gvatra(0)
                CF1 = Dato("cfp")
                CP1 = Dato("cpp")
                PDP1 = Dato("pdp")
                CRP1 = Dato("crpp")
                IV1 = Dato("ivp")
                Guard1 = Dato("guard")
                ivst = Dato("ivst")
                ' Only retiro, cvp and APINF are guarded against DBNull. A null in any other
                ' column throws, and the exception ends up in the message box.
                retiro = IIf(IsDBNull(Dato("retiro")) = False, Dato("retiro"), 0)
                cv1 = IIf(IsDBNull(Dato("cvp")) = False, Dato("cvp"), 0)
                lle = IIf(IsDBNull(Dato("APINF")) = False, Dato("APINF"), 0)
            End If

            ' If Total holds a fraction, for example after the 1.1666 scaling, assigning it to an
            ' Integer rounds it to the nearest whole number, with halves going to even.
            dias_if = lCONCEPTOS("DAUS").Total

            Dias_A = lCONCEPTOS("DINCAP").Total
            ' The work-risk rate comes from the first employer-registration row matching the
            ' worker key. Without a match it is 0, so ll is 0.
            gvatra2 = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If gvatra2.Length > 0 Then
                Dato = gvatra2(0)
                RI = Dato("RIESGO_TRABAJO")
            Else
                RI = 0
            End If
            ' This term and lCP, lCV and iva subtract only incapacity days. ll, rt, retrcv and iv
            ' below subtract incapacity plus absence days.
            lGuarderias = SMG * (mPERIODO.Dias - Dias_A) * (CF1 / 100)

            If mTRABAJADOR.SueldoIntegrado > ume Then
                ' Only the salary above three minimum wages is charged. With SMG 100, SDI 500, 15
                ' days and cpp 1.1, the result is (500 − 300) × 15 × 0.011 = 33.
                lCP = ((mTRABAJADOR.SueldoIntegrado - ume) * (mPERIODO.Dias - Dias_A)) * (CP1 / 100)
            Else
                lCP = 0
            End If

            lCV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Dias_A)) * (PDP1 / 100)

            iva = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - Dias_A)) * (CRP1 / 100)
            ll = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (Dias_A + dias_if)) * (RI / 100)

            ' At or above uma, the base is capped at SMG × ivst instead of the salary. The same
            ' cap applies to iv below.
            If mTRABAJADOR.SueldoIntegrado >= uma Then
                rt = SMG * ivst * (mPERIODO.Dias - (Dias_A + dias_if)) * (IV1 / 100)
            Else
                rt = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (Dias_A + dias_if))) * (IV1 / 100)
            End If
            retrcv = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (Dias_A + dias_if))) * (Guard1 / 100)

            If mTRABAJADOR.SueldoIntegrado >= uma Then
                iv = SMG * ivst * (mPERIODO.Dias - (Dias_A + dias_if)) * (cv1 / 100)
                IVSS = SMG * ivst * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * (lle / 100)
            Else
                iv = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (Dias_A + dias_if)) * (cv1 / 100)
                IVSS = mTRABAJADOR.SueldoIntegrado * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * (lle / 100)
            End If

            ' rt and iv are also published separately as PROIV and PROCV. PIMSP adds eight terms:
            ' lGuarderias, lCP, lCV, iva, ll, rt, retrcv and iv.
            lCONCEPTOS("PROIV").Total = rt
            lCONCEPTOS("PROCV").Total = iv

            lCONCEPTOS("PIMSP").Total = lGuarderias + lCP + lCV + iva + ll + rt + retrcv + iv

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " PROVISION_INFONAVIT_() "

    ''' <summary>
    ''' Housing provision: 5% of SueldoIntegrado over the period days minus DAUS. For example, 500 ×
    ''' (15 − 1) × 0.05 = 350.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dias_if As Integer

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            dias_if = lCONCEPTOS("DAUS").Total

            lCONCEPTOS("PINFP").Total = (lTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_if)) * (5 / 100)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " IS PIERDE CONFUSION ... NO PIERDE NADA "

    ''' <summary>
    ''' Christmas-bonus provision. Seniority selects a row of bonus days in dbTIPOSINTEGRACION, and
    ''' those days are prorated over 365 against DNOM + DPEND days at SueldoDiario.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim AUGui As Double
        Dim ANTIG As Integer
        Dim P_AGUI As Integer
        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            ' DateDiff by Year counts year boundaries crossed, not completed years. A hire in
            ' December and a period ending the next January gives 1, so ANTIG is 2.
            ANTIG = Int(DateDiff(DateInterval.Year, lTRABAJADOR.FechaIngreso, lPERIODO.FechaFinal)) + 1
            Dim rowsF() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & lTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIG & "'")
            ' If no row matches the worker type and seniority, AUGui stays 0 and PROAG is set to
            ' 0. P_AGUI is an Integer, so fractional table days are rounded.
            If rowsF.Length > 0 Then
                P_AGUI = rowsF(0)("dias_aguinaldo")
                ' With 15 bonus days, DNOM 15, DPEND 0 and SueldoDiario 300, the result is 15/365
                ' × 15 × 300 ≈ 184.93.
                AUGui = (P_AGUI / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * lTRABAJADOR.SueldoDiario
            End If
            lCONCEPTOS("PROAG").Total = AUGui

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Repeats the c_PROAG_PROVISION_AGUINALDO_ computation step for step but writes the result to
    ''' AGUI. A change to one formula has to be mirrored in the other.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim AUGui As Double
        Dim ANTIG As Integer
        Dim P_AGUI As Integer
        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            ANTIG = Int(DateDiff(DateInterval.Year, lTRABAJADOR.FechaIngreso, lPERIODO.FechaFinal)) + 1
            Dim rowsF() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & lTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIG & "'")
            If rowsF.Length > 0 Then
                P_AGUI = rowsF(0)("dias_aguinaldo")
                AUGui = (P_AGUI / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * lTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("AGUI").Total = AUGui
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Vacation provision. It has the same seniority lookup and proration as the bonus, but uses
    ''' dias_vacaciones, and it writes 0 when no row matches.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim VACAs As Double
        Dim ANTIG As Integer
        Dim P_VACA As Integer

        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            ANTIG = Int(DateDiff(DateInterval.Year, lTRABAJADOR.FechaIngreso, lPERIODO.FechaFinal)) + 1
            Dim rowsF() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & lTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIG & "'")
            If rowsF.Length > 0 Then
                P_VACA = rowsF(0)("dias_vacaciones")
                VACAs = (P_VACA / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * lTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS("PVAC").Total = VACAs

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation-premium provision: the vacation proration times porcentaje_prima/100. With 12 days,
    ''' 15 paid days, SueldoDiario 300 and 25%, the result is 12/365 × 15 × 300 × 0.25 ≈ 36.99.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim P_PV As Double
        Dim P_PAG As Double
        Dim ANTIG As Integer
        Dim P_VACA As Integer

        Try

            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            ANTIG = Int(DateDiff(DateInterval.Year, lTRABAJADOR.FechaIngreso, lPERIODO.FechaFinal)) + 1
            Dim rowsF() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & lTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIG & "'")
            If rowsF.Length > 0 Then
                P_VACA = rowsF(0)("dias_vacaciones")
                P_PAG = rowsF(0)("porcentaje_prima")
                P_PV = (P_VACA / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * lTRABAJADOR.SueldoDiario * (P_PAG / 100)
            End If

            lCONCEPTOS("PROPV").Total = P_PV

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement provision: 2% of SueldoIntegrado over the period days minus DAUS. It depends on
    ''' DAUS being final before it runs.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SAR As Double
        Dim dias_if As Integer

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            dias_if = lCONCEPTOS("DAUS").Total
            SAR = lTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias_if) * (2 / 100)
            lCONCEPTOS("SAR").Total = SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region " Funciones para recabar suma de Deducciones y Percepciones "

    ''' <summary>
    ''' Resets PERC and adds the Total of every concept typed "P" that has Totaliza set. It must run
    ''' after all perception concepts are computed, or their earlier values are summed.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("PERC").Total = 0
            For Each lCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If lCONCEPTO.TipoConcepto.Trim = "P" And lCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += lCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets DEDU and sums the totals of concepts typed "D" with Totaliza set. The same ordering
    ''' rule as PERC applies.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each lCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If lCONCEPTO.TipoConcepto.Trim = "D" And lCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += lCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
