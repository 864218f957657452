' Computes day-count payroll concepts for one worker and one pay period: absences by type, paid
' permits, rest days, vacation days and payroll days, plus the social-welfare exemption. Each
' result is written into the Cap1 and Total fields of entries looked up by key in the concepts
' collection. Most absence methods follow one path. A captured entry keeps its Cap1. Otherwise a
' date window is taken from the period, either cut dates or regular dates depending on a global
' parameter, moved up to the worker's last movement date when that falls inside it, and the
' matching rows of a global DataTable are counted. c_DAUS_DiasDeAusentismos and
' c_DNOM_DiasDeNomina only read totals already stored, so they give correct sums only after the
' counting methods have run for the same worker, and c_49_PREVISION_SOCIAL_ in turn reads DNOM.
' Each method catches its own errors and shows them in a message box, and none returns a value:
' all output goes through the collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES
Imports LORVAVEX.ZALBENO.MOD_CONSTANTES
Imports System.Math
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

#Region "PROCESOS AUSENTISMOS"
    ''' <summary>
    ''' Counts the worker's rows of tipo O in gdtFALTAS inside the period window and stores the
    ''' count as both Cap1 and Total of DIASO. When PagoVigencia is anything other than "NO" and
    ''' DIASO is not captured, DIASO is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Dim afs As System.Data.DataRow()
        Dim Argumento As String


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0
            ' A captured entry wins: its Cap1 becomes Total and no counting happens, so a
            ' hand-entered value is never replaced by the table count.
            If mCONCS("DIASO").Capturado Then
                mCONCS("DIASO").Total = mCONCS("DIASO").Cap1
                GoTo SALE
            End If
            ' Counting runs only for the exact string "NO"; any other value, including "SI", skips
            ' it.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteAusentismo "A" selects the period's cut dates; any other value uses its
                ' regular start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If
                ' Both bounds are inclusive. If the worker's last movement falls inside the
                ' window, counting starts from that date. For example, a window of 01/03 to 15/03
                ' with a last movement on 10/03 becomes 10/03 to 15/03. A movement outside the
                ' window leaves it unchanged.
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Builds a DataTable.Select filter on the trimmed worker key, on fha194 between
                ' both bounds written as dd/MM/yyyy, and on tipo O.
                Argumento = "(cve146='" & mTRAB.Clave.Trim & "')" & _
                   " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                    " and (tipo ='O')"
                ' Each matching row counts as one day, so two rows for the same date count as two
                ' days.
                afs = gdtFALTAS.Select(Argumento)
                Cantidad = afs.Length
                ' With ClaveTipoNomina "1" the count is capped at 6: a count of 8 becomes 6, while
                ' 4 stays 4.
                If mTRAB.ClaveTipoNomina.Trim = "1" And Cantidad > 6 Then
                    Cantidad = 6
                End If
                ' Cap1 is filled as well as Total because c_DAUS_DiasDeAusentismos sums the Cap1
                ' values too.
                mCONCS("DIASO").Cap1 = Cantidad
                mCONCS("DIASO").Total = Cantidad
            End If
        Catch ex As Exception

            ' Any exception is shown to the user and swallowed; fields written before the error
            ' keep their values.
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)

        End Try

