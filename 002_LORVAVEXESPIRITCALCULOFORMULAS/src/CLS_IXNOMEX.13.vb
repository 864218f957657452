' Payroll day counts and provisions for one worker in one period, kept as concepts in a collection
' keyed by code such as DNOM, DVAC or PIMSP. Each method reads the worker, the period, global
' parameters in gPARAMS02 and global data tables, and writes the Total (sometimes Cap1) of one or
' more concepts. A concept flagged Capturado usually keeps its entered Cap1 in place of the
' computed figure. The methods read each other's results through the shared collection: DNOM uses
' DVAC, SEPD and the absence totals, SEPD uses DNOM and DVIG, and the IMSS provision uses DAUS,
' DINCAP and DNOM, so the calling order decides the figures. Any exception is shown in a message
' box, and concepts already written keep their values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.COLECCIONES

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO.Correos
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES_INTERFAZ

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rest days of type 'D' for the worker. A captured DDESC wins; otherwise the count runs
    ''' only when PagoVigencia is "NO", and under any other setting DDESC.Total is left as it was.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                       , ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As Date
        Dim FechaFinal As Date
        Dim DiasDescanso As Integer
        Try

            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPE As CLS_PERIODO = mPERIODO
            DiasDescanso = 0

            If mCO("DDESC").Capturado Then
                mCO("DDESC").Total = mCO("DDESC").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                ' TipoCorteAusentismo "A" takes the period's cut-off dates instead of its own
                ' start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPE.FechaCorteInicial
                    FechaFinal = mPE.FechaCorteFinal
                Else
                    FechaInicial = mPE.FechaInicial
                    FechaFinal = mPE.FechaFinal
                End If
                ' A last movement inside the window moves the start forward, for example window
                ' 01/03 to 15/03 with FechaUltimoMov 10/03 counts from 10/03 only.
                If (mTR.FechaUltimoMov >= FechaInicial) And (mTR.FechaUltimoMov <= FechaFinal) Then FechaInicial = mTR.FechaUltimoMov
                Dim mQuery As String = "(cve146='" & mTR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                Dim drc() As System.Data.DataRow
                ' Each matching absence row counts as one day, so the row count becomes the total.
                drc = gdtAUSENTISMOSc.Select(mQuery)
                DiasDescanso = drc.Length
                mCO("DDESC").Total = DiasDescanso

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Same steps as c_DDESC_DiasDeDescanso, counting absence rows of type 'X' into DIASX; it is
    ''' left unchanged when PagoVigencia is not "NO" and it isn't captured.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                                , ByVal mPERIODO As CLS_PERIODO _
                                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As Date
        Dim FechaFinal As Date
        Dim DiasX As Integer
        Try

            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPE As CLS_PERIODO = mPERIODO
            DiasX = 0

            If mCO("DIASX").Capturado Then
                mCO("DIASX").Total = mCO("DIASX").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPE.FechaCorteInicial
                    FechaFinal = mPE.FechaCorteFinal
                Else
                    FechaInicial = mPE.FechaInicial
                    FechaFinal = mPE.FechaFinal
                End If
                If (mTR.FechaUltimoMov >= FechaInicial) And (mTR.FechaUltimoMov <= FechaFinal) Then FechaInicial = mTR.FechaUltimoMov
                Dim mQuery As String = "(cve146='" & mTR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                Dim drc() As System.Data.DataRow
                drc = gdtAUSENTISMOSc.Select(mQuery)
                DiasX = drc.Length
                mCO("DIASX").Total = DiasX


            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Counts vacation days ('V') for DVAC from gdtVACACIONES. Unlike the two counts above, it runs
    ''' whatever PagoVigencia holds.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As Date
        Dim FechaFinal As Date
        Dim DiasVacaciones As Integer
        Try

            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPE As CLS_PERIODO = mPERIODO
            DiasVacaciones = 0

            If mCO("DVAC").Capturado Then
                mCO("DVAC").Total = mCO("DVAC").Cap1
            Else

                ' TipoCorteVacaciones "A" uses the cut-off dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    'Corte Anterior
                    FechaInicial = mPE.FechaCorteInicial
                    FechaFinal = mPE.FechaCorteFinal
                Else
                    'Normal
                    FechaInicial = mPE.FechaInicial
                    FechaFinal = mPE.FechaFinal
                End If
                If (mTR.FechaUltimoMov >= FechaInicial) And (mTR.FechaUltimoMov <= FechaFinal) Then FechaInicial = mTR.FechaUltimoMov
                ' The same last-movement shift as in the other counts applies before this filter
                ' is built, and each matching row adds one day.
                Dim mQuery As String = "(CLAVE_TRABAJADOR='" & mTR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Dim drc() As System.Data.DataRow
                drc = gdtVACACIONES.Select(mQuery)
                DiasVacaciones = drc.Length
                mCO("DVAC").Total = DiasVacaciones

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Works out payable days (DNOM). It reads DVAC, DIASC, SEPD and the absence totals from the
    ''' collection, so those must already be computed when it runs.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dVACACIONES As Double = 0
        Dim dAUSENTISMO As Double = 0
        Dim DiasPeriodo As Double = 0
        Dim mTR As CLS_TRABAJADORc
        Try
            mTR = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' A captured DNOM also sets DVIG to the same number of days.
            If mCO("DNOM").Capturado Then
                mCO("DNOM").Total = mCO("DNOM").Cap1
                mCO("DVIG").Total = mCO("DNOM").Cap1

            ElseIf mCO("DVIG").Capturado Then
                mCO("DNOM").Total = mCO("DVIG").Total

            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                mCO("DNOM").Total = mTR.DiasTrabajados - mCO("DVAC").Total
                DiasPeriodo = mCO("DNOM").Total


                mCO("DNOM").Total = DiasPeriodo - (dVACACIONES + dAUSENTISMO) + mCO("SEPD").Total

            Else
                ' SEPD is added to the worked days before the deductions, for example 15 + 0 = 15
                ' days.
                DiasPeriodo = mTR.DiasTrabajados + mCO("SEPD").Total
                dVACACIONES = mCO("DVAC").Total + mCO("DIASC").Total

                dAUSENTISMO = mCO("DIASF").Total + mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total + mCO("DIASO").Total + mCO("DIASP").Total + mCO("DIASR").Total + mCO("DIASS").Total

                ' Vacation days (DVAC plus DIASC) come off first, and the result is floored at 0
                ' before the absence days are deducted.
                mCO("DNOM").Total = DiasPeriodo - dVACACIONES
                If mCO("DNOM").Total < 0 Then mCO("DNOM").Total = 0

                'DIAS DE AUSENTISMO PAGADOS
                mCO("DIASF").Cap1 = mCO("DIASF").Total
                ' Each absence concept's Cap1 is overwritten with its Total. A later
                ' c_DAUS_DiasAusentismos or c_DINCAP_DiasIncapacidad call then sees a nonzero Cap1
                ' and keeps that value.
                mCO("DINCAP").Cap1 = mCO("DINCAP").Total
                mCO("DIASM").Cap1 = mCO("DIASM").Total
                mCO("DIAST").Cap1 = mCO("DIAST").Total
                mCO("DIASO").Cap1 = mCO("DIASO").Total
                mCO("DIASP").Cap1 = mCO("DIASP").Total
                mCO("DIASR").Cap1 = mCO("DIASR").Total
                mCO("DIASS").Cap1 = mCO("DIASS").Total


                ' DAUS gets the sum of the eight absence concepts in both Cap1 and Total.
                mCO("DAUS").Cap1 = mCO("DINCAP").Cap1 + mCO("DIASM").Cap1 + mCO("DIAST").Cap1 + mCO("DIASF").Cap1 + mCO("DIASO").Cap1 + mCO("DIASP").Cap1 + mCO("DIASR").Cap1 + mCO("DIASS").Cap1
                mCO("DAUS").Total = mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total + mCO("DIASF").Total + mCO("DIASO").Total + mCO("DIASP").Total + mCO("DIASR").Total + mCO("DIASS").Total


                mCO("DAUS").Total = mCO("DIASF").Total + mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total + mCO("DIASO").Total + mCO("DIASP").Total + mCO("DIASR").Total + mCO("DIASS").Total

                ' Example: DiasTrabajados 15, SEPD 0, DVAC 2, DIASF 1 and DINCAP 2 give 15 - 2 =
                ' 13, then DAUS 3, so DNOM is 10.
                mCO("DNOM").Total = mCO("DNOM").Total - mCO("DAUS").Total

            End If
            ' Every branch, including a captured value, is floored at 0 here.
            If mCO("DNOM").Total < 0 Then mCO("DNOM").Total = 0

        Catch ex As Exception
            ' mTR is assigned as the first statement in the Try, so the worker key is available
            ' for the message.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accumulates the perception concepts listed in ConceptosPrevisionSocial into concept 49 and
    ''' caps its exempt part (EX49) at minimum wage times paid days.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mTA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Assigning the Double totals to an Integer rounds them to the nearest whole number,
            ' with banker's rounding on .5.
            Dim Numero As Integer = mCO("DNOM").Total + mCO("DPEND").Total
            Dim dPrevision As Double
            Dim SalarioMinimoDef As Double
            SalarioMinimoDef = GetSalarioMinimo_(mTA, mPE)
            dPrevision = SalarioMinimoDef * Numero
            ' The ceiling is truncated toward zero, for example 1234.9 becomes 1234.
            dPrevision = Decimal.Truncate(dPrevision)

            Dim Clave As String
            Dim mCP As CLS_CONCEPTO
            For Each mCP In mCONCEPTOS
                ' The surrounding commas make a key match only whole entries of
                ' ConceptosPrevisionSocial, whether or not the list ends with a comma.
                Clave = "," & mCP.Clave.Trim & ","
                ' InStr returns 0 when the key is absent, so a listed key with TipoConcepto "P"
                ' adds its Total to concept 49, on top of whatever 49 already held.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", Clave) And mCP.TipoConcepto.Trim = "P" Then _
                    mCO("49").Total += mCP.Total
            Next

            ' Example: ceiling 100 × 15 = 1500 and concept 49 = 2000 give EX49 = 1500. With 49 =
            ' 900, EX49 is 900.
            mCO("EX49").Total = Min(mCO("49").Total, dPrevision)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Loads vacation days (DVAC) from the worker record. A captured DVAC with Cap1 0 keeps its
    ''' previous Total. An uncaptured DVAC is written only when the worker's figure is above 0, so 0
    ''' or a negative value leaves DVAC untouched.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim DiasVacaciones As Integer = 0
            Dim mTA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS



            If mCO("DVAC").Capturado Then

                If mCO("DVAC").Cap1 <> 0 Then mCO("DVAC").Total = mCO("DVAC").Cap1
            Else
                DiasVacaciones = mTA.DiasVacaciones
                If DiasVacaciones > 0 Then
                    mCO("DVAC").Total = DiasVacaciones
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out vigencia days (DVIG) as DiasTrabajados minus DVAC, DIASC and DPXP, for example 15
    ''' - 3 = 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dVACACIONES As Double = 0
        Dim dAUSENTISMO As Double = 0
        Dim mTR As CLS_TRABAJADORc

        Try
            mTR = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCO("DVIG").Capturado Then
                mCO("DVIG").Total = mCO("DVIG").Cap1
            Else
                dVACACIONES = mCO("DVAC").Total + mCO("DIASC").Total + mCO("DPXP").Total
                dAUSENTISMO = mCO("DIASF").Total + mCO("DIASO").Total + mCO("DIASP").Total + mCO("DIASR").Total + mCO("DIASS").Total

                mCO("DVIG").Total = mTR.DiasTrabajados - dVACACIONES

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With PagoVigencia "NO", a period category starting with "Q" and at least 15
                    ' absence days from DIASF, DIASO, DIASP, DIASR and DIASS set DVIG to exactly
                    ' 15.
                    If Mid(mPE.Categoria, 1, 1) = "Q" And dAUSENTISMO >= 15 Then
                        mCO("DVIG").Total = 15

                    End If
                End If
                ' The 0 floor runs after the 15-day rule, and it applies only to the computed
                ' value, not to a captured one.
                If mCO("DVIG").Total < 0 Then mCO("DVIG").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dSEPTIMODIA
        Dim mTR As CLS_TRABAJADORc

        Try
            mTR = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' The concepts below don't use dSEPTIMODIA; they are filled straight from DNOM and
            ' DVIG.
            If gPARAMS02.PagoVigencia = "NO" Then
                dSEPTIMODIA = mCO("DNOM").Total / 6
            Else
                dSEPTIMODIA = mCO("DVIG").Total / 6
            End If
            ' Cap1 is DNOM / 6 and Total is DVIG / 6, for example DVIG 12 gives SEPD 2. Because
            ' c_DNOM_DiasDeNomina adds SEPD.Total, what it gets depends on whether this method ran
            ' before it.
            mCO("SEPD").Cap1 = mCO("DNOM").Total / 6
            mCO("SEPD").Total = mCO("DVIG").Total / 6
            ' For a 7-day period both SEPD figures are zeroed.
            If mPE.Dias = 7 Then
                mCO("SEPD").Cap1 = 0
                mCO("SEPD").Total = 0
            End If
            ' Under "NO", DAUS becomes the sum of the eight absence concepts. Under any other
            ' setting it is set to 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCO("DAUS").Total = mCO("DIASF").Total + mCO("DINCAP").Total + mCO("DIASM").Total + mCO("DIAST").Total + mCO("DIASO").Total + mCO("DIASP").Total + mCO("DIASR").Total + mCO("DIASS").Total

            Else
                mCO("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A nonzero Cap1 or the Capturado flag wins. Otherwise the worker's DiasAusentismo is used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCO("DAUS").Cap1 <> 0 Or mCO("DAUS").Capturado Then
                mCO("DAUS").Total = mCO("DAUS").Cap1
            Else
                mCO("DAUS").Total = mTA.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts special-permission ('PE') absence days within the period's own start and end dates,
    ''' ignoring cut-off settings.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim DiasPermisoEspecial As Integer
            Dim mTA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPE As CLS_PERIODO = mPERIODO
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dtmPermisos As DataTable = mTA.GetAusentismos
            ' When GetAusentismos returns Nothing, the Integer stays 0 and DPE is set to 0.
            If Not dtmPermisos Is Nothing Then
                Dim drPermsiso() As DataRow
                Dim mQuery As String
                ' The DataTable filter takes date literals between # signs in month/day/year
                ' order, unlike the dd/MM/yyyy strings in the counts above.
                mQuery = "(fecha_ausentismo>=#" & Format(mPE.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPE.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                drPermsiso = dtmPermisos.Select(mQuery)
                DiasPermisoEspecial = drPermsiso.Length
            End If
            mCO("DPE").Total = DiasPermisoEspecial

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC every time, regardless of Capturado or Cap1.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCO("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same precedence as DAUS: a nonzero Cap1 or Capturado keeps Cap1, otherwise the
            ' worker's DiasIncapacidad is used.
            If mCO("DINCAP").Cap1 <> 0 Or mCO("DINCAP").Capturado Then
                mCO("DINCAP").Total = mCO("DINCAP").Cap1
            Else
                mCO("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the employer social-security provisions from the rate row in effect at the period
    ''' start, the worker's integrated salary and the day counts. It writes PROIV, PROCV and their
    ''' grand total PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mPE As CLS_PERIODO = mPERIODO
            Dim mCO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mTA As CLS_TRABAJADORc = mTRABAJADOR
            'Variables de Carga socal
            Dim DumCSOCIAL As Double
            Dim DumIMSS_FIJO As Double
            Dim DumIMSS_EXCEDENTE As Double
            Dim DumIMSS_PROPFIJO As Double
            Dim dumINFONAVIT As Double
            Dim DumCVSOCIAL As Double
            Dim DumPGSOCIAL As Double
            Dim dumPROINFONAVIT As Double

            Dim dumCuotas As Integer
            Dim dumDias As Integer
            Dim dumDiasD As Integer
            Dim dumDIFE As Double
            Dim dumBase As Double
            Dim dumDINFO As Double

            'Porcentajes para I.V y I.M.S.S.
            Dim dumPIMSS As Double
            Dim dumPINFO As Double
            Dim dmmIVCV As Double

            Dim BaseMaxima As Double
            Dim BaseMaxima11 As Double

            Dim DiasdelMes As Integer

            Dim dumFILTRO As String
            Dim mArray() As System.Data.DataRow

            Dim dumDATOS As System.Data.DataRow

            DiasdelMes = DateTime.DaysInMonth(Year(mPE.FechaInicial), Month(mPE.FechaInicial))

            ' dumDias stays 0, so every "mPE.Dias + dumDias" term below is just mPE.Dias.
            dumDias = 0
            '***************Variables de Previsión y Carga social patronal*******************
            BaseMaxima = gPARAMS02.SalarioMinimoDf * 3
            BaseMaxima11 = gPARAMS02.SalarioMinimoDf * 25

            ' The invariant culture keeps the month/day/year literal valid under any regional
            ' setting.
            dumFILTRO = "FECHA<=#" & mPE.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
            ' The newest rate row dated on or before the period start is used. If there is none,
            ' every rate stays 0 and the provisions come out as 0.
            mArray = dbPORCIMSS.Select(dumFILTRO, "FECHA DESC")
            If mArray.Length > 0 Then
                dumDATOS = mArray(0)
                DumCSOCIAL = dumDATOS("cfp")
                DumPGSOCIAL = dumDATOS("cpp")
                DumIMSS_PROPFIJO = dumDATOS("pdp")
                DumCVSOCIAL = dumDATOS("crpp")
                dumPIMSS = dumDATOS("ivp")
                dumPINFO = dumDATOS("guard")
                dumBase = dumDATOS("ivst")
                ' These three columns treat DBNull as 0. A DBNull in the other columns fails the
                ' conversion, so the catch shows the error and no concept is written.
                dumDIFE = IIf(Not IsDBNull(dumDATOS("retiro")), dumDATOS("retiro"), 0)
                dmmIVCV = IIf(Not IsDBNull(dumDATOS("cvp")), dumDATOS("cvp"), 0)
                dumINFONAVIT = IIf(Not IsDBNull(dumDATOS("APINF")), dumDATOS("APINF"), 0)


            End If

            ' dumCuotas is the absence days other than incapacity, and dumDiasD is the incapacity
            ' days, for example DAUS 3 and DINCAP 1 give 2 and 1.
            dumCuotas = mCO("DAUS").Total - mCO("DINCAP").Total
            dumDiasD = mCO("DINCAP").Total

            Dim dumFILTRO2 As String
            ' The first row for the worker supplies RIESGO_TRABAJO, the rate DumGuaderias applies
            ' below. With no row that rate is 0.
            dumFILTRO2 = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            Dim mArray2() As System.Data.DataRow
            mArray2 = gdtREgPATRONALES.Select(dumFILTRO2)
            If mArray2.Length > 0 Then
                Dim dumDATOS2 As System.Data.DataRow
                dumDATOS2 = mArray2(0)
                dumDINFO = dumDATOS2("RIESGO_TRABAJO")
            Else
                dumDINFO = 0

            End If



            ' Example: 100 × (15 - 1) × 20 / 100 = 280. Only incapacity days are deducted here.
            DumIMSS_FIJO = gPARAMS02.SalarioMinimoDf * (mPE.Dias + dumDias - dumDiasD) * (DumCSOCIAL / 100)
            ' Only the part of the integrated salary above the 3x threshold is charged the cpp
            ' rate.
            If mTRABAJADOR.SueldoIntegrado > BaseMaxima Then
                DumIMSS_EXCEDENTE = (mTRABAJADOR.SueldoIntegrado - BaseMaxima) * (mPE.Dias + dumDias - dumDiasD) * (DumPGSOCIAL / 100)
            Else
                DumIMSS_EXCEDENTE = 0
            End If

            Dim DumRETIROS As Double
            Dim DumIMSS_PROPEXCEDENTE As Double
            Dim DumCVEJEZ As Double
            Dim DumGuaderias As Double
            Dim DumCuotaINFONAVIT As Double

            DumCVEJEZ = mTRABAJADOR.SueldoIntegrado * (mPE.Dias + dumDias - dumDiasD) * (DumCVSOCIAL / 100)
            ' DumIMSS_PROPFIJO still holds the pdp rate read above. It must be used here before it
            ' is overwritten with an amount further down.
            DumIMSS_PROPEXCEDENTE = mTRABAJADOR.SueldoIntegrado * (mPE.Dias + dumDias - dumDiasD) * (DumIMSS_PROPFIJO / 100)
            ' This term and the ones after it deduct both incapacity and other absence days, for
            ' example 15 - (1 + 2) = 12 days.
            DumGuaderias = mTRABAJADOR.SueldoIntegrado * (mPE.Dias + dumDias - (dumDiasD + dumCuotas)) * (dumDINFO / 100)
            ' At or above the 25x threshold, the base is SalarioMinimoDf × ivst instead of the
            ' worker's integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= BaseMaxima11 Then
                DumRETIROS = (gPARAMS02.SalarioMinimoDf * dumBase) * (mPE.Dias - (dumDiasD + dumCuotas)) * (dumPIMSS / 100)
            Else
                DumRETIROS = mTRABAJADOR.SueldoIntegrado * (mPE.Dias + dumDias - (dumDiasD + dumCuotas)) * (dumPIMSS / 100)
            End If
            DumCuotaINFONAVIT = mTRABAJADOR.SueldoIntegrado * (mPE.Dias + dumDias - (dumDiasD + dumCuotas)) * (dumPINFO / 100)

            'Si El suldo es mayor e iguala a la Base 11
            If mTRABAJADOR.SueldoIntegrado >= BaseMaxima11 Then
                ' The rate variable is now reused to hold the cvp-based amount, which becomes
                ' PROCV.
                DumIMSS_PROPFIJO = (gPARAMS02.SalarioMinimoDf * dumBase) * (mPE.Dias + dumDias - (dumDiasD + dumCuotas)) * (dmmIVCV / 100)
                ' The INFONAVIT provision counts paid days (DNOM plus DPEND) instead of period
                ' days, so DNOM must already be final.
                dumPROINFONAVIT = (gPARAMS02.SalarioMinimoDf * dumBase) * (mCO("DNOM").Total + mCO("DPEND").Total + dumDias) * (dumINFONAVIT / 100)
            Else
                DumIMSS_PROPFIJO = mTRABAJADOR.SueldoIntegrado * (mPE.Dias + dumDias - (dumDiasD + dumCuotas)) * (dmmIVCV / 100)
                dumPROINFONAVIT = mTRABAJADOR.SueldoIntegrado * (mCO("DNOM").Total + mCO("DPEND").Total + dumDias) * (dumINFONAVIT / 100)
            End If

            mCO("PROIV").Total = DumRETIROS
            mCO("PROCV").Total = DumIMSS_PROPFIJO
            ' PIMSP adds all eight amounts, including the two also stored in PROIV and PROCV.
            mCO("PIMSP").Total = DumIMSS_FIJO + DumIMSS_EXCEDENTE + DumIMSS_PROPEXCEDENTE + DumCVEJEZ + DumGuaderias + DumRETIROS + DumCuotaINFONAVIT + DumIMSS_PROPFIJO

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
End Class
