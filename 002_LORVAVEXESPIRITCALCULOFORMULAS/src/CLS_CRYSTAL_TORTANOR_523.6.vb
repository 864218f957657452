' Computes day counts for payroll concepts from absence, incapacity and permit records, and writes
' each result into the concept collection passed in instead of returning it, so every function
' here returns Nothing. Most functions follow one path. If the concept was entered by hand
' (Capturado), its Cap1 is copied into Total. Otherwise a date window is taken from the period,
' moved to start at the worker's last movement date when that date falls inside it, and the rows
' of a shared global table that match the worker key, the window and a record type are counted.
' Several functions do nothing unless the global setting PagoVigencia is "NO", some cap the count
' by period category or payroll type, and c_DAUS_DiasDeAusentismos reads other concepts' results,
' so it has to run after them.
Imports System.Math

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS

Partial Public Class CLS_CRYSTAL_TORTANOR_523
  Implements I_FORMULARIO

#Region "c_DPXP_DiasPermisoPaternidad"
  ''' <summary>
  ''' Counts type PP rows in gdtAUSENTISMOSc for the worker and stores the count in both Cap1 and
  ''' Total. Unlike most functions here, it runs whatever the value of PagoVigencia and applies no
  ''' ceiling.
  ''' </summary>
  Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                           As Object
    Try

      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      ' A hand-entered concept takes precedence: its Cap1 is used as the day count and the query
      ' is skipped, so Cap1 must already hold the entered value when this runs.
      If CONCEPTOS("DPXP").Capturado = True Then
        CONCEPTOS("DPXP").Total = CONCEPTOS("DPXP").Cap1
        Exit Function
      End If

      Dim strBusqueda As String
      Dim mInicial As Date
      Dim mFinal As Date
      Dim dtRenglones() As DataRow

      ' Setting "A" selects the period's cut-off dates; any other value, including an empty one,
      ' selects the calendar dates. Absence-type concepts read TipoCorteAusentismo and incapacity
      ' concepts read TipoCorteIncapacidades, so the two windows can differ within one period.
      If gPARAMS02.TipoCorteAusentismo = "A" Then
        mInicial = PERIODO.FechaCorteInicial
        mFinal = PERIODO.FechaCorteFinal
      Else
        mInicial = PERIODO.FechaInicial
        mFinal = PERIODO.FechaFinal
      End If

      ' When the last movement date lies inside the window, with both ends inclusive, counting
      ' starts on that date and earlier records are ignored. Example: for a window from day 1 to
      ' day 15, a last movement on day 10 gives a window from day 10 to day 15, while a last
      ' movement on day 20 leaves the start at day 1.
      If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
        mInicial = TRABAJADOR.FechaUltimoMov
      End If

      ' Filter for DataTable.Select: the worker key with surrounding spaces trimmed, fha194
      ' between the two bounds inclusive with the dates written as day/month/year text, and record
      ' type PP. Each matching row counts as one day.
      strBusqueda = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                              "fha194<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"

      dtRenglones = MOD_TABLAS.gdtAUSENTISMOSc.Select(strBusqueda)

      contador_registros = dtRenglones.Length

      ' A result of zero is still written, which replaces any value the concept held before.
      CONCEPTOS("DPXP").Cap1 = contador_registros
      CONCEPTOS("DPXP").Total = contador_registros

    Catch ex As Exception
      ' Any exception raised above is shown in a message box and swallowed. The caller sees a
      ' normal return with Nothing, and the concept keeps whatever had been written before the
      ' failure.
      MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DINCAP_DiasIncapacidadEG"
  Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                         As Object
    Try

      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DINCAP").Capturado = True Then
        CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
        Exit Function
      End If

      ' For any value other than "NO", nothing below runs and DINCAP keeps the Cap1 and Total it
      ' already had.
      If gPARAMS02.PagoVigencia = "NO" Then



        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteIncapacidades = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        strBusqueda = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "FECHA<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

        ' Reads gdtINCAPACIDADES, whose key and date columns are CLAVE_TRABAJADOR and FECHA rather
        ' than the cve146 and fha194 columns of the absence tables.
        dtRenglones = MOD_TABLAS.gdtINCAPACIDADES.Select(strBusqueda)

        contador_registros = dtRenglones.Length


        ' The ceiling depends on the first character of the period category. A category starting
        ' with S caps the count at 6, so 8 matching rows yield 6 and 4 rows stay 4.
        If (Mid(PERIODO.Categoria, 1, 1) = "S") And contador_registros > 6 Then
          contador_registros = 6
        End If

        ' A category starting with Q caps the count at 15, but only when the worker's
        ' CategoriaFactor is C and PagoConfianza is on; other Q workers keep the raw count, so 17
        ' rows stay 17. The S and Q tests cannot both hold, so at most one cap applies.
        If (Mid(PERIODO.Categoria, 1, 1) = "Q") And (TRABAJADOR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And contador_registros > 15 Then
          contador_registros = 15
        End If

        ' Cap1 is stored along with Total, so a later capture check or sum sees the capped count.
        CONCEPTOS("DINCAP").Cap1 = contador_registros
        CONCEPTOS("DINCAP").Total = contador_registros

      End If

    Catch ex As Exception
      MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DIASM_DiasIncapacidadMaternidad"
  ''' <summary>
  ''' Follows the same flow as c_DINCAP_DiasIncapacidadEG, with the same category-based ceilings,
  ''' but counts classification M.
  ''' </summary>
  Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                                As Object
    Try

      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DIASM").Capturado = True Then
        CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
        Exit Function
      End If

      If gPARAMS02.PagoVigencia = "NO" Then


        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteIncapacidades = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        ' This filter differs from the DINCAP filter only in the classification value, so a row is
        ' counted by at most one of the three incapacity concepts.
        strBusqueda = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "FECHA<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

        dtRenglones = MOD_TABLAS.gdtINCAPACIDADES.Select(strBusqueda)

        contador_registros = dtRenglones.Length

        If (Mid(PERIODO.Categoria, 1, 1) = "S") And contador_registros > 6 Then
          contador_registros = 6
        End If

        If (Mid(PERIODO.Categoria, 1, 1) = "Q") And (TRABAJADOR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And contador_registros > 15 Then
          contador_registros = 15
        End If

        CONCEPTOS("DIASM").Cap1 = contador_registros
        CONCEPTOS("DIASM").Total = contador_registros

      End If
    Catch ex As Exception
      MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DIAST_DiasIncapacidadRT"
  ''' <summary>
  ''' Follows the same flow again for classification T; each of the three incapacity counts is
  ''' capped on its own, not as a combined total.
  ''' </summary>
  Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                        As Object
    Try

      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DIAST").Capturado = True Then
        CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
        Exit Function
      End If

      If gPARAMS02.PagoVigencia = "NO" Then


        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteIncapacidades = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        strBusqueda = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "FECHA<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

        dtRenglones = MOD_TABLAS.gdtINCAPACIDADES.Select(strBusqueda)

        contador_registros = dtRenglones.Length

        If (Mid(PERIODO.Categoria, 1, 1) = "S") And contador_registros > 6 Then
          contador_registros = 6
        End If

        If (Mid(PERIODO.Categoria, 1, 1) = "Q") And (TRABAJADOR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And contador_registros > 15 Then
          contador_registros = 15
        End If

        CONCEPTOS("DIAST").Cap1 = contador_registros
        CONCEPTOS("DIAST").Total = contador_registros

      End If

    Catch ex As Exception
      MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DIASO_DiasPermisoSolidario"
  ''' <summary>
  ''' Counts type O rows in gdtFALTAS, gated on PagoVigencia and using the absence cut setting. Its
  ''' ceiling depends on the worker's payroll type, not on the period category.
  ''' </summary>
  Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                           As Object
    Try
      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DIASO").Capturado = True Then
        CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
        Exit Function
      End If

      If gPARAMS02.PagoVigencia = "NO" Then

        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteAusentismo = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        strBusqueda = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "fha194<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='O')"

        dtRenglones = MOD_TABLAS.gdtFALTAS.Select(strBusqueda)

        contador_registros = dtRenglones.Length


        ' Workers whose ClaveTipoNomina trims to "1" are capped at 6 days, so 9 rows become 6.
        ' Every other payroll type keeps the raw count.
        If (TRABAJADOR.ClaveTipoNomina.Trim = "1") And contador_registros > 6 Then
          contador_registros = 6
        End If

        ' Both Cap1 and Total are written because c_DAUS_DiasDeAusentismos sums each field of this
        ' concept separately.
        CONCEPTOS("DIASO").Cap1 = contador_registros
        CONCEPTOS("DIASO").Total = contador_registros

      End If
    Catch ex As Exception
      MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DIASP_DiasPermisoSinSueldo"
  ''' <summary>
  ''' Same as c_DIASO_DiasPermisoSolidario, with the same payroll-type cap of 6, but for type P
  ''' rows.
  ''' </summary>
  Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                           As Object
    Try
      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DIASP").Capturado = True Then
        CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
        Exit Function
      End If

      If gPARAMS02.PagoVigencia = "NO" Then


        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteAusentismo = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        ' Only the record type differs from the DIASO filter; the table, the columns and the
        ' window are the same.
        strBusqueda = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "fha194<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='P')"

        dtRenglones = MOD_TABLAS.gdtFALTAS.Select(strBusqueda)

        contador_registros = dtRenglones.Length

        If (TRABAJADOR.ClaveTipoNomina.Trim = "1") And contador_registros > 6 Then
          contador_registros = 6
        End If

        CONCEPTOS("DIASP").Cap1 = contador_registros
        CONCEPTOS("DIASP").Total = contador_registros

      End If

    Catch ex As Exception
      MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DIASR_DiasRetardo"
  ''' <summary>
  ''' Same pattern for type R rows in gdtFALTAS, again with a cap of 6 for payroll type "1".
  ''' </summary>
  Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                  As Object
    Try
      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DIASR").Capturado = True Then
        CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
        Exit Function
      End If

      If gPARAMS02.PagoVigencia = "NO" Then


        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteAusentismo = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        strBusqueda = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "fha194<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='R')"

        dtRenglones = MOD_TABLAS.gdtFALTAS.Select(strBusqueda)

        contador_registros = dtRenglones.Length

        If (TRABAJADOR.ClaveTipoNomina.Trim = "1") And contador_registros > 6 Then
          contador_registros = 6
        End If

        CONCEPTOS("DIASR").Cap1 = contador_registros
        CONCEPTOS("DIASR").Total = contador_registros

      End If

    Catch ex As Exception
      MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DIASS_DiasSuspendido"
  ''' <summary>
  ''' Same pattern for type S rows; this is the last of the concepts from this file that
  ''' c_DAUS_DiasDeAusentismos adds up.
  ''' </summary>
  Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                     As Object
    Try
      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DIASS").Capturado = True Then
        CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
        Exit Function
      End If

      If gPARAMS02.PagoVigencia = "NO" Then


        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteAusentismo = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        strBusqueda = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "fha194<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='S')"

        dtRenglones = MOD_TABLAS.gdtFALTAS.Select(strBusqueda)

        contador_registros = dtRenglones.Length

        If (TRABAJADOR.ClaveTipoNomina.Trim = "1") And contador_registros > 6 Then
          contador_registros = 6
        End If

        CONCEPTOS("DIASS").Cap1 = contador_registros
        CONCEPTOS("DIASS").Total = contador_registros

      End If

    Catch ex As Exception
      MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DAUS_DiasDeAusentismos"
  ''' <summary>
  ''' Builds the absence total by adding the Cap1 and Total fields of DIASF, DIASO, DIASP, DIASR and
  ''' DIASS. Those concepts must be computed before this is called, or their stale values are
  ''' summed. There is no captured-value shortcut here, so DAUS is overwritten whenever PagoVigencia
  ''' is "NO".
  ''' </summary>
  Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                       As Object
    Try
      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0

      ' For any value other than "NO", the DAUS fields are left unchanged.
      If gPARAMS02.PagoVigencia = "NO" Then


        Dim mInicial As Date
        Dim mFinal As Date

        If gPARAMS02.TipoCorteAusentismo = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        ' Cap1 and Total are summed separately. A captured DIASO, DIASP, DIASR or DIASS therefore
        ' contributes its entered Cap1 to both sums. Example: 2, 1, 0, 3 and 0 give 6. The summed
        ' concepts are each capped already, but the sum itself has no ceiling.
        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + _
                                 CONCEPTOS("DIASO").Cap1 + _
                                 CONCEPTOS("DIASP").Cap1 + _
                                 CONCEPTOS("DIASR").Cap1 + _
                                 CONCEPTOS("DIASS").Cap1

        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + _
                                  CONCEPTOS("DIASO").Total + _
                                  CONCEPTOS("DIASP").Total + _
                                  CONCEPTOS("DIASR").Total + _
                                  CONCEPTOS("DIASS").Total

      End If

    Catch ex As Exception
      MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DPE_DiasPermisoEspecial"
  ''' <summary>
  ''' Counts type PE rows in the worker's own absence table from GetAusentismos instead of a global
  ''' table. It always uses the period's calendar dates, ignores the cut setting and the last
  ''' movement date, and runs whatever the value of PagoVigencia.
  ''' </summary>
  Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                            As Object
    Try
      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim dtTable As DataTable
      Dim dtRegistros() As DataRow
      Dim strBusqueda As String
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DPE").Capturado = True Then
        CONCEPTOS("DPE").Total = CONCEPTOS("DPE").Cap1
        Exit Function
      End If

      dtTable = TRABAJADOR.GetAusentismos()

      ' A Nothing table leaves the count at zero, so Total is still written as 0.
      If Not dtTable Is Nothing Then

        ' Here the bounds are #-delimited date literals in month/day/year order, which
        ' DataTable.Select reads as dates, and the column names differ from those of the global
        ' tables.
        strBusqueda = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('PE'))"

        dtRegistros = dtTable.Select(strBusqueda)

        contador_registros = dtRegistros.Length
      End If

      ' Only Total is set; Cap1 keeps its previous value.
      CONCEPTOS("DPE").Total = contador_registros
    Catch ex As Exception
      MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DIASC_DiasPermisoConSueldo"
  ''' <summary>
  ''' Counts type C rows in gdtAUSENTISMOSc, gated on PagoVigencia, with no ceiling.
  ''' </summary>
  Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                           As Object
    Try
      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0

      If CONCEPTOS("DIASC").Capturado = True Then
        CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
        Exit Function
      End If

      If gPARAMS02.PagoVigencia = "NO" Then


        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteAusentismo = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        strBusqueda = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "fha194<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='C')"

        dtRenglones = MOD_TABLAS.gdtAUSENTISMOSc.Select(strBusqueda)

        contador_registros = dtRenglones.Length

        ' Only Total is written here, unlike the incapacity and gdtFALTAS concepts, which also
        ' store the count in Cap1; a later capture check therefore sees the old Cap1.
        CONCEPTOS("DIASC").Total = contador_registros

      End If

    Catch ex As Exception
      MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
    End Try
  End Function
