' Fills a worker's payroll concepts for one period by writing day counts and tax bases into the
' concept collection's Total, and sometimes Cap1. The functions return no value, so the collection
' is the only output. Each day-count function first checks Capturado and, if it is set, copies
' Cap1. Otherwise it either counts matching rows in an absence or vacation DataTable or adds up
' totals of other concepts. Call order matters: DVIG and DNOM read DVAC, DIASC and the other
' absence totals, SEPD reads DNOM or DVIG, 49 must come before EXEN, and EXEN before the
' deductible split. Global switches in gPARAMS02 pick between modes, and every error is caught and
' shown in a message box.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.math
Imports CLASES_ADMINSAT.V4
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODULE_SQL
#End Region

Partial Public Class CLS_PELRIRIO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's own absence rows of type PE dated from the period's start to its end,
    ''' both ends included, one row being one day. When GetAusentismos returns Nothing the total
    ''' stays 0, and the extra collection parameters are not read.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(
    mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mANUALES As CLS_COLLECTION_CONCEPTOS,
    mSALDOS As CLS_SALDOS_COLLECTION,
    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim dts() As DataRow
            Dim dtA As DataTable
            Dim filtro As String
            Dim d As Integer = 0

            ' A manually captured value wins: Cap1 is copied to Total and no lookup is made, the
            ' same rule every concept function here follows.
            If C("DPE").Capturado = True Then
                C("DPE").Total = C("DPE").Cap1
            Else
                dtA = T.GetAusentismos()
                If Not dtA Is Nothing Then
                    ' DataTable.Select needs date literals wrapped in # and written month first,
                    ' so the filter compares real dates. For example, three PE rows inside the
                    ' period give a total of 3.
                    filtro = "(fecha_ausentismo>=#" & Format(P.FechaInicial, "MM/dd/yyyy") & "#) AND " _
                             + "(fecha_ausentismo<=#" & Format(P.FechaFinal, "MM/dd/yyyy") & "#) AND " _
                             + "(tipo_ausentismo IN ('PE'))"
                    dts = dtA.Select(filtro)
                    d = dts.Length
                End If
                C("DPE").Total = d
            End If

        Catch ex As Exception
            ' The exception is shown and swallowed, so the concept keeps whatever Total it had
            ' when the failure happened and the calculation goes on.
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type C rows for the worker in the shared table gdtAUSENTISMOSc. This only happens
    ''' when PagoVigencia is "NO"; in any other mode, if the concept isn't captured, Total is left
    ''' as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim dts() As DataRow
            Dim filtro As String
            Dim dias As Integer = 0

            If C("DIASC").Capturado = True Then
                C("DIASC").Total = C("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim CI, CF As Date
                    ' With TipoCorteAusentismo "A" the window is the period's cut dates; any other
                    ' value uses the period's normal start and end.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        CI = P.FechaCorteInicial : CF = P.FechaCorteFinal
                    Else
                        CI = P.FechaInicial : CF = P.FechaFinal 'periodo normal
                    End If
                    'REVISAR ALTAS
                    If T.FechaUltimoMov >= CI And T.FechaUltimoMov <= CF Then CI = T.FechaUltimoMov

                    ' If the worker's last movement date falls inside the window, the window
                    ' starts on that date instead. For a window from the 1st to the 15th and a
                    ' movement on the 10th, only rows from the 10th to the 15th count. The dates
                    ' go in as quoted dd/MM/yyyy strings, so how they compare depends on the type
                    ' of column fha194.
                    filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(CI, "dd/MM/yyyy") & "' and fha194<='" & Format(CF, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' gdtAUSENTISMOSc is a global table and must be loaded before this runs; every
                    ' row that matches adds one day.
                    dts = gdtAUSENTISMOSc.Select(filtro)
                    dias = dts.Length
                    C("DIASC").Total = dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as the DIASC count, with the same mode check, window and movement-date
    ''' start, but counts rows of type D into DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim dts() As DataRow
            Dim filtro As String
            Dim dias As Integer = 0

            If C("DDESC").Capturado = True Then
                C("DDESC").Total = C("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim CI, CF As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        CI = P.FechaCorteInicial : CF = P.FechaCorteFinal
                    Else
                        CI = P.FechaInicial : CF = P.FechaFinal 'periodo normal
                    End If
                    'REVISAR ALTAS
                    If T.FechaUltimoMov >= CI And T.FechaUltimoMov <= CF Then CI = T.FechaUltimoMov

                    filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(CI, "dd/MM/yyyy") & "' and fha194<='" & Format(CF, "dd/MM/yyyy") & "') and (tipo ='D')"
                    dts = gdtAUSENTISMOSc.Select(filtro)
                    dias = dts.Length
                    C("DDESC").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as the DIASC count but counts rows of type X into DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim dts() As DataRow
            Dim filtro As String
            Dim dias As Integer = 0

            If C("DIASX").Capturado = True Then
                C("DIASX").Total = C("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim CI, CF As Date
                    ' In a one-line If, every statement after Else belongs to the Else branch, so
                    ' this line chooses the window exactly as the block form above does.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then CI = P.FechaCorteInicial : CF = P.FechaCorteFinal Else CI = P.FechaInicial : CF = P.FechaFinal 'periodo normal

                    'REVISAR ALTAS
                    If T.FechaUltimoMov >= CI And T.FechaUltimoMov <= CF Then CI = T.FechaUltimoMov
                    filtro = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(CI, "dd/MM/yyyy") & "' and fha194<='" & Format(CF, "dd/MM/yyyy") & "') and (tipo ='X')"
                    dts = gdtAUSENTISMOSc.Select(filtro)
                    dias = dts.Length
                    C("DIASX").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's V rows in gdtVACACIONES inside the window. Unlike the absence counts,
    ''' this runs whatever PagoVigencia is, and it takes its window from TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim dts() As DataRow
            Dim filtro As String
            Dim dias As Integer = 0


            If C("DVAC").Capturado = True Then
                C("DVAC").Total = C("DVAC").Cap1
            Else
                Dim CI, CF As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then CI = P.FechaCorteInicial : CF = P.FechaCorteFinal Else CI = P.FechaInicial : CF = P.FechaFinal 'periodo normal


                'REVISAR ALTAS
                If T.FechaUltimoMov >= CI And T.FechaUltimoMov <= CF Then CI = T.FechaUltimoMov

                filtro = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(CI, "dd/MM/yyyy") & "' and FECHA<='" & Format(CF, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                dts = gdtVACACIONES.Select(filtro)
                dias = dts.Length
                C("DVAC").Total = dias

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts every V row for the worker in gdtVACACIONESANTI, whatever its date, because the
    ''' filter has only the worker key and the type. The count goes into both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim dts() As DataRow
            Dim filtro As String
            Dim dias As Integer = 0
            If C("DVAA").Capturado = True Then
                C("DVAA").Total = C("DVAA").Cap1
            Else
                Dim CI, CF As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then CI = P.FechaCorteInicial : CF = P.FechaCorteFinal Else CI = P.FechaInicial : CF = P.FechaFinal 'periodo normal
                'REVISAR ALTAS
                If T.FechaUltimoMov >= CI And T.FechaUltimoMov <= CF Then CI = T.FechaUltimoMov
                filtro = "(CLAVE_TRABAJADOR = '" & T.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                dts = gdtVACACIONESANTI.Select(filtro)
                dias = dts.Length
                C("DVAA").Cap1 = dias
                C("DVAA").Total = dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes worked days minus vacation, paid-leave and DPXP days, so DVAC and DIASC must already
    ''' be computed. For example, 15 worked days, 2 vacation days and 1 paid-leave day give 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim aus1, aus2 As Double
            aus1 = 0 : aus2 = 0

            If C("DVIG").Capturado = True Then
                C("DVIG").Total = C("DVIG").Cap1
            Else
                aus1 = _
                C("DVAC").Total + _
                C("DIASC").Total + _
                C("DPXP").Total

                ' This second group of absences doesn't lower DVIG. It is only used for the 15-day
                ' rule below.
                aus2 = _
                C("DIASF").Total + _
                C("DIASO").Total + _
                C("DIASP").Total + _
                C("DIASR").Total + _
                C("DIASS").Total


                C("DVIG").Total = _
                T.DiasTrabajados - aus1

                ' In "NO" mode, for a period category starting with Q, a second-group sum of 15 or
                ' more sets DVIG to exactly 15. For example, a sum of 16 gives 15.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(P.Categoria, 1, 1) = "Q" And aus2 >= 15 Then
                        C("DVIG").Total = 15
                    End If
                End If

                ' The total never goes below zero, even when absences are more than the days
                ' worked.
                If C("DVIG").Total < 0 Then C("DVIG").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DNOM also overwrites DVIG's total. If DVIG was captured instead, DNOM copies
    ''' DVIG's total.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim au1, au2 As Double : au1 = 0 : au2 = 0

            Dim DiasDeNomina As Double = 0
            If C("DNOM").Capturado = True Then
                C("DNOM").Total = C("DNOM").Cap1
                C("DVIG").Total = C("DNOM").Cap1
            Else
                If C("DVIG").Capturado = True Then
                    C("DNOM").Total = C("DVIG").Total
                Else
                    ' In "SI" mode au1 and au2 are still zero here, so the result is worked days
                    ' minus vacation days plus SEPD's current total.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        C("DNOM").Total = T.DiasTrabajados - C("DVAC").Total
                        DiasDeNomina = C("DNOM").Total
                        C("DNOM").Total = DiasDeNomina - (au1 + au2) + C("SEPD").Total
                    Else

                        ' SEPD's total is added before any subtraction, so this relies on whatever
                        ' SEPD holds when DNOM runs. c_SEPD_SeptimoDia in turn reads DNOM, so
                        ' whichever of the two runs second sees the other's value.
                        DiasDeNomina = T.DiasTrabajados + C("SEPD").Total
                        au1 = C("DVAC").Total + C("DIASC").Total
                        au2 = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total


                        ' For example, 15 worked days plus SEPD 2.5, minus DVAC 2 and DIASC 1,
                        ' gives 14.5 before the absence group is taken away.
                        C("DNOM").Total = DiasDeNomina - (au1)
                        If C("DNOM").Total < 0 Then C("DNOM").Total = 0

                        ' Copies each absence total into its Cap1 so that DAUS.Cap1, built next,
                        ' equals the same totals.
                        C("DIASF").Cap1 = C("DIASF").Total
                        C("DINCAP").Cap1 = C("DINCAP").Total
                        C("DIASM").Cap1 = C("DIASM").Total
                        C("DIAST").Cap1 = C("DIAST").Total
                        C("DIASO").Cap1 = C("DIASO").Total
                        C("DIASP").Cap1 = C("DIASP").Total
                        C("DIASR").Cap1 = C("DIASR").Total
                        C("DIASS").Cap1 = C("DIASS").Total

                        ' DAUS is the sum of the eight absence concepts, once from Cap1 and then
                        ' again from Total. After the copies above, both sums give the same
                        ' number.
                        C("DAUS").Cap1 =
                        C("DINCAP").Cap1 +
                        C("DIASM").Cap1 +
                        C("DIAST").Cap1 +
                        C("DIASF").Cap1 +
                        C("DIASO").Cap1 +
                        C("DIASP").Cap1 +
                        C("DIASR").Cap1 +
                        C("DIASS").Cap1

                        C("DAUS").Total =
                        C("DINCAP").Total +
                        C("DIASM").Total +
                        C("DIAST").Total +
                        C("DIASF").Total +
                        C("DIASO").Total +
                        C("DIASP").Total +
                        C("DIASR").Total +
                        C("DIASS").Total

                        C("DAUS").Total =
                        C("DIASF").Total +
                        C("DINCAP").Total +
                        C("DIASM").Total +
                        C("DIAST").Total +
                        C("DIASO").Total +
                        C("DIASP").Total +
                        C("DIASR").Total +
                        C("DIASS").Total

                        ' Continuing the example, DIASF 1 and DINCAP 2 make DAUS 3, so DNOM
                        ' becomes 14.5 - 3 = 11.5.
                        C("DNOM").Total = C("DNOM").Total - C("DAUS").Total

                    End If

                End If
            End If

            ' This final floor at zero covers every branch, including captured values.
            If C("DNOM").Total < 0 Then C("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' In "NO" mode the total is DNOM divided by 6, otherwise DVIG divided by 6. For example, DNOM
    ''' 12 gives 2, and DNOM 15 gives 2.5. A period of exactly 7 days sets both Cap1 and Total to 0.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim sPD As Object
            Dim TopeAusentismos As Integer = 0

            If C("SEPD").Capturado = True Then
                C("SEPD").Total = C("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    sPD = C("DNOM").Total / 6
                Else
                    sPD = C("DVIG").Total / 6
                End If

                C("SEPD").Cap1 = sPD
                C("SEPD").Total = sPD
                If P.Dias = 7 Then
                    C("SEPD").Cap1 = 0
                    C("SEPD").Total = 0
                End If
            End If

            ' Rebuilds DAUS in "NO" mode even when SEPD was captured, using the same eight-concept
            ' sum as c_DNOM_DiasDeNomina.
            If gPARAMS02.PagoVigencia = "NO" Then
                C("DAUS").Total =
                C("DIASF").Total +
                C("DINCAP").Total +
                C("DIASM").Total +
                C("DIAST").Total +
                C("DIASO").Total +
                C("DIASP").Total +
                C("DIASR").Total +
                C("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes one sixth of DVAA's total, so DVAA must be computed first. For example, 6 early
    ''' vacation days give 1.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If C("SEPVA").Capturado = True Then
                C("SEPVA").Total = C("SEPVA").Cap1
            Else
                C("SEPVA").Total = C("DVAA").Total / 6
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of perception concepts (type P) whose key is in the ConceptosPrevisionSocial
    ''' list onto 49, then copies the result to EX49. Because it uses +=, any value 49 already holds
    ''' is kept and added to.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '1.- CONCEPTOS PARA CALCULO DE LA PREVISION SOCIAL.
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim D As CLS_CONCEPTO
            Dim x As String
            For Each D In mCONCEPTOS
                ' The key is matched between commas in ConceptosPrevisionSocial, so every
                ' entry in that list, the last one
                ' included, must end with a comma.
                x = "," & D.Clave.Trim & ","
                ' The list has its spaces removed and a comma added in front. InStr returns a
                ' position, or 0 when the key is missing, and And combines that with the type
                ' test. For example, "01, 05," becomes ",01,05," and key 05 matches ",05,".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), x) And D.TipoConcepto.Trim() = "P" Then
                    C("49").Total += D.Total
                End If
            Next
            'MARCAMOS EL CONCEPTO 49 (PREVISION SOCIAL) COMO EL EXENTO ESTA EXENTO
            C("EX49").Total = C("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up Exento for every perception with a nonzero total, plus concept 49 whatever its type,
    ''' so c_49_PREVISION_SOCIAL_ must run first. The result overwrites EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '2.- se calculan los exentos de nomina.
        Try
            Dim D As CLS_CONCEPTO

            Dim exn As Double
            exn = 0
            For Each D In mCONCEPTOS
                If (D.TipoConcepto.Trim() = "P" And D.Total <> 0) Or D.Clave.Trim() = "49" Then
                    exn = exn + D.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = exn
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage. For example, a factor of 30 on an EXEN of 1000
    ''' gives EXDED 300 and EXNDE 700. When the factor is 0, both are left as they were.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '3.-se procede hacer el calculo del exento deducible.
        Try
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then

                Dim factor, deducible, no_deducible As Double
                factor = gPARAMS02.FactorSubcidio / 100
                deducible = C("EXEN").Total * factor
                no_deducible = (C("EXEN").Total) - deducible
                C("EXDED").Total = deducible
                C("EXNDE").Total = no_deducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds each concept's Gravado into one of three buckets by its Reglamento value: 80 to PGR1,
    ''' 86 to PGR2 and 79 to PGR3. Any other value is ignored, and the three totals are overwritten,
    ''' not added to.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'EL PGR1 ESTABLECE CUAL ES EL MONTO MAXIMO GRAVADO SEGUN REGLA 80 DE LA RESOLUCION
        Try
            Dim D As CLS_CONCEPTO
            Dim t80, t86, t79 As Double
            t80 = 0
            t86 = 0
            t79 = 0
            For Each D In mCONCEPTOS
                Select Case D.Reglamento
                    Case 80
                        t80 += D.Gravado
                    Case 86
                        t86 += D.Gravado
                    Case 79
                        t79 += D.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = t80
            mCONCEPTOS("PGR2").Total = t86
            mCONCEPTOS("PGR3").Total = t79
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

End Class