' Shared exit for the captured case; with no Return statement, callers receive Nothing.
SALE:
    End Function
    ''' <summary>
    ''' Same steps as c_DIASO_DiasPermisoSolidario for concept DIASP, counting gdtFALTAS rows of
    ''' tipo P with the same 6-day cap for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Dim afs As System.Data.DataRow()
        Dim Argumento As String


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0
            ' A captured DIASP keeps its Cap1 as Total and skips the count.
            If mCONCS("DIASP").Capturado Then
                mCONCS("DIASP").Total = mCONCS("DIASP").Cap1
                GoTo SALE
            End If
            ' Only "NO" triggers counting; otherwise DIASP stays as it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Only the tipo letter differs from the other gdtFALTAS filters; rows with P go to
                ' DIASP.
                Argumento = "(cve146='" & mTRAB.Clave.Trim & "')" & _
                   " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                    " and (tipo ='P')"
                afs = gdtFALTAS.Select(Argumento)
                Cantidad = afs.Length
                ' Same 6-day cap as the other gdtFALTAS counts.
                If mTRAB.ClaveTipoNomina.Trim = "1" And Cantidad > 6 Then
                    Cantidad = 6
                End If
                ' Both fields are set so that both sums in c_DAUS_DiasDeAusentismos see the count.
                mCONCS("DIASP").Cap1 = Cantidad
                mCONCS("DIASP").Total = Cantidad
            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)

        End Try

SALE:
    End Function
    ''' <summary>
    ''' Same steps as c_DIASO_DiasPermisoSolidario for concept DIASR, counting gdtFALTAS rows of
    ''' tipo R.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Dim afs As System.Data.DataRow()
        Dim Argumento As String


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0
            ' A captured DIASR keeps its Cap1 and skips the count.
            If mCONCS("DIASR").Capturado Then
                mCONCS("DIASR").Total = mCONCS("DIASR").Cap1
                GoTo SALE
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Filter differs from the others only in tipo R.
                Argumento = "(cve146='" & mTRAB.Clave.Trim & "')" & _
                   " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                    " and (tipo ='R')"
                afs = gdtFALTAS.Select(Argumento)
                Cantidad = afs.Length
                ' Same 6-day cap for ClaveTipoNomina "1".
                If mTRAB.ClaveTipoNomina.Trim = "1" And Cantidad > 6 Then
                    Cantidad = 6
                End If
                mCONCS("DIASR").Cap1 = Cantidad
                mCONCS("DIASR").Total = Cantidad
            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)

        End Try

SALE:
    End Function
    ''' <summary>
    ''' Same steps as c_DIASO_DiasPermisoSolidario for concept DIASS, counting gdtFALTAS rows of
    ''' tipo S.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Dim afs As System.Data.DataRow()
        Dim Argumento As String


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0
            ' A captured DIASS keeps its Cap1 and skips the count.
            If mCONCS("DIASS").Capturado Then
                mCONCS("DIASS").Total = mCONCS("DIASS").Cap1
                GoTo SALE
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If

                ' Filter differs from the others only in tipo S.
                Argumento = "(cve146='" & mTRAB.Clave.Trim & "')" & _
                   " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                    " and (tipo ='S')"
                afs = gdtFALTAS.Select(Argumento)
                Cantidad = afs.Length
                ' Same 6-day cap for ClaveTipoNomina "1".
                If mTRAB.ClaveTipoNomina.Trim = "1" And Cantidad > 6 Then
                    Cantidad = 6
                End If
                mCONCS("DIASS").Cap1 = Cantidad
                mCONCS("DIASS").Total = Cantidad
            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)

        End Try

SALE:
    End Function

    ''' <summary>
    ''' Adds the DIASF, DIASO, DIASP, DIASR and DIASS entries into DAUS, Cap1 into Cap1 and Total
    ''' into Total, and only when PagoVigencia is "NO". There is no captured check for DAUS, so any
    ''' value it holds is replaced.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If
                ' Reads the entries as they stand, so the counting methods must run first. For
                ' example, DIASF 1, DIASO 0, DIASP 2, DIASR 3 and DIASS 0 give DAUS 6 in both
                ' fields.
                mCONCS("DAUS").Cap1 = mCONCS("DIASF").Cap1 + mCONCS("DIASO").Cap1 + mCONCS("DIASP").Cap1 + mCONCS("DIASR").Cap1 + mCONCS("DIASS").Cap1
                ' c_DNOM_DiasDeNomina recomputes DAUS from eight concepts when PagoVigencia is not
                ' "SI", replacing these sums.
                mCONCS("DAUS").Total = mCONCS("DIASF").Total + mCONCS("DIASO").Total + mCONCS("DIASP").Total + _
                mCONCS("DIASR").Total + mCONCS("DIASS").Total
            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)

        End Try

SALE:
    End Function
    ''' <summary>
    ''' Counts the worker's tipo C rows in gdtAUSENTISMOSc rather than gdtFALTAS, with no 6-day cap,
    ''' and writes only Total; Cap1 of DIASC is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Dim afs As System.Data.DataRow()
        Dim Argumento As String


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0
            ' A captured DIASC keeps its Cap1 and skips the count.
            If mCONCS("DIASC").Capturado Then
                mCONCS("DIASC").Total = mCONCS("DIASC").Cap1
                GoTo SALE
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If

                Argumento = "(cve146='" & mTRAB.Clave.Trim & "')" & _
                   " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                    " and (tipo ='C')"
                ' DIASC.Total is later added to DVAC in c_DNOM_DiasDeNomina and taken off the
                ' payroll days.
                afs = gdtAUSENTISMOSc.Select(Argumento)
                Cantidad = afs.Length
                mCONCS("DIASC").Total = Cantidad
            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)

        End Try

