' Computes day-count concepts for one worker and one payroll period and writes them into the
' shared concepts collection. That collection is the only output: none of these functions assigns
' a return value, so callers receive Nothing. The absence counters build a DataTable.Select filter
' on the worker key, an inclusive date window and a one-letter type, then count the matching rows
' in gdtFALTAS or gdtAUSENTISMOSc. Concepts marked Capturado keep their entered Cap1 instead of
' being computed. DAUS, DNOM, DVIG and concept 49 read totals left by the other functions, so the
' counters and the vacation count must run first, and every error is caught and shown in a message
' box, leaving whatever was already written.
Imports LORVAVEX.ESPIRIT.FORMULA
Imports System.Math

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

#Region " CONCEPTOS PERIODOS "

    ''' <summary>
    ''' Counts rows of type P in gdtFALTAS for the worker within the period window and stores the
    ''' count in both Cap1 and Total of DIASP. When the concept is not captured and PagoVigencia is
    ''' anything but NO, DIASP is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                             ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mDIASP As Integer
        Dim mDiasP_ As System.Data.DataRow()
        Dim mSelect As String

        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim FI As Date
        Dim FF As Date

        Try
            mTRA = mTRABAJADOR
            mDIAS = mCONCEPTOS
            mPER = mPERIODO
            mDIASP = 0

            ' A captured concept skips the lookup entirely and its entered Cap1 becomes the Total,
            ' so within this function a manual entry wins over the absence table.
            If mDIAS("DIASP").Capturado Then
                mDIAS("DIASP").Total = mDIAS("DIASP").Cap1
            Else
                'PAGO POR VIGENCIA

                If gPARAMS02.PagoVigencia = "NO" Then

                    'FECHAS INICIO Y FIN

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI = mPER.FechaCorteInicial
                        FF = mPER.FechaCorteFinal
                    Else
                        FI = mPER.FechaInicial
                        FF = mPER.FechaFinal
                    End If

                    ' When the worker's last movement date falls inside the window, counting
                    ' starts from that date and earlier rows are ignored. For a window from the
                    ' 1st to the 15th and a movement on the 10th, only rows dated the 10th to the
                    ' 15th count. A date outside the window leaves the window unchanged.
                    If mTRA.FechaUltimoMov >= FI And mTRA.FechaUltimoMov <= FF Then
                        FI = mTRA.FechaUltimoMov
                    End If

                    ' Single quotes in the key are doubled so that the key stays one quoted
                    ' literal in the DataTable filter expression. Both date bounds are inclusive
                    ' and are written as dd/MM/yyyy.
                    mSelect = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and " & _
                              "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                              "(tipo ='P')"
                    mDiasP_ = gdtFALTAS.Select(mSelect)
                    ' Each matching row counts as one day, so two rows for the same worker and
                    ' date add two.
                    mDIASP = mDiasP_.Length

                    ' Payroll type 1 is capped at 6 days, so 8 matching rows store 6. Other
                    ' payroll types keep the raw count.
                    If mTRA.ClaveTipoNomina.Trim = "1" And mDIASP > 6 Then mDIASP = 6

                    ' Cap1 is written as well as Total because DAUS builds its Cap1 from the Cap1
                    ' of this concept.
                    mDIAS("DIASP").Cap1 = mDIASP
                    mDIAS("DIASP").Total = mDIASP

                End If

            End If

        Catch ex As Exception
            ' Errors are only reported, not rethrown, so the payroll run continues with whatever
            ' DIASP held when the failure happened.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same procedure as the permit count, but for rows of type R in gdtFALTAS. It uses
    ''' the same capture override, window and 6-day cap for payroll type 1, and writes to both Cap1
    ''' and Total of DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mDIASR As Integer
        Dim mDiasR_ As System.Data.DataRow()
        Dim mSelect As String

        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim FI As Date
        Dim FF As Date

        Try
            mTRA = mTRABAJADOR
            mDIAS = mCONCEPTOS
            mPER = mPERIODO
            mDIASR = 0


            If mDIAS("DIASR").Capturado Then
                mDIAS("DIASR").Total = mDIAS("DIASR").Cap1
            Else
                'PAGO POR VIGENCIA

                If gPARAMS02.PagoVigencia = "NO" Then

                    'FECHAS INICIO Y FIN

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI = mPER.FechaCorteInicial
                        FF = mPER.FechaCorteFinal
                    Else
                        FI = mPER.FechaInicial
                        FF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= FI And mTRA.FechaUltimoMov <= FF Then
                        FI = mTRA.FechaUltimoMov
                    End If

                    mSelect = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and " & _
                              "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                              "(tipo ='R')"
                    mDiasR_ = gdtFALTAS.Select(mSelect)
                    mDIASR = mDiasR_.Length

                    If mTRA.ClaveTipoNomina.Trim = "1" And mDIASR > 6 Then mDIASR = 6

                    mDIAS("DIASR").Cap1 = mDIASR
                    mDIAS("DIASR").Total = mDIASR

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same procedure for rows of type S in gdtFALTAS. It fills Cap1 and Total of DIASS
    ''' and applies the same cap for payroll type 1.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mDIASS As Integer
        Dim mDiasS_ As System.Data.DataRow()
        Dim mSelect As String

        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim FI As Date
        Dim FF As Date

        Try
            mTRA = mTRABAJADOR
            mDIAS = mCONCEPTOS
            mPER = mPERIODO
            mDIASS = 0


            If mDIAS("DIASS").Capturado Then
                mDIAS("DIASS").Total = mDIAS("DIASS").Cap1
            Else
                'PAGO POR VIGENCIA

                If gPARAMS02.PagoVigencia = "NO" Then

                    'FECHAS INICIO Y FIN

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI = mPER.FechaCorteInicial
                        FF = mPER.FechaCorteFinal
                    Else
                        FI = mPER.FechaInicial
                        FF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= FI And mTRA.FechaUltimoMov <= FF Then
                        FI = mTRA.FechaUltimoMov
                    End If

                    mSelect = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and " & _
                              "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                              "(tipo ='S')"
                    mDiasS_ = gdtFALTAS.Select(mSelect)
                    mDIASS = mDiasS_.Length
                    If mTRA.ClaveTipoNomina.Trim = "1" And mDIASS > 6 Then mDIASS = 6

                    mDIAS("DIASS").Cap1 = mDIASS
                    mDIAS("DIASS").Total = mDIASS

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, taking Cap1 from their Cap1 values and
    ''' Total from their Totals, so it must run after those counters. It ignores the Capturado flag
    ''' and writes nothing when PagoVigencia is not NO.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing

        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim FI As Date
        Dim FF As Date

        Try
            mTRA = mTRABAJADOR
            mDIAS = mCONCEPTOS
            mPER = mPERIODO
            Dim mDAUS As Integer = 0

            If gPARAMS02.PagoVigencia = "NO" Then

                'FECHAS INICIO Y FIN
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FI = mPER.FechaCorteInicial
                    FF = mPER.FechaCorteFinal
                Else
                    FI = mPER.FechaInicial
                    FF = mPER.FechaFinal
                End If

                If mTRA.FechaUltimoMov >= FI And mTRA.FechaUltimoMov <= FF Then
                    FI = mTRA.FechaUltimoMov
                End If

                ' For example, DIASF 1, DIASP 2 and the other three at 0 give DAUS 3. DINCAP,
                ' DIASM and DIAST are not part of this sum, unlike the final DAUS total set in the
                ' payroll-days function.
                mDIAS("DAUS").Cap1 = mDIAS("DIASF").Cap1 + mDIAS("DIASO").Cap1 + mDIAS("DIASP").Cap1 + mDIAS("DIASR").Cap1 + mDIAS("DIASS").Cap1
                mDIAS("DAUS").Total = mDIAS("DIASF").Total + mDIAS("DIASO").Total + mDIAS("DIASP").Total + mDIAS("DIASR").Total + mDIAS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type C in gdtAUSENTISMOSc using the same capture override and window as the
    ''' absence counters. Unlike those counters, it writes only Total and applies no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                             ByVal mPERIODO As CLS_PERIODO, _
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mDIASC As Integer
        Dim mDiasC_ As System.Data.DataRow()
        Dim mSelect As String

        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim FI As Date
        Dim FF As Date

        Try
            mTRA = mTRABAJADOR
            mDIAS = mCONCEPTOS
            mPER = mPERIODO
            mDIASC = 0


            If mDIAS("DIASC").Capturado Then
                mDIAS("DIASC").Total = mDIAS("DIASC").Cap1
            Else
                'PAGO POR VIGENCIA

                If gPARAMS02.PagoVigencia = "NO" Then

                    'FECHAS INICIO Y FIN

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI = mPER.FechaCorteInicial
                        FF = mPER.FechaCorteFinal
                    Else
                        FI = mPER.FechaInicial
                        FF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= FI And mTRA.FechaUltimoMov <= FF Then
                        FI = mTRA.FechaUltimoMov
                    End If

                    mSelect = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and " & _
                              "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                              "(tipo ='C')"
                    mDiasC_ = gdtAUSENTISMOSc.Select(mSelect)
                    mDIASC = mDiasC_.Length

                    mDIAS("DIASC").Total = mDIASC

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts rows of type D in gdtAUSENTISMOSc into the Total of DDESC, using the capture override
    ''' and window of the other counters and no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mDDESC As Integer
        Dim mDDESC_ As System.Data.DataRow()
        Dim mSelect As String

        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim FI As Date
        Dim FF As Date

        Try
            mTRA = mTRABAJADOR
            mDIAS = mCONCEPTOS
            mPER = mPERIODO
            mDDESC = 0


            If mDIAS("DDESC").Capturado Then
                mDIAS("DDESC").Total = mDIAS("DDESC").Cap1
            Else
                'PAGO POR VIGENCIA

                If gPARAMS02.PagoVigencia = "NO" Then

                    'FECHAS INICIO Y FIN

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI = mPER.FechaCorteInicial
                        FF = mPER.FechaCorteFinal
                    Else
                        FI = mPER.FechaInicial
                        FF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= FI And mTRA.FechaUltimoMov <= FF Then
                        FI = mTRA.FechaUltimoMov
                    End If

                    mSelect = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and " & _
                              "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                              "(tipo ='D')"
                    mDDESC_ = gdtAUSENTISMOSc.Select(mSelect)
                    mDDESC = mDDESC_.Length

                    mDIAS("DDESC").Total = mDDESC

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts rows of type X in gdtAUSENTISMOSc into the Total of DIASX, under the same rules as
    ''' the rest-day count.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                ByVal mPERIODO As CLS_PERIODO, _
                                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mDIASX As Integer
        Dim mDIASX_ As System.Data.DataRow()
        Dim mSelect As String

        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim FI As Date
        Dim FF As Date

        Try
            mTRA = mTRABAJADOR
            mDIAS = mCONCEPTOS
            mPER = mPERIODO
            mDIASX = 0

            If mDIAS("DIASX").Capturado Then
                mDIAS("DIASX").Total = mDIAS("DIASX").Cap1
            Else
                'PAGO POR VIGENCIA

                If gPARAMS02.PagoVigencia = "NO" Then

                    'FECHAS INICIO Y FIN

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI = mPER.FechaCorteInicial
                        FF = mPER.FechaCorteFinal
                    Else
                        FI = mPER.FechaInicial
                        FF = mPER.FechaFinal
                    End If

                    If mTRA.FechaUltimoMov >= FI And mTRA.FechaUltimoMov <= FF Then
                        FI = mTRA.FechaUltimoMov
                    End If

                    mSelect = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='X')"
                    mDIASX_ = gdtAUSENTISMOSc.Select(mSelect)
                    mDIASX = mDIASX_.Length
                    mDIAS("DIASX").Total = mDIASX

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts rows of type V in gdtAUSENTISMOSc into DVAC.Total. Unlike the other counters it
    ''' checks neither Capturado nor PagoVigencia, so it overwrites DVAC on each call.
    ''' c_DIAS_DiasVacaciones also writes DVAC, so when both run, the later one decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mDVAC As Integer
        Dim mDVAC_ As System.Data.DataRow()
        Dim mSelect As String

        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim FI As Date
        Dim FF As Date

        Try
            mTRA = mTRABAJADOR
            mDIAS = mCONCEPTOS
            mPER = mPERIODO
            mDVAC = 0

            ' The window is chosen by TipoCorteVacaciones rather than the absence setting, so
            ' vacations and absences can use different date ranges within the same period.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FI = mPER.FechaCorteInicial
                FF = mPER.FechaCorteFinal
            Else
                FI = mPER.FechaInicial
                FF = mPER.FechaFinal
            End If

            If mTRA.FechaUltimoMov >= FI And mTRA.FechaUltimoMov <= FF Then
                FI = mTRA.FechaUltimoMov
            End If

            mSelect = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='V')"
            mDVAC_ = gdtAUSENTISMOSc.Select(mSelect)
            mDVAC = mDVAC_.Length
            mDIAS("DVAC").Total = mDVAC

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

