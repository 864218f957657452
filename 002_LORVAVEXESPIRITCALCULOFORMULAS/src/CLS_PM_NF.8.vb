' Payroll formulas, each of which reads and writes the Total and Cap1 of named concepts in the
' shared concept collection passed in with the worker and the period. Day counts come from the
' global absence tables (gdtFALTAS, gdtAUSENTISMOSc, gdtVACACIONES, gdtVACACIONESANTI) or from the
' worker's own absence table, filtered by worker key, date window and type letter, and the
' settings in gPARAMS02 choose the date window and the branches. Derived days then build on those
' counts: DAUS sums absence concepts, DVIG and DNOM subtract absences from worked days, and SEPD
' and SEPVA divide days by six. The money concepts run last: 49 sums selected perceptions, EXEN
' sums exempt amounts, and EXEN_DEDUCIBLE splits EXEN. Because each formula reads totals the
' others write, they must run in that order, and any error is shown in a message box and then
' swallowed.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MODELO_DOCUMENTOS
Imports LORVAVEX.DATOS.TABLAS
Imports MINETRA.SADARE.USUARIOS
Imports LORVAVEX.ESPIRIT.LIBRO.DB_CONTA
Imports System.Runtime.InteropServices.Marshal

Partial Public Class CLS_PM_NF : Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Counts suspension days (type 'S' rows in gdtFALTAS) for the worker inside the absence
    ''' window. If the user captured DIASS, Cap1 is copied into Total and nothing is counted. When
    ''' PagoVigencia is not "NO", neither Cap1 nor Total is written, so both keep whatever they held
    ''' before. The function has no Return, so it always returns Nothing; callers only see the side
    ''' effects on the collection.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CTRAB As CALCULO.CLS_TRABAJADORc = mTRABAJADOR
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dias As Integer = 0
            If ccNOM("DIASS").Capturado Then
                ccNOM("DIASS").Total = ccNOM("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filtro As String
                    Dim rows() As DataRow
                    Dim fecha_ini As DateTime
                    Dim fecha_fin As DateTime
                    ' "A" selects the period's cut dates as the window; any other value uses the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_ini = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_ini = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, counting starts from
                    ' that day. For example, with a window of 01/03 to 15/03 and a movement on
                    ' 05/03, only days from 05/03 to 15/03 are counted.
                    If CTRAB.FechaUltimoMov >= fecha_ini And CTRAB.FechaUltimoMov <= fecha_fin Then fecha_ini = CTRAB.FechaUltimoMov

                    ' Single quotes in the worker key are doubled so the key stays inside its
                    ' quoted literal in the DataTable filter. The dates are written as
                    ' day/month/year text, and each matching row counts as one day.
                    filtro = "(cve146='" & CTRAB.Clave.Trim.Replace("'", "''") & "') and " &
                            "(fha194>='" & Format(fecha_ini, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha_fin, "dd/MM/yyyy") & "') and " &
                            "(tipo ='S')"

                    rows = gdtFALTAS.Select(filtro)
                    dias = rows.Length
                    ' Weekly-type payroll ("1") is capped at six days. For example, eight matching
                    ' rows give 6, while four rows give 4.
                    If CTRAB.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                        dias = 6
                    End If

                    ccNOM("DIASS").Cap1 = dias
                    ccNOM("DIASS").Total = dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the five SAR-affecting absence concepts (DIASF, DIASO, DIASP, DIASR, DIASS), keeping
    ''' the Cap1 sum and the Total sum separate, so those five concepts must already be computed. It
    ''' ignores DAUS's Capturado flag and does nothing unless PagoVigencia is "NO". DNOM and SEPD
    ''' later overwrite DAUS with an eight-concept sum.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CTRAB As CALCULO.CLS_TRABAJADORc = mTRABAJADOR
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim dias As Integer = 0
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim fecha_ini As DateTime
                Dim fecha_fin As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_ini = PERIODO.FechaCorteInicial
                    fecha_fin = PERIODO.FechaCorteFinal
                Else
                    fecha_ini = PERIODO.FechaInicial
                    fecha_fin = PERIODO.FechaFinal
                End If
                If CTRAB.FechaUltimoMov >= fecha_ini And CTRAB.FechaUltimoMov <= fecha_fin Then fecha_ini = CTRAB.FechaUltimoMov
                ccNOM("DAUS").Cap1 = ccNOM("DIASF").Cap1 + ccNOM("DIASO").Cap1 + ccNOM("DIASP").Cap1 + ccNOM("DIASR").Cap1 + ccNOM("DIASS").Cap1
                ccNOM("DAUS").Total = ccNOM("DIASF").Total + ccNOM("DIASO").Total + ccNOM("DIASP").Total + ccNOM("DIASR").Total + ccNOM("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts special-permit days ('PE') from the worker's own absence table over the period's
    ''' plain start and end dates, not the cut dates. Only Total is written. If the table is
    ''' Nothing, Total becomes 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CALCULO.CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CALCULO.CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CTRAB As CALCULO.CLS_TRABAJADORc = mTRABAJADOR
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dtAUSENTISMOS As DataTable
            Dim filtro As String
            Dim rows() As DataRow
            Dim dias As Integer = 0

            If ccNOM("DPE").Capturado Then
                ccNOM("DPE").Total = ccNOM("DPE").Cap1
            Else
                dtAUSENTISMOS = CTRAB.GetAusentismos
                If Not (dtAUSENTISMOS Is Nothing) Then
                    ' This filter uses #MM/dd/yyyy# date literals, the DataColumn expression
                    ' syntax for dates, because it compares against a date column rather than
                    ' text.
                    filtro = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " &
                            "(fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " &
                            "(tipo_ausentismo IN ('PE'))"
                    rows = dtAUSENTISMOS.Select(filtro)
                    dias = rows.Length
                End If
                ccNOM("DPE").Total = dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-permit days (type 'C' in gdtAUSENTISMOSc) using the same window rules as DIASS,
    ''' with no cap, writing only Total. DVIG and DNOM later subtract this Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CTRAB As CALCULO.CLS_TRABAJADORc = mTRABAJADOR
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dias As Integer = 0

            If ccNOM("DIASC").Capturado Then
                ccNOM("DIASC").Total = ccNOM("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filtro As String
                    Dim rows() As DataRow
                    Dim fecha_ini As DateTime
                    Dim fecha_fin As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_ini = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_ini = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If

                    ' A last movement inside the window moves its start forward, as in DIASS.
                    If CTRAB.FechaUltimoMov >= fecha_ini And CTRAB.FechaUltimoMov <= fecha_fin Then fecha_ini = CTRAB.FechaUltimoMov

                    filtro = "(cve146='" & CTRAB.Clave.Trim.Replace("'", "''") & "') and " &
                            "(fha194>='" & Format(fecha_ini, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha_fin, "dd/MM/yyyy") & "') and " &
                             "(tipo ='C')"

                    rows = gdtAUSENTISMOSc.Select(filtro)
                    dias = rows.Length
                    ccNOM("DIASC").Total = dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest days (type 'D' in gdtAUSENTISMOSc) with the same window rules as DIASC, writing
    ''' only Total. It does nothing when PagoVigencia is not "NO".
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CTRAB As CALCULO.CLS_TRABAJADORc = mTRABAJADOR
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dias As Integer = 0

            If ccNOM("DDESC").Capturado Then
                ccNOM("DDESC").Total = ccNOM("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filtro As String
                    Dim rows() As DataRow
                    Dim fecha_ini As DateTime
                    Dim fecha_fin As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_ini = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_ini = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If

                    ' A last movement inside the window moves its start forward, as in the other
                    ' absence counts.
                    If CTRAB.FechaUltimoMov >= fecha_ini And CTRAB.FechaUltimoMov <= fecha_fin Then fecha_ini = CTRAB.FechaUltimoMov

                    filtro = "(cve146='" & CTRAB.Clave.Trim.Replace("'", "''") & "') and " &
                            "(fha194>='" & Format(fecha_ini, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha_fin, "dd/MM/yyyy") & "') and " &
                            "(tipo ='D')"

                    rows = gdtAUSENTISMOSc.Select(filtro)
                    dias = rows.Length
                    ccNOM("DDESC").Total = dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest-for-vacation days (type 'X' in gdtAUSENTISMOSc) with the same window rules as
    ''' DIASC, writing only Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CTRAB As CALCULO.CLS_TRABAJADORc = mTRABAJADOR
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dias As Integer = 0

            If ccNOM("DIASX").Capturado Then
                ccNOM("DIASX").Total = ccNOM("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim filtro As String
                    Dim rows() As DataRow
                    Dim fecha_ini As DateTime
                    Dim fecha_fin As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_ini = PERIODO.FechaCorteInicial
                        fecha_fin = PERIODO.FechaCorteFinal
                    Else
                        fecha_ini = PERIODO.FechaInicial
                        fecha_fin = PERIODO.FechaFinal
                    End If

                    If CTRAB.FechaUltimoMov >= fecha_ini And CTRAB.FechaUltimoMov <= fecha_fin Then fecha_ini = CTRAB.FechaUltimoMov

                    filtro = "(cve146='" & CTRAB.Clave.Trim.Replace("'", "''") & "') and " &
                            "(fha194>='" & Format(fecha_ini, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha_fin, "dd/MM/yyyy") & "') and " &
                            "(tipo ='X')"

                    rows = gdtAUSENTISMOSc.Select(filtro)
                    dias = rows.Length
                    ccNOM("DIASX").Total = dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation days ('V' rows in gdtVACACIONES) for the worker, writing only Total. Unlike
    ''' the absence counts, it runs whatever PagoVigencia holds, and it picks its window with
    ''' TipoCorteVacaciones instead of TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CTRAB As CALCULO.CLS_TRABAJADORc = mTRABAJADOR
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim filtro As String
            Dim rows() As DataRow
            Dim dias As Integer = 0
            Dim fecha_ini As DateTime
            Dim fecha_fin As DateTime

            If ccNOM("DVAC").Capturado Then
                ccNOM("DVAC").Total = ccNOM("DVAC").Cap1
            Else
                ' "A" selects the cut dates as the vacation window; any other value uses the
                ' period's dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fecha_ini = PERIODO.FechaCorteInicial
                    fecha_fin = PERIODO.FechaCorteFinal
                Else
                    fecha_ini = PERIODO.FechaInicial
                    fecha_fin = PERIODO.FechaFinal
                End If

                ' A last movement inside the window moves its start forward.
                If CTRAB.FechaUltimoMov >= fecha_ini And CTRAB.FechaUltimoMov <= fecha_fin Then fecha_ini = CTRAB.FechaUltimoMov

                ' This table uses its own column names (CLAVE_TRABAJADOR, FECHA,
                ' CLAVE_AUSENTISMO), with dates as day/month/year text.
                filtro = "(CLAVE_TRABAJADOR='" & CTRAB.Clave.Trim.Replace("'", "''") & "') and " &
                            "(FECHA>='" & Format(fecha_ini, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha_fin, "dd/MM/yyyy") & "') and " &
                            "(CLAVE_AUSENTISMO ='V')"

                rows = gdtVACACIONES.Select(filtro)
                dias = rows.Length
                ccNOM("DVAC").Total = dias

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's advance-vacation rows in gdtVACACIONESANTI and writes the count to both
    ''' Cap1 and Total. SEPVA later divides this Total by six.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CTRAB As CALCULO.CLS_TRABAJADORc = mTRABAJADOR
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim filtro As String
            Dim rows() As DataRow
            Dim dias As Integer = 0
            Dim fecha_ini As DateTime
            Dim fecha_fin As DateTime

            If ccNOM("DVAA").Capturado Then
                ccNOM("DVAA").Total = ccNOM("DVAA").Cap1
            Else

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fecha_ini = PERIODO.FechaCorteInicial
                    fecha_fin = PERIODO.FechaCorteFinal
                Else
                    fecha_ini = PERIODO.FechaInicial
                    fecha_fin = PERIODO.FechaFinal
                End If

                If CTRAB.FechaUltimoMov >= fecha_ini And CTRAB.FechaUltimoMov <= fecha_fin Then fecha_ini = CTRAB.FechaUltimoMov

                ' The filter matches only on worker key and absence letter 'V', so every matching
                ' row in the table counts, whatever its date.
                filtro = "(CLAVE_TRABAJADOR = '" & CTRAB.Clave.Trim.Replace("'", "''") & "') and " &
                         "(CLAVE_AUSENTISMO ='V')"

                rows = gdtVACACIONESANTI.Select(filtro)
                dias = rows.Length

                ccNOM("DVAA").Cap1 = dias
                ccNOM("DVAA").Total = dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes valid days: DiasTrabajados minus vacation, paid-permit and lent-incapacity days
    ''' (DVAC, DIASC, DPXP), so those totals must be computed first. The SAR-affecting sum is not
    ''' subtracted here; it only decides the fortnight override below. A captured DVIG is used as
    ''' entered.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CTRAB As CALCULO.CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim ccNOM As CLS_COLLECTION_CONCEPTOS
        Dim diasAusent As Double = 0
        Dim diasAusentNo As Double = 0

        Try
            CTRAB = mTRABAJADOR
            PERIODO = mPERIODO
            ccNOM = mCONCEPTOS

            If ccNOM("DVIG").Capturado Then
                ccNOM("DVIG").Total = ccNOM("DVIG").Cap1
            Else
                'DVAC: Dias de vacaciones
                'DIASC: Dias de permiso con sueldo
                'DPXP: Prestamos por incap (Corresponde a los Dias de incapacidad que se prestan por vacaciones)

                diasAusent = ccNOM("DVAC").Total + ccNOM("DIASC").Total + ccNOM("DPXP").Total
                ' DIAS DE AUSENTISMO QUE AFECTAN EL SAR
                'DIASF: Total de Faltas                  -- FALTAS    
                'DIASO: Otros Permisos                  -- PERMISOS
                'DIASP: Permiso por Paternidad           -- CUANDO NACE EL BEBE EL PAPÁ TIENE DERECHO A 5 DÍAS DE PERMISO CON GOCE DE SUELDO
                'DIASR: Recuperacion de dias trabajados -- PERMISOS
                'DIASS: Total de Dias Suspendidos       -- PARO TÉCNICO

                diasAusentNo = ccNOM("DIASF").Total + ccNOM("DIASO").Total + ccNOM("DIASP").Total + ccNOM("DIASR").Total + ccNOM("DIASS").Total

                ' For example, 15 worked days with 3 DVAC and 0 for the others gives 12.
                ccNOM("DVIG").Total = CTRAB.DiasTrabajados - diasAusent
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' In fortnightly periods (category starting with "Q"), 15 or more
                    ' SAR-affecting absence days force DVIG to exactly 15, overriding the
                    ' subtraction above.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And diasAusentNo >= 15 Then
                        ccNOM("DVIG").Total = 15
                    ElseIf Mid(PERIODO.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza _
                        And PERIODO.IsMesFin And PERIODO.Dias = 16 Then
                        ' A 16-day fortnight that closes the month, with PagoConfianza set, loses
                        ' one day. For example, 16 with no absences becomes 15.
                        ccNOM("DVIG").Total -= 1

                    End If
                End If

                ' The result is clamped at 0, so large absences never give negative days.
                If ccNOM("DVIG").Total < 0 Then ccNOM("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & CTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes payroll days. A captured DNOM also overwrites DVIG's Total. A captured DVIG is
    ''' copied into DNOM. Otherwise the value comes from worked days, the seventh day (SEPD) and
    ''' absences, following PagoVigencia. SEPD itself divides DNOM or DVIG by six, so the SEPD Total
    ''' read here is whatever SEPD held when this ran.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CTRAB As CALCULO.CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim ccNOM As CLS_COLLECTION_CONCEPTOS
        Dim diasAusent As Double = 0
        Dim diasAusentNo As Double = 0
        Dim Dias As Double = 0

        Try
            CTRAB = mTRABAJADOR
            PERIODO = mPERIODO
            ccNOM = mCONCEPTOS

            If ccNOM("DNOM").Capturado Then
                ccNOM("DNOM").Total = ccNOM("DNOM").Cap1
                ccNOM("DVIG").Total = ccNOM("DNOM").Cap1
            Else
                If ccNOM("DVIG").Capturado Then
                    ccNOM("DNOM").Total = ccNOM("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' On this path the two local absence sums are still zero, so the result is
                        ' DiasTrabajados minus DVAC plus SEPD. For example, 15 - 3 + 2 gives 14.
                        ccNOM("DNOM").Total = CTRAB.DiasTrabajados - ccNOM("DVAC").Total
                        Dias = ccNOM("DNOM").Total
                        ccNOM("DNOM").Total = Dias - (diasAusent + diasAusentNo) + ccNOM("SEPD").Total
                    Else
                        ' The seventh day is added before absences are taken away. For example, 15
                        ' worked days plus 2.5 SEPD gives 17.5.
                        Dias = CTRAB.DiasTrabajados + ccNOM("SEPD").Total
                        'DVAC: Dias de vacaciones
                        diasAusent = ccNOM("DVAC").Total + ccNOM("DIASC").Total

                        'DIASF: Total de Faltas                  -- FALTAS
                        'DINCAP: Dias de incapasidad            -- INCAPACIDADES
                        'DIASM: Dias por Maternidad
                        'DIAST: Dias de Embarazo
                        'DIASO: Otros Permisos                  -- PERMISOS
                        'DIASP: Permiso por Paternidad           -- CUANDO NACE EL BEBE EL PAPÁ TIENE DERECHO A 5 DÍAS DE PERMISO CON GOCE DE SUELDO
                        'DIASR: Recuperacion de dias trabajados -- PERMISOS
                        'DIASS: Total de Dias Suspendidos       -- PARO TÉCNICO
                        diasAusentNo = ccNOM("DIASF").Total + ccNOM("DINCAP").Total + ccNOM("DIASM").Total + ccNOM("DIAST").Total + ccNOM("DIASO").Total + ccNOM("DIASP").Total + ccNOM("DIASR").Total + ccNOM("DIASS").Total

                        ' Vacation and paid-permit days come off first. For example, 17.5 - 3 DVAC
                        ' gives 14.5.
                        ccNOM("DNOM").Total = Dias - diasAusent

                        If ccNOM("DNOM").Total < 0 Then ccNOM("DNOM").Total = 0
                        'Asignación de Días de ausentismo que afectan el SAR a Cap1
                        ccNOM("DIASF").Cap1 = ccNOM("DIASF").Total
                        ccNOM("DINCAP").Cap1 = ccNOM("DINCAP").Total
                        ccNOM("DIASM").Cap1 = ccNOM("DIASM").Total
                        ccNOM("DIAST").Cap1 = ccNOM("DIAST").Total
                        ccNOM("DIASO").Cap1 = ccNOM("DIASO").Total
                        ccNOM("DIASP").Cap1 = ccNOM("DIASP").Total
                        ccNOM("DIASR").Cap1 = ccNOM("DIASR").Total
                        ccNOM("DIASS").Cap1 = ccNOM("DIASS").Total
                        'Calcula días de ausentismo que afectan el SAR
                        ccNOM("DAUS").Cap1 = ccNOM("DINCAP").Cap1 + ccNOM("DIASM").Cap1 + ccNOM("DIAST").Cap1 + ccNOM("DIASF").Cap1 + ccNOM("DIASO").Cap1 + ccNOM("DIASP").Cap1 + ccNOM("DIASR").Cap1 + ccNOM("DIASS").Cap1
                        ccNOM("DAUS").Total = ccNOM("DINCAP").Total + ccNOM("DIASM").Total + ccNOM("DIAST").Total + ccNOM("DIASF").Total + ccNOM("DIASO").Total + ccNOM("DIASP").Total + ccNOM("DIASR").Total + ccNOM("DIASS").Total
                        'Acumula los campos que se restaran al campo DNOM.
                        ccNOM("DAUS").Total = ccNOM("DIASF").Total + ccNOM("DINCAP").Total + ccNOM("DIASM").Total + ccNOM("DIAST").Total + ccNOM("DIASO").Total + ccNOM("DIASP").Total + ccNOM("DIASR").Total + ccNOM("DIASS").Total
                        ccNOM("DNOM").Total -= ccNOM("DAUS").Total
                    End If
                End If
            End If
            If ccNOM("DNOM").Total < 0 Then ccNOM("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & CTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the seventh-day share as one sixth of payroll days (DNOM) when PagoVigencia is
    ''' "NO", otherwise one sixth of DVIG. For example, DNOM = 12 gives 2 and DNOM = 9 gives 1.5.
    ''' Total is declared without a type, so it holds the Double quotient as an Object. A captured
    ''' SEPD is used as entered.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CTRAB As CALCULO.CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim ccNOM As CLS_COLLECTION_CONCEPTOS
        Dim Total
        Dim dias As Integer = 0

        Try
            CTRAB = mTRABAJADOR
            PERIODO = mPERIODO
            ccNOM = mCONCEPTOS

            If ccNOM("SEPD").Capturado Then
                ccNOM("SEPD").Total = ccNOM("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Total = ccNOM("DNOM").Total / 6
                Else
                    Total = ccNOM("DVIG").Total / 6
                End If
                ccNOM("SEPD").Cap1 = Total
                ccNOM("SEPD").Total = Total
                ' Periods of exactly seven days get no seventh-day share, so both Cap1 and Total
                ' are reset to 0.
                If PERIODO.Dias = 7 Then
                    ccNOM("SEPD").Cap1 = 0
                    ccNOM("SEPD").Total = 0
                End If

            End If
            ' This step runs even when SEPD was captured. It recomputes DAUS Total as the sum of
            ' the eight SAR-affecting absence concepts.
            If gPARAMS02.PagoVigencia = "NO" Then
                ccNOM("DAUS").Total = ccNOM("DIASF").Total + ccNOM("DINCAP").Total + ccNOM("DIASM").Total + ccNOM("DIAST").Total + ccNOM("DIASO").Total + ccNOM("DIASP").Total + ccNOM("DIASR").Total + ccNOM("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & CTRAB.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Computes the seventh-day share for advance vacations as DVAA's Total divided by six; for
    ''' example, 3 days gives 0.5. A captured SEPVA is used as entered. DVAA must be computed first.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CTRAB As CALCULO.CLS_TRABAJADORc
        Try
            CTRAB = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If ccNOM("SEPVA").Capturado Then
                ccNOM("SEPVA").Total = ccNOM("SEPVA").Cap1
            Else
                ccNOM("SEPVA").Total = ccNOM("DVAA").Total / 6
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & CTRAB.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Adds the Total of every perception-type ("P") concept whose key is listed in
    ''' ConceptosPrevisionSocial onto concept 49, then copies the result to EX49. The loop adds to
    ''' 49's existing Total rather than resetting it first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CTRAB As CALCULO.CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim ccNOM As CLS_COLLECTION_CONCEPTOS
        Dim oC As CLS_CONCEPTO
        Dim lC As String
        Try
            CTRAB = mTRABAJADOR
            PERIODO = mPERIODO
            ccNOM = mCONCEPTOS
            For Each oC In mCONCEPTOS
                ' ConceptosPrevisionSocial is read as a comma-separated list in which every key,
                ' including the last, is followed by a comma. The key is matched together with its
                ' leading and trailing commas.
                lC = "," + oC.Clave.Trim + ","
                ' InStr returns the match position or 0. Under Option Strict Off, True converts to
                ' -1, so the bitwise And keeps a nonzero position only when the type is "P", and
                ' If treats any nonzero value as true. For example, a list "PV,DESP," becomes
                ' ",PV,DESP," and key DESP matches at position 5.
                If InStr("," + gPARAMS02.ConceptosPrevisionSocial, lC) And oC.TipoConcepto.Trim = "P" Then
                    ccNOM("49").Total += oC.Total
                End If
            Next
            ccNOM("EX49").Total = ccNOM("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the Exento amounts into EXEN over perceptions with a nonzero Total, plus concept 49 in
    ''' every case. Concept 49 should therefore be computed first.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CTRAB As CALCULO.CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim ccNOM As CLS_COLLECTION_CONCEPTOS
        Dim oC As CLS_CONCEPTO
        Dim Total As Double

        Try
            Total = 0
            For Each oC In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (type "P" and Total <> 0) or key
                ' "49". Concept 49 is therefore included even when its type is not "P" or its
                ' Total is zero.
                If oC.TipoConcepto.Trim = "P" And oC.Total <> 0 Or oC.Clave.Trim = "49" Then
                    Total = Total + oC.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = Total
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and the remainder (EXNDE) using FactorSubcidio as
    ''' a percentage. For example, a factor of 40 with EXEN = 1000 gives EXDED = 400 and EXNDE =
    ''' 600. A factor of 0 leaves both concepts untouched, and EXEN must be computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim ccNOM As CLS_COLLECTION_CONCEPTOS
            Dim Factor As Double
            Dim EXEN_DEDUCIBLE As Double
            Dim EXEN_NO_DEDUCIBLE As Double

            ccNOM = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                Factor = gPARAMS02.FactorSubcidio / 100
                EXEN_DEDUCIBLE = ccNOM("EXEN").Total * Factor
                EXEN_NO_DEDUCIBLE = ccNOM("EXEN").Total - EXEN_DEDUCIBLE
                'Asignaciones..........
                ccNOM.Item("EXDED").Total = EXEN_DEDUCIBLE
                ccNOM.Item("EXNDE").Total = EXEN_NO_DEDUCIBLE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Passes the worker, period and concepts on to GENERA_PERCEPCION_GRAVADA_ unchanged. Any
    ''' exception it raises is shown in a message box under this formula's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CALCULO.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

End Class