SALE:
    End Function
    ''' <summary>
    ''' Same steps as c_DIASC_DiasPermisoConSueldo for concept DDESC, counting tipo D rows of
    ''' gdtAUSENTISMOSc with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Dim afs As System.Data.DataRow()
        Dim Argumento As String


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0
            ' A captured DDESC keeps its Cap1 and skips the count.
            If mCONCS("DDESC").Capturado Then
                mCONCS("DDESC").Total = mCONCS("DDESC").Cap1
                GoTo SALE
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If

                Argumento = "(cve146='" & mTRAB.Clave.Trim & "')" & _
                   " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                    " and (tipo ='D')"
                afs = gdtAUSENTISMOSc.Select(Argumento)
                Cantidad = afs.Length
                ' Only Total is set; no other method in this file reads DDESC.
                mCONCS("DDESC").Total = Cantidad
            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)

        End Try

SALE:
    End Function
    ''' <summary>
    ''' Same steps as c_DIASC_DiasPermisoConSueldo for concept DIASX, counting tipo X rows of
    ''' gdtAUSENTISMOSc with no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Dim afs As System.Data.DataRow()
        Dim Argumento As String


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0
            ' A captured DIASX keeps its Cap1 and skips the count.
            If mCONCS("DIASX").Capturado Then
                mCONCS("DIASX").Total = mCONCS("DIASX").Cap1
                GoTo SALE
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = mPER.FechaCorteInicial
                    FechaFinal = mPER.FechaCorteFinal
                Else
                    FechaInicial = mPER.FechaInicial
                    FechaFinal = mPER.FechaFinal
                End If
                If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = mTRAB.FechaUltimoMov
                End If

                Argumento = "(cve146='" & mTRAB.Clave.Trim & "')" & _
                   " and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                    " and (tipo ='X')"
                afs = gdtAUSENTISMOSc.Select(Argumento)
                Cantidad = afs.Length
                ' Only Total is set; no other method in this file reads DIASX.
                mCONCS("DIASX").Total = Cantidad
            End If
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)

        End Try

SALE:
    End Function
    ''' <summary>
    ''' Counts vacation days as the rows of gdtVACACIONES for the worker with CLAVE_AUSENTISMO V.
    ''' Unlike the absence counts, it runs whatever PagoVigencia holds. c_DIAS_DiasVacaciones also
    ''' writes DVAC.Total, so whichever runs later decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim FechaInicial As DateTime
        Dim FechaFinal As DateTime
        Dim Cantidad As Integer
        Dim afs As System.Data.DataRow()
        Dim Argumento As String


        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Cantidad = 0

            ' A captured DVAC keeps its Cap1 as Total and skips the count.
            If mCONCS("DVAC").Capturado Then
                mCONCS("DVAC").Total = mCONCS("DVAC").Cap1
                GoTo SALE
            End If
            ' Picks the window with TipoCorteVacaciones, not TipoCorteAusentismo: "A" means cut
            ' dates, any other value means regular period dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = mPER.FechaCorteInicial
                FechaFinal = mPER.FechaCorteFinal
            Else
                FechaInicial = mPER.FechaInicial
                FechaFinal = mPER.FechaFinal
            End If
            ' Same inclusive start adjustment to the last movement date as the absence counts.
            If mTRAB.FechaUltimoMov >= FechaInicial And mTRAB.FechaUltimoMov <= FechaFinal Then
                FechaInicial = mTRAB.FechaUltimoMov
            End If

            ' This table uses the columns CLAVE_TRABAJADOR and FECHA instead of cve146 and fha194.
            Argumento = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "')" & _
               " and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "')" & _
                " and (CLAVE_AUSENTISMO ='V')"
            afs = gdtVACACIONES.Select(Argumento)
            Cantidad = afs.Length
            ' Only Total is set; c_DNOM_DiasDeNomina subtracts it from worked days.
            mCONCS("DVAC").Total = Cantidad

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)

        End Try

