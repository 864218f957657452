' Holds payroll rules that each take one worker, one period and a shared collection of named
' concepts, and write their results back into that collection by key (DVIG, DVAC, DAUS, TOTA,
' PIMSP and so on) so later rules can read them. Day-count rules prefer a value the user captured
' (Capturado or a non-zero Cap1) and otherwise count rows in global absence or fault tables
' filtered with DataTable.Select. Provision rules combine the resulting day totals with the
' worker's integrated or daily salary and with rates or day entitlements looked up in global
' tables. Call order matters: c_DVIG_DiasTrabajados reads DVAC and DPXP, c_DAUS and c_DINCAP
' subtract captured days from an already set DVIG, and the provisions read the final DVIG, DVAC
' and DPEND. Every rule catches its own exceptions and shows a message box, so a failure leaves
' the concepts as far as they had been updated.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.SISTEMA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.MODELOS
Imports LORVAVEX.ESPIRIT.MOD_DOCUMENTO
Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

#Region "NO TOCAR"

    ''' <summary>
    ''' Acts only when the worker's payment type, trimmed and upper-cased, is EFECTIVO; other
    ''' payment types leave TOTA, REDO and DEDU untouched. It rounds the net TOTA to whole units,
    ''' keeps the removed fraction in REDO and adds that fraction to DEDU, so the deductions absorb
    ''' the rounding and the net still balances.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '----------------------------------------------------------------
            'REGLA: Útil para quitar centavos y redondear a 0
            '----------------------------------------------------------------
            Dim mTOTA As Double, mREDO As Double
            With mCONCEPTOS
                'Redondea el neto
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even, so 1234.50 becomes 1234 while
                    ' 1235.50 becomes 1236. A TOTA of 1234.56 becomes 1235 and 1234.40 becomes
                    ' 1234.
                    mTOTA = Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is the original net minus the rounded net. For 1234.56 it is -0.44 and
                    ' for 1234.40 it is 0.40, so it can be negative.
                    mREDO = .Item("TOTA").Total - mTOTA
                    ' Rounding to two decimals drops the floating-point residue of the
                    ' subtraction, so REDO is stored as an exact cent amount such as -0.44.
                    mREDO = System.Math.Round(mREDO, 2)
                    '----------------------------------------------------------------
                    .Item("REDO").Total = mREDO
                    .Item("TOTA").Total = mTOTA
                    ' Adding the signed REDO changes DEDU in the opposite direction to TOTA. When
                    ' the net was rounded up, REDO is negative and DEDU drops by the same amount.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try

    End Function
#End Region

#Region "DIAS DEL PERIODOS"

    ''' <summary>
    ''' Sets DIASF, the count of unexcused absence days. A captured value is copied as it is.
    ''' Otherwise the rule counts rows of type F for the worker in gdtFALTAS within the absence date
    ''' range. Weekly payroll type 1 is capped at 6 days.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '-------------------------------------------------------------------
            'REGLA: Asigna el total de dias de faltas injustificadas
            '-------------------------------------------------------------------
            Dim mFII As Integer, mSQL As String, mROWS() As DataRow
            '-------------------------------------------------------------------
            With mTRABAJADOR

                With mCONCEPTOS
                    With mPERIODO
                        Dim i_FechaInicial As Date, i_FechaFinal As Date
                        mFII = 0
                        ' A captured value wins outright. The date range, the table lookup and the
                        ' 6-day cap are all skipped, so a captured 8 stays 8.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then '-Validar si el usuario capturo los dias de falta
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' Parameter A takes the absence cut-off dates from the period. Any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then '--Aquí asigna las fechas según parametrización de corte de ausentismos 
                                i_FechaInicial = .FechaCorteInicial
                                i_FechaFinal = .FechaCorteFinal
                            Else
                                i_FechaInicial = .FechaInicial
                                i_FechaFinal = .FechaFinal
                            End If

                            ' When the worker's last movement falls inside the range, counting
                            ' starts from that date. With a range from the 1st to the 15th and a
                            ' last movement on the 10th, only days 10 to 15 are counted. A
                            ' movement outside the range leaves the start unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= i_FechaInicial And mTRABAJADOR.FechaUltimoMov <= i_FechaFinal Then
                                i_FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' Both date bounds are inclusive and are written as day/month/year
                            ' text inside the filter. Each row that matches the worker key, the
                            ' fha194 range and type F counts as one day.
                            mSQL = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" + Format(i_FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(i_FechaFinal, "dd/MM/yyyy") + "') and (tipo ='F')"
                            mROWS = gdtFALTAS.Select(mSQL)
                            mFII = mROWS.Length
                            ' Only payroll type 1 is capped. For that type, 8 matching rows give 6
                            ' days; other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mFII > 6 Then mFII = 6 'No se pagan faltas mayores a 6 dias
                            ' Cap1 is set to the computed count as well as Total, so both hold the
                            ' same number when nothing was captured.
                            mCONCEPTOS.Item("DIASF").Cap1 = mFII
                            mCONCEPTOS.Item("DIASF").Total = mFII
                        End If

                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Works like the unexcused-absence rule, with the same captured override and the same date
    ''' range, but writes DPXP. It counts rows of type PP in gdtAUSENTISMOSc and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '-------------------------------------------------------------------
            'REGLA: Asigna el total de dias de Permisos por Paternidad
            '-------------------------------------------------------------------
            Dim mPER As Integer, mSQL As String, mROWS() As DataRow
            '-------------------------------------------------------------------
            With mTRABAJADOR

                With mCONCEPTOS
                    With mPERIODO
                        Dim i_FechaInicial As Date, i_FechaFinal As Date
                        mPER = 0
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then '-Validar si el usuario capturo los dias de permiso
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The range is chosen the same way as for DIASF, so paternity days and
                            ' unexcused absences are counted over the same dates for a given
                            ' parameter setting.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then '--Aquí asigna las fechas según parametrización de corte de ausentismos 
                                i_FechaInicial = .FechaCorteInicial
                                i_FechaFinal = .FechaCorteFinal
                            Else
                                i_FechaInicial = .FechaInicial
                                i_FechaFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= i_FechaInicial And mTRABAJADOR.FechaUltimoMov <= i_FechaFinal Then
                                i_FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Each row of type PP for this worker within the inclusive fha194
                            ' range counts as one day of paternity leave.
                            mSQL = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" + Format(i_FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(i_FechaFinal, "dd/MM/yyyy") + "') and (tipo ='PP')"
                            mROWS = gdtAUSENTISMOSc.Select(mSQL)
                            mPER = mROWS.Length
                            ' The count goes into both Cap1 and Total. c_DVIG_DiasTrabajados later
                            ' subtracts this Total from the worked days.
                            mCONCEPTOS.Item("DPXP").Cap1 = mPER
                            mCONCEPTOS.Item("DPXP").Total = mPER
                        End If

                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets RETA by counting rows of type R in gdtAUSENTISMOSc over the same date range as the
    ''' other absence counts. A captured value is copied instead, and no cap is applied.
    ''' </summary>
    Public Overridable Function c_RETA_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '-------------------------------------------------------------------
            'REGLA: Asigna el total de dias de Retardos
            '-------------------------------------------------------------------
            Dim mRET As Integer, mSQL As String, mROWS() As DataRow
            '-------------------------------------------------------------------
            With mTRABAJADOR

                With mCONCEPTOS
                    With mPERIODO
                        Dim i_FechaInicial As Date, i_FechaFinal As Date
                        mRET = 0
                        If mCONCEPTOS.Item("RETA").Capturado = True Then '-Validar si el usuario capturo los Retardos
                            mCONCEPTOS.Item("RETA").Total = mCONCEPTOS.Item("RETA").Cap1
                        Else
                            If gPARAMS02.TipoCorteAusentismo = "A" Then '--Aquí asigna las fechas según parametrización de corte de ausentismos 
                                i_FechaInicial = .FechaCorteInicial
                                i_FechaFinal = .FechaCorteFinal
                            Else
                                i_FechaInicial = .FechaInicial
                                i_FechaFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= i_FechaInicial And mTRABAJADOR.FechaUltimoMov <= i_FechaFinal Then
                                i_FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Each row of type R matching the worker and the date range adds one
                            ' to the count, so RETA is a number of occurrences.
                            mSQL = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" + Format(i_FechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(i_FechaFinal, "dd/MM/yyyy") + "') and (tipo ='R')"
                            mROWS = gdtAUSENTISMOSc.Select(mSQL)
                            mRET = mROWS.Length
                            mCONCEPTOS.Item("RETA").Cap1 = mRET
                            mCONCEPTOS.Item("RETA").Total = mRET
                        End If

                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_RETA_Retardos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits social-welfare pay into exempt and taxable parts. It adds the configured concepts
    ''' into concept 49 and caps the exempt part at a limit of the minimum wage times the paid days.
    ''' The exempt part goes to EXEN and the rest to PGR1.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'REGLA: Calculo de la prevision social exenta y gravada
        '----------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The paid days are DVIG + DVAC + DPEND. They are assigned to an Integer,
                        ' so a fractional sum is rounded on assignment, for example 14.5 becomes
                        ' 14.
                        Dim mDIASP As Integer
                        Dim mSM3D As Double
                        Dim mLIMITE As Double
                        Dim mEX49 As Double

                        '--------------------------------------------------
                        '-Calcula el sueldo minimo 3 dias
                        '--------------------------------------------------
                        mDIASP = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        ' The minimum-wage figure comes from GetSalarioMinimo_ and is converted to
                        ' Double before being multiplied by the paid days.
                        mSM3D = CType(GetSalarioMinimo_(mTRABAJADOR, mPERIODO), Double)
                        mLIMITE = (mSM3D * mDIASP)
                        ' The Double is converted to Decimal, truncated and stored back, which
                        ' drops the fraction: a limit of 3012.75 becomes 3012.
                        mLIMITE = Decimal.Truncate(mLIMITE)
                        '--------------------------------------------------
                        'Suma los conceptos que no son exentos 
                        Dim mVCAMPO As Object
                        ' Each concept key listed in gPARAMS02.ConceptosPrevisionSocial adds its
                        ' Total into concept 49. Concept 49 is not reset first, so any amount
                        ' already there is included in the sum.
                        For Each mVCAMPO In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(mVCAMPO).Total
                        Next
                        'Formula para el Gravado y exento 
                        mEX49 = IIf(.Item("49").Total <= mLIMITE, .Item("49").Total, mLIMITE)
                        .Item("EX49").Total = mEX49
                        'Acumular Partida Gravada 1 y Previsión Social EX49
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                        'Gravado y Exento del Grupal 49
                        .Item("49").Exento = mEX49
                        ' The exempt and taxable fields of concept 49 always add up to its Total.
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets vacation days in DVAC. A captured non-zero value is copied. Without a capture, the
    ''' worker's DiasVacaciones is used when it is positive, and otherwise DVAC is left as it was.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'REGLA: Dias de Vacaiones
        '-----------------------------------------------------------
        Dim mDAUS As Integer = 0
        Dim mDIASP As Integer
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'Regla: Si el usuario capturo un valor entonces se le respeta ese y se mostrara en el documento
                        If .Item("DVAC").Capturado = True Then
                            ' A captured zero makes the rule return at once, so DVAC keeps
                            ' whatever Total it already had instead of being set to zero.
                            If .Item("DVAC").Cap1 = 0.0 Then Exit Function
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        Else
                            mDIASP = mTRABAJADOR.DiasVacaciones
                            If mDIASP > 0 Then
                                .Item("DVAC").Total = mDIASP
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Sets the worked days in DVIG. A captured or non-zero Cap1 is copied, and a captured concept
    ''' 50 forces 15. Otherwise DVIG is the worker's DiasTrabajados minus vacation days (DVAC) and
    ''' paternity days (DPXP), so both of those rules need to have run first.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '-----------------------------------------------------------
        'REGLA: Dias del Periodo 
        '-----------------------------------------------------------
        Dim mDAUS As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' A non-zero Cap1 counts as captured even when the Capturado flag is off,
                        ' so values changed in the pre-payroll screen are respected.
                        If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then 'Si el usuario capturo un dias capturado o si fueron modificados desde la prenomina
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        ' A captured concept 50 sets exactly 15 days, whatever the period length
                        ' or the worker's own day count.
                        ElseIf .Item("50").Capturado Then 'REGLA POR SI CAPTURO EL USUARIO EL DIAS DEL PERIODO (AUSENTISMO TOTAL)
                            .Item("DVIG").Total = 15
                        Else 'si no fueron modificados
                            'Regla para cliente que tienen como tal la nomina de confianza
                            'Se creo un semaforo de parametrizacion
                            If gPARAMS02.PagoConfianza Then
                                ' In every branch under PagoConfianza the expression is the same,
                                ' as it is when the parameter is off. For example, DiasTrabajados
                                ' 15 with DVAC 3 and DPXP 0 gives 12, whatever the worker type or
                                ' the month-end flag.
                                If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA") And mPERIODO.IsMesFin Then

                                    'Debido a que  la logica del sistema solo contempla crear una nomina de 15 dias cuando se crea 
                                    'una nomina en dias(30) entonces la logica para calcular los dias del periodo es la siguiente
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                    Else
                                        'Alta de tralador despues de su periodo catorcenal
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                                    End If
                                Else
                                    'baja de tralador despues de su periodo catorcenal
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total

                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                            End If
                        End If
                        ' A negative result is clamped to zero. DiasTrabajados 5 with DVAC 7 would
                        ' give -2 and ends up as 0.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0.0

                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    'Dias Ausentismos
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '-----------------------------------------------------------
        'REGLA: Dias Ausentismos 
        '-----------------------------------------------------------
        Try
            ' With a captured or non-zero Cap1, DAUS becomes Cap1 plus the worker's own absence
            ' days, and DVIG drops by Cap1 only. For example, Cap1 2 and DiasAusentismo 1 give
            ' DAUS 3 and reduce DVIG by 2. Without a capture, DAUS is the worker's DiasAusentismo
            ' and DVIG is untouched.
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then 'Si el usuario capturo un dias capturado o si fueron modificados desde la prenomina
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else 'si no fueron modificados
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function

    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '---------------------------------------------------
        'REGLA : Dias de Descanso
        '--------------------------------------------------
        Try
            ' DDESC is always copied from the worker's rest days; this rule has no captured-value
            ' override.
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try
    End Function


    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '-----------------------------------------------------------
        'REGLA : Dias de Incapacidad 
        '-----------------------------------------------------------
        Try
            With mCONCEPTOS
                ' A captured or non-zero Cap1 both sets DINCAP and subtracts it from DVIG, so 3
                ' captured days lower the worked days by 3. Otherwise DINCAP comes from the
                ' worker's DiasIncapacidad and DVIG is left alone.
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then 'Si el usuario capturo un dias capturado o si fueron modificados desde la prenomina
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else 'si no fueron modificados
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try
    End Function

 
    ''' <summary>
    ''' Computes the employer social-security provision from the rate row in force at the period
    ''' end, the worker's risk percentage, the integrated salary and the days net of incapacity and
    ''' absence. It writes the total to PIMSP and two of its parts to PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' mIVP first holds the ivp percentage read from the rate row and is later overwritten
            ' with the computed amount, so the percentage is read before it is replaced.
            Dim mCF As Double, mCV As Double, mIMSS_Patronal As Double, mCPP As Double, mPDP As Double, mCRPP As Double, mGUADERIA As Double, mIVST As Double, mIVP As Double
            Dim mCCP As Double, mCACVP As Double
            Dim mRIESGO_TRABAJO As Double
            Dim mTASA_INFONAVIT As Double
            With mPERIODO
                With mCONCEPTOS
                    '-----------------------------------------------------------------------------
                    '--Regla de Negocio Provision de Imms Patronal 
                    '-----------------------------------------------------------------------------
                    Dim mDIASA As Integer
                    Dim mDAYIMSSVP As Integer
                    Dim mIMSS_CV As Double
                    Dim mIMSS_CF As Double
                    Dim mIMSS_CPP_EXC As Double
                    Dim mIMSS_CPP As Double
                    Dim mIMSS_PDP As Double
                    Dim mIMSS_CRPP As Double
                    Dim GUARDERIA As Double
                    Dim mSMG As Double
                    Dim mSueLimiteInf As Double
                    Dim mSueLimiteSup25 As Double
                    Dim mSueLimiteSup3 As Double
                    Dim mValorUMA As Double
                    Dim mIMSS_ApoInfon As Double
                    Dim mExedente As Double
                    Dim mRT As DataRow()
                    Dim mTASA As DataRow
                    '-----------------------------------------------------------------------------
                    'Sueldo minimo vigente-----------------------------------------
                    mSMG = gPARAMS02.SalarioMinimoDf
                    ' The two ceilings are multiples of the configured minimum wage: with 200,
                    ' they are 5000 (25 times) and 600 (3 times).
                    mSueLimiteSup25 = mSMG * 25
                    mSueLimiteSup3 = mSMG * 3

                    ' Takes the newest rate row dated on or before the period's final date, so
                    ' recalculating a past period uses the rates valid then. With no row
                    ' every rate stays 0 and every contribution comes out 0.
                    mRT = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If mRT.Length > 0 Then
                        mTASA = mRT(0)
                        mIMSS_CF = mTASA("cfp")
                        mIMSS_CPP_EXC = mTASA("cpp")
                        mIMSS_PDP = mTASA("pdp")
                        mIMSS_CRPP = mTASA("crpp")
                        mIVP = mTASA("ivp")
                        GUARDERIA = mTASA("guard")
                        mIVST = mTASA("ivst")
                        ' Only the retiro, cvp and APINF columns are checked for DBNull and
                        ' replaced by 0. The other rate columns are read directly.
                        mIMSS_ApoInfon = IIf(Not IsDBNull(mTASA("retiro")), mTASA("retiro"), 0)
                        mIMSS_CV = IIf(Not IsDBNull(mTASA("cvp")), mTASA("cvp"), 0)
                        mIMSS_CPP = IIf(Not IsDBNull(mTASA("APINF")), mTASA("APINF"), 0)
                    End If

                    ' Absence and incapacity totals are assigned to Integers, so fractional day
                    ' counts are rounded before being used as day deductions.
                    mDIASA = .Item("DAUS").Total
                    mDAYIMSSVP = .Item("DINCAP").Total
                    'mRIESGO_TRABAJO
                    mRT = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If mRT.Length > 0 Then
                        mTASA = mRT(0)
                        mRIESGO_TRABAJO = CType(mTASA("RIESGO_TRABAJO"), Double)
                    Else
                        mRIESGO_TRABAJO = 0
                    End If

                    ' Two day bases are used. The guardería, excess, pdp and crpp terms subtract
                    ' only incapacity days. The risk, ivp, guard and cvp terms also subtract
                    ' absence days. With 15 period days, 2 incapacity days and 1 absence day, the
                    ' bases are 13 and 12 days.
                    mGUADERIA = mSMG * (mPERIODO.Dias - (mDAYIMSSVP)) * (mIMSS_CF / 100) 'mGUARDERIA
                    'mCPP
                    'IMSS Patronal PARTE PATRONAL CONTROL DE PRESTACIONES EN ESPECIE Y EN DINERO
                    If mTRABAJADOR.SueldoIntegrado > mSueLimiteSup3 Then
                        mCPP = (mTRABAJADOR.SueldoIntegrado - mSueLimiteSup3) * (mPERIODO.Dias - (mDAYIMSSVP)) * (mIMSS_CPP_EXC / 100)
                    Else
                        mCPP = 0
                    End If
                    mPDP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDAYIMSSVP)) * (mIMSS_PDP / 100)  'PARTE PATRONAL PENSIONADOS Y BENEFICIARIOS
                    mCCP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDAYIMSSVP)) * (mIMSS_CRPP / 100) 'PARTE PATRONAL CUOTA INTEGRADA AL REGIMEN
                    mCRPP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDAYIMSSVP + mDIASA)) * (mRIESGO_TRABAJO / 100)
                    ' At or above 25 minimum wages, the ivp and cvp terms use the minimum wage
                    ' times ivst as their base instead of the integrated salary. The guard term
                    ' always uses the salary.
                    If mTRABAJADOR.SueldoIntegrado >= mSueLimiteSup25 Then
                        mIVP = mSMG * mIVST * (mPERIODO.Dias - (mDAYIMSSVP + mDIASA)) * (mIVP / 100)
                    Else
                        mIVP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDAYIMSSVP + mDIASA))) * (mIVP / 100)
                    End If
                    mCV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDAYIMSSVP + mDIASA)) * (GUARDERIA / 100)
                    If mTRABAJADOR.SueldoIntegrado >= mSueLimiteSup25 Then
                        mCF = mSMG * mIVST * (mPERIODO.Dias - (mDAYIMSSVP + mDIASA)) * (mIMSS_CV / 100)  'Parte Patronal Cuota Fija
                        ' The APINF term multiplies by the paid days (DVIG + DVAC + DPEND) rather
                        ' than by the period days less incapacity and absence.
                        mCACVP = mSMG * mIVST * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mIMSS_CPP / 100)
                    Else
                        mCF = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDAYIMSSVP + mDIASA))) * (mIMSS_CV / 100)  'Parte Patronal Cuota Fija
                        mCACVP = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mIMSS_CPP / 100)
                    End If
                    '---------------------------------------------------------------
                    .Item("PROIV").Total = mIVP
                    ' PROCV keeps the cvp part and PROIV the ivp part, each on its own.
                    .Item("PROCV").Total = mCF
                    ' PIMSP is the sum of the eight amounts computed above.
                    .Item("PIMSP").Total = mGUADERIA + mCPP + mPDP + mCCP + mCRPP + mIVP + mCV + mCF
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try
    End Function

    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDAUS As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    mDAUS = .Item("DAUS").Total
                    ' The housing provision is 5% of the integrated salary for each period day not
                    ' lost to absence. With a salary of 500, 15 days and 1 absence day: 500 × 14 ×
                    ' 0.05 = 350.
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mDAUS)) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

#End Region

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PROVISION DE AGUINALDO con lo que la empresa va a 
            '-----------------------------------------------------------------------------
            Dim mCO As CLS_CONCEPTO
            Dim mDIAGU As Integer
            Dim mIMPAGUI As Double

            ' Seniority is completed years of service plus 1, so a worker with less than a full
            ' year looks up 1. With no matching row the amount stays 0
            ' and PROAG is still overwritten with it.
            With mCONCEPTOS
                'Aquí obtienen los diast de aguinaldos segun el tipo de trabajador que sea y la antiguedad que tenga para pasarle ese valor 
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                '(Esta funcionalidad ya se encuentra actulizada con todos los tipos de trabajadores, salvo si existieran nuevos)
                Dim mROW = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                ' The table row is matched on the trimmed worker type and on the seniority written
                ' as text. Only the first match is used.
                If mROW.Length > 0 Then

                    mDIAGU = mROW(0)("dias_aguinaldo")
                    ' VB's / divides as floating point, so the fraction is kept. With 15 bonus
                    ' days, 15 paid days and a daily salary of 400: 15 / 365 × 15 × 400 ≈ 246.58.
                    mIMPAGUI = (mDIAGU / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = mIMPAGUI
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same lookup and formula as the PROAG rule but writes the result to AGUI. When no
    ''' row matches the worker type and seniority, AGUI is set to 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
 
            Dim mDIAGU As Integer
            Dim mIMPAGUI As Double

            With mCONCEPTOS
                'Aquí obtienen los diast de aguinaldos segun el tipo de trabajador que sea y la antiguedad que tenga para pasarle ese valor 
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                '(Esta funcionalidad ya se encuentra actulizada con todos los tipos de trabajadores, salvo si existieran nuevos)
                Dim mROW = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                If mROW.Length > 0 Then

                    mDIAGU = mROW(0)("dias_aguinaldo")
                    ' The paid days are DVIG + DVAC + DPEND, so this rule needs those totals to be
                    ' final. Each one scales the annual bonus days pro rata to one 365th.
                    mIMPAGUI = (mDIAGU / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = mIMPAGUI
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try
    End Function

    '--- Dentro de la regla de negocios
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation provision: annual vacation days for the worker type and seniority (completed
        ' years plus 1), divided by 365, times the paid days and the daily salary. With no
        ' matching row the amount stays 0 and PVAC is still overwritten with it.
        Try
            Dim mCO As CLS_CONCEPTO
            Dim mDIVAC As Integer
            Dim mIMPVAC As Double
            Dim mSQL As String
            Dim mROWS() As DataRow
            Dim mDVAC As DataRow
            Dim mANTG As Integer
            'PROVISION DE VACACIONES
            With mCONCEPTOS
                'Aquí obtienen los dias de vacaciones segun el tipo de trabajador que sea y la antiguedad que tenga para pasarle ese valor 
                mANTG = (MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)) + 1

                '(Esta funcionalidad ya se encuentra actulizada con todos los tipos de trabajadores, salvo si existieran nuevos)
                Dim mROW = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTG & "'")

                If mROW.Length > 0 Then

                    ' With 12 vacation days, 15 paid days and a daily salary of 400: 12 / 365 × 15
                    ' × 400 ≈ 197.26.
                    mDIVAC = mROW(0)("dias_vacaciones")
                    mIMPVAC = (mDIVAC / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = mIMPVAC
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try

    End Function

    'Fin de las reglas de negocio

End Class
