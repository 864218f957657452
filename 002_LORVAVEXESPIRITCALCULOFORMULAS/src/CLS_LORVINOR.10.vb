' Computes the payroll concept totals for one worker and one period: employer provisions (IMSS,
' INFONAVIT, SAR, aguinaldo, vacations, vacation premium), the sums of perceptions and deductions,
' net pay routed by payment type, exempt and taxed groupings, and the payroll-tax bases. Each
' function takes the same worker, period and concept collection, reads other concepts' Total by
' key and writes its result into one or more named concepts; none returns a value, so each yields
' Nothing. Call order matters: the net-pay functions read PERC and DEDU, so c_PERC and c_DEDU must
' run before them, and the provisions read DAUS, DINCAP, DNOM and DPEND, which must already be
' filled. Rates come from the shared tables in MOD_TABLAS and from gPARAMS02. Any exception is
' shown in a message box, and totals written before the failure stay as they are.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCTIONS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.ESPIRIT_BIZ

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds the IMSS provision from the newest rate row and the worker's employer-register risk
    ''' rate. Most parts multiply a daily base by a day count and a percentage. Incapacity days are
    ''' subtracted everywhere, and absence days only for risk, nursery, invalidity and old-age
    ''' parts. Only PROIV, PROCV and PIMSP are written.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Try
            oPeriodo = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            Dim cPRESTACIONESIMSS As Double
            Dim cGUARDERIASIMSS As Double
            Dim cPATRONALESIMSS As Double
            Dim cINVYVIDASIMSS As Double
            Dim cCESANTIAVEJEZIMSS As Double
            Dim cPROVISIONINFONAVIT As Double
            Dim cCUOTAFIJAIMSS As Double
            Dim cINVALIDEZVIDAIMSS As Double

            ' The minimum salary sets two thresholds: 3 times it for the excess part and 25 times
            ' it for the capped bases further down.
            Dim mSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf
            Dim mVARIOS_SALARIOS_MINIMOS As Double = mSALARIO_MINIMO * 25
            Dim mTRES_SALARIOS_MINIMOS As Double = mSALARIO_MINIMO * 3

            Dim iDIAS_AUSENTISMO As Integer
            Dim iDIAS_INCAPACIDAD As Integer

            Dim dFACTORES() As DataRow
            Dim dCUOTA As DataRow

            Dim cCUOTAFIJAPATRONAL As Double
            Dim cPATRONAL As Double
            Dim cPATRONALES As Double
            Dim cPRESTACIONES As Double
            Dim cGUARDERIAP As Double
            Dim cRETIRO As Double
            Dim cCESANTIAVEJEZ As Double
            Dim cEXCEDENTE As Double
            Dim cEXCEDENTE_TRES_SALARIOS_MINIMOS As Double
            Dim cIVSINFONAVIT As Double
            Dim cIVINFONAVIT As Double
            Dim cRIESGOTRABAJO As Double

            ' Sorting by FECHA DESC makes row 0 the newest rate row dated on or before the period
            ' start date. If no row qualifies, every rate stays 0 and all
            ' IMSS amounts come out 0.
            dFACTORES = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If dFACTORES.Length > 0 Then
                dCUOTA = dFACTORES(0)
                ' These seven columns are converted with no DBNull check, so a null there raises a
                ' cast error. The Catch then handles it, and no output total is written.
                cCUOTAFIJAPATRONAL = dCUOTA("cfp")
                cPATRONAL = dCUOTA("cpp")
                cPATRONALES = dCUOTA("pdp")
                cPRESTACIONES = dCUOTA("crpp")
                cIVINFONAVIT = dCUOTA("ivp")
                cGUARDERIAP = dCUOTA("guard")
                cIVSINFONAVIT = dCUOTA("ivst")

                ' A DBNull in retiro, cvp or APINF becomes a rate of 0, so that part adds nothing.
                cRETIRO = IIf(Not IsDBNull(dCUOTA("retiro")), dCUOTA("retiro"), 0)
                cCESANTIAVEJEZ = IIf(Not IsDBNull(dCUOTA("cvp")), dCUOTA("cvp"), 0)
                cEXCEDENTE = IIf(Not IsDBNull(dCUOTA("APINF")), dCUOTA("APINF"), 0)

            End If

            ' Assigning the Double totals to Integer rounds them half to even, so 2.5 days becomes
            ' 2 and 3.5 days becomes 4.
            iDIAS_AUSENTISMO = oCONCEPTOS("DAUS").Total
            iDIAS_INCAPACIDAD = oCONCEPTOS("DINCAP").Total

            ' Only the first register row for the worker's key is used. With no row the risk rate
            ' is 0, and cPATRONALESIMSS comes out 0.
            dFACTORES = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dFACTORES.Length > 0 Then
                dCUOTA = dFACTORES(0)
                cRIESGOTRABAJO = dCUOTA("RIESGO_TRABAJO")
            Else
                cRIESGOTRABAJO = 0
            End If

            ' The fixed quota is based on the minimum salary, not the worker's salary. Example: a
            ' minimum of 100, 15 period days, 1 incapacity day and a cfp of 20 give 100 × 14 ×
            ' 0.20 = 280.
            cCUOTAFIJAIMSS = mSALARIO_MINIMO * (oPeriodo.Dias - iDIAS_INCAPACIDAD) * (cCUOTAFIJAPATRONAL / 100)

            ' E. EXCEDENTE DE TRES SALARIOS MINIMOS (APORTACION PATRONAL)
            If mTRABAJADOR.SueldoIntegrado > mTRES_SALARIOS_MINIMOS Then
                ' Only the part above 3 minimum salaries is charged. Example: a minimum of 100,
                ' SueldoIntegrado 400, 14 paid days and a cpp of 1.1 give (400 − 300) × 14 × 0.011
                ' = 15.4.
                cEXCEDENTE_TRES_SALARIOS_MINIMOS = (mTRABAJADOR.SueldoIntegrado - mTRES_SALARIOS_MINIMOS) * (oPeriodo.Dias - iDIAS_INCAPACIDAD) * (cPATRONAL / 100)
            Else
                cEXCEDENTE_TRES_SALARIOS_MINIMOS = 0
            End If
            ' Charged on the full integrated salary, reduced only by incapacity days.
            cINVYVIDASIMSS = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - iDIAS_INCAPACIDAD) * (cPATRONALES / 100)
            ' F. PRESTACIONES EN DINERO (APORTACION PATRONAL)
            cPRESTACIONESIMSS = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - iDIAS_INCAPACIDAD) * (cPRESTACIONES / 100)
            ' Both incapacity and absence days are removed here. Example: 15 days, 1 incapacity
            ' and 2 absences leave 12 days.
            cPATRONALESIMSS = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (iDIAS_INCAPACIDAD + iDIAS_AUSENTISMO)) * (cRIESGOTRABAJO / 100)
            ' At or above 25 minimum salaries, the base changes from SueldoIntegrado to the
            ' minimum salary times the ivst value of the rate row. The same switch is made for
            ' cesantía and vejez below.
            If mTRABAJADOR.SueldoIntegrado >= mVARIOS_SALARIOS_MINIMOS Then
                cINVALIDEZVIDAIMSS = mSALARIO_MINIMO * cIVSINFONAVIT * (oPeriodo.Dias - (iDIAS_INCAPACIDAD + iDIAS_AUSENTISMO)) * (cIVINFONAVIT / 100)
            Else
                cINVALIDEZVIDAIMSS = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (iDIAS_INCAPACIDAD + iDIAS_AUSENTISMO)) * (cIVINFONAVIT / 100)
            End If
            cGUARDERIASIMSS = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (iDIAS_INCAPACIDAD + iDIAS_AUSENTISMO)) * (cGUARDERIAP / 100)
            ' H. CESANTIA Y VEJEZ (APORTACION PATRONAL)
            If mTRABAJADOR.SueldoIntegrado >= mVARIOS_SALARIOS_MINIMOS Then
                cCESANTIAVEJEZIMSS = mSALARIO_MINIMO * cIVSINFONAVIT * (oPeriodo.Dias - (iDIAS_INCAPACIDAD + iDIAS_AUSENTISMO)) * (cCESANTIAVEJEZ / 100)
                ' This base uses DNOM plus DPEND instead of the period days minus incapacity and
                ' absences.
                cPROVISIONINFONAVIT = mSALARIO_MINIMO * cIVSINFONAVIT * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total) * (cEXCEDENTE / 100)
            Else
                cCESANTIAVEJEZIMSS = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (iDIAS_INCAPACIDAD + iDIAS_AUSENTISMO)) * (cCESANTIAVEJEZ / 100)
                cPROVISIONINFONAVIT = mTRABAJADOR.SueldoIntegrado * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total) * (cEXCEDENTE / 100)
            End If

            ' CUOTAS
            oCONCEPTOS("PROIV").Total = cINVALIDEZVIDAIMSS
            oCONCEPTOS("PROCV").Total = cCESANTIAVEJEZIMSS

            ' PROVISION IMSS
            oCONCEPTOS("PIMSP").Total = cCUOTAFIJAIMSS + cEXCEDENTE_TRES_SALARIOS_MINIMOS + cINVYVIDASIMSS _
                                       + cPRESTACIONESIMSS + cPATRONALESIMSS + cINVALIDEZVIDAIMSS _
                                       + cGUARDERIASIMSS + cCESANTIAVEJEZIMSS

            ' Exit Function leaves before the Catch; the function's value stays Nothing in both
            ' paths.
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The INFONAVIT provision is a fixed 5% of SueldoIntegrado over the period days minus
    ''' absences. Incapacity days are not subtracted. Example: 300 × (15 − 2) × 0.05 = 195.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            Dim iDIAS_AUSENTISMO As Integer

            iDIAS_AUSENTISMO = oCONCEPTOS("DAUS").Total
            oCONCEPTOS("PINFP").Total = oTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - iDIAS_AUSENTISMO) * 0.05

            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provisions the year-end bonus for the period. Days of bonus per year come from the
    ''' integration table row matching the worker type and seniority. That yearly amount is prorated
    ''' by DNOM plus DPEND days over 365 and valued at SueldoDiario, not SueldoIntegrado.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mANTIGUEDAD As Integer
        Dim mDIAS_AGUINALDO As Integer
        Dim mTOTAL_AGUINALDO As Double

        Dim dTIPOSINTEGRACION() As DataRow
        Try
            oCONCEPTOS = mCONCEPTOS
            ' Completed years are counted, and the +1 makes the first year 1.
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority is compared as a quoted string. When no row exists for that type and
            ' seniority, such as a seniority beyond the table, the total stays 0. Example: 2
            ' completed years look up antiguedad '3'.
            dTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If dTIPOSINTEGRACION.Length > 0 Then
                mDIAS_AGUINALDO = dTIPOSINTEGRACION(0)("dias_aguinaldo")
                ' Example: 15 bonus days, DNOM + DPEND = 15 and SueldoDiario 200 give 15 / 365 ×
                ' 15 × 200 ≈ 123.29. Because dias_aguinaldo is read into an Integer, a fractional
                ' value in the table is rounded.
                mTOTAL_AGUINALDO = ((mDIAS_AGUINALDO / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If


            ' Written even when no table row matched, so a previous PROAG total is replaced by 0.
            oCONCEPTOS("PROAG").Total = mTOTAL_AGUINALDO
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but the result goes to the AGUI
    ''' concept.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mANTIGUEDAD As Integer
        Dim mDIAS_AGUINALDO As Integer
        Dim mTOTAL_AGUINALDO As Double

        Dim dTIPOSINTEGRACION() As DataRow
        Try
            oCONCEPTOS = mCONCEPTOS
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If dTIPOSINTEGRACION.Length > 0 Then
                mDIAS_AGUINALDO = dTIPOSINTEGRACION(0)("dias_aguinaldo")
                mTOTAL_AGUINALDO = ((mDIAS_AGUINALDO / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If


            oCONCEPTOS("AGUI").Total = mTOTAL_AGUINALDO
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Provisions vacation pay like the bonus provision, with the dias_vacaciones column in place
    ''' of dias_aguinaldo. The result goes to PVAC, and a missing table row yields 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mANTIGUEDAD As Integer
        Dim mDIAS_VACACIONES As Integer
        Dim mTOTAL_VACACIONES As Double

        Dim dTIPOSINTEGRACION() As DataRow
        Try
            oCONCEPTOS = mCONCEPTOS
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If dTIPOSINTEGRACION.Length > 0 Then
                mDIAS_VACACIONES = dTIPOSINTEGRACION(0)("dias_vacaciones")
                mTOTAL_VACACIONES = ((mDIAS_VACACIONES / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If

            oCONCEPTOS("PVAC").Total = mTOTAL_VACACIONES
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the vacation premium: the prorated vacation amount, scaled by the
    ''' porcentaje_prima of the same table row.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mANTIGUEDAD As Integer
        Dim mDIAS_VACACIONES As Integer
        Dim mPOR_PRIMA_VACACIONAL As Double
        Dim mTOTAL_PRIMA_VACACIONAL As Double

        Dim dTIPOSINTEGRACION() As DataRow
        Try
            oCONCEPTOS = mCONCEPTOS
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dTIPOSINTEGRACION = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If dTIPOSINTEGRACION.Length > 0 Then
                mDIAS_VACACIONES = dTIPOSINTEGRACION(0)("dias_vacaciones")
                mPOR_PRIMA_VACACIONAL = dTIPOSINTEGRACION(0)("porcentaje_prima")
                ' Example: 12 vacation days, DNOM + DPEND = 15, SueldoDiario 200 and a 25 percent
                ' premium give 12 / 365 × 15 × 200 × 0.25 ≈ 24.66.
                mTOTAL_PRIMA_VACACIONAL = ((mDIAS_VACACIONES / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (mPOR_PRIMA_VACACIONAL / 100)
            End If

            oCONCEPTOS("PROPV").Total = mTOTAL_PRIMA_VACACIONAL
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The SAR provision is a fixed 2% of SueldoIntegrado over the period days minus absence days.
    ''' Example: 300 × (15 − 0) × 0.02 = 90.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim iDIAS_AUSENTISMO As Integer
        Dim mSAR As Double
        Try
            oCONCEPTOS = mCONCEPTOS
            iDIAS_AUSENTISMO = oCONCEPTOS("DAUS").Total

            mSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - iDIAS_AUSENTISMO) * 0.02
            oCONCEPTOS("SAR").Total = mSAR
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums the Total of every concept of type P that has Totaliza set into PERC. PERC is zeroed
    ''' first so that a second run starts from 0 instead of adding to the earlier sum.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("PERC").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' TipoConcepto is trimmed, so a padded "P " still counts. VB's And evaluates both
                ' sides.
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Totaliza = True Then
                    With mCONCEPTOS("PERC")
                        .Total += mCONCEPTO.Total
                    End With
                End If
            Next
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of c_PERC_PERCEPCIONES_ for type D concepts, summed into DEDU after it is zeroed.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim() = "D" And mCONCEPTO.Totaliza Then
                    With mCONCEPTOS("DEDU")
                        .Total += mCONCEPTO.Total
                    End With
                End If
            Next
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must be computed first. The payment type is trimmed and
    ''' upper-cased. TARJETA or CHEQUE puts the net into CHEQ and zeroes TOTA, and EFECTIVO does the
    ''' reverse. Any other type leaves both concepts untouched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cNETO As Double

        Try
            oCONCEPTOS = mCONCEPTOS

            cNETO = (oCONCEPTOS("PERC").Total - oCONCEPTOS("DEDU").Total)

            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE") Then
                oCONCEPTOS("CHEQ").Total = cNETO
                oCONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                oCONCEPTOS("TOTA").Total = cNETO
                oCONCEPTOS("CHEQ").Total = 0
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same routing of net pay as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling when there
    ''' are deductions. A negative net is also written, so CHEQ or TOTA can hold a negative amount.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cNETO As Double

        Dim iSobreGiro As Integer

        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodo As CLS_PERIODO

        Dim tSobreGiro As Double


        Try
            oCONCEPTOS = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            cNETO = (oCONCEPTOS("PERC").Total - oCONCEPTOS("DEDU").Total)

            ' With DEDU at 0, neither CreaSobreGiro nor the SGIRO update runs, and SGIRO keeps its
            ' previous value.
            If oCONCEPTOS("DEDU").Total <> 0 Then
                iSobreGiro = CLS_CONCEPTO.CreaSobreGiro(oTrabajador.Clave.Trim(), oPeriodo.SecuenciaActual, cNETO, _
                                                       oPeriodo.Clave.Trim())
                ' SGIRO holds the shortfall as a positive amount. Example: PERC 1000 and DEDU 1200
                ' give a net of −200, so SGIRO is 200 and CHEQ or TOTA gets −200.
                If cNETO < 0 Then
                    tSobreGiro = cNETO * -1
                    oCONCEPTOS("SGIRO").Total = tSobreGiro
                Else
                    oCONCEPTOS("SGIRO").Total = 0
                End If
            End If

            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE") Then
                oCONCEPTOS("CHEQ").Total = cNETO
                oCONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                oCONCEPTOS("TOTA").Total = cNETO
                oCONCEPTOS("CHEQ").Total = 0
            End If

            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Only for TARJETA or CHEQUE payment. CHEQ1 is PERC minus the totals of concepts 51, 59, 65
    ''' and REDO rather than minus DEDU. For other payment types CHEQ1 keeps its previous value.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE") Then
                oCONCEPTOS = mCONCEPTOS
                oCONCEPTOS("CHEQ1").Total = oCONCEPTOS("PERC").Total - (oCONCEPTOS("51").Total + oCONCEPTOS("59").Total + oCONCEPTOS("65").Total + oCONCEPTOS("REDO").Total)
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only for EFECTIVO payment, TOTA becomes PERC minus DEDU; for other types TOTA is left as it
    ''' was.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO") Then
                oCONCEPTOS = mCONCEPTOS
                oCONCEPTOS("TOTA").Total = oCONCEPTOS("PERC").Total - oCONCEPTOS("DEDU").Total
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the Exento amount of every concept, with no filter on type or Totaliza. The sum is kept
    ''' in a local variable, so a rerun does not build on the old EXEN total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim SumaExentos As Double
        Try
            SumaExentos = 0
            For Each mCONCEPTO In mCONCEPTOS
                SumaExentos += mCONCEPTO.Exento
            Next
            mCONCEPTOS("EXEN").Total = SumaExentos

            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the Gravado amounts by Reglamento code: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3.
    ''' Other codes are ignored, and each total is rebuilt from 0 on every run.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim SumPgr1 As Double
        Dim SumPgr2 As Double
        Dim pGr3 As Double
        Try
            SumPgr1 = 0
            SumPgr2 = 0
            pGr3 = 0
            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80 'infonacot
                        SumPgr1 += mCONCEPTO.Gravado
                    Case 86 'cuota sindical
                        SumPgr2 += mCONCEPTO.Gravado
                    Case 79  'despensa 
                        pGr3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = SumPgr1
            mCONCEPTOS("PGR2").Total = SumPgr2
            mCONCEPTOS("PGR3").Total = pGr3
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds three bases: B2%N sums the listed perception totals, 2%SN is that base times the rate
    ''' parameter, and BIETU sums the concepts in the IETU list. All three are zeroed first so that
    ''' reruns do not accumulate. Example: with a rate parameter of 0.02, a listed concept total of
    ''' 1000 adds 20 to 2%SN and 1000 to B2%N.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO

        Dim oCon As String

        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            'recuperar el 2% Sobre nomina de los conceptos..

            '500,504,505,510,512,513,515,519,520,521,523,526,547,548,555,559,566,567,570,572,574,575,581 / Diciembre 2011 (2_P_Porcentaje_Sobre_Nomina)

            For Each mCONCEPTO In mCONCEPTOS
                ' Commas on both sides of the key, so only a whole entry of Conceptos2pSn matches,
                ' the last one included: key 50 does not match "550,".
                oCon = mCONCEPTO.Clave.Trim + ","
                ' Spaces are removed from the list, so "500, 504" still matches "504,". InStr
                ' returns a position, and in VB's bitwise And with the Boolean checks any nonzero
                ' position behaves as true. The concept must also be of type P, have a nonzero
                ' total and have Totaliza set.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & oCon) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                '---------ietu contiene gravados y neto fiscal/DICIEMBRE 2011
                '516,521,522,528,529,530,532, 537,541,544,549,551,552,5553,556,558,560,571, 582, 584, 587,588,596
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    ' Only a whole comma-separated entry of ConceptosIETU matches. Type, Totaliza
                    ' and zero totals are not checked.
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

End Class
