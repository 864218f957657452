' Computes day-count payroll concepts for one worker in one period and stores every result in the
' concepts collection under a text key, so the methods pass data to each other only through that
' shared collection. Most per-type methods honour a manually captured value (Capturado, which
' copies Cap1 into Total). Otherwise they count rows in global DataTables, filtered by worker key,
' date window and a one-letter type code. The window is the cut dates or the period dates, chosen
' by a parameter, and its start moves forward to the worker's last movement date when that date
' falls inside it. The aggregate methods (DAUS, DNOM, DVIG, "49") only read totals that other
' methods have already written, so those methods must run first. Each method catches its own
' exceptions, shows them in a message box and returns, so a failure can leave the concepts partly
' updated.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class CLS_VALRERO
   Implements I_FORMULARIO

    ''' <summary>
    ''' Declared with no return type and never assigned a result, so it returns Nothing; its output
    ''' goes only into the "DIASR" concept. It counts rows of type 'R' in gdtFALTAS for the worker
    ''' within the window.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO
        Dim rs() As DataRow
        Dim strSql As String

        Try
            Tra = mTRABAJADOR
            Cnc = mCONCEPTOS
            Prd = mPERIODO

            Dim K As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            ' A captured value takes priority: Total copies Cap1 and no lookup is done.
            If Cnc("DIASR").Capturado = True Then
                Cnc("DIASR").Total = Cnc("DIASR").Cap1

            Else

                ' Counting happens only when PagoVigencia is "NO"; for any other value Cap1 and
                ' Total keep whatever they held on entry.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the period's cut dates; any other value selects the period's own
                    ' start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Prd.FechaCorteInicial
                        FechaFinal = Prd.FechaCorteFinal
                    Else
                        FechaInicial = Prd.FechaInicial
                        FechaFinal = Prd.FechaFinal
                    End If
                    ' Example: with a window of 01/03 to 07/03 and a last movement on 04/03, only
                    ' rows from 04/03 to 07/03 are counted. A last movement outside the window
                    ' leaves it unchanged.
                    If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = Tra.FechaUltimoMov
                    End If
                    ' DataTable.Select filter with both date bounds inclusive. Single quotes in
                    ' the worker key are doubled so the key stays one literal inside the
                    ' expression.
                    strSql = "(cve146='" & Tra.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    rs = gdtFALTAS.Select(strSql)
                    ' Each matching row counts as one day.
                    K = rs.Length
                    ' Only for categories whose first character is "S" is the count capped at 6.
                    ' For example, 8 matching rows become 6, while any other category keeps 8.
                    If Mid(Prd.Categoria, 1, 1) = "S" And K > 6 Then
                        K = 6
                    End If

                    ' Both Cap1 and Total are written because c_DAUS_DiasDeAusentismos sums Cap1
                    ' as well as Total.
                    Cnc("DIASR").Cap1 = K
                        Cnc("DIASR").Total = K
                    End If
            End If


        Catch mierr As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & mierr.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same flow as c_DIASR_DiasRetardo, but it counts type 'S' rows of gdtFALTAS into the "DIASS"
    ''' concept.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO
        Dim rs() As DataRow
        Dim strSql As String

        Try
            Tra = mTRABAJADOR
            Cnc = mCONCEPTOS
            Prd = mPERIODO

            Dim K As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If Cnc("DIASS").Capturado = True Then
                Cnc("DIASS").Total = Cnc("DIASS").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Prd.FechaCorteInicial
                        FechaFinal = Prd.FechaCorteFinal
                    Else
                        FechaInicial = Prd.FechaInicial
                        FechaFinal = Prd.FechaFinal
                    End If
                    If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = Tra.FechaUltimoMov
                    End If
                    strSql = "(cve146='" & Tra.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    rs = gdtFALTAS.Select(strSql)

                    K = rs.Length
                    ' Same cap of 6 for "S" categories as in the 'R' count.
                    If Mid(Prd.Categoria, 1, 1) = "S" And K > 6 Then
                        K = 6
                    End If

                    ' Cap1 is filled as well as Total so the DAUS sums pick it up.
                    Cnc("DIASS").Cap1 = K
                        Cnc("DIASS").Total = K
                    End If
            End If

        Catch mierr As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & mierr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Has no captured-value check, so whenever PagoVigencia is "NO" DAUS is overwritten from the
    ''' six component concepts.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO

        Try

            Tra = mTRABAJADOR
            Cnc = mCONCEPTOS
            Prd = mPERIODO

            Dim K As Integer = 0

            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = Prd.FechaCorteInicial
                    FechaFinal = Prd.FechaCorteFinal
                Else
                    FechaInicial = Prd.FechaInicial
                    FechaFinal = Prd.FechaFinal
                End If
                If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = Tra.FechaUltimoMov
                End If
                ' Example: DIASF 1, DIASO 0, DIASP 0, DIASR 2, DIASS 0, DIASJ 1 gives 4. The
                ' components must already be computed, or their old values are summed.
                Cnc("DAUS").Cap1 = Cnc("DIASF").Cap1 + Cnc("DIASO").Cap1 + Cnc("DIASP").Cap1 + Cnc("DIASR").Cap1 + Cnc("DIASS").Cap1 + Cnc("DIASJ").Cap1
                Cnc("DAUS").Total = Cnc("DIASF").Total + Cnc("DIASO").Total + Cnc("DIASP").Total + Cnc("DIASR").Total + Cnc("DIASS").Total + Cnc("DIASJ").Total

            End If
        Catch mierr As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & mierr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'C' rows of gdtAUSENTISMOSc with no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO
        Dim rs() As DataRow
        Dim strSql As String

        Try
            Tra = mTRABAJADOR
            Cnc = mCONCEPTOS
            Prd = mPERIODO

            Dim K As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If Cnc("DIASC").Capturado = True Then
                Cnc("DIASC").Total = Cnc("DIASC").Cap1
                Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Prd.FechaCorteInicial
                        FechaFinal = Prd.FechaCorteFinal
                    Else
                        FechaInicial = Prd.FechaInicial
                        FechaFinal = Prd.FechaFinal
                    End If
                    If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = Tra.FechaUltimoMov
                    End If
                    strSql = "(cve146='" & Tra.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    rs = gdtAUSENTISMOSc.Select(strSql)

                    K = rs.Length
                    ' Only Total is written here; Cap1 keeps its incoming value, and
                    ' c_DNOM_DiasDeNomina and c_DVIG_DiasTrabajados read DIASC.Total.
                    Cnc("DIASC").Total = K
                    End If
            End If

        Catch mierr As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & mierr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'D' rows of gdtAUSENTISMOSc into the "DDESC" Total only, with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO
        Dim rs() As DataRow
        Dim strSql As String

        Try
            Tra = mTRABAJADOR
            Cnc = mCONCEPTOS
            Prd = mPERIODO

            Dim K As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If Cnc("DDESC").Capturado = True Then
                Cnc("DDESC").Total = Cnc("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Prd.FechaCorteInicial
                        FechaFinal = Prd.FechaCorteFinal
                    Else
                        FechaInicial = Prd.FechaInicial
                        FechaFinal = Prd.FechaFinal
                    End If
                    If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = Tra.FechaUltimoMov
                    End If

                    ' Same inclusive date window and quoting rule as the other per-type counts.
                    strSql = "(cve146='" & Tra.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    rs = gdtAUSENTISMOSc.Select(strSql)

                    K = rs.Length
                    Cnc("DDESC").Total = K
                    End If
            End If

        Catch mierr As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & mierr.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts type 'X' rows of gdtDESCANSOSANTI into the "DIASX" Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO
        Dim rs() As DataRow
        Dim strSql As String

        Try
            Tra = mTRABAJADOR
            Cnc = mCONCEPTOS
            Prd = mPERIODO

            Dim K As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If Cnc("DIASX").Capturado = True Then
                Cnc("DIASX").Total = Cnc("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = Prd.FechaCorteInicial
                        FechaFinal = Prd.FechaCorteFinal
                    Else
                        FechaInicial = Prd.FechaInicial
                        FechaFinal = Prd.FechaFinal
                    End If
                    If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = Tra.FechaUltimoMov
                    End If

                    ' This filter has no date condition, so every 'X' row for the worker counts
                    ' whatever window was computed above. The columns are named CLAVE_TRABAJADOR
                    ' and CLAVE_AUSENTISMO in this table.
                    strSql = "(CLAVE_TRABAJADOR='" & Tra.Clave.Trim.Replace("'", "''") & "') and (CLAVE_AUSENTISMO ='X')"
                    rs = gdtDESCANSOSANTI.Select(strSql)

                    K = rs.Length
                    Cnc("DIASX").Total = K
                    End If
            End If

        Catch mierr As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & mierr.Message)
        End Try
    End Function

	''' <summary>
	''' Not gated by PagoVigencia; the window instead follows TipoCorteVacaciones. Two tables are
	''' counted, and the counts are kept apart in Cap1 and Cap2.
	''' </summary>
	Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO
        Dim rs() As DataRow
        Dim rs2() As DataRow
        Dim strSql As String
        Dim strSql2 As String


        Try
            Tra = mTRABAJADOR
            Cnc = mCONCEPTOS
            Prd = mPERIODO

            Dim K As Integer = 0
            Dim K2 As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If Cnc("DVAC").Capturado = True Then
                Cnc("DVAC").Total = Cnc("DVAC").Cap1
            Else

                ' TipoCorteVacaciones "A" selects the cut dates, as TipoCorteAusentismo does for
                ' absences.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = Prd.FechaCorteInicial
                    FechaFinal = Prd.FechaCorteFinal
                Else
                    FechaInicial = Prd.FechaInicial
                    FechaFinal = Prd.FechaFinal
                End If
                If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = Tra.FechaUltimoMov
                End If

                strSql = "(CLAVE_TRABAJADOR = '" & Tra.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                rs = gdtVACACIONES.Select(strSql)

                K = rs.Length

                ' The second count has no date bounds and takes every 'V' row for the worker in
                ' gdtVACACIONESANTI.
                strSql2 = "(CLAVE_TRABAJADOR = '" & Tra.Clave.Trim.Replace("'", "''") & "') and (CLAVE_AUSENTISMO ='V')"
                rs2 = gdtVACACIONESANTI.Select(strSql2)

                K2 = rs2.Length

                ' Example: 3 rows in the window and 2 in the second table give Cap1 3, Cap2 2 and
                ' Total 5. c_DNOM_DiasDeNomina and c_DVIG_DiasTrabajados subtract only Cap1, so
                ' the Cap2 days reach Total alone.
                Cnc("DVAC").Cap1 = K
                Cnc("DVAC").Cap2 = K2
                Cnc("DVAC").Total = K + K2
            End If

        Catch mierr As Exception
           MessageBox.Show("c_DVAC_DiasDeVacaciones " & mierr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payroll days "DNOM" from worked days, vacation and paid-leave days, the "SEPD"
    ''' total and vacation rows from gdtVACACIONESPERANT. It may also write "DVIG" and resync the
    ''' absence concepts.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'FORMULA (Dias Trabajados) - (Dias Faltas + Dias Vacaciones + Dias Incapacidad + Dias Suspendido + Dias Otros + Dias Permiso con Sueldo) + (Dias Desc. en Periodos de Prenomina)

        Dim diasDescuentoSueldo As Double = 0
        Dim diasNoTrabajados As Double = 0
        Dim DiasTrab As Double = 0
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO
        Dim rs() As DataRow
        Dim strSql As String

        Try
            Tra = mTRABAJADOR
            Prd = mPERIODO
            Cnc = mCONCEPTOS

            Dim K As Integer = 0
            Dim FechaInicial As Date
            Dim FechaFinal As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = Prd.FechaCorteInicial
                FechaFinal = Prd.FechaCorteFinal
            Else
                FechaInicial = Prd.FechaInicial
                FechaFinal = Prd.FechaFinal
            End If
            If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                FechaInicial = Tra.FechaUltimoMov
            End If

            ' K counts the worker's 'V' rows in gdtVACACIONESPERANT within the window; it is
            ' subtracted from DNOM in both computed branches.
            strSql = "(CLAVE_TRABAJADOR = '" & Tra.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            rs = gdtVACACIONESPERANT.Select(strSql)

            K = rs.Length

            ' A captured DNOM sets both DNOM.Total and DVIG.Total to Cap1, and K is then not
            ' applied.
            If Cnc("DNOM").Capturado = True Then
                Cnc("DNOM").Total = Cnc("DNOM").Cap1
                Cnc("DVIG").Total = Cnc("DNOM").Cap1
            Else


                If gPARAMS02.PagoVigencia = "SI" Then
                    Cnc("DNOM").Total = Tra.DiasTrabajados - Cnc("DVAC").Cap1
                    DiasTrab = Cnc("DNOM").Total
                    Cnc("DNOM").Total = DiasTrab - (diasDescuentoSueldo + diasNoTrabajados) + Cnc("SEPD").Total
                    Cnc("DNOM").Total = Cnc("DNOM").Total - K

                Else

                    ' Reads DVIG.Total as it stands when this runs. For an "S" category with more
                    ' than 6, the base is 6 plus SEPD; otherwise it is DiasTrabajados plus SEPD.
                    If Mid(Prd.Categoria, 1, 1) = "S" And Cnc("DVIG").Total > 6 Then
                        DiasTrab = 6 + Cnc("SEPD").Total
                    Else
                        DiasTrab = Tra.DiasTrabajados + Cnc("SEPD").Total
                    End If

                    diasDescuentoSueldo = Cnc("DVAC").Cap1 + Cnc("DIASC").Total
                    diasNoTrabajados = Cnc("DIASF").Total + Cnc("DINCAP").Total + Cnc("DIASM").Total + Cnc("DIAST").Total + Cnc("DIASO").Total + Cnc("DIASP").Total + Cnc("DIASR").Total + Cnc("DIASS").Total

                    ' Example: weekly category, DiasTrab 7 + 0, DVAC.Cap1 1, DIASC 0 gives 6.
                    Cnc("DNOM").Total = DiasTrab - diasDescuentoSueldo

                    ' DNOM is clamped to 6 for "S" categories and then floored at 0.
                    If Mid(Prd.Categoria, 1, 1) = "S" And Cnc("DNOM").Total > 6 Then
                        Cnc("DNOM").Total = 6
                    End If
                    If Cnc("DNOM").Total < 0 Then
                        Cnc("DNOM").Total = 0
                    End If

                    ' Copies each computed absence Total into its Cap1 so that the Cap1 values
                    ' match, then rebuilds DAUS with the same sums c_DAUS_DiasDeAusentismos uses.
                    ' DIASJ.Cap1 is not resynced here.
                    Cnc("DIASF").Cap1 = Cnc("DIASF").Total
                    Cnc("DINCAP").Cap1 = Cnc("DINCAP").Total
                    Cnc("DIASM").Cap1 = Cnc("DIASM").Total
                    Cnc("DIAST").Cap1 = Cnc("DIAST").Total
                    Cnc("DIASO").Cap1 = Cnc("DIASO").Total
                    Cnc("DIASP").Cap1 = Cnc("DIASP").Total
                    Cnc("DIASR").Cap1 = Cnc("DIASR").Total
                    Cnc("DIASS").Cap1 = Cnc("DIASS").Total
                    Cnc("DAUS").Cap1 = Cnc("DIASF").Cap1 + Cnc("DIASO").Cap1 + Cnc("DIASP").Cap1 + Cnc("DIASR").Cap1 + Cnc("DIASS").Cap1 + Cnc("DIASJ").Cap1
                    Cnc("DAUS").Total = Cnc("DIASF").Total + Cnc("DIASO").Total + Cnc("DIASP").Total + Cnc("DIASR").Total + Cnc("DIASS").Total + Cnc("DIASJ").Total

                    ' This branch runs for any PagoVigencia other than "SI". Only for "NO" does a
                    ' captured DVIG override DNOM, or a computed DNOM get copied into DVIG; for
                    ' any other value DVIG is left alone.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If Cnc("DVIG").Capturado = True Then
                            Cnc("DNOM").Total = Cnc("DVIG").Total
                    Else
                            Cnc("DVIG").Total = Cnc("DNOM").Total
                    End If
                    End If

                    ' K is subtracted after DVIG has been synced, so DVIG does not include this
                    ' deduction.
                    Cnc("DNOM").Total = Cnc("DNOM").Total - K

                End If

                ' Final floor at 0, which also covers the "SI" branch, where no earlier clamp
                ' exists.
                If Cnc("DNOM").Total < 0 Then
                    Cnc("DNOM").Total = 0
                End If
            End If

		Catch mierr As Exception
			MessageBox.Show("c_DNOM_DiasDeNomina(" & Tra.Clave.Trim & "): " & mierr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of the concepts listed in ConceptosPrevisionSocial into "49", then sets the
    ''' exempt part "EX49" against a limit of UMA_Diario times the days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Tra As CLS_TRABAJADORc
            Dim Prd As CLS_PERIODO
            Dim Cnc As CLS_COLLECTION_CONCEPTOS
            Dim V As Object
            Dim D As String
            Dim i As Integer
            Dim Concepto As CLS_CONCEPTO

            Dim Limite As Double
            Dim UMA As Double
            Dim T As Double

            Tra = mTRABAJADOR
            Prd = mPERIODO
            Cnc = mCONCEPTOS

            ' DNOM + DPEND is assigned to an Integer, so under Option Strict Off a fractional sum
            ' is rounded, with halves going to the even number.
            i = Cnc("DNOM").Total + Cnc("DPEND").Total
            UMA = gPARAMS02.UMA_Diario
            ' Example: UMA 100.5 and 7 days give 703.5, which is truncated to 703.
            Limite = UMA * i
            Limite = Decimal.Truncate(Limite)

            ' "49".Total is not reset first, so the matched totals are added to whatever value it
            ' already held.
            For Each Concepto In mCONCEPTOS
                ' Commas on both sides of the key and of the list make the key match only a
                ' whole list entry, the first and last included.
                D = "," + Concepto.Clave.Trim + ","

                ' InStr returns the position, or 0 when absent. With Option Strict Off the Boolean
                ' becomes -1 or 0 before the bitwise And, so the result is nonzero only when the
                ' key is an entry of the list and the type is "P".
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", D) And Concepto.TipoConcepto.Trim = "P") Then
                    Cnc("49").Total = Cnc("49").Total + Concepto.Total
                End If
            Next
            ' The EX49 exempt amount is the social-welfare total, limited to Limite, plus the
            ' exempt part of concept "45".
            If Cnc("49").Total > Limite Then
                ' Example: "49" total 800, Limite 703 and "45" Exento 50 give EX49 = 753.
                Cnc("EX49").Total = Limite + Cnc("45").Exento
            Else
                Cnc("EX49").Total = Cnc("49").Total + Cnc("45").Exento
            End If

        Catch mierr As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & mierr.Message)
        End Try

    End Function

	''' <summary>
	''' Sets the "DVAC" Total from a captured value or from the worker's DiasVacaciones, and only
	''' writes when that value is nonzero (captured) or positive (computed).
	''' </summary>
	Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
		dim	Tra As CLS_TRABAJADORc
		dim	Prd As CLS_PERIODO
		dim	Cnc As CLS_COLLECTION_CONCEPTOS
		Dim i As Integer = 0
		
		Try
			Tra = mTRABAJADOR
			Prd = mPERIODO
			Cnc = mCONCEPTOS

			if	Cnc("DVAC").Capturado = True then
				' A captured Cap1 of 0 leaves DVAC.Total unchanged instead of zeroing it.
				if	Cnc("DVAC").Cap1	<> 0 then Cnc("DVAC").Total = Cnc("DVAC").Cap1
			Else

				' DiasVacaciones is converted to an Integer; a value of zero or below leaves
				' DVAC.Total as it was.
				i = Tra.DiasVacaciones
				if	I > 0 then Cnc("DVAC").Total	= I

			end if
		Catch mierr As Exception
			MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & mierr.Message)
		End Try
		
	End Function
	
	''' <summary>
	''' Derives the worked days "DVIG" from DiasTrabajados minus vacation-type days and, when
	''' PagoVigencia is "NO", minus absence days. It then removes vacation rows in the window that
	''' DVAC.Cap1 does not cover.
	''' </summary>
	Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'FORMULA (Dias Trabajados) - (Dias Faltas + Dias Vacaciones + Dias Incapacidad + Dias Suspendido + Dias Otros + Dias Permiso con Sueldo) + (Dias Desc. en Periodos de Prenomina)

        Dim DiasVacaciones As Double = 0
        Dim diasNoTrabajados As Double = 0
        Dim Tra As CLS_TRABAJADORc
        Dim Cnc As CLS_COLLECTION_CONCEPTOS
        Dim Prd As CLS_PERIODO
        Dim rs() As DataRow
        Dim strSql As String

		Try
            Tra = mTRABAJADOR
            Prd = mPERIODO
            Cnc = mCONCEPTOS

            If Cnc("DVIG").Capturado = True Then
                Cnc("DVIG").Total = Cnc("DVIG").Cap1
                    Else
                ' This sum includes DIASX and DPXP, which c_DNOM_DiasDeNomina does not deduct.
                DiasVacaciones = Cnc("DVAC").Cap1 + Cnc("DIASC").Total + Cnc("DIASX").Total + Cnc("DPXP").Total
                diasNoTrabajados = Cnc("DIASF").Total + Cnc("DINCAP").Total + Cnc("DIASM").Total + Cnc("DIAST").Total + Cnc("DIASO").Total + Cnc("DIASP").Total + Cnc("DIASR").Total + Cnc("DIASS").Total

                Cnc("DVIG").Total = Tra.DiasTrabajados - DiasVacaciones

                ' Categoria is trimmed before its first character is taken, so leading spaces do
                ' not defeat the "S" cap.
                If Mid(Prd.Categoria.Trim, 1, 1) = "S" And Cnc("DVIG").Total > 6 Then
                    Cnc("DVIG").Total = 6
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With six or more absence days an "S" category is set to 6 and a "Q" category
                    ' to 15 rather than reduced. Otherwise the absences are subtracted; for
                    ' example, "Q" with 15 - 0 and 3 absences gives 12.
                    If Mid(Prd.Categoria.Trim(), 1, 1) = "S" And diasNoTrabajados >=6 Then
                        Cnc("DVIG").Total = 6
                    ElseIf Mid(Prd.Categoria.Trim(), 1, 1) = "Q" And diasNoTrabajados >= 15 Then
                        Cnc("DVIG").Total = 15
                    Else
                        Cnc("DVIG").Total = Cnc("DVIG").Total - diasNoTrabajados
                    End If
                End If

                Dim k As Integer = 0
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                ' Window chosen by TipoCorteVacaciones and moved forward to the last movement
                ' date, as in c_DVAC_DiasDeVacaciones, so k matches the count stored in DVAC.Cap1
                ' when both use the same data.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = Prd.FechaCorteInicial
                    FechaFinal = Prd.FechaCorteFinal
                        Else
                    FechaInicial = Prd.FechaInicial
                    FechaFinal = Prd.FechaFinal
                End If
                If Tra.FechaUltimoMov >= FechaInicial And Tra.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = Tra.FechaUltimoMov
                End If

                strSql = "(CLAVE_TRABAJADOR = '" & Tra.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                rs = gdtVACACIONES.Select(strSql)
                k = rs.Length

                ' Vacation rows in gdtVACACIONES within the window that DVAC.Cap1 above does not
                ' already hold are subtracted here.
                If k > Cnc("DVAC").Cap1 Then
                    ' Example: k 4 and DVAC.Cap1 1 subtract 3 more days.
                    Cnc("DVIG").Total = Cnc("DVIG").Total - (k - Cnc("DVAC").Cap1)
                End If

                ' Floors DVIG at 0 after all deductions.
                If Cnc("DVIG").Total < 0 Then
                    Cnc("DVIG").Total = 0
                End If
            End If

		Catch mierr As Exception
			MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Tra.Clave.Trim & "): " & mierr.Message)
		End Try
	end function
End Class
