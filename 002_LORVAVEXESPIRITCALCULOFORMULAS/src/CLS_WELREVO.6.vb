' Payroll formulas for one employee and one period. Each method reads and writes the Total of
' entries in the shared concept collection, looked up by short code, on the CLS_WELREVO partial
' class that implements I_FORMULARIO. The methods depend on each other's results, so the calling
' order matters. DIAS and DPXP must be set before DVIG. DAUS and DINCAP subtract from an already
' computed DVIG. PIMSP, the provisions and exempt social welfare all read DAUS, DINCAP and the
' DVIG+DIAS+DPEND day count. Each method catches its own exception, shows it in a message box and
' carries on, so any totals written before the failure stay in the collection. None sets a return
' value, so each returns Nothing.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.SQL_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.EXCEPCIONES

Imports LORVAVEX.ESPIRIT.ComprobanteFiscal.CfdiTimbrado
Imports LORVAVEX.ESPIRIT.ComprobanteFiscal.ComprobanteFiscal33

#End Region

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

#Region "Fórmulas"

    ''' <summary>
    ''' Rounds net pay to whole units and books the difference as the REDO deduction. Cash workers
    ''' round TOTA and everyone else rounds CHEQ. Example: TOTA 1234.56 rounds to 1235, REDO becomes
    ''' -0.44, and DEDU drops by 0.44. Math.Round without a mode uses round-half-to-even, so 1234.50
    ''' becomes 1234 and 1235.50 becomes 1236. The REDO and DEDU concepts must exist in the
    ''' collection, or the lookup throws and the message box is shown.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            'ACA SE REDONDEAN LOS RENGLONDES DE PERCEPCIONES
            'Y EL REDONDEO SE PASA A DEDUCCIONES
            'PARA ESTO DEBE EXISTIR EL CONCEPTO "REDO"
            Dim mREDONDEADO As Double
            Dim mSIN_REDONDEAR As Double
            Dim mRESULTADO As Double

            ' The comparison trims and upper-cases TipoPago, so "efectivo " also matches. Any
            ' other value, including an empty one, takes the CHEQ branch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                mREDONDEADO = Round(CONCEPTOS("TOTA").Total, 0)
                mSIN_REDONDEAR = CONCEPTOS("TOTA").Total

                ' The difference is positive when the amount was rounded down and negative when it
                ' was rounded up. It is rounded to cents so that floating-point noise does not
                ' reach REDO.
                mRESULTADO = mSIN_REDONDEAR - mREDONDEADO
                mRESULTADO = Round(mRESULTADO, 2)

                CONCEPTOS("REDO").Total = mRESULTADO
                CONCEPTOS("TOTA").Total = mREDONDEADO
                ' DEDU is added to rather than reset, so running this twice in one calculation
                ' adds the rounding twice. The TOTA or CHEQ amount has also been replaced by its
                ' rounded value, so a second run computes a zero difference.
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total

            Else

                mREDONDEADO = Round(CONCEPTOS("CHEQ").Total, 0)
                mSIN_REDONDEAR = CONCEPTOS("CHEQ").Total

                mRESULTADO = mSIN_REDONDEAR - mREDONDEADO
                mRESULTADO = Round(mRESULTADO, 2)

                CONCEPTOS("REDO").Total = mRESULTADO
                CONCEPTOS("CHEQ").Total = mREDONDEADO
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total

            End If


        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds every concept listed in gPARAMS02.ConceptosPrevisionSocial into concept 49, then splits
    ''' it into an exempt part and a taxed part. The exempt part is capped at minimum wage times
    ''' total days, with cents dropped. Example: minimum 200 and 15 days give a cap of 3000. If 49
    ''' totals 3500, EX49 and Exento are 3000, Gravado is 500, and 500 is added to PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'PREVISION SOCIAL
            With mTRABAJADOR
                With mPERIODO

                    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                    CONCEPTOS = mCONCEPTOS

                    Dim mDIAS_TOTALES As Integer
                    ' The day concepts must already be computed. The sum goes into an Integer, so
                    ' a fractional day total is rounded to even when it is converted, for example
                    ' 14.5 becomes 14.
                    mDIAS_TOTALES = CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DPXP").Total

                    Dim mSAL_MIN As Double
                    mSAL_MIN = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    Dim mMAX_EXENTO As Double
                    mMAX_EXENTO = mSAL_MIN * mDIAS_TOTALES
                    ' Decimal.Truncate drops the fraction, so a cap of 3001.75 becomes 3001.
                    mMAX_EXENTO = CDbl(Decimal.Truncate(mMAX_EXENTO))

                    Dim mCONCEPTO As Object
                    For Each mCONCEPTO In gPARAMS02.ConceptosPrevisionSocial
                        ' The loop adds onto whatever 49 already holds, so a value captured or set
                        ' earlier is kept and increased.
                        CONCEPTOS("49").Total += CONCEPTOS(mCONCEPTO).Total
                    Next

                    Dim mEXENTO As Double
                    mEXENTO = IIf(CONCEPTOS("49").Total <= mMAX_EXENTO, CONCEPTOS("49").Total, mMAX_EXENTO)
                    CONCEPTOS("EX49").Total = mEXENTO


                    ' EXEN and PGR1 are accumulators shared with other formulas, so this must run
                    ' only once per calculation.
                    CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
                    CONCEPTOS("PGR1").Total += (CONCEPTOS("49").Total - CONCEPTOS("EX49").Total)
                    CONCEPTOS("49").Exento = mEXENTO
                    CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the vacation days in DIAS. A captured, nonzero Cap1 wins. A captured Cap1 of 0 leaves
    ''' Total untouched. If nothing is captured, the worker's DiasVacaciones is used only when it is
    ''' positive, otherwise Total stays as it was.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO

                    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                    CONCEPTOS = mCONCEPTOS


                    Dim mDIAS_VACACIONES As Integer = 0
                    If CONCEPTOS("DIAS").Capturado Then

                        If CONCEPTOS("DIAS").Cap1 <> 0 Then
                            CONCEPTOS("DIAS").Total = CONCEPTOS("DIAS").Cap1
                        End If

                    Else

                        mDIAS_VACACIONES = mTRABAJADOR.DiasVacaciones
                        If mDIAS_VACACIONES > 0 Then
                            CONCEPTOS("DIAS").Total = mDIAS_VACACIONES
                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DPXP either to the captured Cap1 or to a count of absence rows of type PP for the
    ''' worker inside the date window. Each matching row counts as one day. Cap1 is also overwritten
    ''' with that count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                With mPERIODO

                    Dim w_fecha_inicial As Date
                    Dim w_fecha_final As Date
                    Dim w_Resultado As Integer = 0
                    Dim w_mFiltro As String
                    Dim w_reg_ausentismos() As DataRow

                    If CONCEPTOS("DPXP").Capturado Then
                        CONCEPTOS("DPXP").Total = CONCEPTOS("DPXP").Cap1
                    Else

                        ' "A" takes the report's cut dates. Any other setting takes the period's
                        ' own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then 'Son por corte del reporte
                            w_fecha_inicial = .FechaCorteInicial
                            w_fecha_final = .FechaCorteFinal
                        Else
                            w_fecha_inicial = .FechaInicial
                            w_fecha_final = .FechaFinal
                        End If

                        ' When the worker's last movement falls inside the window, counting starts
                        ' from that date instead, so earlier absence rows are ignored.
                        If mTRABAJADOR.FechaUltimoMov >= w_fecha_inicial And mTRABAJADOR.FechaUltimoMov <= w_fecha_final Then
                            w_fecha_inicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Both date bounds are inclusive, and dates are written day first. The
                        ' worker key is trimmed here.
                        w_mFiltro = _
                        "(cve146='" & mTRABAJADOR.Clave.Trim & "')" _
                        & " and (fha194>='" & Format(w_fecha_inicial, "dd/MM/yyyy") & "'" _
                        & " and fha194<='" & Format(w_fecha_final, "dd/MM/yyyy") & "')" _
                        & " and (tipo ='PP')"

                        w_reg_ausentismos = gdtAUSENTISMOSc.Select(w_mFiltro)
                        w_Resultado = w_reg_ausentismos.Length

                        CONCEPTOS("DPXP").Cap1 = w_Resultado
                        CONCEPTOS("DPXP").Total = w_Resultado

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets worked days in DVIG. Captured, or any nonzero Cap1, means Cap1 is used. Otherwise DVIG
    ''' is DiasTrabajados minus DIAS and DPXP, so those two concepts must be computed first.
    ''' Example: 15 worked, 3 vacation and 1 paternity give 11. Every branch of the PagoConfianza
    ''' and worker-type nesting currently computes that same expression.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mDIAS_CORRESPONDE_PAGO As Integer = 0


        Try
            With mTRABAJADOR
                With mPERIODO

                    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                    CONCEPTOS = mCONCEPTOS

                    If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado Then

                        CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1

                    Else

                        If gPARAMS02.PagoConfianza Then

                            If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA") And .IsMesFin Then
                                If .Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                    CONCEPTOS("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - (CONCEPTOS("DIAS").Total + CONCEPTOS("DPXP").Total)
                                Else
                                    CONCEPTOS("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - (CONCEPTOS("DIAS").Total + CONCEPTOS("DPXP").Total)
                                End If
                            Else
                                CONCEPTOS("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - (CONCEPTOS("DIAS").Total + CONCEPTOS("DPXP").Total)
                            End If
                        Else
                            CONCEPTOS("DVIG").Total = (mTRABAJADOR.DiasTrabajados) - (CONCEPTOS("DIAS").Total + CONCEPTOS("DPXP").Total)
                        End If
                    End If

                    ' Negative results are clamped. Example: 5 worked and 7 vacation give -2,
                    ' stored as 0.
                    If CONCEPTOS("DVIG").Total < 0 Then
                        CONCEPTOS("DVIG").Total = 0
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DAUS from the worker's DiasAusentismo. When a value is captured, Cap1 is added to it
    ''' and also subtracted from DVIG, so DVIG must already be computed. Running this twice
    ''' subtracts twice. The subtraction happens after the DVIG clamp, so DVIG can end up negative
    ''' here.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            With mTRABAJADOR

                ' If nothing is captured, DVIG is left unchanged, because DiasAusentismo is
                ' assumed to be accounted for elsewhere.
                If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado Then

                    CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1 + .DiasAusentismo
                    CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Cap1

                Else

                    CONCEPTOS("DAUS").Total = .DiasAusentismo

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC, overwriting any earlier total.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            CONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same pattern as DAUS. A captured Cap1 becomes DINCAP and is subtracted from
    ''' DVIG, while the uncaptured path only copies DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado Then

                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
                CONCEPTOS("DVIG").Total -= CONCEPTOS("DINCAP").Cap1

            Else

                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the employer social security provision for the period. Rates come from dbPORCIMSS.
    ''' The base salary mSE is SalarioMinimoDf, which gives two limits: 25 times for the main cap
    ''' and 3 times for the excess fee. Each component is a daily base times a day count times a
    ''' rate percent. The rate variables are overwritten with amounts as they are used, so their
    ''' meaning changes midway through.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mIMSS As Double
            Dim mRIESGO As Double
            Dim mSE As Double
            Dim mEM_FIJA As Double
            Dim mEM_ESPECIE As Double
            Dim mIP As Double
            Dim mSGU As Double
            Dim mSAR As Double
            Dim mIT As Double
            Dim mIV As Double
            Dim mCV As Double
            Dim MCESANTIA As Double
            Dim mSANTIA_ENCIMA As Double
            Dim mAP_INFONAVIT As Double
            Dim mGASTOS_PENS As Double
            Dim mENT_ESPECIE As Double
            Dim mIV_ST As Double
            Dim mPROVISION_SANTIA_ENC As Double
            Dim w_Registros() As DataRow

            Dim reg As DataRow


            With mPERIODO

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                'OBTENEMOS LAS TASAS DEL IMSS
                mSE = gPARAMS02.SalarioMinimoDf

                ' Example: with mSE 200, the main cap is 5000 and the excess threshold is 600.
                Dim w_TopeIMSSFijo = mSE * 25
                Dim w_TopeEmsExterno = mSE * 3

                ' Uses the newest rate row dated no later than the period's start. If there is no
                ' such row, every rate stays 0 and the whole provision comes out 0.
                w_Registros = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If w_Registros.Length > 0 Then
                    reg = w_Registros(0)

                    mIMSS = reg("cfp")
                    mEM_ESPECIE = reg("cpp")
                    mGASTOS_PENS = reg("pdp")
                    mENT_ESPECIE = reg("crpp")
                    mIV = reg("ivp")
                    mCV = reg("guard")
                    mIV_ST = reg("ivst")
                    ' Only these three columns are checked for DBNull. The others are assigned
                    ' directly, so a null there throws and is reported by the catch.
                    mSANTIA_ENCIMA = IIf(IsDBNull(reg("retiro")) = False, reg("retiro"), 0)
                    MCESANTIA = IIf(IsDBNull(reg("cvp")) = False, reg("cvp"), 0)
                    mAP_INFONAVIT = IIf(IsDBNull(reg("APINF")) = False, reg("APINF"), 0)

                End If

                Dim mDIAS_AUS As Integer
                Dim mDIAS_INC As Integer

                mDIAS_AUS = CONCEPTOS("DAUS").Total
                mDIAS_INC = CONCEPTOS("DINCAP").Total

                Dim w_RiesgoTrabajo As Double = 0

                ' The job-risk rate comes from the first matching employer-register row. If the
                ' worker has no row, the rate is 0 and so is mRIESGO.
                w_Registros = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If w_Registros.Length > 0 Then
                    reg = w_Registros(0)
                    w_RiesgoTrabajo = reg("RIESGO_TRABAJO")
                Else
                    w_RiesgoTrabajo = 0
                End If

                'PROVISION EN DETALLE
                mIMSS = mSE * (.Dias - mDIAS_INC) * (mIMSS / 100)

                ' Only the part of the integrated salary above 3 × mSE pays this fee. Example:
                ' salary 800 and threshold 600 give (800 - 600) × 14 × cpp/100.
                If mTRABAJADOR.SueldoIntegrado > w_TopeEmsExterno Then
                    mEM_FIJA = ((mTRABAJADOR.SueldoIntegrado - w_TopeEmsExterno) * (.Dias - mDIAS_INC)) * (mEM_ESPECIE / 100)
                Else
                    mEM_FIJA = 0
                End If

                mEM_ESPECIE = mTRABAJADOR.SueldoIntegrado * (.Dias - mDIAS_INC) * (mGASTOS_PENS / 100)
                mIP = mTRABAJADOR.SueldoIntegrado * (.Dias - mDIAS_INC) * (mENT_ESPECIE / 100)
                mRIESGO = mTRABAJADOR.SueldoIntegrado * (.Dias - (mDIAS_INC + mDIAS_AUS)) * (w_RiesgoTrabajo / 100)

                ' At or above 25 × mSE, the salary base is replaced by mSE × mIV_ST, where mIV_ST
                ' comes from the ivst column.
                If mTRABAJADOR.SueldoIntegrado >= w_TopeIMSSFijo Then
                    mSAR = mSE * mIV_ST * (.Dias - (mDIAS_INC + mDIAS_AUS)) * (mIV / 100)
                Else
                    mSAR = mTRABAJADOR.SueldoIntegrado * (.Dias - (mDIAS_INC + mDIAS_AUS)) * (mIV / 100)
                End If

                mSGU = mTRABAJADOR.SueldoIntegrado * (.Dias - (mDIAS_INC + mDIAS_AUS)) * (mCV / 100)

                If mTRABAJADOR.SueldoIntegrado >= w_TopeIMSSFijo Then
                    mIT = mSE * mIV_ST * (.Dias - (mDIAS_INC + mDIAS_AUS)) * (MCESANTIA / 100)
                    mPROVISION_SANTIA_ENC = mSE * mIV_ST * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * (mAP_INFONAVIT / 100)
                Else
                    mIT = mTRABAJADOR.SueldoIntegrado * (.Dias - (mDIAS_INC + mDIAS_AUS)) * (MCESANTIA / 100)
                    mPROVISION_SANTIA_ENC = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * (mAP_INFONAVIT / 100)
                End If

                'EL RENGLON DE PROVISION PRODUCE AL IMSS NO SE SUMA AL TOTAL EN IMSS Y CTAS X COBRAR
                CONCEPTOS("PROIV").Total = mSAR
                ' PROIV and PROCV receive mSAR and mIT separately, and both amounts are also part
                ' of the PIMSP sum.
                CONCEPTOS("PROCV").Total = mIT
                CONCEPTOS("PIMSP").Total = mIMSS + mEM_FIJA + mEM_ESPECIE + mIP + mRIESGO + mSAR + mSGU + mIT

            End With

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Housing provision at a fixed 5% of integrated salary over the period days minus absence
    ''' days. Incapacity days are not subtracted. Example: 500 × (15 - 2) × 0.05 = 325.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                Dim mDIAS_AUS As Integer
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                mDIAS_AUS = CONCEPTOS("DAUS").Total
                CONCEPTOS("PINFP").Total = (.SueldoIntegrado * (mPERIODO.Dias - mDIAS_AUS)) * 0.05

            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Christmas bonus provision. The bonus days for the worker type and seniority are looked up,
    ''' then prorated by days/365 over paid days (DVIG + DIAS + DPEND) at the daily wage. Example:
    ''' 15 days, 15 paid days and a wage of 300 give 15/365 × 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS
                Dim mANTIGUEDAD As Integer
                ' Completed years plus one: someone hired in December with a period ending the
                ' next January has 0 completed years, so antiguedad is 1. The result must match
                ' the antiguedad values stored in dbTIPOSINTEGRACION.
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim w_Dias_Aguinaldo As Integer
                Dim w_Provision As Double
                Dim w_Resultado() As DataRow

                ' Seniority is put into the filter as a quoted value. Worker type is trimmed and
                ' must match CLAVE_FACTOR exactly. If no row matches, w_Provision stays 0 and
                ' PROAG is set to 0.
                w_Resultado = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If w_Resultado.Length > 0 Then
                    w_Dias_Aguinaldo = w_Resultado(0)("dias_aguinaldo")
                    w_Provision = (w_Dias_Aguinaldo / 365) * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                CONCEPTOS("PROAG").Total = w_Provision

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same lookup and formula as PROAG, with the result stored in AGUI. If no row is found, AGUI
    ''' becomes 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS
                Dim mANTIGUEDAD As Integer
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim w_Dias_Aguinaldo As Integer
                Dim w_Provision As Double
                Dim w_Resultado() As DataRow

                w_Resultado = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If w_Resultado.Length > 0 Then
                    w_Dias_Aguinaldo = w_Resultado(0)("dias_aguinaldo")
                    w_Provision = (w_Dias_Aguinaldo / 365) * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                CONCEPTOS("AGUI").Total = w_Provision

            End With

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision with the same seniority lookup, using dias_vacaciones instead of bonus
    ''' days. Example: 12 days, 15 paid days and a wage of 300 give 12/365 × 15 × 300 ≈ 147.95. A
    ''' missing row gives 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS
                Dim mANTIGUEDAD As Integer
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim w_Dias_Vacaciones As Integer
                Dim w_Provision As Double
                Dim w_Resultado() As DataRow

                w_Resultado = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If w_Resultado.Length > 0 Then
                    w_Dias_Vacaciones = w_Resultado(0)("dias_vacaciones")
                    w_Provision = (w_Dias_Vacaciones / 365) * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                CONCEPTOS("PVAC").Total = w_Provision

            End With

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium provision: the vacation provision scaled by porcentaje_prima. Example: 12
    ''' days, 15 paid days, a wage of 300 and 25% give about 147.95 × 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS
                Dim mANTIGUEDAD As Integer
                mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim w_Dias_Vacaciones As Integer
                Dim w_Porcentaje_Prima As Double
                Dim w_Provision As Double
                Dim w_Resultado() As DataRow

                w_Resultado = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
                If w_Resultado.Length > 0 Then
                    w_Dias_Vacaciones = w_Resultado(0)("dias_vacaciones")
                    w_Porcentaje_Prima = w_Resultado(0)("porcentaje_prima")
                    w_Provision = (w_Dias_Vacaciones / 365) * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (w_Porcentaje_Prima / 100)
                End If
                CONCEPTOS("PROPV").Total = w_Provision

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Retirement savings provision at a fixed 2% of integrated salary over the period days minus
    ''' days.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mPROVISION_SAR As Double
            Dim mDIAS_INC As Integer

            With mPERIODO
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                CONCEPTOS = mCONCEPTOS

                ' mDIAS_INC is read from DAUS, the absence total, so incapacity days are not
                ' subtracted. Example: 500 × (15 - 2) × 0.02 = 130.
                mDIAS_INC = CONCEPTOS("DAUS").Total

                mPROVISION_SAR = mTRABAJADOR.SueldoIntegrado * (.Dias - mDIAS_INC) * 0.02

                'ASIGNACION DE RENGLONES DE PROVISION
                CONCEPTOS("SAR").Total = mPROVISION_SAR

            End With


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Recomputes PERC and NOGR from scratch over the whole collection, so running it again gives
    ''' the same result. PERC gets every type P concept flagged Totaliza. NOGR gets every type P
    ''' concept in class AJUSTE. A concept can count toward both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If

                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
