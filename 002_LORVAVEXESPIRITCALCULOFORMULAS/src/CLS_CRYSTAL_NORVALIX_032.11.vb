' Computes the day-count payroll concepts for one worker in one period, plus concept 49 and its
' capped part EX49. None of the functions returns a value: each writes Total, and sometimes Cap1,
' into the shared concepts collection. Most counters count rows of a global absence or vacation
' table for the worker, one type letter and a date window chosen from gPARAMS02, but a concept
' marked Capturado keeps its entered Cap1 instead. Later methods read what earlier ones wrote:
' c_DAUS sums five counters, c_DNOM and c_DVIG subtract vacation and absence days from
' DiasTrabajados, and c_49 caps against DNOM plus DPEND, so the counters must run first and c_49
' after c_DNOM. Exceptions are shown in a message box and swallowed, so a concept keeps whatever
' was written before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_ALERTAS
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CALCULO
Imports LORVAVEX.ESPIRIT.SEGURIDAD.SEGURIDAD
Imports System
Imports System.Linq
Imports System.Data.SqlClient
Imports System.Data.Common
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts type "O" absence rows in gdtFALTAS into DIASO. A captured DIASO takes Cap1 as its
    ''' Total. Otherwise the count happens only when PagoVigencia is "NO"; with any other value
    ''' DIASO is left exactly as it was.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASO_DiasPermisoSolidario
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0

            ' Exit Try jumps past End Try, so the function ends here and a captured value is never
            ' recounted or capped.
            If conceptos("DIASO").Capturado = True Then
                conceptos("DIASO").Total = conceptos("DIASO").Cap1
                Exit Try
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim filtro As String
                Dim drw As DataRow()
                Dim fechaIni, fechaFin As Date

                ' "A" selects the period's cut-off dates. Any other value selects FechaInicial and
                ' FechaFinal.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = periodo.FechaCorteInicial
                    fechaFin = periodo.FechaCorteFinal
                Else
                    fechaIni = periodo.FechaInicial
                    fechaFin = periodo.FechaFinal
                End If

                ' A last movement inside the window moves the start up to it, so earlier absences
                ' are not counted. For example, with a window from 01/03 to 15/03 and
                ' FechaUltimoMov on 10/03, only rows dated 10/03 to 15/03 count. A movement
                ' outside the window leaves it unchanged.
                If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                    fechaIni = trabajador.FechaUltimoMov
                End If

                ' Both ends of the date range are inclusive. Each matching row counts as one day,
                ' so two rows on the same date count as two.
                filtro = "(cve146='" & trabajador.Clave.Trim & "') and " & "(fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='" & "O" & "')"
                drw = gdtFALTAS.Select(filtro)

                numDiasAusencia = drw.Length

                ' For payroll type "1" the count is capped at 6, so 8 matching rows give 6. Other
                ' payroll types are not capped.
                If trabajador.ClaveTipoNomina.Trim = "1" And numDiasAusencia > 6 Then
                    numDiasAusencia = 6
                End If

                ' Cap1 is written as well as Total because c_DAUS sums the Cap1 values of these
                ' counters.
                conceptos("DIASO").Cap1 = numDiasAusencia
                conceptos("DIASO").Total = numDiasAusencia
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same steps as c_DIASO_DiasPermisoSolidario, including the date window and the 6-day
    ''' cap for payroll type "1", but counts type "P" rows into DIASP.
    ''' </summary>
    Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASP_DiasPermisoSinSueldo
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0

            If conceptos("DIASP").Capturado = True Then
                conceptos("DIASP").Total = conceptos("DIASP").Cap1
                Exit Try
            End If

            ' When PagoVigencia is not "NO", DIASP keeps its previous Cap1 and Total.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim filtro As String
                Dim drw As DataRow()
                Dim fechaIni, fechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = periodo.FechaCorteInicial
                    fechaFin = periodo.FechaCorteFinal
                Else
                    fechaIni = periodo.FechaInicial
                    fechaFin = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                    fechaIni = trabajador.FechaUltimoMov
                End If

                filtro = "(cve146='" & trabajador.Clave.Trim & "') and " & "(fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='" & "P" & "')"
                drw = gdtFALTAS.Select(filtro)

                numDiasAusencia = drw.Length

                If trabajador.ClaveTipoNomina.Trim = "1" And numDiasAusencia > 6 Then
                    numDiasAusencia = 6
                End If

                conceptos("DIASP").Cap1 = numDiasAusencia
                conceptos("DIASP").Total = numDiasAusencia
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same steps as c_DIASO_DiasPermisoSolidario, but counts type "R" rows of gdtFALTAS
    ''' into DIASR, with the same cap of 6 for payroll type "1".
    ''' </summary>
    Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASR_DiasRetardo
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0

            If conceptos("DIASR").Capturado = True Then
                conceptos("DIASR").Total = conceptos("DIASR").Cap1
                Exit Try
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim filtro As String
                Dim drw As DataRow()
                Dim fechaIni, fechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = periodo.FechaCorteInicial
                    fechaFin = periodo.FechaCorteFinal
                Else
                    fechaIni = periodo.FechaInicial
                    fechaFin = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                    fechaIni = trabajador.FechaUltimoMov
                End If

                filtro = "(cve146='" & trabajador.Clave.Trim & "') and " & "(fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='" & "R" & "')"
                drw = gdtFALTAS.Select(filtro)

                numDiasAusencia = drw.Length

                If trabajador.ClaveTipoNomina.Trim = "1" And numDiasAusencia > 6 Then
                    numDiasAusencia = 6
                End If

                conceptos("DIASR").Cap1 = numDiasAusencia
                conceptos("DIASR").Total = numDiasAusencia
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same steps as c_DIASO_DiasPermisoSolidario, but counts type "S" rows of gdtFALTAS
    ''' into DIASS, with the same cap of 6 for payroll type "1".
    ''' </summary>
    Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASS_DiasSuspendido
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0

            If conceptos("DIASS").Capturado = True Then
                conceptos("DIASS").Total = conceptos("DIASS").Cap1
                Exit Try
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim filtro As String
                Dim drw As DataRow()
                Dim fechaIni, fechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = periodo.FechaCorteInicial
                    fechaFin = periodo.FechaCorteFinal
                Else
                    fechaIni = periodo.FechaInicial
                    fechaFin = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                    fechaIni = trabajador.FechaUltimoMov
                End If

                filtro = "(cve146='" & trabajador.Clave.Trim & "') and " & "(fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='" & "S" & "')"
                drw = gdtFALTAS.Select(filtro)

                numDiasAusencia = drw.Length

                If trabajador.ClaveTipoNomina.Trim = "1" And numDiasAusencia > 6 Then
                    numDiasAusencia = 6
                End If

                conceptos("DIASS").Cap1 = numDiasAusencia
                conceptos("DIASS").Total = numDiasAusencia
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the five gdtFALTAS-based counters into DAUS, so it must run after c_DIASO, c_DIASP,
    ''' c_DIASR, c_DIASS and whatever sets DIASF. It has no Capturado check, so DAUS is always
    ''' recomputed when PagoVigencia is "NO" and left alone otherwise. For example, DIASF 1, DIASO 2
    ''' and DIASR 1 give a DAUS Total of 4.
    ''' </summary>
    Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DAUS_DiasDeAusentismos
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0
            Dim filtro As String
            Dim drw As DataRow()

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim fechaIni, fechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = periodo.FechaCorteInicial
                    fechaFin = periodo.FechaCorteFinal
                Else
                    fechaIni = periodo.FechaInicial
                    fechaFin = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                    fechaIni = trabajador.FechaUltimoMov
                End If

                ' The Cap1 sum and the Total sum can differ. A captured concept's Cap1 holds the
                ' entered value, and a counter copies its count into both fields.
                conceptos("DAUS").Cap1 = conceptos("DIASF").Cap1 + conceptos("DIASO").Cap1 + conceptos("DIASP").Cap1 + conceptos("DIASR").Cap1 + conceptos("DIASS").Cap1
                conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "C" rows of gdtAUSENTISMOSc, not gdtFALTAS, into DIASC. There is no 6-day cap,
    ''' and only Total is written, so a non-captured DIASC keeps whatever Cap1 it had. c_DNOM and
    ''' c_DVIG subtract this Total together with the vacation days.
    ''' </summary>
    Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASC_DiasPermisoConSueldo
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0

            If conceptos("DIASC").Capturado = True Then
                conceptos("DIASC").Total = conceptos("DIASC").Cap1
                Exit Try
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim filtro As String
                Dim drw As DataRow()
                Dim fechaIni, fechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = periodo.FechaCorteInicial
                    fechaFin = periodo.FechaCorteFinal
                Else
                    fechaIni = periodo.FechaInicial
                    fechaFin = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                    fechaIni = trabajador.FechaUltimoMov
                End If

                filtro = "(cve146='" & trabajador.Clave.Trim & "') and " & "(fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='" & "C" & "')"
                ' This uses the same filter columns as the gdtFALTAS counters, so gdtAUSENTISMOSc
                ' must expose cve146, fha194 and tipo.
                drw = gdtAUSENTISMOSc.Select(filtro)

                numDiasAusencia = drw.Length
                conceptos("DIASC").Total = numDiasAusencia
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "D" rows of gdtAUSENTISMOSc into DDESC's Total. It follows the c_DIASC pattern:
    ''' PagoVigencia gating, no cap, and Cap1 untouched. Neither c_DNOM nor c_DVIG includes DDESC in
    ''' its subtraction.
    ''' </summary>
    Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DDESC_DiasDeDescanso
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0

            If conceptos("DDESC").Capturado = True Then
                conceptos("DDESC").Total = conceptos("DDESC").Cap1
                Exit Try
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim filtro As String
                Dim drw As DataRow()
                Dim fechaIni, fechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = periodo.FechaCorteInicial
                    fechaFin = periodo.FechaCorteFinal
                Else
                    fechaIni = periodo.FechaInicial
                    fechaFin = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                    fechaIni = trabajador.FechaUltimoMov
                End If

                filtro = "(cve146='" & trabajador.Clave.Trim & "') and " & "(fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='" & "D" & "')"
                drw = gdtAUSENTISMOSc.Select(filtro)

                numDiasAusencia = drw.Length
                conceptos("DDESC").Total = numDiasAusencia
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "X" rows of gdtAUSENTISMOSc into DIASX's Total, following the same pattern as
    ''' c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASX_DiasDescansoXVacaciones
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0

            If conceptos("DIASX").Capturado = True Then
                conceptos("DIASX").Total = conceptos("DIASX").Cap1
                Exit Try
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim filtro As String
                Dim drw As DataRow()
                Dim fechaIni, fechaFin As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechaIni = periodo.FechaCorteInicial
                    fechaFin = periodo.FechaCorteFinal
                Else
                    fechaIni = periodo.FechaInicial
                    fechaFin = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                    fechaIni = trabajador.FechaUltimoMov
                End If

                filtro = "(cve146='" & trabajador.Clave.Trim & "') and " & "(fha194>='" & Format(fechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (tipo ='" & "X" & "')"
                drw = gdtAUSENTISMOSc.Select(filtro)

                numDiasAusencia = drw.Length
                conceptos("DIASX").Total = numDiasAusencia
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type "V" rows of gdtVACACIONES into DVAC. Unlike the absence counters, it runs
    ''' whatever the value of PagoVigencia. Whichever of this function and c_DIAS_DiasVacaciones
    ''' runs last decides DVAC's Total, and c_DNOM and c_DVIG read that Total.
    ''' </summary>
    Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DVAC_DiasDeVacaciones
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim numDiasAusencia As Integer = 0

            If conceptos("DVAC").Capturado = True Then
                conceptos("DVAC").Total = conceptos("DVAC").Cap1
                Exit Try
            End If

            Dim filtro As String
            Dim drw As DataRow()
            Dim fechaIni, fechaFin As Date

            ' The window choice follows TipoCorteVacaciones, not TipoCorteAusentismo, so vacation
            ' and absence counts can use different windows in the same period.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                fechaIni = periodo.FechaCorteInicial
                fechaFin = periodo.FechaCorteFinal
            Else
                fechaIni = periodo.FechaInicial
                fechaFin = periodo.FechaFinal
            End If

            If trabajador.FechaUltimoMov >= fechaIni And trabajador.FechaUltimoMov <= fechaFin Then
                fechaIni = trabajador.FechaUltimoMov
            End If

            ' gdtVACACIONES is filtered on CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO instead of
            ' the cve146, fha194 and tipo columns of the absence tables.
            filtro = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and " & "(FECHA>='" & Format(fechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='" & "V" & "')"
            drw = gdtVACACIONES.Select(filtro)

            numDiasAusencia = drw.Length
            conceptos("DVAC").Total = numDiasAusencia
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payroll days DNOM. The precedence is: a captured DNOM, then a captured DVIG,
    ''' then the PagoVigencia "SI" formula, then the full subtraction of vacations and absences.
    ''' Only the last branch also rewrites the Cap1 fields of the absence concepts and DAUS.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DNOM_DiasDeNomina
        Dim trabajador As CLS_TRABAJADORc
        Try
            trabajador = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim diasVacaciones As Double = 0
            Dim diasFaltas As Double = 0
            Dim dias As Double = 0

            ' A captured DNOM also overwrites DVIG's Total, so both concepts report the entered
            ' days.
            If conceptos("DNOM").Capturado = True Then
                conceptos("DNOM").Total = conceptos("DNOM").Cap1
                conceptos("DVIG").Total = conceptos("DNOM").Cap1

            ElseIf conceptos("DVIG").Capturado = True Then
                conceptos("DNOM").Total = conceptos("DVIG").Total

            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                conceptos("DNOM").Total = trabajador.DiasTrabajados - conceptos("DVAC").Total
                dias = conceptos("DNOM").Total
                conceptos("DNOM").Total = dias - (diasVacaciones + diasFaltas) + conceptos("SEPD").Total

            Else
                dias = trabajador.DiasTrabajados + conceptos("SEPD").Total

                diasVacaciones = conceptos("DVAC").Total + conceptos("DIASC").Total
                diasFaltas = conceptos("DIASF").Total + conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
                conceptos("DNOM").Total = dias - diasVacaciones

                ' The result is clamped to 0 after the vacation subtraction and before the absence
                ' subtraction. If vacations alone exceed the days, absences are then taken from 0.
                If conceptos("DNOM").Total < 0 Then
                    conceptos("DNOM").Total = 0
                End If

                ' The computed Totals are copied into Cap1, so every absence concept's Cap1
                ' matches its Total after this branch, including DIASF, DINCAP, DIASM and DIAST,
                ' which are not counted here.
                conceptos("DIASF").Cap1 = conceptos("DIASF").Total
                conceptos("DINCAP").Cap1 = conceptos("DINCAP").Total
                conceptos("DIASM").Cap1 = conceptos("DIASM").Total
                conceptos("DIAST").Cap1 = conceptos("DIAST").Total
                conceptos("DIASO").Cap1 = conceptos("DIASO").Total
                conceptos("DIASP").Cap1 = conceptos("DIASP").Total
                conceptos("DIASR").Cap1 = conceptos("DIASR").Total
                conceptos("DIASS").Cap1 = conceptos("DIASS").Total
                ' Unlike c_DAUS_DiasDeAusentismos, this DAUS also includes DINCAP, DIASM and
                ' DIAST. It overwrites whatever c_DAUS wrote.
                conceptos("DAUS").Cap1 = conceptos("DINCAP").Cap1 + conceptos("DIASM").Cap1 + conceptos("DIAST").Cap1 + conceptos("DIASF").Cap1 + conceptos("DIASO").Cap1 + conceptos("DIASP").Cap1 + conceptos("DIASR").Cap1 + conceptos("DIASS").Cap1
                conceptos("DAUS").Total = conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
                conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
                conceptos("DNOM").Total -= conceptos("DAUS").Total

            End If

            ' This final clamp catches a negative result from any branch, for example a captured
            ' DVIG below zero or absences that exceed the remaining days.
            If conceptos("DNOM").Total < 0 Then
                conceptos("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' trabajador is declared before Try so that the handler can put the worker's key in
            ' the message.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the Totals of perception-type ("P") concepts whose key appears in
    ''' ConceptosPrevisionSocial into concept 49. It then adds 49, up to the daily value times the
    ''' days paid, into EX49. Both are added to, not assigned, so each run builds on the values
    ''' already there.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_49_PREVISION_SOCIAL_

        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DNOM and DPEND are read here, so c_DNOM_DiasDeNomina must have run already. The sum
            ' is converted to Integer when it is assigned.
            Dim dias As Integer = conceptos("DNOM").Total + conceptos("DPEND").Total
            ' IIf evaluates both arguments. An AplicaUma of "SI" on concept 49 selects UMA_Diario,
            ' and any other value selects SalarioMinimoDf.
            Dim montoDiario As Double = IIf(conceptos("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim montoPrevision As Double = montoDiario * dias

            ' The truncation drops the fraction of the cap. For example, 108.57 × 7 = 759.99
            ' becomes 759.
            montoPrevision = Decimal.Truncate(montoPrevision)

            ' mCONCEPTOS is the same collection as conceptos, so this loop sees every concept,
            ' including 49 itself.
            For Each c As CLS_CONCEPTO In mCONCEPTOS
                ' The key and the list are wrapped in commas, so a key matches only as a whole
                ' entry of ConceptosPrevisionSocial, the last one included.
                Dim clave As String = "," & c.Clave.Trim & ","

                ' With the list "12, 15", removing spaces gives ",12,15,", which contains ",15,"
                ' but not ",1,". InStr's non-zero position combined by And with the Boolean type
                ' test is non-zero only when the key is listed and the concept is of type "P".
                If InStr("," & gPARAMS02.ConceptosPrevisionSocial.Replace(" ", "") & ",", clave) And (c.TipoConcepto.Trim = "P") Then
                    conceptos("49").Total += c.Total
                End If
            Next

            ' EX49 receives the smaller of 49's Total and the truncated cap. For example, a 49
            ' Total of 900 against a cap of 759 adds 759, while a Total of 500 adds 500.
            conceptos("EX49").Total += Math.Min(CDbl(conceptos("49").Total), montoPrevision)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC's Total from a captured Cap1 or from the worker's DiasVacaciones. The annual,
    ''' balance and overtime collections are accepted but not read. In both paths a zero value
    ''' leaves DVAC's Total unchanged, and so does a negative DiasVacaciones.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOs As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.c_DIAS_DiasVacaciones
        Dim dias As Integer
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim conceptos As CLS_COLLECTION_CONCEPTOS

        Dim total As Integer = 0
        Try
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            conceptos = mCONCEPTOs

            ' A captured DVAC with Cap1 0 keeps its current Total instead of being set to 0.
            If conceptos("DVAC").Capturado Then
                If conceptos("DVAC").Cap1 <> 0 Then
                    conceptos("DVAC").Total = conceptos("DVAC").Cap1
                End If
            Else
                dias = trabajador.DiasVacaciones

                If dias > 0 Then
                    conceptos("DVAC").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG from DiasTrabajados minus the vacation-like days DVAC, DIASC and DPXP. The
    ''' absence counters must run first, because their Totals feed the "Q" rule below. A captured
    ''' DVIG simply takes Cap1.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DVIG_DiasTrabajados
        Dim trabajador As CLS_TRABAJADORc
        Try
            trabajador = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim diasVacaciones As Double = 0
            Dim diasFaltas As Double = 0

            If conceptos("DVIG").Capturado = True Then
                conceptos("DVIG").Total = conceptos("DVIG").Cap1
                Exit Try
            End If

            ' diasFaltas is only compared here, never subtracted, so absence days do not reduce
            ' DVIG.
            diasVacaciones = conceptos("DVAC").Total + conceptos("DIASC").Total + conceptos("DPXP").Total
            diasFaltas = conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total

            ' Example: DiasTrabajados 15 with DVAC 3, DIASC 0 and DPXP 1 gives a DVIG of 11.
            conceptos("DVIG").Total = trabajador.DiasTrabajados - diasVacaciones

            If gPARAMS02.PagoVigencia = "NO" Then
                ' For a period whose Categoria starts with "Q", absences exceeding the worked days
                ' reset DVIG to the full DiasTrabajados. For example, 16 absence days against 15
                ' worked days give 15, which undoes the vacation subtraction.
                If Mid(periodo.Categoria, 1, 1) = "Q" And diasFaltas > trabajador.DiasTrabajados Then
                    conceptos("DVIG").Total = trabajador.DiasTrabajados
                End If
            End If

            ' The result is clamped at 0 when the vacation-like days exceed DiasTrabajados.
            If conceptos("DVIG").Total < 0 Then
                conceptos("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