SALE:
    End Function
    ''' <summary>
    ''' Computes payroll days DNOM from worked days minus vacations, paid permits and absences,
    ''' unless DNOM or DVIG is captured. Example with PagoVigencia not "SI": DiasTrabajados 15, SEPD
    ''' 0, DVAC 2 and DIASC 1 give 12; absences DIASF 1 and DIASR 2 make DAUS 3, so DNOM ends at 9.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' TotalF and Total_Vac_C start at 0 and the "SI" branch never changes them, so there they
        ' subtract nothing.
        Dim TotalF As Double = 0
        Dim Total_Vac_C As Double = 0
        Dim TotalN As Double = 0
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Si DNOM ya fue capturado, actualizaMOS los dias de VIGENTE
            If mCONCEPTOS_("DNOM").Capturado Then
                ' The DNOM check comes first, so when both are captured, DNOM's Cap1 overrides
                ' DVIG.
                mCONCEPTOS_("DNOM").Total = mCONCEPTOS_("DNOM").Cap1
                mCONCEPTOS_("DVIG").Total = mCONCEPTOS_("DNOM").Cap1
                GoTo SALE
            End If

            ' Si fue capturado los DIAS DE VIGENTE, actualizaMOS los dias de NOMINA
            If mCONCEPTOS_("DVIG").Capturado Then
                ' Copies DVIG's Total, not its Cap1, so DVIG's Total must already hold the
                ' captured value.
                mCONCEPTOS_("DNOM").Total = mCONCEPTOS_("DVIG").Total
                GoTo SALE
            End If

            ' Only the exact value "SI" takes this branch; every other value, "NO" included, takes
            ' the branch that subtracts absences.
            If gPARAMS02.PagoVigencia = "SI" Then
                'Valor 1
                mCONCEPTOS_("DNOM").Total = T.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                ' With both subtotals at 0, the next line yields DiasTrabajados - DVAC + SEPD, for
                ' example 15 - 3 + 1 = 13; absences are not subtracted in this branch.
                TotalN = mCONCEPTOS_("DNOM").Total
                mCONCEPTOS_("DNOM").Total = TotalN - (Total_Vac_C + TotalF) + mCONCEPTOS_("SEPD").Total
            Else
                'Valor 4
                TotalN = T.DiasTrabajados + mCONCEPTOS_("SEPD").Total

                'Valor 2
                Total_Vac_C = mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DIASC").Total

                'Valor 3
                TotalF = mCONCEPTOS_("DIASF").Total + mCONCEPTOS_("DINCAP").Total + _
                      mCONCEPTOS_("DIASM").Total + mCONCEPTOS_("DIAST").Total + _
                      mCONCEPTOS_("DIASO").Total + mCONCEPTOS_("DIASP").Total + _
                      mCONCEPTOS_("DIASR").Total + mCONCEPTOS_("DIASS").Total

                'Valor 1
                mCONCEPTOS_("DNOM").Total = TotalN - Total_Vac_C

                ' First clamp: when vacation and paid-permit days exceed worked days, DNOM is
                ' raised to 0 before absences are taken off.
                If mCONCEPTOS_("DNOM").Total < 0 Then
                    mCONCEPTOS_("DNOM").Total = 0
                End If

                ' Each absence Total is copied into its Cap1 so that the two DAUS sums below
                ' agree.
                mCONCEPTOS_("DIASF").Cap1 = mCONCEPTOS_("DIASF").Total
                mCONCEPTOS_("DINCAP").Cap1 = mCONCEPTOS_("DINCAP").Total
                mCONCEPTOS_("DIASM").Cap1 = mCONCEPTOS_("DIASM").Total
                mCONCEPTOS_("DIAST").Cap1 = mCONCEPTOS_("DIAST").Total
                mCONCEPTOS_("DIASO").Cap1 = mCONCEPTOS_("DIASO").Total
                mCONCEPTOS_("DIASP").Cap1 = mCONCEPTOS_("DIASP").Total
                mCONCEPTOS_("DIASR").Cap1 = mCONCEPTOS_("DIASR").Total
                mCONCEPTOS_("DIASS").Cap1 = mCONCEPTOS_("DIASS").Total


                ' DAUS here covers eight concepts, including DINCAP, DIASM and DIAST, which
                ' c_DAUS_DiasDeAusentismos leaves out, and replaces what that method stored.
                mCONCEPTOS_("DAUS").Cap1 = mCONCEPTOS_("DINCAP").Cap1 + _
                       mCONCEPTOS_("DIASM").Cap1 + _
                       mCONCEPTOS_("DIAST").Cap1 + _
                       mCONCEPTOS_("DIASF").Cap1 + _
                       mCONCEPTOS_("DIASO").Cap1 + _
                       mCONCEPTOS_("DIASP").Cap1 + _
                       mCONCEPTOS_("DIASR").Cap1 + _
                       mCONCEPTOS_("DIASS").Cap1

                mCONCEPTOS_("DAUS").Total = mCONCEPTOS_("DINCAP").Total + _
                       mCONCEPTOS_("DIASM").Total + _
                       mCONCEPTOS_("DIAST").Total + _
                       mCONCEPTOS_("DIASF").Total + _
                       mCONCEPTOS_("DIASO").Total + _
                       mCONCEPTOS_("DIASP").Total + _
                       mCONCEPTOS_("DIASR").Total + _
                       mCONCEPTOS_("DIASS").Total

                mCONCEPTOS_("DAUS").Total = mCONCEPTOS_("DIASF").Total + _
                       mCONCEPTOS_("DINCAP").Total + _
                       mCONCEPTOS_("DIASM").Total + _
                       mCONCEPTOS_("DIAST").Total + _
                       mCONCEPTOS_("DIASO").Total + _
                       mCONCEPTOS_("DIASP").Total + _
                       mCONCEPTOS_("DIASR").Total + _
                       mCONCEPTOS_("DIASS").Total

                ' Absences come off after vacations and paid permits, for example 12 - 3 = 9.
                mCONCEPTOS_("DNOM").Total = mCONCEPTOS_("DNOM").Total - mCONCEPTOS_("DAUS").Total
            End If

