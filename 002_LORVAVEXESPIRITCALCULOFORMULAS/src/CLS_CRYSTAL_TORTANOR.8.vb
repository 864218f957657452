' Computes one worker's day counts, seventh-day pay, exempt totals and employer IMSS/INFONAVIT
' provisions for a payroll period, writing each result into the shared concept collection by key.
' Nearly every method first honours a captured value (Capturado copies Cap1 into Total) and
' otherwise derives the total from gPARAMS02 settings, the global ausentismo/vacation/rate tables
' and totals that other methods already left in the collection. That makes call order matter: DVAC
' and the absence counts feed DVIG and DNOM, DNOM or DVIG feed SEPD, and DAUS, DNOM and SEPD feed
' the provisions. DNOM adds SEPD's total while SEPD divides DNOM's, so each sees whatever the
' other held when it ran. Exceptions are shown in a message box and leave any totals already
' written in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO
#Region "CRYSTAL_DIAS"
    ''' <summary>
    ''' Counts the worker's type 'X' ausentismo rows inside the period window into DIASX, but only
    ''' when PagoVigencia is "NO"; Total is 0 when no row matches.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mtra = mTRABAJADOR
            Dim mcon = mCONCEPTOS
            Dim mper = mPERIODO
            Dim mdias = 0

            ' A captured value always wins over the table count, here and in the other methods
            ' that test Capturado.
            If mcon("DIASX").Capturado = True Then
                mcon("DIASX").Total = mcon("DIASX").Cap1
                Exit Function
            End If

            ' Any PagoVigencia other than "NO" leaves DIASX.Total untouched, not zeroed.
            If gPARAMS02.PagoVigencia <> "NO" Then Exit Function

            Dim xfecini = mper.FechaInicial
            Dim xfecfin = mper.FechaFinal

            ' "A" switches the window to the period's cut-off dates; any other value keeps the
            ' calendar start and end.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                xfecini = mper.FechaCorteInicial
                xfecfin = mper.FechaCorteFinal
            End If

            ' A last movement inside the window moves the start forward, e.g. window 01/03–15/03
            ' with a movement on 10/03 counts only 10/03–15/03; a movement outside the window
            ' changes nothing.
            If mtra.FechaUltimoMov >= xfecini And mtra.FechaUltimoMov <= xfecfin Then
                xfecini = mtra.FechaUltimoMov
            End If

            ' Doubling single quotes keeps a key that contains an apostrophe a valid literal in
            ' the DataTable.Select filter.
            Dim xcla = "(cve146='" & mtra.Clave.Trim.Replace("'", "''") & "') and "
            ' Both bounds are inclusive, so rows dated on the first and last day of the window are
            ' counted.
            Dim xfecc = "(fha194>='" & Format(xfecini, "dd/MM/yyyy") & "' and " &
                                    "fha194<='" & Format(xfecfin, "dd/MM/yyyy") & "')"

            Dim xtip = "(tipo ='X')"


            Dim xstr = xcla & xfecc & " and " & xtip

            Dim dta = gdtAUSENTISMOSc.Select(xstr)

            mcon("DIASX").Total = dta.Length


        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting pattern as DIASX, but over gdtVACACIONES with ausentismo key 'V', using
    ''' TipoCorteVacaciones for the window and with no PagoVigencia gate.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mtra = mTRABAJADOR
            Dim mcon = mCONCEPTOS
            Dim mper = mPERIODO
            Dim mdias = 0

            If mcon("DVAC").Capturado = True Then
                mcon("DVAC").Total = mcon("DVAC").Cap1
                Exit Function
            End If

            Dim xfecini = mper.FechaInicial
            Dim xfecfin = mper.FechaFinal

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                xfecini = mper.FechaCorteInicial
                xfecfin = mper.FechaCorteFinal
            End If
            If mtra.FechaUltimoMov >= xfecini And mtra.FechaUltimoMov <= xfecfin Then
                xfecini = mtra.FechaUltimoMov
            End If


            Dim xcla = "(CLAVE_TRABAJADOR='" & mtra.Clave.Trim.Replace("'", "''") & "') and "
            Dim xfecc = "(FECHA>='" & Format(xfecini, "dd/MM/yyyy") & "' and " &
                                        "FECHA<='" & Format(xfecfin, "dd/MM/yyyy") & "')"

            Dim xtip = "(CLAVE_AUSENTISMO ='V')"


            Dim xstr = xcla & xfecc & " and " & xtip

            Dim dta = gdtVACACIONES.Select(xstr)

            mcon("DVAC").Total = dta.Length


        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts every anticipated-vacation row with key 'V' for the worker and stores the count in
    ''' both Cap1 and Total of DVAA.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mtra = mTRABAJADOR
            Dim mcon = mCONCEPTOS
            Dim mper = mPERIODO
            Dim mdias = 0

            If mcon("DVAA").Capturado = True Then
                mcon("DVAA").Total = mcon("DVAA").Cap1
                Exit Function
            End If

            Dim xfecini = mper.FechaInicial
            Dim xfecfin = mper.FechaFinal

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                xfecini = mper.FechaCorteInicial
                xfecfin = mper.FechaCorteFinal
            End If

            If mtra.FechaUltimoMov >= xfecini And mtra.FechaUltimoMov <= xfecfin Then
                xfecini = mtra.FechaUltimoMov
            End If

            Dim xcla = "(CLAVE_TRABAJADOR = '" & mtra.Clave.Trim.Replace("'", "''") & "') and "
            Dim xtip = "(CLAVE_AUSENTISMO ='V')"

            ' The filter has no date condition, so rows from any date count, not just those inside
            ' the period window.
            Dim xstr = xcla & xtip

            Dim dta = gdtVACACIONESANTI.Select(xstr)
            mdias = dta.Length
            ' Writing Cap1 as well as Total makes the count look like a captured value to later
            ' readers of Cap1.
            mcon("DVAA").Cap1 = mdias
            mcon("DVAA").Total = mdias
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vigencia days: worked days minus vacation-type days, clamped at zero, with a quincena
    ''' exception when absences outnumber worked days.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtra As CLS_TRABAJADORc
        Dim mper As CLS_PERIODO
        Dim mcon As CLS_COLLECTION_CONCEPTOS
        Dim acumv As Double = 0
        Dim acumf As Double = 0

        Try
            mtra = mTRABAJADOR
            mper = mPERIODO
            mcon = mCONCEPTOS

            'PARA EFECTOS DE LA VIGENCIA EN LA NOMINA
            'EL AUSENTISMO DE TIPO INCAPACIDAD ES IGNORADO, PUES ES PAGADO POR EL IMSS
            'ACUMULA LOS DIAS DE AUSENTISMOS DE TIPO VACACIONES Y FALTA


            If mcon("DVIG").Capturado = True Then
                mcon("DVIG").Total = mcon("DVIG").Cap1
                Exit Function
            End If

            ' acumv collects vacation-like days that reduce DVIG; acumf collects absence days,
            ' used only in the quincena test below, so incapacity days reduce neither.
            acumv = mcon("DVAC").Total + mcon("DIASC").Total + mcon("DPXP").Total
            acumf = mcon("DIASF").Total + mcon("DIASO").Total + mcon("DIASP").Total + mcon("DIASR").Total + mcon("DIASS").Total

            ' e.g. DiasTrabajados 15, DVAC 3, DIASC 1, DPXP 0 gives DVIG 11.
            mcon("DVIG").Total = (mtra.DiasTrabajados) - acumv

            If gPARAMS02.PagoVigencia = "NO" Then

                'SOLO PARA EL CASO DE LOS TRABAJADORES A QUINCENA EN EL CASO QUE TENGA ALGUNAS FALTAS
                If Mid(mper.Categoria, 1, 1) = "Q" And acumf > mtra.DiasTrabajados Then
                    mcon("DVIG").Total = mtra.DiasTrabajados
                End If
            End If
            ' Guards every path above, since vacation days larger than worked days would otherwise
            ' leave a negative count.
            If mcon("DVIG").Total < 0 Then
                mcon("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mtra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Payroll days, chosen in order of precedence: a captured DNOM (also copied into DVIG), a
    ''' captured DVIG, the PagoVigencia "SI" formula, or the full absence deduction for any other
    ''' setting.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtra As CLS_TRABAJADORc
        Dim mper As CLS_PERIODO
        Dim mcon As CLS_COLLECTION_CONCEPTOS
        Dim acumgV As Double = 0               'GUARDA LOS DIAS DE VACACIONES
        Dim acumgF As Double = 0               'GUARDA LOS DIAS FALTA
        Dim v As Double = 0               'GUARDA subtotal DE dias

        Try
            mtra = mTRABAJADOR
            mper = mPERIODO
            mcon = mCONCEPTOS

            'PARA EFECTOS DE PAGO O PROVISION SE LE RESTA A LOS DIAS EFECTIVAMENTE TRABAJADOS LAS VACACIONES
            'YA QUE EN NÓMINA ELECTRÓNICA SE ACOMULAN COMO UN TIPO DE INCIDENCIA
            'DNOM = DIAS TRABAJADOS efectivos - DIAS DE VACACIONES


            If mcon("DNOM").Capturado = True Then
                mcon("DNOM").Total = mcon("DNOM").Cap1
                mcon("DVIG").Total = mcon("DNOM").Cap1
            ElseIf mcon("DVIG").Capturado = True Then
                mcon("DNOM").Total = mcon("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                mcon("DNOM").Total = mtra.DiasTrabajados - (mcon("DVAC").Total) 'SE LE RESTAN LOS DIAS DE VACACIONES YA QUE EN NOMBINA ELEC. SON TOMADOS COMO UN TIPO DE INCIDENCIA
                v = mcon("DNOM").Total
                ' acumgV and acumgF are still 0 on this branch, so the result is DiasTrabajados −
                ' DVAC + SEPD.
                mcon("DNOM").Total = (v) - (acumgV + acumgF) + mcon("SEPD").Total
            Else
                ' e.g. DiasTrabajados 6, SEPD 1, DVAC 2, DIASC 0 gives 5; one DIASF day then makes
                ' DAUS 1 and DNOM 4.
                v = mtra.DiasTrabajados + mcon("SEPD").Total
                acumgV = mcon("DVAC").Total + mcon("DIASC").Total
                acumgF = (mcon("DIASF").Total + mcon("DINCAP").Total + mcon("DIASM").Total + mcon("DIAST").Total + mcon("DIASO").Total) +
                         (mcon("DIASP").Total + mcon("DIASR").Total + mcon("DIASS").Total)
                mcon("DNOM").Total = v - acumgV
                If mcon("DNOM").Total < 0 Then mcon("DNOM").Total = 0

                ' Each absence total is copied into its Cap1, overwriting whatever Cap1 held, so
                ' DAUS.Cap1 below sums the same figures as DAUS.Total.
                mcon("DIASF").Cap1 = mcon("DIASF").Total
                mcon("DINCAP").Cap1 = mcon("DINCAP").Total
                mcon("DIASM").Cap1 = mcon("DIASM").Total
                mcon("DIAST").Cap1 = mcon("DIAST").Total
                mcon("DIASO").Cap1 = mcon("DIASO").Total
                mcon("DIASP").Cap1 = mcon("DIASP").Total
                mcon("DIASR").Cap1 = mcon("DIASR").Total
                mcon("DIASS").Cap1 = mcon("DIASS").Total

                mcon("DAUS").Cap1 = mcon("DINCAP").Cap1 + mcon("DIASM").Cap1 + mcon("DIAST").Cap1 + mcon("DIASF").Cap1 + mcon("DIASO").Cap1 + mcon("DIASP").Cap1 + mcon("DIASR").Cap1 + mcon("DIASS").Cap1

                mcon("DAUS").Total = mcon("DINCAP").Total + mcon("DIASM").Total + mcon("DIAST").Total + mcon("DIASF").Total + mcon("DIASO").Total + mcon("DIASP").Total + mcon("DIASR").Total + mcon("DIASS").Total
                'TOMA EN CUENTA EL AUSENTISMO DE TIPO FALTA E INCAPACIDAD
                mcon("DAUS").Total = mcon("DIASF").Total + mcon("DINCAP").Total + mcon("DIASM").Total + mcon("DIAST").Total + mcon("DIASO").Total + mcon("DIASP").Total + mcon("DIASR").Total + mcon("DIASS").Total
                ' Absences are subtracted after the first clamp, which is why a second clamp
                ' follows.
                mcon("DNOM").Total = mcon("DNOM").Total - mcon("DAUS").Total
            End If

            ' Applies to every branch, including a negative captured value.
            If mcon("DNOM").Total < 0 Then mcon("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mtra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seventh-day pay as one sixth of DNOM when PagoVigencia is "NO", otherwise of DVIG, e.g. 6
    ''' days give 1 and 3 days give 0.5.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mtra As CLS_TRABAJADORc
        Dim mper As CLS_PERIODO
        Dim mcon As CLS_COLLECTION_CONCEPTOS
        ' Declared as Object and converted with CDbl before storing, so SEPD holds a Double.
        Dim sep As Object
        Dim acumsep As Integer = 0
        Dim acumdnom As Integer = 0

        Try
            mtra = mTRABAJADOR
            mper = mPERIODO
            mcon = mCONCEPTOS

            If mcon("SEPD").Capturado = True Then
                mcon("SEPD").Total = mcon("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    sep = mcon("DNOM").Total / 6
                Else
                    sep = mcon("DVIG").Total / 6
                End If
                mcon("SEPD").Cap1 = CDbl(sep)
                mcon("SEPD").Total = CDbl(sep)

                ' A period of exactly 7 days zeroes both Cap1 and Total, overriding the division
                ' above.
                If mper.Dias = 7 Then 'SI PERIODO .DIAS NO SON 6, ESTO SIGNIFICA QUE ADEMAS SE HICIERON PAGOS O DESCUENTOS EXTRAORDINARIOS
                    mcon("SEPD").Cap1 = 0
                    mcon("SEPD").Total = 0
                End If
            End If

            'EN LOS TRABAJADOTES SEMANALES SE DESCONTAN LAS FALTAS, PERO NO SE LES PAGA SEPTIMO DE 
            'VACACIONES, PERO CUANDO SON SEMANALES Y REDIENTEN VACACIONES, SE DEBEN EXCLUIR SEPTIMOS DE LOS DIAS DE VACACIONES
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Rebuilds DAUS from the eight absence totals even when SEPD was captured, so
                ' later provisions read the current absence sum.
                mcon("DAUS").Total = mcon("DIASF").Total + mcon("DINCAP").Total + mcon("DIASM").Total + mcon("DIAST").Total + mcon("DIASO").Total + mcon("DIASP").Total + mcon("DIASR").Total + mcon("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mtra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seventh-day share of anticipated vacations, DVAA/6, e.g. 6 days give 1; it must run after
    ''' DVAA.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mtra As CLS_TRABAJADORc
        Dim mper As CLS_PERIODO
        Dim mcon As CLS_COLLECTION_CONCEPTOS

        Try
            mtra = mTRABAJADOR
            mper = mPERIODO
            mcon = mCONCEPTOS

            If mcon("SEPVA").Capturado = True Then
                mcon("SEPVA").Total = mcon("SEPVA").Cap1
                Exit Function
            End If
            mcon("SEPVA").Total = mcon("DVAA").Total / 6

        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & mtra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the totals of perception concepts listed in ConceptosPrevisionSocial into concept 49
    ''' and mirrors the result into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtra As CLS_TRABAJADORc
        Dim mper As CLS_PERIODO
        Dim mcon As CLS_COLLECTION_CONCEPTOS
        Dim icon As CLS_CONCEPTO
        Dim concep As String
        Try
            mtra = mTRABAJADOR
            mper = mPERIODO
            mcon = mCONCEPTOS

            ' The loop adds to 49's existing total rather than resetting it first.
            For Each icon In mCONCEPTOS
                ' Spaces are stripped from the parameter list, so "A, B" matches keys A and B.
                concep = "," & icon.Clave.Trim & ","
                ' The key and the list are both bounded by commas, so only a whole listed key
                ' matches, the last one included.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", concep) > 0 And icon.TipoConcepto.Trim = "P" Then
                    mcon("49").Total += icon.Total
                End If
            Next
            ' EX49 receives the full 49 total, with no exemption limit applied here.
            mcon("EX49").Total = mcon("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the Exento amounts into EXEN, reading each concept's Exento as already set by earlier
    ''' calculations.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim icon As CLS_CONCEPTO
        Dim mlistaux As Double = 0

        Try
            For Each icon In mCONCEPTOS
                ' VB's And binds tighter than Or, so this reads (perception and non-zero total) or
                ' key "49"; concept 49 contributes even with a zero total.
                If icon.TipoConcepto.Trim = "P" And icon.Total <> 0 Or icon.Clave.Trim = "49" Then
                    mlistaux += icon.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = mlistaux

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage, e.g. EXEN 1000 with factor 47 gives EXDED 470
    ''' and EXNDE 530.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mcon As CLS_COLLECTION_CONCEPTOS
        Dim pmgexd As Double
        Dim exed As Double
        Dim exndd As Double


        Try
            mcon = mCONCEPTOS

            ' A zero factor exits before writing, so EXDED and EXNDE keep their previous values.
            If gPARAMS02.FactorSubcidio = 0 Then Exit Function
            pmgexd = gPARAMS02.FactorSubcidio / 100
            exed = mcon("EXEN").Total * pmgexd
            exndd = mcon("EXEN").Total - exed
            mcon("EXDED").Total = exed
            mcon("EXNDE").Total = exndd

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to GENERA_PERCEPCION_GRAVADA_ with the same arguments, only adding the error
    ''' message box.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Employer IMSS provision: the sum of several quota components, each a base wage times
    ''' contributing days times a percentage rate from the latest rate row.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mper As CLS_PERIODO
        Dim mcon As CLS_COLLECTION_CONCEPTOS
        Dim mtra As CLS_TRABAJADORc
        Dim pordr As DataRow()
        Dim pmsr As DataRow
        Dim SM As Double
        Dim SMV As Double
        Dim SMx3 As Double
        Dim CFSP As Double 'PORCENTAJE DE LA CUOTA INTEGRADA (PREVISION SOCIAL)
        Dim CPP As Double 'POESNTAJE DE LA PRESTACION ESPECIE
        Dim PDP As Double 'PENSIONADOS
        Dim CRPP As Double 'CUOTA RIESGO DE TRABAJO
        Dim PRI As Double 'RIESGO DE TRABAJO DEL REGISTRO PATRONAL
        Dim ivp As Double
        Dim guardp As Double
        Dim ivst As Double 'invalidez vida seguro trabajadores
        Dim cvp As Double
        Dim retiro As Double 'PORCENTAJE DE APORTACION IMSS RETIRO (PROVDIDO POR NOMINA)
        Dim apinf As Double 'PORCENTAJE DE APORTACION infonavit (PROVDIDO POR NOMINA)

        Dim m As Double
        Dim y As Double
        Dim x As Double
        Dim w As Double
        Dim z As Double
        Dim ip As Double
        Dim gp As Double

        Dim dsa As Integer
        Dim dsa2 As Integer

        Try

            mper = mPERIODO
            mcon = mCONCEPTOS
            mtra = mTRABAJADOR
            SM = gPARAMS02.SalarioMinimoDf


            ' When the concept applies UMA, the daily UMA replaces the minimum wage as the base
            ' for every SM-derived threshold below.
            If mcon("PIMSP").AplicaUma = "SI" Then SM = gPARAMS02.UMA_Diario

            ' SMV (25 × base) and SMx3 (3 × base) are the thresholds for the capped and surplus
            ' components.
            SMV = SM * 25
            SMx3 = SM * 3

            Dim fi = 0
            ' Categories starting with "S" get one extra day added to every day count below.
            fi = IIf(Mid(mper.Categoria, 1, 1) = "S", 1, 0)

            Dim diasqui = System.DateTime.DaysInMonth(Year(mper.FechaInicial), Month(mper.FechaInicial))
            Dim extracp = 0
            ' Rates come from the newest row dated on or before now; with no such row every rate
            ' stays 0 and the provision is 0.
            pordr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If pordr.Length > 0 Then
                pmsr = pordr(0)
                CFSP = pmsr("cfp")
                CPP = pmsr("cpp")
                PDP = pmsr("pdp")
                CRPP = pmsr("crpp")
                ivp = pmsr("ivp")
                guardp = pmsr("guard")
                ivst = pmsr("ivst")
                retiro = IIf(Not IsDBNull(pmsr("retiro")), pmsr("retiro"), 0)
                cvp = IIf(Not IsDBNull(pmsr("cvp")), pmsr("cvp"), 0)
                apinf = IIf(Not IsDBNull(pmsr("APINF")), pmsr("APINF"), 0)
            End If

            ' dsa and dsa2 are Integers, so fractional day totals are rounded when assigned.
            dsa = mcon("DAUS").Total - mcon("DINCAP").Total 'DIAS de ausentismo distinto de incapacidad
            dsa2 = mcon("DINCAP").Total

            ' PRI is the worker's employer-registration risk rate, or 0 when the worker has no
            ' registration row.
            pordr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            If pordr.Length > 0 Then
                pmsr = pordr(0)
                PRI = pmsr("RIESGO_TRABAJO")
            Else
                PRI = 0
            End If

            Dim procv As Double
            Dim proinf As Double

            ' Fixed quota on the base wage, excluding only incapacity days; e.g. base 100, 7-day
            ' "S" period, no incapacity, CFSP 20 gives 100 × 8 × 0.20 = 160.
            m = SM * ((mper.Dias + fi + extracp) - dsa2) * (CFSP / 100)
            ' Only the part of the integrated wage above three times the base is charged at CPP.
            If mTRABAJADOR.SueldoIntegrado > (SMx3) Then
                y = (mTRABAJADOR.SueldoIntegrado - (SMx3)) * ((mper.Dias + fi + extracp) - dsa2) * (CPP / 100)
            Else
                y = 0
            End If
            x = mTRABAJADOR.SueldoIntegrado * ((mper.Dias + fi + extracp) - dsa2) * (PDP / 100)
            w = mTRABAJADOR.SueldoIntegrado * ((mper.Dias + fi + extracp) - dsa2) * (CRPP / 100) 'SE ACUMULA DE 6 CUANDO SON SEMANALES
            ' Unlike m, y, x and w, this and the components after it exclude both incapacity and
            ' other absence days.
            z = mTRABAJADOR.SueldoIntegrado * ((mper.Dias + fi + extracp) - (dsa2 + dsa)) * (PRI / 100)

            ' At or above 25 times the base, the component uses SM × ivst instead of the
            ' integrated wage.
            If mTRABAJADOR.SueldoIntegrado >= SMV Then
                ip = SM * ivst * ((mper.Dias + fi) - (dsa2 + dsa)) * (ivp / 100)
            Else
                ip = mTRABAJADOR.SueldoIntegrado * ((mper.Dias + fi + extracp) - (dsa2 + dsa)) * (ivp / 100)
            End If
            gp = mTRABAJADOR.SueldoIntegrado * ((mper.Dias + fi + extracp) - (dsa2 + dsa)) * (guardp / 100)

            If mTRABAJADOR.SueldoIntegrado >= SMV Then

                procv = SM * ivst * ((mper.Dias + fi + extracp) - (dsa2 + dsa)) * (cvp / 100)
                proinf = SM * ivst * (mcon("DNOM").Total + mcon("SEPD").Total + mcon("DPEND").Total + extracp) * (apinf / 100)

            Else

                procv = mTRABAJADOR.SueldoIntegrado * ((mper.Dias + fi + extracp) - (dsa2 + dsa)) * (cvp / 100)
                proinf = mTRABAJADOR.SueldoIntegrado * (mcon("DNOM").Total + mcon("SEPD").Total + mcon("DPEND").Total + extracp) * (apinf / 100)

            End If

            ' PROIV and PROCV are stored separately and also included in the PIMSP sum below.
            mcon("PROIV").Total = ip
            mcon("PROCV").Total = procv


            mcon("PIMSP").Total = m + y + x + w + z + ip + gp + procv
            'PARA EFECTOS DE PROVISION DE NOMINA, NO APLICA SACAR EL IMSS RETIRO

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INFONAVIT provision at a fixed 5% of the integrated wage over the period's days, plus the
    ''' "S" extra day and a possible extra day, minus absence days.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mtra = mTRABAJADOR
            Dim mcon = mCONCEPTOS
            Dim mper = mPERIODO

            Dim extrap As Integer
            Dim aus As Integer
            Dim fi As Integer
            Dim diasqui As Integer

            fi = IIf(Mid(mper.Categoria, 1, 1) = "S", 1, 0)
            diasqui = System.DateTime.DaysInMonth(Year(mper.FechaInicial), Month(mper.FechaInicial))
            extrap = 0

            ' The extra day applies only when the starting month has 31 days, the category starts
            ' with "Q", the period closes the month, the worker type starts with "C" and
            ' PagoConfianza is on.
            If diasqui = 31 And Mid(mper.Categoria, 1, 1) = "Q" And mper.IsMesFin = True And Mid(mtra.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                extrap = 1
            End If

            ' DAUS must already be computed; storing it in an Integer rounds fractional totals.
            aus = mcon("DAUS").Total
            ' e.g. integrated wage 500, 15-day quincena with the extra day and no absences gives
            ' 500 × 16 × 0.05 = 400.
            mcon("PINFP").Total = mtra.SueldoIntegrado * ((mper.Dias + fi + extrap) - aus) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
