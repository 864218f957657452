' Counts absence, leave, disability and tardiness days for one worker in one payroll period and
' stores each count in that concept's entry in mCONCEPTOS. A concept marked as captured keeps its
' entered Cap1 as its Total. Otherwise the methods pick a date window from the period. They use
' the payment cut-off dates when the matching gPARAMS02 cut-off switch is "A", and the period's
' own start and end dates in any other case. They move the window start up to the worker's last
' movement date when that date falls inside the window. They then count matching rows in a shared
' global table with DataTable.Select. c_DAUS adds up five of these results, so those five must run
' before it in the same pass.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CIS
  Implements I_FORMULARIO

  ''' <summary>
  ''' Counts the worker's rows of tipo 'F' in gdtFALTAS within the window and writes the count to
  ''' DIASF. The function has no declared return type and never assigns one, so callers get Nothing;
  ''' the result is only in mCONCEPTOS.
  ''' </summary>
  Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          ' The innermost With is mPERIODO, so the dot-prefixed date names below are read from the
          ' period and not from the worker or the concepts.
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            ' A captured concept is not recalculated; its Total is set from Cap1 and the method
            ' stops before any table lookup or cap is applied.
            If mCONCEPTOS.Item("DIASF").Capturado Then
              mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
              Exit Function
            End If
            ' When PagoVigencia holds any value other than "NO", nothing is written, so DIASF
            ' keeps whatever Cap1 and Total it already had.
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              ' "A" selects the payment cut-off window; every other value, including an empty one,
              ' falls back to the period's start and end dates.
              If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              ' Only the start moves, and only when the last movement is inside the window.
              ' Example: window 01/03 to 15/03 with FechaUltimoMov 05/03 gives 05/03 to 15/03.
              ' FechaUltimoMov 20/02 or 20/03 leaves the window unchanged.
              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              ' Both bounds are inclusive, the worker key is trimmed before matching, and the
              ' dates are written into the filter text as dd/MM/yyyy.
              sl = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='F')"
              Drs = gdtFALTAS.Select(sl)
              ' The result is the number of matching rows, not a sum of any column; Select returns
              ' an empty array when nothing matches, which gives 0.
              Total = Drs.Length
              ' The cap applies only to payroll type "1" after trimming. Example: 8 matching rows
              ' give 6 for type "1" but stay 8 for type "2".
              If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                Total = 6
              End If
              ' Cap1 and Total are both set to the computed count so c_DAUS gets the same value
              ' from either field.
              mCONCEPTOS.Item("DIASF").Cap1 = Total
              mCONCEPTOS.Item("DIASF").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      ' Any exception is shown to the user and swallowed, so the run continues; if it happens
      ' after Cap1 is set, Total keeps its old value.
      MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Counts rows of tipo 'PP' in gdtAUSENTISMOSc. Unlike its neighbours it does not check
  ''' PagoVigencia, so it recalculates whenever the concept is not captured, and it applies no cap
  ''' for payroll type "1".
  ''' </summary>
  Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DPXP").Capturado Then
              mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
              Exit Function
            End If
            Dim FECHA_CORTE_INICIAL As Date
            Dim FECHA_CORTE_FINAL As Date
            ' Uses the absence cut-off switch, the same one the gdtFALTAS concepts use.
            If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
              FECHA_CORTE_INICIAL = .FechaCorteInicial
              FECHA_CORTE_FINAL = .FechaCorteFinal
            Else 'ejercicio fiscal
              FECHA_CORTE_INICIAL = .FechaInicial
              FECHA_CORTE_FINAL = .FechaFinal
            End If

            If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

            sl = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='PP')"
            ' This count comes from gdtAUSENTISMOSc, not gdtFALTAS, although the filter uses the
            ' same column names.
            Drs = gdtAUSENTISMOSc.Select(sl)
            Total = Drs.Length
            mCONCEPTOS.Item("DPXP").Cap1 = Total
            mCONCEPTOS.Item("DPXP").Total = Total
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Counts disability rows of tipo 'I' with clasificacion 'E' in gdtINCAPACIDADES and writes the
  ''' count to DINCAP. The flow matches c_DIASF, including the cap of 6 for payroll type "1".
  ''' </summary>
  Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DINCAP").Capturado Then
              mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
              Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              ' Disability concepts read TipoCorteIncapacidades instead of TipoCorteAusentismo, so
              ' their window can differ from the absence window within the same period.
              If gPARAMS02.TipoCorteIncapacidades = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              ' This table uses CLAVE_TRABAJADOR and FECHA rather than cve146 and fha194, and a
              ' row must match both tipo and clasificacion to be counted.
              sl = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
              Drs = gdtINCAPACIDADES.Select(sl)
              Total = Drs.Length
              If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                Total = 6
              End If
              mCONCEPTOS.Item("DINCAP").Cap1 = Total
              mCONCEPTOS.Item("DINCAP").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same flow as c_DINCAP_DiasIncapacidadEG, counting clasificacion 'M' rows into DIASM.
  ''' </summary>
  Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DIASM").Capturado Then
              mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
              Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              If gPARAMS02.TipoCorteIncapacidades = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              ' Only the clasificacion letter separates this count from DINCAP and DIAST, so one
              ' row is counted by at most one of the three.
              sl = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
              Drs = gdtINCAPACIDADES.Select(sl)
              Total = Drs.Length
              If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                Total = 6
              End If
              mCONCEPTOS.Item("DIASM").Cap1 = Total
              mCONCEPTOS.Item("DIASM").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same flow as c_DINCAP_DiasIncapacidadEG, counting clasificacion 'T' rows into DIAST.
  ''' </summary>
  Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DIAST").Capturado Then
              mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
              Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              If gPARAMS02.TipoCorteIncapacidades = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              sl = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
              Drs = gdtINCAPACIDADES.Select(sl)
              Total = Drs.Length
              ' Each disability concept is capped on its own, so a type "1" worker can reach 6 in
              ' each of DINCAP, DIASM and DIAST.
              If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                Total = 6
              End If
              mCONCEPTOS.Item("DIAST").Cap1 = Total
              mCONCEPTOS.Item("DIAST").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Counts gdtFALTAS rows of tipo 'O' into DIASO, using the absence window and the cap of 6 for
  ''' payroll type "1"; it is one of the five inputs to c_DAUS.
  ''' </summary>
  Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DIASO").Capturado Then
              mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
              Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              sl = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
              Drs = gdtFALTAS.Select(sl)
              Total = Drs.Length
              If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                Total = 6
              End If
              mCONCEPTOS.Item("DIASO").Cap1 = Total
              mCONCEPTOS.Item("DIASO").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Counts gdtFALTAS rows of tipo 'P' into DIASP with the same window and cap rules; it feeds
  ''' c_DAUS.
  ''' </summary>
  Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DIASP").Capturado Then
              mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
              Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              sl = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='P')"
              Drs = gdtFALTAS.Select(sl)
              Total = Drs.Length
              If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                Total = 6
              End If
              mCONCEPTOS.Item("DIASP").Cap1 = Total
              mCONCEPTOS.Item("DIASP").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Counts gdtFALTAS rows of tipo 'R' into DIASR with the same window and cap rules; it feeds
  ''' c_DAUS.
  ''' </summary>
  Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DIASR").Capturado Then
              mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
              Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              sl = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='R')"
              Drs = gdtFALTAS.Select(sl)
              Total = Drs.Length
              If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                Total = 6
              End If
              mCONCEPTOS.Item("DIASR").Cap1 = Total
              mCONCEPTOS.Item("DIASR").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Counts gdtFALTAS rows of tipo 'S' into DIASS with the same window and cap rules; it feeds
  ''' c_DAUS.
  ''' </summary>
  Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DIASS").Capturado Then
              mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
              Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              sl = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='S')"
              Drs = gdtFALTAS.Select(sl)
              Total = Drs.Length
              ' The cap is applied per concept and not to the combined total, so DAUS can exceed 6
              ' for a type "1" worker.
              If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Total > 6 Then
                Total = 6
              End If
              mCONCEPTOS.Item("DIASS").Cap1 = Total
              mCONCEPTOS.Item("DIASS").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Adds up the five gdtFALTAS concepts into DAUS. It has no Capturado check, so DAUS is
  ''' recomputed whenever PagoVigencia is "NO", and it reads whatever values the five concepts hold
  ''' when it runs.
  ''' </summary>
  Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              ' Example: DIASF 6, DIASO 0, DIASP 2, DIASR 1, DIASS 0 give DAUS 9. Each missing key
              ' in mCONCEPTOS raises an exception, which the Catch below reports and swallows.
              mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
              ' Total is summed separately from Cap1 because a captured concept gets its Total
              ' from Cap1 only when its own method runs.
              mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Counts gdtAUSENTISMOSc rows of tipo 'C' into DIASC with no cap for payroll type "1". It is not
  ''' one of the inputs that c_DAUS adds up.
  ''' </summary>
  Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim Total As Integer = 0
            Dim Drs As DataRow()
            Dim sl As String
            If mCONCEPTOS.Item("DIASC").Capturado Then
              mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
              Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
              Dim FECHA_CORTE_INICIAL As Date
              Dim FECHA_CORTE_FINAL As Date
              If gPARAMS02.TipoCorteAusentismo = "A" Then 'corte del pago (se cortan vacaciones para vigencia siguiente)
                FECHA_CORTE_INICIAL = .FechaCorteInicial
                FECHA_CORTE_FINAL = .FechaCorteFinal
              Else 'ejercicio fiscal
                FECHA_CORTE_INICIAL = .FechaInicial
                FECHA_CORTE_FINAL = .FechaFinal
              End If

              If mTRABAJADOR.FechaUltimoMov >= FECHA_CORTE_INICIAL And mTRABAJADOR.FechaUltimoMov <= FECHA_CORTE_FINAL Then FECHA_CORTE_INICIAL = mTRABAJADOR.FechaUltimoMov

              sl = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FECHA_CORTE_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_CORTE_FINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
              Drs = gdtAUSENTISMOSc.Select(sl)
              Total = Drs.Length
              ' Only Total is written here; Cap1 keeps its previous value, which the Capturado
              ' branch above copies into Total when the concept is captured.
              mCONCEPTOS.Item("DIASC").Total = Total
            End If
          End With
        End With
      End With
    Catch ex As Exception
      ' As in the other methods, a failure is reported in a message box and DIASC keeps its
      ' earlier Total.
      MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
    End Try
  End Function

End Class
