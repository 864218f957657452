' Payroll concept calculations for one worker in one period. Each method reads the worker, the
' period, global parameters and shared tables, and writes the Total (and sometimes Cap1) of keyed
' entries in the shared concepts collection. Several methods read totals that other methods write:
' DNOM reads SEPD, DVAC and the absence concepts, SEPD reads DNOM and DVIG, and the provision
' reads DAUS, DINCAP, DNOM and DPEND. The caller's order of calls therefore decides which values
' each sum sees. Every method catches its own exceptions, shows them in a message box and returns,
' keeping any totals already written.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_APOYO
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES
Imports System.Data.Odbc
Imports Microsoft.VisualBasic.Conversion

Partial Public Class CLS_TORRELIX : Implements I_FORMULARIO
       ''' <summary>
       ''' Counts rest-type ('D') absence rows for the worker within the period and stores the count
       ''' in DDESC, unless DDESC was captured by hand.
       ''' </summary>
       Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               Dim oTRABADOR As CLS_TRABAJADORc = mTRABAJADOR
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim oPERIODO As CLS_PERIODO = mPERIODO
               Dim Cantidad As Integer
               Dim FechaInicial As DateTime
               Dim FechaFinal As DateTime

               Cantidad = 0
               ' A captured concept takes its entered Cap1 as the total, and no count is made.
               If (oCONCEPTOS("DDESC").Capturado) Then
                   oCONCEPTOS("DDESC").Total = oCONCEPTOS("DDESC").Cap1
               Else

                   ' When PagoVigencia is anything other than "NO", the uncaptured branch does
                   ' nothing, so DDESC keeps whatever Total it already had.
                   If (gPARAMS02.PagoVigencia = "NO") Then

                       ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other
                       ' value selects the period's own start and end dates.
                       If ("A" = gPARAMS02.TipoCorteAusentismo) Then
                           FechaInicial = oPERIODO.FechaCorteInicial
                           FechaFinal = oPERIODO.FechaCorteFinal
                       Else
                           FechaInicial = oPERIODO.FechaInicial
                           FechaFinal = oPERIODO.FechaFinal
                       End If
                       ' If the worker's last movement falls inside the window, counting starts
                       ' there instead. For example, a window of the 1st to the 15th with a last
                       ' movement on the 10th counts only the 10th through the 15th.
                       If (oTRABADOR.FechaUltimoMov >= FechaInicial And oTRABADOR.FechaUltimoMov <= FechaFinal) Then
                           FechaInicial = oTRABADOR.FechaUltimoMov
                       End If

                       ' The filter compares fha194 against dates written as dd/MM/yyyy text,
                       ' matches the trimmed worker key, and keeps only rows of tipo 'D'.
                       Dim stringe As String = "(cve146='" & oTRABADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                       Dim rows() As DataRow = gdtAUSENTISMOSc.Select(stringe)
                       ' Each matching row counts as one day, so zero matches gives a total of 0.
                       Cantidad = rows.Length
                       oCONCEPTOS("DDESC").Total = Cantidad

                   End If

               End If

           Catch ex As Exception
               MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
           End Try
       End Function
       ''' <summary>
       ''' Works like c_DDESC_DiasDeDescanso, but counts absence rows of tipo 'X' and stores the
       ''' count in DIASX.
       ''' </summary>
       Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               Dim oTRABADOR As CLS_TRABAJADORc = mTRABAJADOR
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim oPERIODO As CLS_PERIODO = mPERIODO
               Dim Cantidad As Integer
               Dim FechaInicial As DateTime
               Dim FechaFinal As DateTime

               Cantidad = 0
               ' A hand-captured DIASX uses Cap1. Otherwise the count below applies, and only when
               ' PagoVigencia is "NO".
               If (oCONCEPTOS("DIASX").Capturado) Then
                   oCONCEPTOS("DIASX").Total = oCONCEPTOS("DIASX").Cap1
               Else

                   If (gPARAMS02.PagoVigencia = "NO") Then

                       If ("A" = gPARAMS02.TipoCorteAusentismo) Then
                           FechaInicial = oPERIODO.FechaCorteInicial
                           FechaFinal = oPERIODO.FechaCorteFinal
                       Else
                           FechaInicial = oPERIODO.FechaInicial
                           FechaFinal = oPERIODO.FechaFinal
                       End If
                       If (oTRABADOR.FechaUltimoMov >= FechaInicial And oTRABADOR.FechaUltimoMov <= FechaFinal) Then
                           FechaInicial = oTRABADOR.FechaUltimoMov
                       End If

                       ' Same worker and date window as the DDESC count, but only rows with tipo
                       ' 'X' count.
                       Dim stringe As String = "(cve146='" & oTRABADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                       Dim rows() As DataRow = gdtAUSENTISMOSc.Select(stringe)
                       Cantidad = rows.Length
                       oCONCEPTOS("DIASX").Total = Cantidad

                   End If

               End If

           Catch ex As Exception
               MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Counts the worker's 'V' rows in gdtVACACIONES within the period and stores the count in
       ''' DVAC. Unlike the two counts above, this runs whatever PagoVigencia holds.
       ''' </summary>
       Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               Dim oTRABADOR As CLS_TRABAJADORc = mTRABAJADOR
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
               Dim oPERIODO As CLS_PERIODO = mPERIODO
               Dim Cantidad As Integer
               Dim FechaInicial As DateTime
               Dim FechaFinal As DateTime

               Cantidad = 0
               If (oCONCEPTOS("DVAC").Capturado) Then
                   oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
               Else
                   ' The window choice follows TipoCorteVacaciones rather than the absence cut-off
                   ' setting.
                   If (gPARAMS02.TipoCorteVacaciones = "A") Then
                       FechaInicial = oPERIODO.FechaCorteInicial
                       FechaFinal = oPERIODO.FechaCorteFinal
                   Else
                       FechaInicial = oPERIODO.FechaInicial
                       FechaFinal = oPERIODO.FechaFinal
                   End If
                   ' A last movement inside the window moves the start date up to it, so days
                   ' before the movement are not counted.
                   If (oTRABADOR.FechaUltimoMov >= FechaInicial And oTRABADOR.FechaUltimoMov <= FechaFinal) Then
                       FechaInicial = oTRABADOR.FechaUltimoMov
                   End If
                   Dim Instruc As String
                   ' Filters on CLAVE_TRABAJADOR, a FECHA range given as dd/MM/yyyy text, and
                   ' CLAVE_AUSENTISMO 'V'. The number of matching rows becomes the DVAC total.
                   Instruc = "(CLAVE_TRABAJADOR='" & oTRABADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                   Dim rows() As DataRow = gdtVACACIONES.Select(Instruc)
                   Cantidad = rows.Length
                   oCONCEPTOS("DVAC").Total = Cantidad
               End If
           Catch ex As Exception
               MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Works out DNOM, the payable days, from days worked, vacation days, absence days and the
       ''' SEPD days. It also fills in the DAUS totals and copies each absence total into its Cap1.
       ''' </summary>
       Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Dim DAUS As Double = 0
           Dim DVAC As Double = 0
           Dim DTRA As Double = 0
           Dim oPERIODO As CLS_PERIODO
           Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
           Dim oTRABAJADOR As CLS_TRABAJADORc

           Try
               oTRABAJADOR = mTRABAJADOR
               oPERIODO = mPERIODO
               oCONCEPTOS = mCONCEPTOS

               ' A captured DNOM sets both DNOM and DVIG to the entered Cap1.
               If (oCONCEPTOS("DNOM").Capturado) Then

                   oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Cap1
                   oCONCEPTOS("DVIG").Total = oCONCEPTOS("DNOM").Cap1

               Else
                   ' A captured DVIG is copied into DNOM as is; nothing else is recalculated.
                   If (oCONCEPTOS("DVIG").Capturado) Then
                       oCONCEPTOS("DNOM").Total = oCONCEPTOS("DVIG").Total
                   Else
                       ' With PagoVigencia "SI", DNOM is days worked minus DVAC plus SEPD.
                       If (gPARAMS02.PagoVigencia = "SI") Then

                           oCONCEPTOS("DNOM").Total = oTRABAJADOR.DiasTrabajados - ((oCONCEPTOS("DVAC").Total))
                           DTRA = oCONCEPTOS("DNOM").Total
                           ' DVAC and DAUS are still 0 at this point, so only SEPD is added back.
                           ' For example, 15 worked days minus 2 DVAC days plus 2.5 SEPD days
                           ' gives 15.5.
                           oCONCEPTOS("DNOM").Total = DTRA - (DVAC + DAUS) + oCONCEPTOS("SEPD").Total

                       Else

                           ' Adds SEPD to the days worked before vacation days are subtracted.
                           ' DIASC counts with DVAC as vacation days.
                           DTRA = oTRABAJADOR.DiasTrabajados + oCONCEPTOS("SEPD").Total
                           DVAC = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total
                           ' Sums the eight absence concepts, including DINCAP. The DAUS total
                           ' below uses the same eight totals.
                           DAUS = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                           oCONCEPTOS("DNOM").Total = DTRA - DVAC
                           ' Clamps at zero before absences are subtracted. For example, 15 worked
                           ' plus 2.5 SEPD minus 3 vacation days gives 14.5.
                           If (oCONCEPTOS("DNOM").Total < 0) Then oCONCEPTOS("DNOM").Total = 0

                           ' Copies each absence total into its Cap1, so later readers of Cap1 see
                           ' the calculated values.
                           oCONCEPTOS("DIASF").Cap1 = oCONCEPTOS("DIASF").Total
                           oCONCEPTOS("DINCAP").Cap1 = oCONCEPTOS("DINCAP").Total
                           oCONCEPTOS("DIASM").Cap1 = oCONCEPTOS("DIASM").Total
                           oCONCEPTOS("DIAST").Cap1 = oCONCEPTOS("DIAST").Total
                           oCONCEPTOS("DIASO").Cap1 = oCONCEPTOS("DIASO").Total
                           oCONCEPTOS("DIASP").Cap1 = oCONCEPTOS("DIASP").Total
                           oCONCEPTOS("DIASR").Cap1 = oCONCEPTOS("DIASR").Total
                           oCONCEPTOS("DIASS").Cap1 = oCONCEPTOS("DIASS").Total

                           ' DAUS.Cap1 and DAUS.Total both become the sum of the eight absence
                           ' concepts. Subtracting it finishes DNOM: for example, 14.5 minus 2
                           ' absence days and 1 incapacity day gives 11.5.
                           oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DINCAP").Cap1 + oCONCEPTOS("DIASM").Cap1 + oCONCEPTOS("DIAST").Cap1 + oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1
                           oCONCEPTOS("DAUS").Total = oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

                           oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

                           oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Total - oCONCEPTOS("DAUS").Total
                       End If
                   End If
               End If

               ' This final clamp covers every branch, including a captured Cap1 or a copied DVIG
               ' that was negative.
               If (oCONCEPTOS("DNOM").Total < 0) Then oCONCEPTOS("DNOM").Total = 0

           Catch ex As Exception
               MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Social welfare total. Adds into concept 49 the Total of every perception ("P") whose
       ''' key is a whole entry of ConceptosPrevisionSocial.
       ''' </summary>
       Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try
               Dim strBuscarConcepto As String

               Dim oTRABAJADOR As CLS_TRABAJADORc
               Dim oPERIODO As CLS_PERIODO
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

               oTRABAJADOR = mTRABAJADOR
               oPERIODO = mPERIODO
               oCONCEPTOS = mCONCEPTOS

               Dim DiasTrabajados As Integer
               Dim SMD As Double
               Dim ZMD As Double

               ' The day count here comes from DNOM plus DPEND, so both must already be
               ' calculated.
               DiasTrabajados = oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total
               ' GetSalarioMinimo_ returns a value that is converted to Double before it is
               ' multiplied by the days.
               SMD = CDbl(GetSalarioMinimo_(oTRABAJADOR, oPERIODO))
               ZMD = SMD * DiasTrabajados
               ZMD = Fix(CDec(ZMD))

               ' Walks every concept in the collection, and each qualifying Total is added onto
               ' concept 49.
               For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                   ' The key and the list (spaces removed) are both wrapped in commas, so only a
                   ' whole key matches and the last key needs no trailing comma.
                   strBuscarConcepto = "," & oCONCEPTO.Clave.Trim & ","
                   If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", strBuscarConcepto) And oCONCEPTO.TipoConcepto.Trim = "P") Then
                       ' Concept 49 is added to rather than reset, so its total on entry becomes
                       ' part of the result.
                       oCONCEPTOS("49").Total += oCONCEPTO.Total
                   End If
               Next

               ' EX49 ends up equal to the full concept 49 total.
               oCONCEPTOS("EX49").Total = oCONCEPTOS("49").Total

           Catch ex As Exception

               MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)

           End Try
       End Function

       ''' <summary>
       ''' Sets DVAC from the worker's DiasVacaciones value when it is positive, unless DVAC was
       ''' captured. The extra collection parameters are not used.
       ''' </summary>
       Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try

               Dim oPERIODO As CLS_PERIODO
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
               Dim oTRABAJADOR As CLS_TRABAJADORc
               Dim result As Integer = 0
               Dim meses As Integer

               oTRABAJADOR = mTRABAJADOR
               oPERIODO = mPERIODO
               oCONCEPTOS = mCONCEPTOS

               ' A captured DVAC with Cap1 of zero leaves the existing total unchanged instead of
               ' setting it to 0.
               If (oCONCEPTOS("DVAC").Capturado = True) Then

                   If (oCONCEPTOS("DVAC").Cap1 <> 0) Then
                       oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                   End If

               Else

                   ' The worker's DiasVacaciones is copied as a whole number. A zero or negative
                   ' value leaves DVAC as it was, which may be a count made by
                   ' c_DVAC_DiasDeVacaciones.
                   meses = oTRABAJADOR.DiasVacaciones

                   If meses > 0 Then

                       oCONCEPTOS("DVAC").Total = meses

                   End If

               End If

           Catch ex As Exception
               MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Works out DVIG as the worker's days worked minus vacation-type days, with a cap for Q
       ''' periods, unless DVIG was captured.
       ''' </summary>
       Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

           Dim DAUS As Double = 0
           Dim DVAC As Double = 0
           Dim oPERIODO As CLS_PERIODO
           Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
           Dim oTRABADOR As CLS_TRABAJADORc

           Try

               oTRABADOR = mTRABAJADOR
               oPERIODO = mPERIODO
               oCONCEPTOS = mCONCEPTOS

               If (oCONCEPTOS("DVIG").Capturado) Then

                   oCONCEPTOS("DVIG").Total = oCONCEPTOS("DVIG").Cap1

               Else
                   ' Vacation-type days are DVAC, DIASC and DPXP together. For example, 2 + 0 + 1
                   ' = 3 days off, and 15 worked days gives a DVIG of 12.
                   DVAC = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total + oCONCEPTOS("DPXP").Total
                   ' This absence sum leaves out DINCAP, DIASM and DIAST, and it is used only for
                   ' the cap test below.
                   DAUS = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

                   oCONCEPTOS("DVIG").Total = oTRABADOR.DiasTrabajados - (DVAC)
                   If (gPARAMS02.PagoVigencia = "NO") Then
                       ' With PagoVigencia "NO", a period whose category starts with "Q" and that
                       ' has 15 or more of these absence days is set to exactly 15. This replaces
                       ' the subtraction result.
                       If (Mid(oPERIODO.Categoria, 1, 1) = "Q" And DAUS >= 15) Then
                           oCONCEPTOS("DVIG").Total = 15
                       End If
                   End If
                   ' The floor of zero is applied after the cap, so DVIG is never negative.
                   If (oCONCEPTOS("DVIG").Total < 0) Then oCONCEPTOS("DVIG").Total = 0

               End If
           Catch ex As Exception
               MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABADOR.Clave.Trim & "): " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Sets SEPD as one sixth of the payable days, or zero for seven-day periods. It then sets
       ''' DAUS according to PagoVigencia.
       ''' </summary>
       Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Dim _Divisor

           Dim Septimo As Integer = 0
           Dim oPERIODO As CLS_PERIODO
           Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
           Dim oTRABADOR As CLS_TRABAJADORc
           Try
               oTRABADOR = mTRABAJADOR
               oPERIODO = mPERIODO
               oCONCEPTOS = mCONCEPTOS

               If (gPARAMS02.PagoVigencia = "NO") Then
                   _Divisor = oCONCEPTOS("DNOM").Total / 6
               Else
                   _Divisor = oCONCEPTOS("DVIG").Total / 6
               End If

               ' Cap1 holds DNOM/6 and Total holds DVIG/6. For example, a DVIG of 12 gives a SEPD
               ' Total of 2, so DNOM and DVIG must already be calculated.
               oCONCEPTOS("SEPD").Cap1 = oCONCEPTOS("DNOM").Total / 6
               oCONCEPTOS("SEPD").Total = oCONCEPTOS("DVIG").Total / 6
               ' For a period of exactly 7 days, both SEPD values are zeroed.
               If (oPERIODO.Dias = 7) Then
                   oCONCEPTOS("SEPD").Cap1 = 0
                   oCONCEPTOS("SEPD").Total = 0
               End If

               ' With PagoVigencia "NO", DAUS is the sum of the eight absence totals, the same sum
               ' c_DNOM_DiasDeNomina uses.
               If (gPARAMS02.PagoVigencia = "NO") Then
                   oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
               Else
                   ' With PagoVigencia other than "NO", DAUS is set to 7, whatever absences exist.
                   oCONCEPTOS("DAUS").Total = 7
               End If

           Catch ex As Exception
               MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABADOR.Clave.Trim & "): " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Sets DAUS from hand-entered data or from the worker's DiasAusentismo. The extra
       ''' collection parameters are not used.
       ''' </summary>
       Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try

               Dim oTRABAJADOR As CLS_TRABAJADORc
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
               oTRABAJADOR = mTRABAJADOR
               oCONCEPTOS = mCONCEPTOS

               ' A nonzero Cap1 counts as captured even when the Capturado flag is off. A captured
               ' Cap1 of 0 gives a total of 0.
               If (oCONCEPTOS("DAUS").Cap1 <> 0) Or (oCONCEPTOS("DAUS").Capturado) Then
                   oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
               Else
                   oCONCEPTOS("DAUS").Total = oTRABAJADOR.DiasAusentismo
               End If

           Catch ex As Exception
               MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Counts the worker's special-permission ('PE') absence rows in the period and stores the
       ''' count in DPE.
       ''' </summary>
       Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               Dim tbAUSENTISMOS As DataTable

               Dim cCANT As Integer

               Dim oPERIODO As CLS_PERIODO
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
               Dim oTRABAJADOR As CLS_TRABAJADORc

               oTRABAJADOR = mTRABAJADOR
               oCONCEPTOS = mCONCEPTOS
               oPERIODO = mPERIODO

               ' The worker object supplies its own absence table, and this method checks it for
               ' Nothing.
               tbAUSENTISMOS = oTRABAJADOR.GetAusentismos()

               If Not (tbAUSENTISMOS Is Nothing) Then
                   Dim strFilter As String
                   Dim Rows() As DataRow

                   ' Unlike the text comparisons in the other counts, these dates are #MM/dd/yyyy#
                   ' date literals in DataTable expression syntax, and the range is inclusive at
                   ' both ends.
                   strFilter = "(fecha_ausentismo>=#" + Format(oPERIODO.FechaInicial, "MM/dd/yyyy") + _
                               "#) AND (fecha_ausentismo<=#" + Format(oPERIODO.FechaFinal, "MM/dd/yyyy") + _
                                   "#) AND (tipo_ausentismo IN ('PE'))"
                   Rows = tbAUSENTISMOS.Select(strFilter)
                   cCANT = Rows.Length

               End If
               ' When the table is Nothing, cCANT keeps its default of 0, so DPE is set to 0
               ' rather than left alone.
               oCONCEPTOS("DPE").Total = cCANT
           Catch ex As Exception
               MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Copies the worker's DiasDescanso straight into DDESC, with no capture check and no
       ''' window.
       ''' </summary>
       Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


           Try
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

               ' This overwrites any DDESC total set by c_DDESC_DiasDeDescanso, whichever of the
               ' two runs last.
               oCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

           Catch ex As Exception
               MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Sets DINCAP from a hand-entered Cap1 or from the worker's DiasIncapacidad. The extra
       ''' parameters are not used.
       ''' </summary>
       Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
           Try
               oCONCEPTOS = mCONCEPTOS
               ' As with DAUS, a nonzero Cap1 or the Capturado flag makes Cap1 the total.
               If (oCONCEPTOS("DINCAP").Cap1 <> 0) Or (oCONCEPTOS("DINCAP").Capturado) Then
                   oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
               Else
                   oCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
               End If

           Catch ex As Exception
               MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
           End Try
       End Function

       ''' <summary>
       ''' Works out the employer provision as the sum of several contribution parts. Each part is a
       ''' daily base times a day count times a percentage taken from the rate table and the
       ''' worker's registration row.
       ''' </summary>
       Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Try

               Dim oPERIODO As CLS_PERIODO
               Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
               Dim oTRABADOR As CLS_TRABAJADORc
               Dim primatrabajo As Double
               Dim PDP As Double
               Dim GMP As Double
               Dim GCP As Double
               Dim IVP As Double
               Dim CDP As Double
               Dim CFP As Double
               Dim CPP As Double
               Dim Days As Integer
               Dim PorPDP As Double
               Dim PorGMP As Double
               Dim PorGCP As Double
               Dim PorIVP As Double
               Dim PorCDP As Double
               Dim PorCFP As Double
               Dim PorCPP As Double
               Dim PorRiesgoTrabajo As Double
               Dim PorRetiro As Double
               Dim DiasAusentismo As Integer
               Dim DiasIncapacidad As Integer
               Dim ivstCalc As Double
               Dim AptResImsInforCalc As Double
               Dim ExPIMSS_ As Double
               Dim SMD As Double
               Dim Zn25VeZMD As Double
               Dim Zn3SMD As Double
               Dim Days_ As Integer

               Dim Rows() As DataRow
               Dim Columna As DataRow

               oPERIODO = mPERIODO
               oCONCEPTOS = mCONCEPTOS
               oTRABADOR = mTRABAJADOR

               ' The thresholds are 25 times and 3 times SMD, where SMD comes from the global
               ' parameters. For example, an SMD of 100 gives thresholds of 2500 and 300.
               SMD = gPARAMS02.SalarioMinimoDf
               Zn25VeZMD = SMD * 25
               Zn3SMD = SMD * 3
               Days = System.DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
               Days_ = 0

               ' Sorted newest first, so the rates come from the latest row dated on or before
               ' the period's start date. With no such row every rate stays 0 and the provision comes out 0.
               Rows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & oPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
               If (Rows.Length > 0) Then
                   Columna = Rows(0)
                   PorCFP = CDbl(Columna("cfp"))
                   PorCPP = CDbl(Columna("cpp"))
                   PorPDP = CDbl(Columna("pdp"))
                   PorCDP = CDbl(Columna("crpp"))
                   PorIVP = CDbl(Columna("ivp"))
                   ivstCalc = CDbl(Columna("guard"))
                   AptResImsInforCalc = CDbl(Columna("ivst"))
                   PorRetiro = CDbl(IIf(Not (IsDBNull(Columna("retiro"))), Columna("retiro"), 0))
                   PorGCP = CDbl(IIf(Not (IsDBNull(Columna("cvp"))), Columna("cvp"), 0))
                   PorGMP = CDbl(IIf(Not (IsDBNull(Columna("APINF"))), Columna("APINF"), 0))
               End If

               ' DAUS already includes the DINCAP days, so subtracting them keeps incapacity days
               ' from being taken off twice below.
               DiasAusentismo = oCONCEPTOS("DAUS").Total - oCONCEPTOS("DINCAP").Total
               DiasIncapacidad = oCONCEPTOS("DINCAP").Total

               'RIESGO DE TRABAJO
               Rows = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
               If (Rows.Length > 0) Then
                   Columna = Rows(0)
                   PorRiesgoTrabajo = CDbl(Columna("RIESGO_TRABAJO"))
               Else
                   PorRiesgoTrabajo = 0
               End If

               ' The fixed part uses SMD on days net of incapacity. For example, with 15 days and
               ' 1 incapacity day, 14 days are paid at 100 times PorCFP percent.
               CFP = SMD * (oPERIODO.Dias + Days_ - DiasIncapacidad) * (PorCFP / 100)
               ' Only the part of SueldoIntegrado above 3 times SMD is charged. For example, 400
               ' minus 300 leaves 100 a day over 14 days.
               If (mTRABAJADOR.SueldoIntegrado > Zn3SMD) Then
                   CPP = (mTRABAJADOR.SueldoIntegrado - Zn3SMD) * (oPERIODO.Dias + Days_ - DiasIncapacidad) * (PorCPP / 100)
               Else
                   CPP = 0
               End If

               PDP = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + Days_ - DiasIncapacidad) * (PorPDP / 100))
               CDP = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + Days_ - DiasIncapacidad) * (PorCDP / 100))
               ' This part and those below subtract both incapacity and the other absence days.
               ' For example, 15 days minus 1 incapacity day minus 2 absence days gives 12 days.
               primatrabajo = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + Days_ - (DiasIncapacidad + DiasAusentismo)) * (PorRiesgoTrabajo / 100))

               ' At or above 25 times SMD, the daily base becomes SMD times the table's ivst value
               ' instead of SueldoIntegrado.
               If (mTRABAJADOR.SueldoIntegrado >= Zn25VeZMD) Then
                   IVP = ((SMD * AptResImsInforCalc) * (oPERIODO.Dias - (DiasIncapacidad + DiasAusentismo)) * (PorIVP / 100))
               Else
                   IVP = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + Days_ - (DiasIncapacidad + DiasAusentismo)) * (PorIVP / 100))
               End If

               ' GCP uses the rate read from the guard column, on SueldoIntegrado with no
               ' threshold check.
               GCP = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + Days_ - (DiasIncapacidad + DiasAusentismo)) * (ivstCalc / 100)

               ' The same threshold switches the base for GMP, which uses the cvp rate here.
               If (mTRABAJADOR.SueldoIntegrado >= Zn25VeZMD) Then
                   GMP = (SMD * AptResImsInforCalc) * (oPERIODO.Dias + Days_ - (DiasIncapacidad + DiasAusentismo)) * (PorGCP / 100)
                   ExPIMSS_ = ((SMD * AptResImsInforCalc) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + Days_) * (PorGMP / 100))
               Else
                   GMP = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + Days_ - (DiasIncapacidad + DiasAusentismo)) * (PorGCP / 100)
                   ExPIMSS_ = ((mTRABAJADOR.SueldoIntegrado * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + Days_) * (PorGMP / 100)))
               End If

               ' Only PROIV, PROCV and PIMSP are written, and PROCV receives the GMP value.
               oCONCEPTOS("PROIV").Total = IVP
               oCONCEPTOS("PROCV").Total = GMP

               ' PIMSP is the sum of all eight parts. Any rate missing from the tables stays 0 and
               ' adds nothing.
               oCONCEPTOS("PIMSP").Total = (CFP + CPP + PDP + CDP + primatrabajo + IVP + GCP + GMP)

           Catch ex As Exception
               MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
           End Try
       End Function

   End Class
