' Computes a worker's day-count payroll concepts for one period and stores them in the concept
' collection under short keys. Each absence counter keeps a captured value (Capturado set, so
' Total takes Cap1) or counts the rows of a global DataTable that match the worker's key, a date
' range and a one-letter type. The date range uses the period's cut-off dates or its regular
' dates, depending on a global parameter, and starts at the worker's last movement date when that
' date falls inside the range. The aggregate methods (DNOM, DVIG, SEPD, DAUS, 49) read the totals
' that other methods left in the collection, so their results depend on the order in which the
' caller runs them. Every method catches its own exceptions and shows them in a message box
' instead of passing them on.
Imports LORVAVEX.ESPIRIT.CLS_CRYSTAL

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills DIASP. A captured value is kept as is. Otherwise the concept is computed only when
    ''' PagoVigencia is "NO", by counting type 'P' rows in gdtFALTAS. With any other PagoVigencia
    ''' value, DIASP is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorC = mTRABAJADOR
            Dim mCONCEPTOSC = mCONCEPTOS
            Dim mPeriodoC = mPERIODO
            Dim mDiasPermisoSinSueldo As Integer = 0
            ' A captured entry wins, and the table is not read. Only Total is set from Cap1, so
            ' Cap1 keeps the captured figure.
            If mCONCEPTOSC("DIASP").Capturado Then
                mCONCEPTOSC("DIASP").Total = mCONCEPTOSC("DIASP").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mConsultaP As String, mFALTAS() As Data.DataRow
                    Dim mFechaInicio As Date, mFechaFin As Date
                    ' A cut type of "A" selects the period's cut-off dates. Any other value,
                    ' including an empty one, uses the regular start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = mPeriodoC.FechaCorteInicial
                        mFechaFin = mPeriodoC.FechaCorteFinal
                    Else
                        mFechaInicio = mPeriodoC.FechaInicial
                        mFechaFin = mPeriodoC.FechaFinal
                    End If


                    ' The range is narrowed only when the last movement lies inside it. Example:
                    ' with a range of 01/03–15/03 and a last movement of 10/03, counting starts at
                    ' 10/03. With a last movement of 20/02, the range stays 01/03–15/03.
                    If mTrabajadorC.FechaUltimoMov >= mFechaInicio And mTrabajadorC.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = mTrabajadorC.FechaUltimoMov
                    End If
                    ' The trimmed worker key, both dates formatted as dd/MM/yyyy text, and the
                    ' type letter make up a DataTable.Select filter. Each matching row counts as
                    ' one day, and no matching rows gives 0.
                    mConsultaP = "(cve146='" & mTrabajadorC.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                    mFALTAS = gdtFALTAS.Select(mConsultaP)
                    mDiasPermisoSinSueldo = mFALTAS.Length

                    ' Only payroll type "1" (after trimming) is capped at 6. Example: 8 matching
                    ' rows give 6, while 4 rows stay 4. Other payroll types keep the full count.
                    If mTrabajadorC.ClaveTipoNomina.Trim = "1" And mDiasPermisoSinSueldo > 6 Then
                        mDiasPermisoSinSueldo = 6
                    End If
                    ' Cap1 and Total both receive the count, so the sums built from Cap1 and from
                    ' Total agree for this concept.
                    mCONCEPTOSC("DIASP").Cap1 = mDiasPermisoSinSueldo
                    mCONCEPTOSC("DIASP").Total = mDiasPermisoSinSueldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as c_DIASP_DiasPermisoSinSueldo but counts type 'R' rows of gdtFALTAS
    ''' into DIASR. It also caps the count at 6 for payroll type "1" and computes nothing unless
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorC = mTRABAJADOR
            Dim mCONCEPTOSC = mCONCEPTOS
            Dim mPeriodoC = mPERIODO
            Dim mDiasRetardo As Integer = 0
            If mCONCEPTOSC("DIASR").Capturado Then
                mCONCEPTOSC("DIASR").Total = mCONCEPTOSC("DIASR").Cap1

            Else


                ' With PagoVigencia other than "NO", a DIASR that was not captured keeps whatever
                ' Cap1 and Total it already held.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mConsultaP As String, mFALTAS() As Data.DataRow
                    Dim mFechaInicio As Date, mFechaFin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = mPeriodoC.FechaCorteInicial
                        mFechaFin = mPeriodoC.FechaCorteFinal
                    Else
                        mFechaInicio = mPeriodoC.FechaInicial
                        mFechaFin = mPeriodoC.FechaFinal
                    End If


                    If mTrabajadorC.FechaUltimoMov >= mFechaInicio And mTrabajadorC.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = mTrabajadorC.FechaUltimoMov
                    End If
                    mConsultaP = "(cve146='" & mTrabajadorC.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                    mFALTAS = gdtFALTAS.Select(mConsultaP)
                    mDiasRetardo = mFALTAS.Length

                    ' Example: 7 type 'R' rows for a payroll type "1" worker give DIASR 6.
                    If mTrabajadorC.ClaveTipoNomina.Trim = "1" And mDiasRetardo > 6 Then
                        mDiasRetardo = 6
                    End If
                    mCONCEPTOSC("DIASR").Cap1 = mDiasRetardo
                    mCONCEPTOSC("DIASR").Total = mDiasRetardo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as c_DIASP_DiasPermisoSinSueldo but counts type 'S' rows of gdtFALTAS
    ''' into DIASS. It applies the same cap of 6 for payroll type "1" and sets both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorC = mTRABAJADOR
            Dim mCONCEPTOSC = mCONCEPTOS
            Dim mPeriodoC = mPERIODO
            Dim mDiasSuspendido As Integer = 0
            If mCONCEPTOSC("DIASS").Capturado Then
                mCONCEPTOSC("DIASS").Total = mCONCEPTOSC("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mConsultaP As String, mFALTAS() As Data.DataRow
                    Dim mFechaInicio As Date, mFechaFin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = mPeriodoC.FechaCorteInicial
                        mFechaFin = mPeriodoC.FechaCorteFinal
                    Else
                        mFechaInicio = mPeriodoC.FechaInicial
                        mFechaFin = mPeriodoC.FechaFinal
                    End If


                    If mTrabajadorC.FechaUltimoMov >= mFechaInicio And mTrabajadorC.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = mTrabajadorC.FechaUltimoMov
                    End If
                    ' The letter 'S' is the only part of the filter that differs from the DIASP
                    ' and DIASR counters.
                    mConsultaP = "(cve146='" & mTrabajadorC.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                    mFALTAS = gdtFALTAS.Select(mConsultaP)
                    mDiasSuspendido = mFALTAS.Length

                    If mTrabajadorC.ClaveTipoNomina.Trim = "1" And mDiasSuspendido > 6 Then
                        mDiasSuspendido = 6
                    End If
                    mCONCEPTOSC("DIASS").Cap1 = mDiasSuspendido
                    mCONCEPTOSC("DIASS").Total = mDiasSuspendido
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums five absence concepts into DAUS, only when PagoVigencia is "NO". Unlike the counters,
    ''' it does not check Capturado, so it overwrites any DAUS value already in the collection.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTrabajadorC = mTRABAJADOR
            Dim mCONCEPTOSC = mCONCEPTOS
            Dim mPeriodoC = mPERIODO
            Dim mDiasAusentismos As Integer = 0


            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFechaInicio As Date, mFechaFin As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicio = mPeriodoC.FechaCorteInicial
                    mFechaFin = mPeriodoC.FechaCorteFinal
                Else
                    mFechaInicio = mPeriodoC.FechaInicial
                    mFechaFin = mPeriodoC.FechaFinal
                End If

                If mTrabajadorC.FechaUltimoMov >= mFechaInicio And mTrabajadorC.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = mTrabajadorC.FechaUltimoMov
                    End If

                    ' Cap1 is the sum of the Cap1 values of DIASF, DIASO, DIASP, DIASR and DIASS,
                    ' and Total is the sum of their Totals. DINCAP, DIASM and DIAST are not
                    ' included here, unlike the eight-term sums in c_DNOM_DiasDeNomina and
                    ' c_SEPD_SeptimoDia. Example: DIASF 2, DIASP 1 and the rest 0 give DAUS 3.
                    mCONCEPTOSC("DAUS").Cap1 = mCONCEPTOSC("DIASF").Cap1 +
                                                    mCONCEPTOSC("DIASO").Cap1 +
                                                    mCONCEPTOSC("DIASP").Cap1 +
                                                    mCONCEPTOSC("DIASR").Cap1 +
                                                    mCONCEPTOSC("DIASS").Cap1
                    mCONCEPTOSC("DAUS").Total = mCONCEPTOSC("DIASF").Total +
                                                    mCONCEPTOSC("DIASO").Total +
                                                    mCONCEPTOSC("DIASP").Total +
                                                    mCONCEPTOSC("DIASR").Total +
                                                    mCONCEPTOSC("DIASS").Total
                End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'C' rows from gdtAUSENTISMOSc, not gdtFALTAS, into DIASC when PagoVigencia is
    ''' "NO". This count has no cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorC = mTRABAJADOR
            Dim mCONCEPTOSC = mCONCEPTOS
            Dim mPeriodoC = mPERIODO
            Dim mDiasPermisoConSueldo As Integer = 0

            If mCONCEPTOSC("DIASC").Capturado Then
                mCONCEPTOSC("DIASC").Total = mCONCEPTOSC("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mConsultaC As String, mAUSENTISMOSc() As Data.DataRow
                    Dim mFechaInicio As Date
                    Dim mFechaFin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = mPeriodoC.FechaCorteInicial
                        mFechaFin = mPeriodoC.FechaCorteFinal
                    Else
                        mFechaInicio = mPeriodoC.FechaInicial
                        mFechaFin = mPeriodoC.FechaFinal
                    End If

                    If mTrabajadorC.FechaUltimoMov >= mFechaInicio And mTrabajadorC.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = mTrabajadorC.FechaUltimoMov
                    End If
                    mConsultaC = "(cve146='" & mTrabajadorC.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='C')"
                    mAUSENTISMOSc = gdtAUSENTISMOSc.Select(mConsultaC)
                    mDiasPermisoConSueldo = mAUSENTISMOSc.Length
                    ' Only Total is written, so a DIASC that was not captured keeps its previous
                    ' Cap1. c_DNOM_DiasDeNomina and c_DVIG_DiasTrabajados read DIASC's Total.
                    mCONCEPTOSC("DIASC").Total = mDiasPermisoConSueldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'D' rows of gdtAUSENTISMOSc into DDESC Total, with the same captured check,
    ''' PagoVigencia gate and date range as the other counters. It has no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorC = mTRABAJADOR
            Dim mCONCEPTOSC = mCONCEPTOS
            Dim mPeriodoC = mPERIODO
            Dim mDiasDescanso As Integer = 0

            If mCONCEPTOSC("DDESC").Capturado Then
                mCONCEPTOSC("DDESC").Total = mCONCEPTOSC("DDESC").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mConsultaC As String, mAUSENTISMOSc() As Data.DataRow
                    Dim mFechaInicio As Date
                    Dim mFechaFin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = mPeriodoC.FechaCorteInicial
                        mFechaFin = mPeriodoC.FechaCorteFinal
                    Else
                        mFechaInicio = mPeriodoC.FechaInicial
                        mFechaFin = mPeriodoC.FechaFinal
                    End If

                    If mTrabajadorC.FechaUltimoMov >= mFechaInicio And mTrabajadorC.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = mTrabajadorC.FechaUltimoMov
                    End If
                    ' No method here reads the resulting DDESC Total, so it only affects callers
                    ' that read DDESC.
                    mConsultaC = "(cve146='" & mTrabajadorC.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='D')"
                    mAUSENTISMOSc = gdtAUSENTISMOSc.Select(mConsultaC)
                    mDiasDescanso = mAUSENTISMOSc.Length
                    mCONCEPTOSC("DDESC").Total = mDiasDescanso
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'X' rows of gdtAUSENTISMOSc into DIASX Total, only when DIASX is not captured
    ''' and PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorC = mTRABAJADOR
            Dim mCONCEPTOSC = mCONCEPTOS
            Dim mPeriodoC = mPERIODO
            Dim mDiasDescansoxVacaciones As Integer = 0
            If mCONCEPTOSC("DIASX").Capturado Then
                mCONCEPTOSC("DIASX").Total = mCONCEPTOSC("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mConsultaC As String, mAUSENTISMOSc() As Data.DataRow
                    Dim mFechaInicio As Date
                    Dim mFechaFin As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicio = mPeriodoC.FechaCorteInicial
                        mFechaFin = mPeriodoC.FechaCorteFinal
                    Else
                        mFechaInicio = mPeriodoC.FechaInicial
                        mFechaFin = mPeriodoC.FechaFinal
                    End If

                    If mTrabajadorC.FechaUltimoMov >= mFechaInicio And mTrabajadorC.FechaUltimoMov <= mFechaFin Then
                        mFechaInicio = mTrabajadorC.FechaUltimoMov
                    End If
                    mConsultaC = "(cve146='" & mTrabajadorC.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='X')"
                    mAUSENTISMOSc = gdtAUSENTISMOSc.Select(mConsultaC)
                    mDiasDescansoxVacaciones = mAUSENTISMOSc.Length
                    mCONCEPTOSC("DIASX").Total = mDiasDescansoxVacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days into DVAC Total. Unlike the absence counters, it runs whatever
    ''' PagoVigencia is. It reads gdtVACACIONES, whose columns are named CLAVE_TRABAJADOR, FECHA and
    ''' CLAVE_AUSENTISMO.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorC = mTRABAJADOR
            Dim mCONCEPTOSC = mCONCEPTOS
            Dim mPeriodoC = mPERIODO
            Dim mDiasVacaciones As Integer = 0
            If mCONCEPTOSC("DVAC").Capturado Then
                mCONCEPTOSC("DVAC").Total = mCONCEPTOSC("DVAC").Cap1
            Else
                Dim mConsultaV As String, mVACACIONES() As Data.DataRow
                Dim mFechaInicio As Date
                Dim mFechaFin As Date
                ' The choice between cut-off and regular dates comes from TipoCorteVacaciones,
                ' which is separate from the parameter the absence counters use.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFechaInicio = mPeriodoC.FechaCorteInicial
                    mFechaFin = mPeriodoC.FechaCorteFinal
                Else
                    mFechaInicio = mPeriodoC.FechaInicial
                    mFechaFin = mPeriodoC.FechaFinal
                End If

                If mTrabajadorC.FechaUltimoMov >= mFechaInicio And mTrabajadorC.FechaUltimoMov <= mFechaFin Then
                    mFechaInicio = mTrabajadorC.FechaUltimoMov
                End If
                ' Only rows with CLAVE_AUSENTISMO 'V' count. The range is still narrowed by the
                ' last movement date, as in the absence counters.
                mConsultaV = "(CLAVE_TRABAJADOR='" & mTrabajadorC.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                mVACACIONES = gdtVACACIONES.Select(mConsultaV)
                mDiasVacaciones = mVACACIONES.Length
                mCONCEPTOSC("DVAC").Total = mDiasVacaciones
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out DNOM, the payable days. A captured DNOM also sets DVIG. A captured DVIG is copied
    ''' into DNOM. Otherwise the formula depends on PagoVigencia. Every branch ends with DNOM
    ''' floored at zero.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrabajadorC As CLS_TRABAJADORc
        Dim mPeriodoC As CLS_PERIODO
        Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS
        Dim mAcumVac As Double = 0, mAcumAus As Double = 0, mAcumAusT As Double = 0
        Try
            mTrabajadorC = mTRABAJADOR
            mPeriodoC = mPERIODO
            mCONCEPTOSC = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG's Total with the same Cap1, so both concepts
            ' report the captured days.
            If mCONCEPTOSC("DNOM").Capturado Then
                mCONCEPTOSC("DNOM").Total = mCONCEPTOSC("DNOM").Cap1

                mCONCEPTOSC("DVIG").Total = mCONCEPTOSC("DNOM").Cap1
            Else
                If mCONCEPTOSC("DVIG").Capturado Then
                    ' DNOM takes DVIG's Total, not its Cap1. This relies on c_DVIG_DiasTrabajados
                    ' having already copied Cap1 into Total.
                    mCONCEPTOSC("DNOM").Total = mCONCEPTOSC("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' The "SI" branch uses days worked minus vacation, plus SEPD. Example: 15
                        ' days worked, DVAC 2 and SEPD 0 give DNOM 13.
                        mCONCEPTOSC("DNOM").Total = mTrabajadorC.DiasTrabajados - mCONCEPTOSC("DVAC").Total
                        mAcumVac = mCONCEPTOSC("DNOM").Total
                        ' In this branch mAcumAus and mAcumAusT are still 0, so the subtraction
                        ' has no effect and only SEPD is added.
                        mCONCEPTOSC("DNOM").Total = mAcumVac - (mAcumAus + mAcumAusT) + mCONCEPTOSC("SEPD").Total
                    Else
                        'Calculo automatico en la vigencia
                        mAcumVac = mTrabajadorC.DiasTrabajados + mCONCEPTOSC("SEPD").Total


                        '08 DE AGOSTO DEL 2009
                        mAcumAus = mCONCEPTOSC("DVAC").Total + mCONCEPTOSC("DIASC").Total
                        mAcumAusT = mCONCEPTOSC("DIASF").Total + _
                                    mCONCEPTOSC("DINCAP").Total + _
                                    mCONCEPTOSC("DIASM").Total + _
                                    mCONCEPTOSC("DIAST").Total + _
                                    mCONCEPTOSC("DIASO").Total + _
                                    mCONCEPTOSC("DIASP").Total + _
                                    mCONCEPTOSC("DIASR").Total + _
                                    mCONCEPTOSC("DIASS").Total

                        ' Example: 15 days worked with SEPD 2 gives 17. Subtracting DVAC 2 and
                        ' DIASC 1 gives DNOM 14.
                        mCONCEPTOSC("DNOM").Total = mAcumVac - mAcumAus
                        ' This intermediate floor stops a large vacation count from producing a
                        ' negative base before absences are subtracted.
                        If mCONCEPTOSC("DNOM").Total < 0 Then
                            mCONCEPTOSC("DNOM").Total = 0
                        End If

                        ' The Totals of the eight absence concepts are copied into their Cap1, so
                        ' the DAUS Cap1 sum below matches the Total sum. Any captured Cap1 figure
                        ' is replaced.
                        mCONCEPTOSC("DIASF").Cap1 = mCONCEPTOSC("DIASF").Total
                        mCONCEPTOSC("DINCAP").Cap1 = mCONCEPTOSC("DINCAP").Total
                        mCONCEPTOSC("DIASM").Cap1 = mCONCEPTOSC("DIASM").Total
                        mCONCEPTOSC("DIAST").Cap1 = mCONCEPTOSC("DIAST").Total
                        mCONCEPTOSC("DIASO").Cap1 = mCONCEPTOSC("DIASO").Total
                        mCONCEPTOSC("DIASP").Cap1 = mCONCEPTOSC("DIASP").Total
                        mCONCEPTOSC("DIASR").Cap1 = mCONCEPTOSC("DIASR").Total
                        mCONCEPTOSC("DIASS").Cap1 = mCONCEPTOSC("DIASS").Total

                        ' This DAUS covers eight concepts, including DINCAP, DIASM and DIAST, and
                        ' replaces anything c_DAUS_DiasDeAusentismos wrote earlier.
                        mCONCEPTOSC("DAUS").Cap1 = mCONCEPTOSC("DINCAP").Cap1 +
                                                    mCONCEPTOSC("DIASM").Cap1 +
                                                    mCONCEPTOSC("DIAST").Cap1 +
                                                    mCONCEPTOSC("DIASF").Cap1 +
                                                    mCONCEPTOSC("DIASO").Cap1 +
                                                    mCONCEPTOSC("DIASP").Cap1 +
                                                    mCONCEPTOSC("DIASR").Cap1 +
                                                    mCONCEPTOSC("DIASS").Cap1

                        mCONCEPTOSC("DAUS").Total = mCONCEPTOSC("DINCAP").Total +
                                                    mCONCEPTOSC("DIASM").Total +
                                                    mCONCEPTOSC("DIAST").Total +
                                                    mCONCEPTOSC("DIASF").Total +
                                                    mCONCEPTOSC("DIASO").Total +
                                                    mCONCEPTOSC("DIASP").Total +
                                                    mCONCEPTOSC("DIASR").Total +
                                                    mCONCEPTOSC("DIASS").Total

                        mCONCEPTOSC("DAUS").Total = mCONCEPTOSC("DIASF").Total +
                                                    mCONCEPTOSC("DINCAP").Total +
                                                    mCONCEPTOSC("DIASM").Total +
                                                    mCONCEPTOSC("DIAST").Total +
                                                    mCONCEPTOSC("DIASO").Total +
                                                    mCONCEPTOSC("DIASP").Total +
                                                    mCONCEPTOSC("DIASR").Total +
                                                    mCONCEPTOSC("DIASS").Total
                        ' Continuing the example with DIASF 1 and DIASP 1, DAUS is 2 and DNOM
                        ' becomes 14 − 2 = 12.
                        mCONCEPTOSC("DNOM").Total = mCONCEPTOSC("DNOM").Total - mCONCEPTOSC("DAUS").Total

                    End If
                End If
            End If
            ' The floor applies in every branch, including a captured DNOM. DVIG, set from the
            ' same Cap1 in the captured branch, is not floored here.
            If mCONCEPTOSC("DNOM").Total < 0 Then
                mCONCEPTOSC("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTrabajadorC.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 49 with the sum of the social-welfare perception concepts and caps its exempt
    ''' part EX49 at a daily rate times the payable days.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrabajadorC As CLS_TRABAJADORc
        Dim mPeriodoC As CLS_PERIODO
        Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS
        Dim mUMA As Double
        Dim mSalarioMinimo As Object
        Dim mDiversos As Double
        Dim mDeduccionesLey As Double
        Dim mDias As Integer
        Dim mBusqueda As String
        Try
            mTrabajadorC = mTRABAJADOR
            mPeriodoC = mPERIODO
            mCONCEPTOSC = mCONCEPTOS

            ' The day count is DNOM plus DPEND. Assigning it to an Integer rounds any fraction.
            mDias = mCONCEPTOSC("DNOM").Total + mCONCEPTOSC("DPEND").Total

            ' Concept 49's AplicaUma picks the rate: "SI" uses UMA_Diario, and anything else uses
            ' SalarioMinimoDf.
            mUMA = IIf(mCONCEPTOSC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mDiversos = mUMA * mDias
            ' The limit keeps whole units only. Example: a rate of 100.5 over 15 days gives
            ' 1507.5, which becomes 1507.
            mDiversos = Decimal.Truncate(mDiversos)

            ' mCONCEPTOS and mCONCEPTOSC are the same collection. Totals are added onto 49's
            ' current Total, which this method never resets.
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                mBusqueda = "," & concepto.Clave.Trim & ","
                ' The key wrapped in commas is searched for in ConceptosPrevisionSocial, also
                ' wrapped in commas with its spaces removed, so only a whole key matches. Only
                ' perception concepts ("P") are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", mBusqueda) And concepto.TipoConcepto.Trim = "P" Then
                    mCONCEPTOSC("49").Total += concepto.Total
                End If
            Next

            ' EX49 is given the total of 49, up to the mDiversos limit.
            mCONCEPTOSC("EX49").Total = If(mCONCEPTOSC("49").Total > mDiversos, mDiversos, mCONCEPTOSC("49").Total)


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC Total from a captured value or from the worker's vacation days. Both paths leave
    ''' Total unchanged when the candidate value is zero, and the computed path also leaves it
    ''' unchanged when the value is negative.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDiasVacaciones As Integer = 0
        Dim mTrabajadorC As CLS_TRABAJADORc
        Dim mPeriodoC As CLS_PERIODO
        Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS
        Try
            mTrabajadorC = mTRABAJADOR
            mPeriodoC = mPERIODO
            mCONCEPTOSC = mCONCEPTOS

            If mCONCEPTOSC("DVAC").Capturado Then
                ' A concept that is captured with Cap1 at 0 keeps its existing Total and is not
                ' reset to 0.
                If mCONCEPTOSC("DVAC").Cap1 <> 0 Then
                    mCONCEPTOSC("DVAC").Total = mCONCEPTOSC("DVAC").Cap1
                End If
            Else
                mDiasVacaciones = mTrabajadorC.DiasVacaciones
                ' A worker with 0 or negative vacation days leaves DVAC as an earlier step, such
                ' as c_DVAC_DiasDeVacaciones, left it.
                If mDiasVacaciones > 0 Then
                    mCONCEPTOSC("DVAC").Total = mDiasVacaciones
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out DVIG as days worked minus vacation-type days (DVAC, DIASC, DPXP), floored at zero.
    ''' A captured DVIG is copied unchanged.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrabajadorC As CLS_TRABAJADORc
        Dim mPeriodoC As CLS_PERIODO
        Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS
        Dim mAcumVacCapt As Double = 0, mAcumAusCapt As Double = 0

        Try
            mTrabajadorC = mTRABAJADOR
            mPeriodoC = mPERIODO
            mCONCEPTOSC = mCONCEPTOS
            If mCONCEPTOSC("DVIG").Capturado Then
                mCONCEPTOSC("DVIG").Total = mCONCEPTOSC("DVIG").Cap1
            Else
                ' Example: 15 days worked with DVAC 3, DIASC 0 and DPXP 1 gives DVIG 11.
                mAcumVacCapt = mCONCEPTOSC("DVAC").Total + mCONCEPTOSC("DIASC").Total + mCONCEPTOSC("DPXP").Total
                ' This absence sum does not reduce DVIG. It is used only in the test against
                ' DiasTrabajados below.
                mAcumAusCapt = mCONCEPTOSC("DIASF").Total +
                                mCONCEPTOSC("DIASO").Total +
                                mCONCEPTOSC("DIASP").Total +
                                mCONCEPTOSC("DIASR").Total +
                                mCONCEPTOSC("DIASS").Total

                mCONCEPTOSC("DVIG").Total = mTrabajadorC.DiasTrabajados - mAcumVacCapt
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' This applies only with PagoVigencia "NO" and a period category starting with
                    ' "Q". If the five absences exceed the days worked, DVIG is reset to the full
                    ' days worked. Example: 15 days worked with absences totalling 16 gives DVIG
                    ' 15.
                    If Mid(mPeriodoC.Categoria, 1, 1) = "Q" And mAcumAusCapt > mTrabajadorC.DiasTrabajados Then
                        mCONCEPTOSC("DVIG").Total = mTrabajadorC.DiasTrabajados
                    End If
                End If
                ' The floor covers cases where vacation-type days exceed the days worked, for
                ' example 5 worked and 7 vacation, which gives 0.
                If mCONCEPTOSC("DVIG").Total < 0 Then
                    mCONCEPTOSC("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrabajadorC.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD as a sixth of DNOM (in Cap1) and of DVIG (in Total), or 0 for seven-day periods.
    ''' It then rewrites DAUS according to PagoVigencia.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrabajadorC As CLS_TRABAJADORc
        Dim mPeriodoC As CLS_PERIODO
        Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS
        Dim mDiasTrabajador
        Dim mSeptimoDia As Integer = 0
        Try

            mTrabajadorC = mTRABAJADOR
            mPeriodoC = mPERIODO
            mCONCEPTOSC = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mDiasTrabajador = mCONCEPTOSC("DNOM").Total / 6
            Else
                mDiasTrabajador = mCONCEPTOSC("DVIG").Total / 6
            End If

            ' Cap1 comes from DNOM and Total from DVIG, so the two can differ. Example: DNOM 12
            ' gives Cap1 2, and DVIG 15 gives Total 2.5 if Total keeps fractions.
            mCONCEPTOSC("SEPD").Cap1 = mCONCEPTOSC("DNOM").Total / 6
            mCONCEPTOSC("SEPD").Total = mCONCEPTOSC("DVIG").Total / 6
            ' Any period whose Dias is exactly 7 gets SEPD 0 in both fields, whatever DNOM and
            ' DVIG are.
            If mPeriodoC.Dias = 7 Then
                mCONCEPTOSC("SEPD").Cap1 = 0
                mCONCEPTOSC("SEPD").Total = 0
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                ' The eight-term absence sum here matches the one in c_DNOM_DiasDeNomina, so it
                ' overwrites DAUS with the same Totals.
                mCONCEPTOSC("DAUS").Total = mCONCEPTOSC("DIASF").Total +
                                            mCONCEPTOSC("DINCAP").Total +
                                            mCONCEPTOSC("DIASM").Total +
                                            mCONCEPTOSC("DIAST").Total +
                                            mCONCEPTOSC("DIASO").Total +
                                            mCONCEPTOSC("DIASP").Total +
                                            mCONCEPTOSC("DIASR").Total +
                                            mCONCEPTOSC("DIASS").Total
            Else
                ' Any PagoVigencia other than "NO" sets DAUS Total to 7, whatever the absence
                ' concepts hold.
                mCONCEPTOSC("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTrabajadorC.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS Total from Cap1 when Cap1 is nonzero or the concept is captured, and otherwise
    ''' from the worker's DiasAusentismo. Example: Cap1 3 on an uncaptured DAUS still gives Total 3.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrabajadorC As CLS_TRABAJADORc
        Dim mCONCEPTOSC As CLS_COLLECTION_CONCEPTOS
        Try
            mTrabajadorC = mTRABAJADOR
            mCONCEPTOSC = mCONCEPTOS
            ' Both conditions are evaluated. A captured DAUS with Cap1 0 sets Total to 0 rather
            ' than falling back to the worker's value.
            If mCONCEPTOSC("DAUS").Cap1 <> 0 Or mCONCEPTOSC("DAUS").Capturado Then
                mCONCEPTOSC("DAUS").Total = mCONCEPTOSC("DAUS").Cap1

            Else
                mCONCEPTOSC("DAUS").Total = mTrabajadorC.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

End Class