#End Region

#Region "c_DDESC_DiasDeDescanso"
  ''' <summary>
  ''' Counts type D rows in gdtAUSENTISMOSc the same way as c_DIASC_DiasPermisoConSueldo. It writes
  ''' only Total and applies no ceiling.
  ''' </summary>
  Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS) _
                                                     As Object
    Try
      Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
      Dim contador_registros As Integer = 0


      If CONCEPTOS("DDESC").Capturado = True Then
        CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
        Exit Function
      End If

      If gPARAMS02.PagoVigencia = "NO" Then


        Dim strBusqueda As String
        Dim mInicial As Date
        Dim mFinal As Date
        Dim dtRenglones() As DataRow

        If gPARAMS02.TipoCorteAusentismo = "A" Then
          mInicial = PERIODO.FechaCorteInicial
          mFinal = PERIODO.FechaCorteFinal
        Else
          mInicial = PERIODO.FechaInicial
          mFinal = PERIODO.FechaFinal
        End If

        If TRABAJADOR.FechaUltimoMov >= mInicial And TRABAJADOR.FechaUltimoMov <= mFinal Then
          mInicial = TRABAJADOR.FechaUltimoMov
        End If

        ' The filter matches the one for DIASC except for record type D, so the same window and
        ' worker key apply to both counts.
        strBusqueda = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mInicial, "dd/MM/yyyy") & "' and " & _
                                                "fha194<='" & Format(mFinal, "dd/MM/yyyy") & "') and (tipo ='D')"

        dtRenglones = MOD_TABLAS.gdtAUSENTISMOSc.Select(strBusqueda)

        contador_registros = dtRenglones.Length

        CONCEPTOS("DDESC").Total = contador_registros

      End If

    Catch ex As Exception
      MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
    End Try
  End Function
#End Region

End Class