#End Region

#Region " CONCEPTOS SUBSIDIOS HONORARIOS Y A.H."

    ''' <summary>
    ''' Derives payroll days DNOM from worked days, the DVAC and DIASC totals and SEPD. In the
    ''' non-vigencia path it also copies the absence totals into Cap1 and refreshes DAUS and DVIG.
    ''' It reads DVIG, DVAC, DIASC, SEPD and the absence totals, so those must be computed first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing

        Dim mDAUS As Double = 0
        Dim mDAUS_VIG As Double = 0
        Dim mDNOM As Double = 0

        Try
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mDIAS = mCONCEPTOS

            ' A captured DNOM also sets DVIG to the same entered value.
            If mDIAS("DNOM").Capturado Then
                mDIAS("DNOM").Total = mDIAS("DNOM").Cap1
                mDIAS("DVIG").Total = mDIAS("DNOM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then 'PAGO VIGENCIA
                    ' In this path mDAUS and mDAUS_VIG are still 0, so the result is
                    ' DiasTrabajados minus DVAC plus SEPD. For values of 7, 1 and 0 that gives 6.
                    mDIAS("DNOM").Total = mTRA.DiasTrabajados - mDIAS("DVAC").Total
                    mDNOM = mDIAS("DNOM").Total
                    mDIAS("DNOM").Total = mDNOM - (mDAUS + mDAUS_VIG) + mDIAS("SEPD").Total
                Else 'NO PAGO VIGENCIA
                    ' For payroll type 1 outside the year-end period, a DVIG above 6 fixes the
                    ' base at 6 plus SEPD instead of using the worked days.
                    If mTRA.ClaveTipoNomina.Trim = "1" And mDIAS("DVIG").Total > 6 And Not mPER.IsAnioFin Then
                        mDNOM = 6 + mDIAS("SEPD").Total
                    Else
                        mDNOM = mTRA.DiasTrabajados + mDIAS("SEPD").Total
                    End If

                    ' Only the DVAC and DIASC totals gathered in mDAUS are subtracted from the
                    ' base.
                    mDAUS = mDIAS("DVAC").Total + mDIAS("DIASC").Total
                    mDAUS_VIG = mDIAS("DIASF").Total + mDIAS("DINCAP").Total + mDIAS("DIASM").Total + mDIAS("DIAST").Total + mDIAS("DIASO").Total + mDIAS("DIASP").Total + mDIAS("DIASR").Total + mDIAS("DIASS").Total
                    ' For example, payroll type 1 with DVIG 7, SEPD 0, DVAC 1 and DIASC 0 gives a
                    ' base of 6 and DNOM of 5.
                    mDIAS("DNOM").Total = mDNOM - mDAUS

                    ' This second cap covers a base that came from DiasTrabajados plus SEPD. For
                    ' example, type 1 with DVIG 5, 8 worked days and nothing subtracted gives 8,
                    ' which is cut to 6 outside year end.
                    If mTRA.ClaveTipoNomina.Trim = "1" And mDIAS("DNOM").Total > 6 And Not mPER.IsAnioFin Then
                        mDIAS("DNOM").Total = 6
                    End If

                    '******* ACTUALIZAR AUSENTISMOS DIAS SIN IMPORTAR VIGENCIA
                    If mDIAS("DNOM").Total < 0 Then mDIAS("DNOM").Total = 0
                    ' Each absence Total is copied into its Cap1 so that the Cap1-based DAUS sum
                    ' below matches the computed totals.
                    mDIAS("DIASF").Cap1 = mDIAS("DIASF").Total
                    mDIAS("DINCAP").Cap1 = mDIAS("DINCAP").Total
                    mDIAS("DIASM").Cap1 = mDIAS("DIASM").Total
                    mDIAS("DIAST").Cap1 = mDIAS("DIAST").Total
                    mDIAS("DIASO").Cap1 = mDIAS("DIASO").Total
                    mDIAS("DIASP").Cap1 = mDIAS("DIASP").Total
                    mDIAS("DIASR").Cap1 = mDIAS("DIASR").Total
                    mDIAS("DIASS").Cap1 = mDIAS("DIASS").Total
                    ' DAUS.Total is first set here from five concepts and then replaced further
                    ' down by the eight-concept sum, which is the value that remains.
                    mDIAS("DAUS").Cap1 = mDIAS("DIASF").Cap1 + mDIAS("DIASO").Cap1 + mDIAS("DIASP").Cap1 + mDIAS("DIASR").Cap1 + mDIAS("DIASS").Cap1
                    mDIAS("DAUS").Total = mDIAS("DIASF").Total + mDIAS("DIASO").Total + mDIAS("DIASP").Total + mDIAS("DIASR").Total + mDIAS("DIASS").Total
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' DVIG is overwritten with the final DNOM only when PagoVigencia is
                        ' exactly NO, so any value other than SI or NO skips this step.
                        mDIAS("DVIG").Total = mDIAS("DNOM").Total
                    End If
                    mDIAS("DAUS").Total = mDIAS("DIASF").Total + mDIAS("DINCAP").Total + mDIAS("DIASM").Total + mDIAS("DIAST").Total + mDIAS("DIASO").Total + mDIAS("DIASP").Total + mDIAS("DIASR").Total + mDIAS("DIASS").Total
                    '****************************************************
                End If
                ' This clamp at 0 applies to both the SI path and the other path.
                If mDIAS("DNOM").Total < 0 Then mDIAS("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes social-provision concept 49 in three steps. It first adds the totals of the
    ''' configured concepts onto 49. It then exempts up to the minimum wage times the payroll days,
    ''' truncated. Finally it splits 49 into exempt and taxable parts and adds them onto EXEN and
    ''' PGR1. Because 49, EXEN and PGR1 are added to rather than reset, a second call for the same
    ''' worker counts everything twice.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim mDIAS As Integer
        Dim mP49 As Double = 0
        Dim mP49Excento As Double = 0
        Dim mSMG As Double = 0
        Dim rConcepto As Object

        Try
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            ' The day count is DNOM plus DPEND, so DNOM must already be computed. The sum is
            ' stored in an Integer.
            mDIAS = mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total
            mSMG = GetSalarioMinimo_(mTRA, mPER)
            mP49 = mSMG * mDIAS
            ' For example, a minimum wage of 100.5 over 7 days gives 703.5, which is truncated to
            ' an exempt cap of 703.
            mP49 = Decimal.Truncate(mP49)

            ' Each concept code listed in ConceptosPrevisionSocial adds its Total onto 49, on top
            ' of any value 49 already held.
            For Each rConcepto In gPARAMS02.ConceptosPrevisionSocial
                mCONCEPTOS_("49").Total += mCONCEPTOS_(rConcepto).Total
            Next

            ' The exempt part is the smaller of the 49 total and the cap, so a total of 900
            ' against a cap of 703 exempts 703.
            mP49Excento = IIf(mCONCEPTOS_("49").Total <= mP49, mCONCEPTOS_("49").Total, mP49)

            mCONCEPTOS_("EX49").Total = mP49Excento
            mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("EX49").Total
            ' Only the amount above the exempt part goes to PGR1, so with 900 and 703 PGR1 grows
            ' by 197.
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("49").Total - mCONCEPTOS_("EX49").Total
            mCONCEPTOS_("49").Exento = mP49Excento
            ' Gravado is Total minus Exento, which matches the amount just added to PGR1.
            mCONCEPTOS_("49").Gravado = mCONCEPTOS_("49").Total - mCONCEPTOS_("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CONCEPTOS VIGENCIAS "

    ''' <summary>
    ''' Sets DVAC from the worker's vacation days. A captured DVAC with Cap1 of 0 leaves the
    ''' existing Total untouched, and so does a non-captured worker with no vacation days, so a
    ''' value written earlier by the vacation counter survives in both cases.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mDIAS_VAC As Integer = 0

        Try
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mDIAS = mCONCEPTOS

            If mDIAS("DVAC").Capturado Then
                If mDIAS("DVAC").Cap1 <> 0 Then mDIAS("DVAC").Total = mDIAS("DVAC").Cap1
            Else
                mDIAS_VAC = mTRA.DiasVacaciones

                If mDIAS_VAC > 0 Then
                    mDIAS("DVAC").Total = mDIAS_VAC
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes valid days DVIG as worked days minus DVAC, DIASC, DDESC and DPXP. It then applies
    ''' payroll-type limits and, when PagoVigencia is NO, the absence days. DNOM later reads this
    ''' result.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mDIASBON As Double = 0
        Dim mDIASAUS As Double = 0

        Dim mDIAS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim mTRA As CLS_TRABAJADORc = Nothing
        Dim mPER As CLS_PERIODO = Nothing
        Try
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mDIAS = mCONCEPTOS

            If mDIAS("DVIG").Capturado Then
                mDIAS("DVIG").Total = mDIAS("DVIG").Cap1
            Else
                mDIASBON = mDIAS("DVAC").Total + mDIAS("DIASC").Total + mDIAS("DDESC").Total + mDIAS("DPXP").Total
                ' This absence sum covers eight concepts, including DINCAP, DIASM and DIAST, which
                ' the DAUS function leaves out.
                mDIASAUS = mDIAS("DIASF").Total + mDIAS("DINCAP").Total + mDIAS("DIASM").Total + mDIAS("DIAST").Total + mDIAS("DIASO").Total + mDIAS("DIASP").Total + mDIAS("DIASR").Total + mDIAS("DIASS").Total
                ' For example, 7 worked days with DVAC 1 and no other such days give 6.
                mDIAS("DVIG").Total = mTRA.DiasTrabajados - mDIASBON

                ' For payroll type 1 outside year end, DVIG is capped at 6 before absences are
                ' considered.
                If mTRA.ClaveTipoNomina.Trim = "1" And mDIAS("DVIG").Total > 6 And Not mPER.IsAnioFin Then
                    mDIAS("DVIG").Total = 6
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a type 1 worker outside year end, 6 or more absence days set DVIG to
                    ' exactly 6. For a type 2 worker, 15 or more set it to 15. Otherwise the
                    ' absences are subtracted, so 6 days with 2 absences give 4.
                    If mTRA.ClaveTipoNomina.Trim = "1" And mDIASAUS >= 6 And Not mPER.IsAnioFin Then 'MODIFICADO 23010
                        mDIAS("DVIG").Total = 6
                    ElseIf mTRA.ClaveTipoNomina.Trim = "2" And mDIASAUS >= 15 Then
                        mDIAS("DVIG").Total = 15
                    Else
                        mDIAS("DVIG").Total -= mDIASAUS
                    End If
                End If

                ' Subtracting absences can go below zero, as with 3 days minus 5 absences, so the
                ' result is clamped at 0.
                If mDIAS("DVIG").Total < 0 Then mDIAS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