SALE:
            ' Final clamp on every path, captured ones included: a negative captured value leaves
            ' DNOM at 0, while DVIG keeps the copied number.
            If mCONCEPTOS_("DNOM").Total < 0 Then mCONCEPTOS_("DNOM").Total = 0

        Catch ex As Exception
            ' The trimmed worker key is added to the message so it shows which worker failed.
            System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Totals into concept 49 the Total of every perception listed in ConceptosPrevisionSocial,
    ''' then sets EX49 to that total, limited to the minimum wage times the days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim LP As CLS_PERIODO = mPERIODO
            Dim CS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim sClave As String
            ' The limit's days are DNOM plus DPEND, so c_DNOM_DiasDeNomina must have run first.
            Dim DIAS_PREV As Integer = CS("DNOM").Total + CS("DPEND").Total
            Dim SMG As Double
            Dim TOT As Double
            ' The limit is the minimum wage returned by GetSalarioMinimo_ times those days,
            ' truncated toward zero, for example 100.5 × 15 = 1507.5, which becomes 1507.
            SMG = GetSalarioMinimo_(T, LP)
            TOT = SMG * DIAS_PREV
            TOT = Decimal.Truncate(TOT)

            ' Totals are added onto whatever 49 already holds; nothing here zeroes it, so a second
            ' call adds the same perceptions again.
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                sClave = Concepto.Clave.Trim & ","
                ' InStr gives the position of the key with its trailing comma, or 0 when absent;
                ' only concepts of type "P" are added. Keys are matched whole, between commas; the
                ' list is wrapped in commas, so the last key needs no trailing comma.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & sClave) > 0 And Concepto.TipoConcepto.Trim = "P" Then
                    With CS("49")
                        .Total = .Total + Concepto.Total
                    End With
                End If
            Next

            ' EX49 takes the 49 total, limited to the minimum wage times the days.
            CS("EX49").Total = Min(CS("49").Total, TOT)

        Catch ex As Exception

            ' Errors are shown and swallowed; 49 keeps what was added before the failure.
            System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)

        End Try

SALE:
    End Function
    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 or from the worker's DiasVacaciones, writing the same
    ''' field that c_DVAC_DiasDeVacaciones fills from the vacations table.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim Cantidad As Integer = 0
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim CS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Si fue capturado lo dejamos
            If CS("DVAC").Capturado Then
                ' A captured Cap1 of 0 leaves Total unchanged rather than zeroing it, and the
                ' method still ends without applying DiasVacaciones.
                If CS("DVAC").Cap1 <> 0 Then
                    CS("DVAC").Total = CS("DVAC").Cap1
                End If
                GoTo SALE
            End If

            ' A value of zero or less leaves DVAC.Total untouched; a value of 5 sets it to 5.
            Cantidad = T.DiasVacaciones
            If Cantidad > 0 Then
                CS("DVAC").Total = Cantidad
                GoTo SALE
            End If

        Catch ex As Exception
            ' Like the other methods, it shows the error and continues.
            System.Windows.Forms.MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
SALE:
    End Function

#End Region

End Class
End Namespace
