' Computes the payroll day-count and exemption concepts for one worker. Each result is written
' into the Total, Cap1, Exento or Gravado of items in the shared CLS_COLLECTION_CONCEPTOS, keyed
' by codes such as "DVAC", "DNOM", "DVIG" and "SEPD". None of the functions returns a value, so
' the collection is the only channel between them, and each result depends on which Totals the
' other functions have already written when it runs. Several functions first honour a Capturado
' flag or a non-zero Cap1 as a manual override; otherwise they derive the value from worker
' fields, absence tables or gPARAMS02, whose PagoVigencia and TipoCorte switches select the
' formula. Every function catches its own exceptions and reports them in a MessageBox, leaving
' concepts already written in place.
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_VALMEVEL 
    Implements I_FORMULARIO

	''' <summary>
	''' Counts the worker's 'X' type absence rows in gdtAUSENTISMOSc within the period window and
	''' stores the count in DIASX.Total. A Capturado DIASX takes precedence over the count. When
	''' PagoVigencia is anything but "NO" and DIASX is not Capturado, DIASX.Total is left as it was.
	''' </summary>
	Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS = Nothing
        Try

            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer = 0 '  esto esta definido asi de interno por que si no se limpia la variable

            If mCON.Item("DIASX").Capturado Then
                mCON.Item("DIASX").Total = mCON.Item("DIASX").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then

                '---cambio dado 12 sep 2008
                Dim mFechaInicio As Date
                Dim mFechaFin As Date
                ' TipoCorteAusentismo "A" selects the period's cut dates; any other value selects
                ' the period's own initial and final dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicio = mPER.FechaCorteInicial
                    mFechaFin = mPER.FechaCorteFinal
                Else
                    mFechaInicio = mPER.FechaInicial
                    mFechaFin = mPER.FechaFinal
                End If
                '------------------------------------
                If mTRA.FechaUltimoMov >= mFechaInicio And mTRA.FechaUltimoMov <= mFechaFin Then
                    mFechaInicio = mTRA.FechaUltimoMov
                End If
                '--
                Dim mSQL = "(cve146='" + mTRA.Clave.Trim.Replace("'", "''") + "') and (fha194>='" + Format(mFechaInicio, "dd/MM/yyyy") + "' and fha194<='" + Format(mFechaFin, "dd/MM/yyyy") + "') and (tipo ='X')"
                Dim mRows() As DataRow = gdtAUSENTISMOSc.Select(mSQL)
                mTotal = mRows.Length

                mCON.Item("DIASX").Total = mTotal
                Exit Function


            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same counting as DIASX, but for 'V' rows and with the window chosen by
    ''' TipoCorteVacaciones. It runs whatever PagoVigencia is and ignores any Capturado flag, so it
    ''' overwrites the DVAC.Total set by c_DIAS_DiasVacaciones when run after it.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_COLLECTION_CONCEPTOS = Nothing
        Try

            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer = 0 '  esto esta definido asi de interno por que si no se limpia la variable


            '---cambio dado 12 sep 2008
            Dim mFechaInicio As Date
            Dim mFechaFin As Date
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFechaInicio = mPER.FechaCorteInicial
                mFechaFin = mPER.FechaCorteFinal
            Else
                mFechaInicio = mPER.FechaInicial
                mFechaFin = mPER.FechaFinal
            End If
            '------------------------------------
            If mTRA.FechaUltimoMov >= mFechaInicio And mTRA.FechaUltimoMov <= mFechaFin Then
                mFechaInicio = mTRA.FechaUltimoMov
            End If
            '--
            Dim mSQL = "(cve146='" + mTRA.Clave.Trim.Replace("'", "''") + "') and (fha194>='" + Format(mFechaInicio, "dd/MM/yyyy") + "' and fha194<='" + Format(mFechaFin, "dd/MM/yyyy") + "') and (tipo ='V')"
            Dim mRows() As DataRow = gdtAUSENTISMOSc.Select(mSQL)
            mTotal = mRows.Length

            mCON.Item("DVAC").Total = mTotal


        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Derives payable days (DNOM) from worked days, vacation, seventh-day and absence concepts;
    ''' under PagoVigencia "NO" it also refreshes DVIG and DAUS. It reads the DVAC, DIASC, SEPD and
    ''' DVIG Totals, so those must hold current values before the call. A Capturado DNOM sets both
    ''' DNOM and DVIG to its Cap1 and skips the rest.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'dias de vacaciones 
        Dim mDVACSSEPT As Double = 0
        Dim mTRA As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mDAUSNS As Double = 0 'incapacidades y dias de ausencia
        Dim mDNOMNS As Double = 0 'total de dias trabajados
        Try
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS
            If mCON.Item("DNOM").Capturado Then
                mCON.Item("DNOM").Total = mCON.Item("DNOM").Cap1
                mCON.Item("DVIG").Total = mCON.Item("DNOM").Cap1
            Else

                ' Both local sums are still zero here, so the result is DiasTrabajados - DVAC +
                ' SEPD. For example, 7 worked days, 2 vacation days and 1 seventh day give 6.
                If gPARAMS02.PagoVigencia = "SI" Then
                    mCON.Item("DNOM").Total = mTRA.DiasTrabajados - mCON.Item("DVAC").Total
                    mDNOMNS = mCON.Item("DNOM").Total
                    mCON.Item("DNOM").Total = mDNOMNS - (mDVACSSEPT + mDAUSNS) + mCON.Item("SEPD").Total
                Else
                    'CALCULAR DIAS DE NOMINA
                    If mTRA.ClaveTipoNomina.Trim = "1" And mCON.Item("DVIG").Total > 6 Then
                        mDNOMNS = 6 + mCON.Item("SEPD").Total
                    Else
                        mDNOMNS = mTRA.DiasTrabajados + mCON.Item("SEPD").Total
                    End If
                    '-------
                    mDVACSSEPT = mCON.Item("DVAC").Total + mCON.Item("DIASC").Total
                    mDAUSNS = mCON.Item("DIASF").Total + mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total
                    '-------
                    mCON.Item("DNOM").Total = mDNOMNS - mDVACSSEPT
                    ' Type "1" payrolls never exceed 6 payable days, and negative results clamp to
                    ' 0.
                    If mTRA.ClaveTipoNomina.Trim = "1" And mCON.Item("DNOM").Total > 6 Then
                        mCON.Item("DNOM").Total = 6
                    End If
                    If mCON.Item("DNOM").Total < 0 Then mCON.Item("DNOM").Total = 0
                    '------
                    mCON.Item("DIASF").Cap1 = mCON.Item("DIASF").Total
                    mCON.Item("DINCAP").Cap1 = mCON.Item("DINCAP").Total
                    mCON.Item("DIASM").Cap1 = mCON.Item("DIASM").Total
                    mCON.Item("DIAST").Cap1 = mCON.Item("DIAST").Total
                    mCON.Item("DIASO").Cap1 = mCON.Item("DIASO").Total
                    mCON.Item("DIASP").Cap1 = mCON.Item("DIASP").Total
                    mCON.Item("DIASR").Cap1 = mCON.Item("DIASR").Total
                    mCON.Item("DIASS").Cap1 = mCON.Item("DIASS").Total

                    ' DAUS.Cap1 keeps only the five-term sum, without DINCAP, DIASM and DIAST;
                    ' DAUS.Total receives the full eight-term sum a few lines below.
                    mCON.Item("DAUS").Cap1 = mCON.Item("DIASF").Cap1 + _
                                             mCON.Item("DIASO").Cap1 + mCON.Item("DIASP").Cap1 + mCON.Item("DIASR").Cap1 + mCON.Item("DIASS").Cap1
                    mCON.Item("DAUS").Total = mCON.Item("DIASF").Total + _
                                              mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total
                    '------
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mCON.Item("DVIG").Total = mCON.Item("DNOM").Total
                    End If

                    '-----
                    '-------Siete OCT 2009
                    mCON.Item("DAUS").Total = mCON.Item("DIASF").Total + mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total
                End If

                ' This floor also covers the "SI" path, which has no other clamp.
                If mCON.Item("DNOM").Total < 0 Then mCON.Item("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits concept 49 into exempt and taxable parts. The concepts listed in
    ''' gPARAMS02.ConceptosPrevisionSocial are added onto 49.Total, and the exempt cap is the
    ''' minimum wage times DNOM+DPEND days, truncated to whole units. The exempt part is the lesser
    ''' of the two; it goes to EX49 and is added to EXEN, while the rest is added to PGR1 and stored
    ''' as 49.Gravado.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '----
            Dim mDias As Integer = CInt(mCON("DNOM").Total + mCON("DPEND").Total)
            Dim mSalarioMin As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRA, mPER)
            Dim mSalarioMinDns As Double = mSalarioMin * mDias
            Dim mExentoFS As Double = 0
            ' Example: a minimum of 100.5 times 7 days is 703.5, truncated to 703; a concept total
            ' of 900 then gives 703 exempt and 197 taxable.
            mSalarioMinDns = Decimal.Truncate(mSalarioMinDns)
            ' Adds with +=, so any value already held by 49, EXEN or PGR1 is kept, and a second
            ' call adds the sums again.
            For Each mPrevisionSocial As Object In gPARAMS02.ConceptosPrevisionSocial
                mCON.Item("49").Total += mCON.Item(mPrevisionSocial).Total
            Next
            mExentoFS = IIf(mCON.Item("49").Total <= mSalarioMinDns, mCON.Item("49").Total, mSalarioMinDns) '--1 SALRIO MINIMO DIARIO * DNS DIAS CALENDARIO
            mCON.Item("EX49").Total = mExentoFS
            mCON.Item("EXEN").Total += mCON.Item("EX49").Total
            mCON.Item("PGR1").Total += mCON.Item("49").Total - mCON.Item("EX49").Total

            '----
            mCON.Item("49").Exento = mExentoFS
            mCON.Item("49").Gravado = mCON.Item("49").Total - mCON.Item("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC.Total to the worker's annual vacation entitlement. A Capturado DVAC uses Cap1 only
    ''' when it is non-zero. A zero Cap1, or a DiasVacaciones of zero or less, leaves DVAC.Total as
    ''' it was.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDIAS_VACACIONES As Integer = 0
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            '-------
            If mCON.Item("DVAC").Capturado Then
                If mCON.Item("DVAC").Cap1 <> 0 Then
                    mCON.Item("DVAC").Total = mCON.Item("DVAC").Cap1
                End If
            Else
                '``` DIAS VACACIONES QUE TIENE DERECHO ANUALES

                mDIAS_VACACIONES = mTRA.DiasVacaciones
                If mDIAS_VACACIONES > 0 Then
                    mCON.Item("DVAC").Total = mDIAS_VACACIONES
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives vigencia days (DVIG) as worked days minus vacation, DIASC and rest days, capped at 6
    ''' for type "1". Under PagoVigencia "NO" it then adjusts for the eight absence concepts. A
    ''' Capturado DVIG takes Cap1 unchanged.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDAUSOVS As Double = 0
        Dim mDINCAP As Double = 0
        Dim mTRA As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Try
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS
            If mCON.Item("DVIG").Capturado Then
                mCON.Item("DVIG").Total = mCON.Item("DVIG").Cap1
            Else
                'SUMATORIA DE DIAS QUE TRABAJA QUE NO SON DE VIGENCIA DE DERECHOS
                mDAUSOVS = mCON.Item("DVAC").Total + mCON.Item("DIASC").Total + mCON.Item("DDESC").Total
                'sumatoria de ausentismos
                mDINCAP = mCON.Item("DIASF").Total + mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total
                'realizocalculo
                mCON.Item("DVIG").Total = mTRA.DiasTrabajados - mDAUSOVS
                If mTRA.ClaveTipoNomina.Trim = "1" And mCON.Item("DVIG").Total > 6 Then
                    mCON.Item("DVIG").Total = 6
                End If

                ' With 6 or more absence days on type "1", or 15 or more on type "2", DVIG is set
                ' to that limit instead of being reduced; below the limit, the absences are
                ' subtracted. Example: type "1" with 7 worked days and 1 rest day gives 6; adding
                ' 2 absences gives 4, while 6 absences give 6.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If mTRA.ClaveTipoNomina.Trim = "1" And mDINCAP >= 6 Then
                        mCON.Item("DVIG").Total = 6
                    ElseIf mTRA.ClaveTipoNomina.Trim = "2" And mDINCAP >= 15 Then
                        mCON.Item("DVIG").Total = 15
                    Else
                        mCON.Item("DVIG").Total -= mDINCAP
                    End If
                End If
                ' After the subtraction the value is clamped at 0.
                If mCON.Item("DVIG").Total < 0 Then mCON.Item("DVIG").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the seventh-day concept to one sixth of the days: SEPD.Cap1 from DNOM and SEPD.Total
    ''' from DVIG, so 6 DVIG days give 1. Under PagoVigencia "NO" with fewer than 7 DAUS days, it
    ''' scales eleven day concepts by 1.1666 and recomputes DAUS; otherwise DAUS is set to 7.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mQ As Double = 0
        Dim mTRA As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Try
            mTRA = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mQ = mCON.Item("DNOM").Total / 6 '# 7/6; para gente de base; en este tipo de gente d dias nom sirve para calcular el septimo dia y los dias de vacaciones
            Else
                mQ = mCON.Item("DVIG").Total / 6 '-- para la gente de lista si se le multiplica por un dias - dias de aus 
            End If

            mCON.Item("SEPD").Cap1 = mCON.Item("DNOM").Total / 6
            mCON.Item("SEPD").Total = mCON.Item("DVIG").Total / 6
            '/// YA INCLUYE LA AYUDA, AQUI ES DONDE SE METEACLARAR DE LO DE LA AYUDA
            If gPARAMS02.PagoVigencia = "NO" And mCON.Item("DAUS").Total < 7 Then
                mCON.Item("DIASF").Total = IIf(mCON.Item("DIASF").Total >= 1, mCON.Item("DIASF").Total * 1.1666, 0)
                mCON.Item("DIASM").Total = IIf(mCON.Item("DIASM").Total >= 1, mCON.Item("DIASM").Total * 1.1666, 0)
                mCON.Item("DIAST").Total = IIf(mCON.Item("DIAST").Total >= 1, mCON.Item("DIAST").Total * 1.1666, 0)
                mCON.Item("DIASO").Total = IIf(mCON.Item("DIASO").Total >= 1, mCON.Item("DIASO").Total * 1.1666, 0)
                mCON.Item("DIASP").Total = IIf(mCON.Item("DIASP").Total >= 1, mCON.Item("DIASP").Total * 1.1666, 0)
                mCON.Item("DIASR").Total = IIf(mCON.Item("DIASR").Total >= 1, mCON.Item("DIASR").Total * 1.1666, 0)
                mCON.Item("DIASS").Total = IIf(mCON.Item("DIASS").Total >= 1, mCON.Item("DIASS").Total * 1.1666, 0)
                mCON.Item("DIASC").Total = IIf(mCON.Item("DIASC").Total >= 1, mCON.Item("DIASC").Total * 1.1666, 0)
                mCON.Item("DDESC").Total = IIf(mCON.Item("DDESC").Total >= 1, mCON.Item("DDESC").Total * 1.1666, 0)
                mCON.Item("DIASX").Total = IIf(mCON.Item("DIASX").Total >= 1, mCON.Item("DIASX").Total * 1.1666, 0)
                mCON.Item("DVAC").Total = IIf(mCON.Item("DVAC").Total >= 1, mCON.Item("DVAC").Total * 1.1666, 0)

                ' DAUS is rebuilt from the eight absence Totals: seven of them scaled, and DINCAP
                ' as is.
                mCON.Item("DAUS").Total = mCON.Item("DIASF").Total + mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + mCON.Item("DIASR").Total + mCON.Item("DIASS").Total
            Else
                mCON.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS comes from Cap1 when Cap1 is non-zero or Capturado; otherwise it comes from the
    ''' worker's DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCON.Item("DAUS").Cap1 <> 0 Or mCON.Item("DAUS").Capturado Then
                mCON.Item("DAUS").Total = mCON.Item("DAUS").Cap1
            Else
                mCON.Item("DAUS").Total = mTRA.DiasAusentismo 'dias ga,xx ga t
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts the worker's 'PE' absences between the period's initial and final dates and stores
    ''' the count in DPE.Total. The period dates and the count are shown in message boxes, so each
    ''' call waits on the user twice.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTotal As Integer
            MessageBox.Show("FechaInicial : " & mPER.FechaInicial & "   FechaFinal : " & mPER.FechaFinal)
            Dim mAUSENTISMOS As DataTable = mTRA.GetAusentismos


            ' When GetAusentismos returns Nothing, mTotal keeps its Integer default of 0, and DPE
            ' is set to 0.
            If Not mAUSENTISMOS Is Nothing Then
                ' DataTable filter expressions take dates as #MM/dd/yyyy# literals, hence the
                ' month-first format here, unlike the text filters used for DIASX and DVAC.
                Dim mSQL As String = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                    "(fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                   "(tipo_ausentismo IN ('PE'))"
                Dim mRows() As DataRow = mAUSENTISMOS.Select(mSQL)
                mTotal = mRows.Length
            End If
            MessageBox.Show("FechaInicial : " & mPER.FechaInicial & "   FechaFinal : " & mPER.FechaFinal & "  total: " & mTotal)
            mCON.Item("DPE").Total = mTotal

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies DiasDescanso into DDESC.Total with no override check; c_DVIG_DiasTrabajados reads
    ''' this value.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCON.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same override rule as DAUS: a non-zero or Capturado Cap1 wins; otherwise
    ''' DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCON.Item("DINCAP").Cap1 <> 0 Or mCON.Item("DINCAP").Capturado Then
                mCON.Item("DINCAP").Total = mCON.Item("DINCAP").Cap1
            Else
                mCON.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad 'DIAS incapcidda
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function


End Class
