' Computes an employee's payroll day-count concepts (delays, suspensions, absences, paid and
' unpaid leave, rest days, vacation days, payroll days) and one social-welfare exemption, all
' inside the shared concept collection passed to each method. Most methods build a date window
' from the period, picking cut-off dates or the period's own dates by a global parameter. If the
' employee's last movement date falls inside that window, the window starts on that date instead.
' They then count rows for the employee's key in global DataTables and write the counts to the
' concept's Cap1 and/or Total. Later methods read what earlier ones wrote: DAUS and DNOM sum the
' DIAS* concepts and DVAC.Cap1, and c_49 uses DNOM. So the DIAS* and DVAC methods have to run
' before DAUS, DNOM and c_49. Each method reports any exception in a message box and carries on,
' and none returns an explicit value, so results exist only in the collection.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

#Region "DIAS"

    ''' <summary>
    ''' Counts delay days for concept DIASR. A captured concept keeps its typed Cap1 as Total.
    ''' Otherwise, and only when PagoVigencia is "NO", it counts rows of type 'R' in gdtFALTAS
    ''' within the window. When PagoVigencia has any other value and nothing is captured, DIASR is
    ''' left exactly as it came in.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FechaFinal As Date, FechaInicial As Date
        Dim xRows() As System.Data.DataRow, xWhere As String
        Dim xDias As Integer
        Dim oPERIODO As CLS_PERIODO

        Try
            oTRAB = mTRABAJADOR
            oCOLLECTION = mCONCEPTOS
            oPERIODO = mPERIODO

            xDias = 0

            ' A captured value always wins over the computed count, so a manual entry is never
            ' overwritten here.
            If oCOLLECTION("DIASR").Capturado = True Then
                oCOLLECTION("DIASR").Total = oCOLLECTION("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' "A" selects the absence cut-off dates; any other value uses the period's
                    ' start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If

                    ' Days before the last movement are excluded. Example: window 01/03–07/03 and
                    ' FechaUltimoMov 04/03 gives a window of 04/03–07/03. A movement date outside
                    ' the window leaves the window unchanged.
                    If oTRAB.FechaUltimoMov >= FechaInicial And oTRAB.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTRAB.FechaUltimoMov
                    End If

                    ' The employee key is trimmed before matching, and both date bounds are
                    ' inclusive.
                    xWhere = "(cve146='" & oTRAB.Clave.Trim & "') and " & _
                    "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                    "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='R')"

                    xRows = gdtFALTAS.Select(xWhere)

                    ' Each matching row counts as one day, so two rows for the same date count
                    ' twice.
                    xDias = xRows.Length

                    ' Periods whose category starts with "S" are capped at six days. Example: 8
                    ' matching rows in such a period give 6; in any other category they give 8.
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And xDias > 6 Then xDias = 6

                    ' Both Cap1 and Total are set because DAUS sums the Cap1 values and DNOM sums
                    ' the Total values.
                    oCOLLECTION("DIASR").Cap1 = xDias
                    oCOLLECTION("DIASR").Total = xDias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same steps as c_DIASR_DiasRetardo, but counts suspension rows (type 'S') in gdtFALTAS into
    ''' DIASS, with the same six-day cap for "S" categories.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FechaFinal As Date, FechaInicial As Date
        Dim xRows() As System.Data.DataRow, xWhere As String
        Dim xDias As Integer
        Dim oPERIODO As CLS_PERIODO

        Try
            oTRAB = mTRABAJADOR
            oCOLLECTION = mCONCEPTOS
            oPERIODO = mPERIODO

            xDias = 0

            If oCOLLECTION("DIASS").Capturado = True Then
                oCOLLECTION("DIASS").Total = oCOLLECTION("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRAB.FechaUltimoMov >= FechaInicial And oTRAB.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTRAB.FechaUltimoMov
                    End If

                    xWhere = "(cve146='" & oTRAB.Clave.Trim & "') and " & _
                    "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                    "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='S')"

                    xRows = gdtFALTAS.Select(xWhere)

                    xDias = xRows.Length

                    ' The cap follows the same rule as for delays, so a weekly-category suspension
                    ' never exceeds six days here.
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And xDias > 6 Then xDias = 6

                    oCOLLECTION("DIASS").Cap1 = xDias
                    oCOLLECTION("DIASS").Total = xDias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the six absence concepts DIASF, DIASO, DIASP, DIASR, DIASS and DIASJ into DAUS,
    ''' separately for Cap1 and for Total. It has no captured check, so it reads whatever those
    ''' concepts hold when it is called. It only acts when PagoVigencia is "NO". DNOM later
    ''' recomputes DAUS.Total with three more concepts.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FechaFinal As Date, FechaInicial As Date
        Dim xRows() As System.Data.DataRow, xWhere As String
        Dim xDias As Integer
        Dim oPERIODO As CLS_PERIODO

        Try
            oTRAB = mTRABAJADOR
            oCOLLECTION = mCONCEPTOS
            oPERIODO = mPERIODO

            xDias = 0

            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = oPERIODO.FechaCorteInicial
                    FechaFinal = oPERIODO.FechaCorteFinal
                Else
                    FechaInicial = oPERIODO.FechaInicial
                    FechaFinal = oPERIODO.FechaFinal
                End If

                If oTRAB.FechaUltimoMov >= FechaInicial And oTRAB.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = oTRAB.FechaUltimoMov
                End If

                ' Example: DIASF 1, DIASR 2 and DIASS 1, with the rest 0, give DAUS.Cap1 = 4.
                oCOLLECTION("DAUS").Cap1 = oCOLLECTION("DIASF").Cap1 + oCOLLECTION("DIASO").Cap1 + _
                                           oCOLLECTION("DIASP").Cap1 + oCOLLECTION("DIASR").Cap1 + _
                                           oCOLLECTION("DIASS").Cap1 + oCOLLECTION("DIASJ").Cap1

                oCOLLECTION("DAUS").Total = oCOLLECTION("DIASF").Total + oCOLLECTION("DIASO").Total + _
                                            oCOLLECTION("DIASP").Total + oCOLLECTION("DIASR").Total + _
                                            oCOLLECTION("DIASS").Total + oCOLLECTION("DIASJ").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts paid-leave days for DIASC from rows of type 'C' in gdtAUSENTISMOSc. Unlike DIASR and
    ''' DIASS, only Total is written and no six-day cap is applied. DNOM subtracts DIASC.Total from
    ''' the days it pays.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FechaFinal As Date, FechaInicial As Date
        Dim xRows() As System.Data.DataRow, xWhere As String
        Dim xDias As Integer
        Dim oPERIODO As CLS_PERIODO

        Try
            oTRAB = mTRABAJADOR
            oCOLLECTION = mCONCEPTOS
            oPERIODO = mPERIODO

            xDias = 0

            If oCOLLECTION("DIASC").Capturado = True Then
                oCOLLECTION("DIASC").Total = oCOLLECTION("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRAB.FechaUltimoMov >= FechaInicial And oTRAB.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTRAB.FechaUltimoMov
                    End If

                    xWhere = "(cve146='" & oTRAB.Clave.Trim & "') and " & _
                    "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                    "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='C')"

                    ' Reads the absences table, not gdtFALTAS, which the delay and suspension
                    ' counts use.
                    xRows = gdtAUSENTISMOSc.Select(xWhere)

                    xDias = xRows.Length

                    oCOLLECTION("DIASC").Total = xDias
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rest days for DDESC from rows of type 'D' in gdtAUSENTISMOSc within the window. Only
    ''' Total is written, and there is no cap. A captured value is kept as Total, and nothing
    ''' happens unless PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FechaFinal As Date, FechaInicial As Date
        Dim xRows() As System.Data.DataRow, xWhere As String
        Dim xDias As Integer
        Dim oPERIODO As CLS_PERIODO

        Try
            oTRAB = mTRABAJADOR
            oCOLLECTION = mCONCEPTOS
            oPERIODO = mPERIODO

            xDias = 0

            If oCOLLECTION("DDESC").Capturado = True Then
                oCOLLECTION("DDESC").Total = oCOLLECTION("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRAB.FechaUltimoMov >= FechaInicial And oTRAB.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTRAB.FechaUltimoMov
                    End If

                    xWhere = "(cve146='" & oTRAB.Clave.Trim & "') and " & _
                    "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
                    "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='D')"

                    xRows = gdtAUSENTISMOSc.Select(xWhere)

                    xDias = xRows.Length

                    oCOLLECTION("DDESC").Total = xDias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rest days tied to vacation for DIASX from gdtDESCANSOSANTI rows with absence key 'X'.
    ''' Only Total is written.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FechaFinal As Date, FechaInicial As Date
        Dim xRows() As System.Data.DataRow, xWhere As String
        Dim xDias As Integer
        Dim oPERIODO As CLS_PERIODO

        Try
            oTRAB = mTRABAJADOR
            oCOLLECTION = mCONCEPTOS
            oPERIODO = mPERIODO

            xDias = 0

            If oCOLLECTION("DIASX").Capturado = True Then
                oCOLLECTION("DIASX").Total = oCOLLECTION("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = oPERIODO.FechaCorteInicial
                        FechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = oPERIODO.FechaInicial
                        FechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRAB.FechaUltimoMov >= FechaInicial And oTRAB.FechaUltimoMov <= FechaFinal Then
                        FechaInicial = oTRAB.FechaUltimoMov
                    End If

                    ' The filter has no date condition, so every 'X' row for this employee counts,
                    ' whatever the window computed above.
                    xWhere = "(CLAVE_TRABAJADOR='" & oTRAB.Clave.Trim & "') and " & _
                    "(CLAVE_AUSENTISMO ='X')"

                    xRows = gdtDESCANSOSANTI.Select(xWhere)

                    xDias = xRows.Length

                    oCOLLECTION("DIASX").Total = xDias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes vacation days for DVAC with no captured check and no PagoVigencia check. The window
    ''' uses TipoCorteVacaciones rather than the absence cut-off setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
    , ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FechaFinal As Date, FechaInicial As Date
        Dim xRows() As System.Data.DataRow, xWhere As String
        Dim xDiasNuevos As Integer, xDiasAnteriores As Integer
        Dim oPERIODO As CLS_PERIODO
        Dim dRows() As System.Data.DataRow

        Try
            oTRAB = mTRABAJADOR
            oCOLLECTION = mCONCEPTOS
            oPERIODO = mPERIODO

            xDiasNuevos = 0
            xDiasAnteriores = 0

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = oPERIODO.FechaCorteInicial
                FechaFinal = oPERIODO.FechaCorteFinal
            Else
                FechaInicial = oPERIODO.FechaInicial
                FechaFinal = oPERIODO.FechaFinal
            End If

            If oTRAB.FechaUltimoMov >= FechaInicial And oTRAB.FechaUltimoMov <= FechaFinal Then
                FechaInicial = oTRAB.FechaUltimoMov
            End If

            ' Cap1 holds vacation rows in gdtVACACIONES dated inside the window. DNOM subtracts
            ' DVAC.Cap1 and not DVAC.Total.
            xWhere = "(CLAVE_TRABAJADOR = '" & oTRAB.Clave.Trim & "') and " & _
            "(fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
             "fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
             "(CLAVE_AUSENTISMO ='V')"
            xRows = gdtVACACIONES.Select(xWhere)
            xDiasNuevos = xRows.Length


            ' Cap2 holds every 'V' row for the employee in gdtVACACIONESANTI, with no date limit.
            xWhere = "(CLAVE_TRABAJADOR = '" & oTRAB.Clave.Trim & "') and " & _
            "(CLAVE_AUSENTISMO ='V')"
            dRows = gdtVACACIONESANTI.Select(xWhere)
            xDiasAnteriores = dRows.Length


            oCOLLECTION("DVAC").Cap1 = xDiasNuevos
            oCOLLECTION("DVAC").Cap2 = xDiasAnteriores
            ' Example: 3 rows in the window and 2 earlier rows give Cap1 3, Cap2 2 and Total 5.
            ' c_DIAS_DiasVacaciones can overwrite this Total later, but it never changes Cap1.
            oCOLLECTION("DVAC").Total = xDiasNuevos + xDiasAnteriores

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the payroll days DNOM and keeps DVIG in step with it. The result is days worked,
    ''' minus vacation and paid-leave days, minus vacation days recorded in gdtVACACIONESPERANT
    ''' within the vacation window, floored at 0. It needs DVAC, DIASC, SEPD and the DIAS* absence
    ''' concepts to be filled in first.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc _
   , ByVal mPERIODO As CLS_PERIODO _
   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRAB As CLS_TRABAJADORc = Nothing
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim FechaFinal As Date, FechaInicial As Date
        Dim xRows() As System.Data.DataRow, xWhere As String
        Dim xDiasAnteriores As Integer
        Dim oPERIODO As CLS_PERIODO
        Dim DiasLaboradosQueNoSePagan As Double = 0
        Dim DiasTrabajadosReales As Double = 0
        Dim DiasLaboradosPagados As Double = 0

        Try
            oTRAB = mTRABAJADOR
            oPERIODO = mPERIODO
            oCOLLECTION = mCONCEPTOS

            xDiasAnteriores = 0

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = oPERIODO.FechaCorteInicial
                FechaFinal = oPERIODO.FechaCorteFinal
            Else
                FechaInicial = oPERIODO.FechaInicial
                FechaFinal = oPERIODO.FechaFinal
            End If

            If oTRAB.FechaUltimoMov >= FechaInicial And oTRAB.FechaUltimoMov <= FechaFinal Then
                FechaInicial = oTRAB.FechaUltimoMov
            End If

            xWhere = "(CLAVE_TRABAJADOR = '" & oTRAB.Clave.Trim & "') and " & _
            "(fecha >= '" & Format(FechaInicial, "dd/MM/yyyy") & "' and " & _
             "fecha <='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " & _
             "(CLAVE_AUSENTISMO ='V')"


            ' These vacation days are subtracted at the end of both non-captured branches.
            xRows = gdtVACACIONESPERANT.Select(xWhere)
            xDiasAnteriores = xRows.Length

            'Si el concepto esta capturado, se toma directamente 
            If oCOLLECTION("DNOM").Capturado = True Then
                ' A captured DNOM sets both DNOM and DVIG directly, skipping every deduction
                ' below, including the gdtVACACIONESPERANT days.
                oCOLLECTION("DNOM").Total = oCOLLECTION("DNOM").Cap1
                oCOLLECTION("DVIG").Total = oCOLLECTION("DNOM").Cap1

            Else

                If gPARAMS02.PagoVigencia = "SI" Then

                    ' With PagoVigencia "SI", the two deduction variables are still 0, so DNOM =
                    ' DiasTrabajados − DVAC.Cap1 + SEPD − earlier vacation days. Example: 7 − 2 +
                    ' 0 − 1 = 4.
                    oCOLLECTION("DNOM").Total = oTRAB.DiasTrabajados - oCOLLECTION("DVAC").Cap1

                    DiasTrabajadosReales = oCOLLECTION("DNOM").Total

                    oCOLLECTION("DNOM").Total = DiasTrabajadosReales - (DiasLaboradosQueNoSePagan + DiasLaboradosPagados) + oCOLLECTION("SEPD").Total
                    oCOLLECTION("DNOM").Total = oCOLLECTION("DNOM").Total - xDiasAnteriores
                Else

                    ' The weekly cap is triggered by DVIG, not by days worked. For an "S" category
                    ' with DVIG above 6, the base is 6 plus SEPD, whatever DiasTrabajados holds.
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And oCOLLECTION("DVIG").Total > 6 Then
                        DiasTrabajadosReales = 6 + oCOLLECTION("SEPD").Total
                    Else
                        DiasTrabajadosReales = oTRAB.DiasTrabajados + oCOLLECTION("SEPD").Total
                    End If

                    ' Vacation days in the window (DVAC.Cap1) and paid-leave days (DIASC.Total)
                    ' are subtracted from the base.
                    DiasLaboradosQueNoSePagan = oCOLLECTION("DVAC").Cap1 + oCOLLECTION("DIASC").Total
                    DiasLaboradosPagados = oCOLLECTION("DIASF").Total + oCOLLECTION("DINCAP").Total + _
                                            oCOLLECTION("DIASM").Total + oCOLLECTION("DIAST").Total + _
                                            oCOLLECTION("DIASO").Total + oCOLLECTION("DIASP").Total + _
                                            oCOLLECTION("DIASR").Total + oCOLLECTION("DIASS").Total

                    ' Example: base 6, DVAC.Cap1 1 and DIASC 0 give 5.
                    oCOLLECTION("DNOM").Total = DiasTrabajadosReales - DiasLaboradosQueNoSePagan

                    ' A second six-day cap catches a large SEPD added to the base.
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And oCOLLECTION("DNOM").Total > 6 Then
                        oCOLLECTION("DNOM").Total = 6
                    End If

                    If oCOLLECTION("DNOM").Total < 0 Then oCOLLECTION("DNOM").Total = 0

                    ' Cap1 of each absence concept is copied from its Total, so concepts that only
                    ' set Total now match in both fields before DAUS sums them.
                    oCOLLECTION("DIASF").Cap1 = oCOLLECTION("DIASF").Total
                    oCOLLECTION("DINCAP").Cap1 = oCOLLECTION("DINCAP").Total
                    oCOLLECTION("DIASM").Cap1 = oCOLLECTION("DIASM").Total
                    oCOLLECTION("DIAST").Cap1 = oCOLLECTION("DIAST").Total
                    oCOLLECTION("DIASO").Cap1 = oCOLLECTION("DIASO").Total
                    oCOLLECTION("DIASP").Cap1 = oCOLLECTION("DIASP").Total
                    oCOLLECTION("DIASR").Cap1 = oCOLLECTION("DIASR").Total
                    oCOLLECTION("DIASS").Cap1 = oCOLLECTION("DIASS").Total

                    oCOLLECTION("DAUS").Cap1 = oCOLLECTION("DIASF").Cap1 + oCOLLECTION("DIASO").Cap1 + _
                                                   oCOLLECTION("DIASP").Cap1 + oCOLLECTION("DIASR").Cap1 + _
                                                   oCOLLECTION("DIASS").Cap1 + oCOLLECTION("DIASJ").Cap1


                    oCOLLECTION("DAUS").Total = oCOLLECTION("DIASF").Total + oCOLLECTION("DIASO").Total + _
                                                oCOLLECTION("DIASP").Total + oCOLLECTION("DIASR").Total + _
                                                oCOLLECTION("DIASS").Total + oCOLLECTION("DIASJ").Total

                    ' This branch already excludes "SI", so this narrows to exactly "NO". A
                    ' captured DVIG overrides DNOM; otherwise DVIG takes the DNOM computed so far.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If oCOLLECTION("DVIG").Capturado Then
                            oCOLLECTION("DNOM").Total = oCOLLECTION("DVIG").Total
                        Else
                            oCOLLECTION("DVIG").Total = oCOLLECTION("DNOM").Total
                        End If
                    End If

                    ' This replaces the DAUS.Total written just above, now also including DINCAP,
                    ' DIASM and DIAST.
                    oCOLLECTION("DAUS").Total = oCOLLECTION("DIASF").Total + _
                    oCOLLECTION("DINCAP").Total + _
                             oCOLLECTION("DIASM").Total + oCOLLECTION("DIAST").Total + _
                            oCOLLECTION("DIASO").Total + oCOLLECTION("DIASP").Total + _
                            oCOLLECTION("DIASR").Total + oCOLLECTION("DIASS").Total + _
                            oCOLLECTION("DIASJ").Total

                    ' This runs after DVIG was synced, so DVIG does not reflect these earlier
                    ' vacation days. Example: DNOM 5 with 2 such days gives 3, while DVIG stays 5.
                    oCOLLECTION("DNOM").Total = oCOLLECTION("DNOM").Total - xDiasAnteriores

                End If

                ' The floor at 0 applies to both the "SI" branch and the other branch.
                If oCOLLECTION("DNOM").Total < 0 Then oCOLLECTION("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "SUELDO Y SALARIOS"

    ''' <summary>
    ''' Computes how much of concept 49 is exempt. The limit is the minimum wage times the days paid
    ''' (DNOM plus DPEND), truncated to whole units. The exempt part is added to EXEN and the rest
    ''' to PGR1.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim cncPREV As Object
        Dim xDias As Integer
        Dim xSalarioMinimo As Double, xCantidad As Double, xSalarioTotal As Double
        Dim oPERIODO As CLS_PERIODO
        Dim oTRAB As CLS_TRABAJADORc

        Try
            oTRAB = mTRABAJADOR
            oPERIODO = mPERIODO
            oCOLLECTION = mCONCEPTOS

            'Calculamos el salario
            xDias = oCOLLECTION("DNOM").Total + oCOLLECTION("DPEND").Total

            'Obtenemos el salario minimo
            xSalarioMinimo = GetSalarioMinimo_(oTRAB, oPERIODO)

            'Multiplicamos DNOM * salario minimo.
            xSalarioTotal = xSalarioMinimo * xDias
            ' Truncation drops cents, so 250.75 × 7 = 1755.25 becomes a limit of 1755.
            xSalarioTotal = Decimal.Truncate(xSalarioTotal)

            'Validamos los conceptos de ingresos sumaditos que correspondan a la PREVISION SOCIAL
            For Each cncPREV In gPARAMS02.ConceptosPrevisionSocial
                ' Each social-welfare concept's Total is added onto 49.Total with +=, so 49 must
                ' start at its intended base. A second call on the same collection adds the same
                ' totals again.
                oCOLLECTION("49").Total += oCOLLECTION(cncPREV).Total
            Next

            'Preguntamos si el monton es menor o igual al limite se exenta el monton
            xCantidad = IIf(oCOLLECTION("49").Total <= xSalarioTotal, oCOLLECTION("49").Total, xSalarioTotal)

            oCOLLECTION("EX49").Total = xCantidad

            ' EXEN and PGR1 are accumulated, not assigned, so they keep any amounts other concepts
            ' have already added.
            oCOLLECTION("EXEN").Total += oCOLLECTION("EX49").Total
            oCOLLECTION("PGR1").Total += oCOLLECTION("49").Total - oCOLLECTION("EX49").Total

            oCOLLECTION("49").Exento = xCantidad
            oCOLLECTION("49").Gravado = oCOLLECTION("49").Total - oCOLLECTION("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "HRS. EXTRA"

    ''' <summary>
    ''' Sets the final DVAC.Total. A captured DVAC uses its Cap1, but only when Cap1 is nonzero.
    ''' Otherwise the worker's DiasVacaciones replaces Total when it is positive. In every other
    ''' case DVAC.Total keeps the value c_DVAC_DiasDeVacaciones wrote.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCOLLECTION As CLS_COLLECTION_CONCEPTOS
        Dim xDiasAnteriores As Integer = 0
        Dim xDiasVacacionesCorregidos As Integer
        Dim oPERIODO As CLS_PERIODO
        Dim oTRAB As CLS_TRABAJADORc

        Try
            oTRAB = mTRABAJADOR
            oPERIODO = mPERIODO
            oCOLLECTION = mCONCEPTOS

            If oCOLLECTION("DVAC").Capturado Then
                ' A numeric Cap1 is treated as a condition, so a captured value of 0 leaves Total
                ' unchanged instead of zeroing it.
                If oCOLLECTION("DVAC").Cap1 Then
                    oCOLLECTION("DVAC").Total = oCOLLECTION("DVAC").Cap1
                End If
            Else
                ' Only Total changes here, so DNOM, which reads DVAC.Cap1, does not see this
                ' corrected count.
                xDiasVacacionesCorregidos = oTRAB.DiasVacaciones

                If xDiasVacacionesCorregidos > 0 Then
                    oCOLLECTION("DVAC").Total = xDiasVacacionesCorregidos
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

#End Region

End Class
