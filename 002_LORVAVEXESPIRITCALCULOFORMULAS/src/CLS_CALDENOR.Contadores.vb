' Pieza de CLS_CALDENOR con los contadores de días y provisiones que llaman sus pasos de cálculo.
' Cada miembro es la forma que comparten la mayoría de las clases de cliente de 002 con el mismo nombre,
' con las claves de concepto de este cliente.
Partial Public Class CLS_CALDENOR

    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, mPER As CLS_PERIODO = mPERIODO, mCAD As String, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                    mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' ConceptosPrevisionSocial is searched as a comma-terminated list of keys. Any
                ' non-zero InStr position counts as a match.
                mCAD = mCONCEPTO.Clave.Trim & ","
                If InStr(gPARAMS02.ConceptosPrevisionSocial, mCAD) And mCONCEPTO.TipoConcepto.Trim = "P" Then
                    With CONCEPTOS("49")
                        .Total += mCONCEPTO.Total
                    End With
                End If
            Next
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qPERIODO As CLS_PERIODO, qSM As Double, qEPF As Double, qCAV As Double = 0, qRCA2 As Double, qSMLGDF As Double, qSMDGDF As Double
        Dim qDI As Integer, qDA As Integer, qSDINT As Double, qPCP As Double, qRT As Double, qPCPR As Double, qCUSR As Double
        Dim qCVP As Double, qAPINF As Double, qPRIMA_RT As Double
        Try
            qPERIODO = mPERIODO
            qCONCEPTOS = mCONCEPTOS
            qSM = gPARAMS02.SalarioMinimoDf
            ' With a minimum wage of 100, the cap is 2500 and the excess threshold is 300.
            qSMLGDF = qSM * 25
            qSMDGDF = qSM * 3
            ' Takes the newest rate row dated on or before the current clock time. If there is
            ' no row, every rate stays 0 and the IMSS provision comes out 0.
            Dim dr As System.Data.DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            Dim drw As System.Data.DataRow
            Dim qCFP As Double = 0, qCPP As Double = 0, qPDP As Double = 0, qCRPP As Double = 0, qIVP As Double = 0, qGUARD As Double = 0, qIVST As Double = 0, qRET As Double = 0
            If dr.Length > 0 Then
                drw = dr(0)
                ' These columns are read without a DBNull check. Only retiro, cvp and APINF
                ' fall back to 0.
                qCFP = drw.Item("cfp") : qCPP = drw.Item("cpp") : qPDP = drw.Item("pdp") : qCRPP = drw.Item("crpp") : qIVP = drw.Item("ivp") : qGUARD = drw.Item("guard") : qIVST = drw.Item("ivst")
                qRET = IIf(Not IsDBNull(drw.Item("retiro")), drw.Item("retiro"), 0)
                qCVP = IIf(Not IsDBNull(drw.Item("cvp")), drw.Item("cvp"), 0)
                qAPINF = IIf(Not IsDBNull(drw.Item("APINF")), drw.Item("APINF"), 0)

            End If

            ' qDI holds the DAUS (absence) days and qDA holds the DINCAP (incapacity) days.
            ' Fixed fee, excess, PDP and CRPP subtract only qDA. Risk, IVP, GUARD and CVP
            ' subtract both.
            qDI = qCONCEPTOS("DAUS").Total
            qDA = qCONCEPTOS("DINCAP").Total
            ' A worker with no employer-registration row gets a risk rate of 0, so qPRIMA_RT
            ' is 0.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dr.Length > 0 Then
                drw = dr(0)
                qRT = drw.Item("RIESGO_TRABAJO")
            Else
                qRT = 0
            End If
            qCFP = qSM * (qPERIODO.Dias - qDA) * (qCFP / 100)
            If mTRABAJADOR.SueldoIntegrado > qSMDGDF Then
                ' Only the part above 3 minimum wages is charged. With SueldoIntegrado 500,
                ' threshold 300, 15 days and rate 1.1: 200 * 15 * 0.011 = 33.
                qCPP = (mTRABAJADOR.SueldoIntegrado - qSMDGDF) * (qPERIODO.Dias - qDA) * (qCPP / 100)
            Else
                qCPP = 0
            End If
            qPDP = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - qDA) * (qPDP / 100)
            qCRPP = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - qDA) * (qCRPP / 100)
            qPRIMA_RT = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - (qDA + qDI)) * (qRT / 100)
            ' At or above 25 minimum wages, the base switches from SueldoIntegrado to qSM *
            ' qIVST. The same test is repeated for CVP below.
            If mTRABAJADOR.SueldoIntegrado >= qSMLGDF Then
                qIVP = qSM * qIVST * (qPERIODO.Dias - (qDA + qDI)) * (qIVP / 100)
            Else
                qIVP = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - (qDA + qDI)) * (qIVP / 100)
            End If
            qGUARD = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - (qDA + qDI)) * (qGUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= qSMLGDF Then
                qCVP = qSM * qIVST * (qPERIODO.Dias - (qDA + qDI)) * (qCVP / 100)
                qCAV = qSM * qIVST * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total) * (qAPINF / 100)
            Else
                qCVP = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - (qDA + qDI)) * (qCVP / 100)
                qCAV = mTRABAJADOR.SueldoIntegrado * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total) * (qAPINF / 100)
            End If

            qCONCEPTOS("PROIV").Total = qIVP
            qCONCEPTOS("PROCV").Total = qCVP
            ' PIMSP adds the eight employer parts only. qCAV and qRET are computed or read but
            ' are not part of this sum.
            qCONCEPTOS("PIMSP").Total = qCFP + qCPP + qPDP + qCRPP + qPRIMA_RT + qIVP + qGUARD + qCVP
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='D')"
                            mAUSENTISMOS = gdtAUSENTISMOSc.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length
                            .Item("DDESC").Total = mDIAS
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDIAS As Integer = 0

                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFiltro As String
                            Dim mAUSENTISMOS() As DataRow
                            Dim mFechaInicial As DateTime
                            Dim mFechaFinal As DateTime

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                      "(fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='X')"
                            mAUSENTISMOS = gdtAUSENTISMOSc.Select(mFiltro)
                            mDIAS = mAUSENTISMOS.Length
                            .Item("DIASX").Total = mDIAS
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)

        End Try

    End Function

    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim qVacaciones As String
                        Dim dr() As System.Data.DataRow
                        Dim dias As Integer = 0
                        ' A captured value in Cap1 overrides the calculation. The same rule
                        ' applies to DVIG, DNOM and SEPD.
                        If mCONCEPTOS("DVAC").Capturado = True Then
                            mCONCEPTOS("DVAC").Total = mCONCEPTOS("DVAC").Cap1
                        Else
                            Dim wFechaI, wFechaF As DateTime
                            ' Mode A counts vacations within the cut dates instead of the period
                            ' dates.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                wFechaI = .FechaCorteInicial
                                wFechaF = .FechaCorteFinal
                            Else
                                wFechaI = .FechaInicial
                                wFechaF = .FechaFinal
                            End If
                            ' Only the part of the window from the worker's last movement onward
                            ' is counted, when that movement falls inside the window.
                            If mTRABAJADOR.FechaUltimoMov >= wFechaI And mTRABAJADOR.FechaUltimoMov <= wFechaF Then
                                wFechaI = mTRABAJADOR.FechaUltimoMov
                            End If
                            qVacaciones = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(wFechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(wFechaF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            dr = gdtVACACIONES.Select(qVacaciones)
                            ' Each matching row counts as one vacation day.
                            dias = dr.Length
                            mCONCEPTOS("DVAC").Total = dias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On error, totals already written are kept and only a message is shown.
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message())
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR,
               mPER As CLS_PERIODO = mPERIODO,
                   CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                       mDAUS_VIG As Double = 0, mDAUS As Double = 0
            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' DVAC must already be computed, so c_DVAC_DiasDeVacaciones has to run before
                ' this.
                mDAUS_VIG = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                mDAUS = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - mDAUS_VIG
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Under PagoVigencia "NO", a period whose category starts with Q and that has
                    ' 15 or more absence days in this group gets a flat 15 DVIG days. That
                    ' replaces the value computed above.
                    If Mid(mPER.Categoria, 1, 1) = "Q" And mDAUS >= 15 Then
                        CONCEPTOS("DVIG").Total = 15
                    End If
                End If
                ' Absences larger than the days worked would give a negative count, so the result
                ' is held at zero.
                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR,
                  mPER As CLS_PERIODO = mPERIODO,
                      CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                         mDAUS_VIG As Double = 0, mDAUS As Double = 0, mDTRAB As Double = 0
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1        'DATOS CAPTURADO
                ' A captured DNOM also overwrites DVIG, so anything reading DVIG afterwards sees
                ' the captured days.
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        mDTRAB = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = mDTRAB - (mDAUS_VIG + mDAUS) + CONCEPTOS("SEPD").Total
                    Else
                        ' SEPD is read as it stands at call time. c_SEPD_SeptimoDia reads DNOM
                        ' itself, so the result depends on which of the two runs first.
                        mDTRAB = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                        mDAUS_VIG = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        mDAUS = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DNOM").Total = mDTRAB - mDAUS_VIG
                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
                        ' Each absence total is copied into its Cap1 so that the Cap1 and Total
                        ' sums of DAUS below agree.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        ' Worked example: 15 days worked, SEPD 2.5, DVAC 2, DIASC 0 and 3 absence
                        ' days give 15 + 2.5 - 2 - 3 = 12.5.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If
            End If
            ' This floor also applies to captured values.
            If CONCEPTOS("DNOM").Total < 0 Then
                CONCEPTOS("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Dias As Integer = 0
        Dim Digital
        Try
            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Digital = .Item("DNOM").Total / 6
                        Else
                            Digital = .Item("DVIG").Total / 6
                        End If

                        .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                        .Item("SEPD").Total = .Item("DVIG").Total / 6

                        ' Periods of exactly 7 days get no seventh-day amount.
                        If mPERIODO.Dias = 7 Then
                            .Item("SEPD").Cap1 = 0
                            .Item("SEPD").Total = 0
                        End If

                        ' This also writes DAUS. c_DAUS_DiasAusentismos writes DAUS too, so
                        ' whichever runs later decides what the provisions read.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        Else
                            ' Any PagoVigencia other than "NO", including an empty one, fixes DAUS
                            ' at 7.
                            .Item("DAUS").Total = 7
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
