' Payroll concept formulas for one worker in one period. Every method reads and writes entries of
' the shared concept collection, keyed by short codes such as "DVIG", "DVAC", "DAUS" or "TOTA", so
' results pass between methods only through that collection. Absence counters count rows in global
' DataTables filtered by worker key, date window and absence type; day counters derive worked
' days; the provision methods multiply integrated or daily salary by those day counts. Call order
' matters: DVIG subtracts the DVAC and DPXP totals, DAUS and DINCAP then reduce DVIG, and concept
' 49 and the provisions read the finished day totals. Every method catches its own exceptions and
' shows a message box instead of propagating, so writes made before a failure stay in the
' collection.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CORE
Imports LORVAVEX.ESPIRIT.MOD_APP
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.SERVICIOS


Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO

    '--------------------------------------------------------------------------------
    '	Fecha: 01-Diciembre-2004
    '	Descripcion: Redondeo exclusivo para sueldo neto.
    '--------------------------------------------------------------------------------
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mREDONDEO As Double
        Dim mTotalNom As Double
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            ' The local is the same collection object as the argument, so every assignment below
            ' changes the caller's concepts.
            lCONCEPTOS = mCONCEPTOS
            'Si el pago es en efectivo, realiza el redondeo
            If UCase(mTRABAJADOR.TipoPago.Trim) <> "EFECTIVO" Then Exit Function
            ' Math.Round with no digits rounds to the nearest whole unit and sends exact halves to
            ' the even number. For example, 1234.30 becomes 1234 and 1234.50 also becomes 1234.
            mTotalNom = Math.Round(lCONCEPTOS("TOTA").Total)
            ' The remainder keeps its sign. For 1234.30 it is 0.30, and for 1234.56, which rounds
            ' to 1235, it is -0.44.
            mREDONDEO = lCONCEPTOS("TOTA").Total - mTotalNom
            ' Rounding to two decimals removes floating-point noise from the subtraction, so REDO
            ' holds a clean cent amount.
            mREDONDEO = Math.Round(mREDONDEO, 2)
            lCONCEPTOS("REDO").Total = mREDONDEO
            ' TOTA is overwritten only after REDO has been taken from its old value. Swapping
            ' these steps would make the remainder zero. The remainder is then added to DEDU, so a
            ' negative remainder lowers deductions.
            lCONCEPTOS("TOTA").Total = mTotalNom
            'Deducciones
            lCONCEPTOS("DEDU").Total += lCONCEPTOS("REDO").Total

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_" & " : " & ex.Message)
        End Try

    End Function

    'Concepto que genera ausentismos de Faltas Injustificadas (F)
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer
        'Objetos para el concepto
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        'Objetos para los ausentismos
        Dim lPERIODO As CLS_PERIODO
        Dim lFECHA_INICIOS As Date
        Dim lFECHA_FINS As Date
        Dim rwsAUSENTISMOS() As DataRow
        Dim strFILTROS As String
        Dim lTRABAJADOR As CLS_TRABAJADORc

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO

            i = 0

            ' A captured value overrides the calculation. Cap1 is copied to Total and no rows are
            ' counted.
            If lCONCEPTOS("DIASF").Capturado = True Then
                lCONCEPTOS("DIASF").Total = lCONCEPTOS("DIASF").Cap1
                Exit Function
            End If

            ' TipoCorteAusentismo "A" selects the period's cut-off dates as the counting window.
            ' Any other value uses the period's start and end dates.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFECHA_INICIOS = lPERIODO.FechaCorteInicial
                lFECHA_FINS = lPERIODO.FechaCorteFinal
            Else
                lFECHA_INICIOS = lPERIODO.FechaInicial
                lFECHA_FINS = lPERIODO.FechaFinal
            End If

            ' If the worker's last movement falls inside the window, counting starts from that
            ' date, so absences recorded before it are ignored.
            If lTRABAJADOR.FechaUltimoMov >= lFECHA_INICIOS And lTRABAJADOR.FechaUltimoMov <= lFECHA_FINS Then
                lFECHA_INICIOS = lTRABAJADOR.FechaUltimoMov
            End If


            ' The filter is a DataTable.Select expression: worker key, an inclusive date range
            ' written as dd/MM/yyyy literals, and absence type "F".
            strFILTROS = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " & _
                        "(fha194>='" & Format(lFECHA_INICIOS, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINS, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='F')"


            ' Unjustified absences come from gdtFALTAS, while the paternity and late-arrival
            ' counters read gdtAUSENTISMOSc.
            rwsAUSENTISMOS = gdtFALTAS.Select(strFILTROS)
            ' The count is the number of matching rows. No rows gives 0.
            i = rwsAUSENTISMOS.Length

            ' For payroll type "1" the count is capped at six. For example, 8 matching rows yield
            ' 6, while other payroll types keep 8.
            If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then
                i = 6
            End If

            ' Cap1 and Total both receive the count, so a later call sees Cap1 filled but still
            ' recounts unless Capturado is set.
            lCONCEPTOS("DIASF").Cap1 = i
            lCONCEPTOS("DIASF").Total = i

        Catch ex As Exception

            MessageBox.Show("c_DIASF_DiasFaltaInjustificada" & " : " & ex.Message)
        End Try

    End Function


    'Dias de permiso de paternidad
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer
        'Objetos para el concepto
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        'Objetos para los ausentismos
        Dim lPERIODO As CLS_PERIODO
        Dim lFECHA_INICIOS As Date
        Dim lFECHA_FINS As Date
        Dim rwsAUSENTISMOS() As DataRow
        Dim strFILTROS As String
        Dim lTRABAJADOR As CLS_TRABAJADORc

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO

            i = 0

            ' A captured paternity value is used as-is and no rows are counted.
            If lCONCEPTOS("DPXP").Capturado = True Then
                lCONCEPTOS("DPXP").Total = lCONCEPTOS("DPXP").Cap1
                Exit Function
            End If

            ' The window is chosen the same way as for unjustified absences: cut-off dates when
            ' the parameter is "A", otherwise the period dates, with the start moved to the last
            ' movement date if it falls inside.
            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFECHA_INICIOS = lPERIODO.FechaCorteInicial
                lFECHA_FINS = lPERIODO.FechaCorteFinal
            Else
                lFECHA_INICIOS = lPERIODO.FechaInicial
                lFECHA_FINS = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFECHA_INICIOS And lTRABAJADOR.FechaUltimoMov <= lFECHA_FINS Then
                lFECHA_INICIOS = lTRABAJADOR.FechaUltimoMov
            End If


            ' This filter selects rows of type "PP". Unlike unjustified absences, the count has no
            ' cap.
            strFILTROS = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " & _
                        "(fha194>='" & Format(lFECHA_INICIOS, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINS, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='PP')"


            rwsAUSENTISMOS = gdtAUSENTISMOSc.Select(strFILTROS)
            i = rwsAUSENTISMOS.Length

            ' DPXP.Total is subtracted from worked days in c_DVIG_DiasTrabajados, so this method
            ' must run before that one.
            lCONCEPTOS("DPXP").Cap1 = i
            lCONCEPTOS("DPXP").Total = i


        Catch ex As Exception

            MessageBox.Show("c_DPXP_DiasPermisoPaternidad" & " : " & ex.Message)
        End Try
    End Function


    'Concepto que obtiene el número ausentismos tipo "R" (Retardos)
    Public Overridable Function c_RETA_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS      'Objetos para el concepto
        Dim lPERIODO As CLS_PERIODO                     'Objetos para los ausentismos
        Dim lFECHA_INICIOS As Date
        Dim lFECHA_FINS As Date
        Dim rwsAUSENTISMOS() As DataRow
        Dim strFILTROS As String
        Dim lTRABAJADOR As CLS_TRABAJADORc

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO

            i = 0

            ' A captured late-arrival count overrides the row count.
            If lCONCEPTOS("RETA").Capturado = True Then
                lCONCEPTOS("RETA").Total = lCONCEPTOS("RETA").Cap1
                Exit Function
            End If

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                lFECHA_INICIOS = lPERIODO.FechaCorteInicial
                lFECHA_FINS = lPERIODO.FechaCorteFinal
            Else
                lFECHA_INICIOS = lPERIODO.FechaInicial
                lFECHA_FINS = lPERIODO.FechaFinal
            End If

            If lTRABAJADOR.FechaUltimoMov >= lFECHA_INICIOS And lTRABAJADOR.FechaUltimoMov <= lFECHA_FINS Then
                lFECHA_INICIOS = lTRABAJADOR.FechaUltimoMov
            End If

            ' This filter selects type "R" rows in the same date window as the other absence
            ' counters.
            strFILTROS = "(cve146='" & lTRABAJADOR.Clave.Trim & "') and " & _
                        "(fha194>='" & Format(lFECHA_INICIOS, "dd/MM/yyyy") & "' and fha194<='" & Format(lFECHA_FINS, "dd/MM/yyyy") & "') and " & _
                        "(tipo ='R')"


            rwsAUSENTISMOS = gdtAUSENTISMOSc.Select(strFILTROS)
            i = rwsAUSENTISMOS.Length


            ' Each matching row counts as one late arrival. Cap1 and Total both store the count.
            lCONCEPTOS("RETA").Cap1 = i
            lCONCEPTOS("RETA").Total = i

        Catch ex As Exception

            MessageBox.Show("c_RETA_Retardos" & " : " & ex.Message)
        End Try
    End Function

    '49 PREVISION SOCIAL
    'Sueldo grabable = 49 - SE (Salario exento)
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDiasLaborados As Integer
        Dim mSMM25 As Double
        Dim mEXENTO As Double
        Dim mSuMDL As Double
        Dim lPERIODO As CLS_PERIODO
        Dim lTRABAJADOR As CLS_TRABAJADORc


        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS


            ' The day count is the sum of the DVIG, DVAC and DPEND totals. It is stored in an
            ' Integer, so a fractional sum is rounded on assignment.
            mDiasLaborados = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total
            ' This is the worker's daily minimum salary. The exempt ceiling is that salary times
            ' the day count.
            mSMM25 = MOD_FUNCIONES.GetSalarioMinimo_(lTRABAJADOR, lPERIODO)
            mSuMDL = mSMM25 * mDiasLaborados
            ' Truncation drops the cents. For example, 100.50 × 15 days = 1507.50 becomes 1507.
            mSuMDL = Decimal.Truncate(mSuMDL)

            Dim Conceptos
            ' Each concept code listed in ConceptosPrevisionSocial adds its Total into concept 49.
            ' The sum is added to whatever 49 already holds, so 49 must start at zero for one
            ' call.
            For Each Conceptos In gPARAMS02.ConceptosPrevisionSocial
                lCONCEPTOS("49").Total += lCONCEPTOS.Item(Conceptos).Total
            Next
            'Concepto Exento en 49
            mEXENTO = IIf(lCONCEPTOS("49").Total <= mSuMDL, lCONCEPTOS("49").Total, mSuMDL)
            ' The exempt part is the smaller of the 49 total and the ceiling. With 49 = 2000 and a
            ' ceiling of 1507, the exempt part is 1507 and 493 goes to PGR1; with 49 = 1000, all
            ' of it is exempt and PGR1 gains 0.
            lCONCEPTOS("EX49").Total = mEXENTO
            ' EXEN and PGR1 accumulate across concepts, so they are added to here rather than
            ' assigned.
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX49").Total

            'Concepto Gravable en PG49
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("49").Total - lCONCEPTOS("EX49").Total
            ' Concept 49 also keeps its own exempt and taxable split, which always adds back to
            ' its Total.
            lCONCEPTOS("49").Exento = mEXENTO
            lCONCEPTOS("49").Gravado = lCONCEPTOS("49").Total - lCONCEPTOS("49").Exento

        Catch ex As Exception

            MessageBox.Show("c_49_PREVISION_SOCIAL_" & " : " & ex.Message)
        End Try

    End Function


    'Concepto que realiza el cálculo de los días de vacaciones
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim dblVACACIONES As Integer
        Dim NUMDIAS As Integer = 0

        Try

            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS


            ' When DVAC is captured, a Cap1 of zero leaves the existing Total unchanged instead of
            ' setting it to zero.
            If lCONCEPTOS("DVAC").Capturado = True Then
                If lCONCEPTOS("DVAC").Cap1 <> 0 Then
                    lCONCEPTOS("DVAC").Total = lCONCEPTOS("DVAC").Cap1
                End If

            Else
                ' Otherwise the worker's vacation days are used only when positive, and zero or
                ' negative keeps the current Total.
                dblVACACIONES = lTRABAJADOR.DiasVacaciones
                If dblVACACIONES > 0 Then
                    lCONCEPTOS("DVAC").Total = dblVACACIONES
                End If
            End If

        Catch ex As Exception

            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function


    '--------------------------------------------------------------------------------
    '	Fecha: 07 - Julio - 2003
    '	Descripcion: Obtener los Dias Vigentes 
    '--------------------------------------------------------------------------------
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPERIODO As CLS_PERIODO
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim NUMDIAS As Integer = 0

        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            '0. No debe de ser capturado, '1. Parametro general de aplicación.' 
            If lCONCEPTOS("DVIG").Cap1 <> 0 Or lCONCEPTOS("DVIG").Capturado = True Then
                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DVIG").Cap1
            Else
                ' A captured concept "50" fixes worked days at 15, whatever the worker's actual
                ' days.
                If lCONCEPTOS("50").Capturado = True Then
                    lCONCEPTOS("DVIG").Total = 15
                Else
                    ' Every branch under PagoConfianza assigns the same expression, so the result
                    ' does not depend on worker type, month end or day counts. For example, 15
                    ' days worked, 3 vacation days and 0 paternity days give DVIG = 12.
                    If gPARAMS02.PagoConfianza = True Then
                        'Este bloque de codigo es solo para quince dias para cofianza y Gral. solo cuando es de 0 a 15 dias
                        If (lTRABAJADOR.TipoTrabajador.Trim = "CA" Or lTRABAJADOR.TipoTrabajador.Trim = "CAA") And lPERIODO.IsMesFin = True Then
                            If lPERIODO.Dias >= 15 And lTRABAJADOR.DiasTrabajados > 15 Then
                                'Se modifican días trabajados para cálculos contables
                                lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total - lCONCEPTOS("DPXP").Total
                            Else
                                lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total - lCONCEPTOS("DPXP").Total
                            End If
                        Else
                            lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total - lCONCEPTOS("DPXP").Total
                        End If
                    Else
                        lCONCEPTOS("DVIG").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total - lCONCEPTOS("DPXP").Total
                    End If
                End If
            End If

            ' The floor at zero covers vacation or paternity days exceeding worked days. For
            ' example, 5 − 7 = −2 becomes 0.
            If lCONCEPTOS("DVIG").Total < 0 Then lCONCEPTOS("DVIG").Total = 0


        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    '--------------------------------------------------------------------------------
    '	Fecha: 08-Diciembre-2004
    '	Descripcion: Concepto que me regresa los días de ausentismo
    '--------------------------------------------------------------------------------
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lTRABAJADOR As CLS_TRABAJADORc

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            'Se ocupa dias Ausentismos
            If lCONCEPTOS("DAUS").Cap1 <> 0 Or lCONCEPTOS("DAUS").Capturado = True Then
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DAUS").Cap1 + lTRABAJADOR.DiasAusentismo
                ' This subtraction needs DVIG to be computed already. DVIG's zero floor is not
                ' applied again here, so DVIG can go below zero.
                lCONCEPTOS("DVIG").Total -= lCONCEPTOS("DAUS").Cap1
            Else
                ' Without a capture, absences come only from the worker, and DVIG is not reduced.
                lCONCEPTOS("DAUS").Total = lTRABAJADOR.DiasAusentismo
            End If


        Catch ex As Exception

            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function


    '--------------------------------------------------------------------------------
    '	Fecha: 08-Diciembre-2004
    '	Descripcion: Concepto que me regresa los días de descanso
    '--------------------------------------------------------------------------------
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try
            lCONCEPTOS = mCONCEPTOS
            ' Rest days are copied from the worker on every call, with no capture override.
            lCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception


            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------------------------------
    '	Fecha: 08-Diciembre-2004
    '	Descripcion: Concepto que me regresa los días de Incapacidad.
    '--------------------------------------------------------------------------------
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            lCONCEPTOS = mCONCEPTOS

            ' A captured incapacity value replaces the worker's days and is subtracted from DVIG,
            ' so this method must run after the DVIG calculation.
            If lCONCEPTOS("DINCAP").Cap1 <> 0 Or lCONCEPTOS("DINCAP").Capturado = True Then
                lCONCEPTOS("DINCAP").Total = lCONCEPTOS("DINCAP").Cap1
                lCONCEPTOS("DVIG").Total = lCONCEPTOS("DVIG").Total - lCONCEPTOS("DINCAP").Cap1
            Else
                ' Without a capture, the worker's incapacity days are stored and DVIG is left as
                ' is.
                lCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------------------------------
    '	Descripcion: Prvision de IMSS.
    '--------------------------------------------------------------------------------
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mCUOTAFIJAP As Double
        Dim mCUOTAPCP As Double
        Dim mGASTOSPMP As Double
        Dim mCREDITOPMP As Double
        Dim mAPINFP As Double
        Dim mRIESGOPMP As Double
        Dim mINVDEPP As Double
        Dim mGUARDERIAP As Double
        Dim mIVST As Double
        Dim mCIVP As Double
        Dim mRETIROP As Double
        'Variables de calculo
        Dim mINTENER As Integer
        Dim mINCAP As Integer
        Dim mMINIMO As Double
        Dim mTOPE As Double
        Dim mTOPE3 As Double
        Dim rwsPORCIMSS() As DataRow
        Dim rwPORCIMSS As DataRow
        Dim lPERIODO As CLS_PERIODO
        Dim mRT As Double

        Try
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS
            ' Both caps are multiples of the general minimum salary: 25 times for the upper cap
            ' and 3 times for the excess-fee threshold.
            mMINIMO = gPARAMS02.SalarioMinimoDf
            mTOPE = mMINIMO * 25
            mTOPE3 = mMINIMO * 3
            'LLenado de porcentajes
            rwsPORCIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rwsPORCIMSS.Length > 0 Then
                rwPORCIMSS = rwsPORCIMSS(0)
                ' These variables first hold percentages and are overwritten with amounts below,
                ' so each formula reads its rate before reassigning the same variable.
                mCUOTAFIJAP = rwPORCIMSS("cfp")
                mCUOTAPCP = rwPORCIMSS("cpp")
                mCIVP = rwPORCIMSS("pdp")
                mGASTOSPMP = rwPORCIMSS("crpp")
                mIVST = rwPORCIMSS("ivp")
                mGUARDERIAP = rwPORCIMSS("guard")
                mINVDEPP = rwPORCIMSS("ivst")
                ' Three rate columns may be null and then count as 0. The other columns are read
                ' directly.
                mRETIROP = IIf(Not IsDBNull(rwPORCIMSS("retiro")), rwPORCIMSS("retiro"), 0)
                mCREDITOPMP = IIf(Not IsDBNull(rwPORCIMSS("cvp")), rwPORCIMSS("cvp"), 0)
                mAPINFP = IIf(Not IsDBNull(rwPORCIMSS("APINF")), rwPORCIMSS("APINF"), 0)
            End If
            ' CInt rounds fractional day totals. Absence days reduce only the components that
            ' subtract mINTENER.
            mINTENER = CInt(lCONCEPTOS("DAUS").Total)
            mINCAP = CInt(lCONCEPTOS("DINCAP").Total)

            'LLenado para Riesgo de trabajo
            rwsPORCIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rwsPORCIMSS.Length > 0 Then
                rwPORCIMSS = rwsPORCIMSS(0)
                mRT = rwPORCIMSS("RIESGO_TRABAJO")
            Else
                mRT = 0
            End If

            'Cálculos IMSS.
            'CUOTAFIJAP
            mCUOTAFIJAP = (mMINIMO * (lPERIODO.Dias - mINCAP)) * (mCUOTAFIJAP / 100)
            'CUOTAPCP
            If mTRABAJADOR.SueldoIntegrado > mTOPE3 Then
                ' Only the part of integrated salary above three minimums is charged. For example,
                ' minimum 100, salary 400, 15 days and 1.1% give (400 − 300) × 15 × 0.011 = 16.5.
                mCUOTAPCP = ((mTRABAJADOR.SueldoIntegrado - mTOPE3) * (lPERIODO.Dias - mINCAP)) * (mCUOTAPCP / 100)
            Else
                mCUOTAPCP = 0
            End If
            'CIVP
            mCIVP = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - mINCAP)) * (mCIVP / 100)
            'GASTOSPMP
            mGASTOSPMP = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - mINCAP)) * (mGASTOSPMP / 100)
            'RIESGOPMP
            mRIESGOPMP = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - (mINCAP + mINTENER))) * (mRT / 100)
            'IVP
            If mTRABAJADOR.SueldoIntegrado >= mTOPE Then
                ' At or above the 25-minimum cap, the base is the minimum times the "ivst" column
                ' value instead of the worker's salary. Days subtract both incapacity and absence.
                mIVST = (mMINIMO * mINVDEPP) * (lPERIODO.Dias - (mINCAP + mINTENER)) * (mIVST / 100)
            Else
                mIVST = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - (mINCAP + mINTENER))) * (mIVST / 100)
            End If
            'GUARDERIAP
            mGUARDERIAP = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - (mINCAP + mINTENER))) * (mGUARDERIAP / 100)
            'CREDITOPMP
            If mTRABAJADOR.SueldoIntegrado >= mTOPE Then
                mCREDITOPMP = (mMINIMO * mINVDEPP) * (lPERIODO.Dias - (mINCAP + mINTENER)) * (mCREDITOPMP / 100)
                ' This base uses the DVIG, DVAC and DPEND day totals instead of period days, so it
                ' depends on the day concepts being computed first.
                mAPINFP = (mMINIMO * mINVDEPP) * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * (mAPINFP / 100)
            Else
                mCREDITOPMP = (mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias - (mINCAP + mINTENER))) * (mCREDITOPMP / 100)
                mAPINFP = (mTRABAJADOR.SueldoIntegrado * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total)) * (mAPINFP / 100)
            End If

            'llenado de conceptos
            lCONCEPTOS("PROIV").Total = mIVST
            ' The IV and CV amounts are also stored in their own concepts, and PIMSP sums eight
            ' components.
            lCONCEPTOS("PROCV").Total = mCREDITOPMP

            'CONCEPTO PIMSP
            lCONCEPTOS("PIMSP").Total = mCUOTAFIJAP + mCUOTAPCP + mCIVP + mGASTOSPMP + mRIESGOPMP + mIVST + mGUARDERIAP + mCREDITOPMP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------------------------------
    '	Descripcion:  Provision de INFONAVIT 
    '--------------------------------------------------------------------------------
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mFALTAS As Integer


        Try
            lCONCEPTOS = mCONCEPTOS

            ' Only absence days are removed from the period. Incapacity days are not subtracted
            ' here.
            mFALTAS = CInt(lCONCEPTOS("DAUS").Total)

            ' For example, integrated salary 400, 15 period days and 1 absence give 400 × 14 ×
            ' 0.05 = 280.
            lCONCEPTOS("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mFALTAS)) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------------------------------
    '	Determinar la antiguedad del empleado para encontrar el factor.
    '--------------------------------------------------------------------------------
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mANTIGUEDAD As Integer
        Dim mDIASA As Integer
        Dim mCALCULOAGUI As Double
        Dim rwsTIPOSINTEGRACION() As DataRow

        Try
            lCONCEPTOS = mCONCEPTOS

            ' Seniority counts full years completed by the period's end, plus one.
            ' Someone hired in December with a period ending the next January gets 1.
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The factor row is matched by worker type and seniority. With no match, the days stay
            ' 0 and the provision below stays 0.
            rwsTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")


            If rwsTIPOSINTEGRACION.Length > 0 Then
                mDIASA = rwsTIPOSINTEGRACION(0)("dias_aguinaldo")
            End If

            'CALCULO 
            If rwsTIPOSINTEGRACION.Length > 0 Then
                'agregado pendientes
                mCALCULOAGUI = (mDIASA / 365) * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' The provision is the annual bonus days prorated over 365 and applied to paid days.
            ' For example, 15 bonus days, 15 paid days and a daily salary of 300 give 15/365 × 15
            ' × 300 ≈ 184.93. With no factor row, PROAG is set to 0.
            lCONCEPTOS("PROAG").Total = mCALCULOAGUI

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try


    End Function

    '--------------------------------------------------------------------------------
    '	Determinar la antiguedad del empleado para encontrar el factor.
    '--------------------------------------------------------------------------------
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mANTIGUEDAD As Integer
        Dim mDIASA As Integer
        Dim mCALCULOAGUI As Double
        Dim rwsTIPOSINTEGRACION() As DataRow

        Try
            lCONCEPTOS = mCONCEPTOS

            ' Seniority and the factor lookup match the PROAG calculation, so AGUI and PROAG get
            ' identical amounts for the same inputs.
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rwsTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")


            If rwsTIPOSINTEGRACION.Length > 0 Then
                mDIASA = rwsTIPOSINTEGRACION(0)("dias_aguinaldo")
            End If

            'CALCULO 
            If rwsTIPOSINTEGRACION.Length > 0 Then
                'agregado pendientes
                mCALCULOAGUI = (mDIASA / 365) * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' The only difference from PROAG is the target concept, AGUI. With no factor row, AGUI
            ' is set to 0.
            lCONCEPTOS("AGUI").Total = mCALCULOAGUI

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try


    End Function


    '--------------------------------------------------------------------------------
    '	Determinar la antiguedad del empleado para encontrar el factor.
    '--------------------------------------------------------------------------------
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mANTIGUEDAD As Integer
        Dim mDIASVACACIONES As Integer
        Dim mCALCULOAGUI As Double
        Dim rwsTIPOSINTEGRACION() As DataRow

        Try
            lCONCEPTOS = mCONCEPTOS


            ' Seniority is computed as for the bonus provisions, but this lookup reads the
            ' dias_vacaciones column.
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rwsTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")

            If rwsTIPOSINTEGRACION.Length > 0 Then
                mDIASVACACIONES = rwsTIPOSINTEGRACION(0)("dias_vacaciones")
            End If

            If rwsTIPOSINTEGRACION.Length > 0 Then
                ' For example, 12 vacation days, 15 paid days and a daily salary of 300 give
                ' 12/365 × 15 × 300 ≈ 147.95.
                mCALCULOAGUI = (mDIASVACACIONES / 365) * (lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' With no matching factor row, PVAC is set to 0.
            lCONCEPTOS("PVAC").Total = mCALCULOAGUI


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

End Class
