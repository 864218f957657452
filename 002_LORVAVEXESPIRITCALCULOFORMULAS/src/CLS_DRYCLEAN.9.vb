Imports System.Windows.Forms
Imports System.Data.OleDb

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO
#Region "Movimientos a Nomina2"
    ''' <summary>
    ''' Passes the captured amount of concept 69 straight to its total. If concept "69" is
    ''' missing, the exception stays inside the Try and only shows a message box.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTOTA As Decimal
        Dim CONCE As String
        Try

            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Passes the captured amount of concept 73 to its total, the same way as concept 69.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTOTA As Decimal
        Dim CONCE As String
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Passes the captured amount of concept 85 to its total, the same way as concept 69.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTOTA As Decimal
        Dim CONCE As String
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Passes the captured amount of concept 86 to its total, the same way as concept 69.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTOTA As Decimal
        Dim CONCE As String
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Loads the overdraft amount for concept 99 and copies it to its total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ua As Double

        Try
            With mCONCEPTOS
                ' Cap1 is overwritten from GetSobreGiro using the worker key, the period's
                ' current sequence and the period key, so any captured amount for 99 is
                ' replaced.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Carries the previous adjustment into net pay, keeps the whole part and books the
    ''' fraction as AJUS, adding it to DEDU. Like the other formulas here it returns Nothing,
    ''' and errors go to a message box instead of being thrown.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTOTA As Integer
            With mCONCEPTOS
                ' The comparison ignores case and surrounding spaces. Every other payment type
                ' goes to the CHEQ branch.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero, for example 1234.75 +
                    ' 0.40 = 1235.15 gives 1235. mTOTA is Integer, so a sum outside the
                    ' Integer range throws here, and TOTA, AJUS and DEDU are left unchanged.
                    mTOTA = Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                    ' The fraction must be taken from the old TOTA before the next line
                    ' overwrites it. For example, 1235.15 - 1235 gives 0.15. A negative sum
                    ' such as -10.60 truncates to -10 and gives -0.60.
                    .Item("AJUS").Total = ((.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - mTOTA)
                    .Item("TOTA").Total = mTOTA
                    ' Adding AJUS to DEDU books as a deduction exactly the fraction removed
                    ' from the payable total.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' This is the same truncation as the cash branch, applied to CHEQ.
                    mTOTA = Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                    .Item("AJUS").Total = ((.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - mTOTA)
                    .Item("CHEQ").Total = mTOTA
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds cash net pay to whole units and books the difference as concept REDO, adding it
    ''' to DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mREDO_, mTOTA As Double

            With mCONCEPTOS
                ' Only cash payments are rounded. Other payment types leave TOTA, REDO and
                ' DEDU untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even, so 1234.50 becomes 1234
                    ' and 1235.50 becomes 1236.
                    mTOTA = Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is negative when rounding goes up: 1234.62 becomes 1235 and gives
                    ' -0.38. Rounding down gives a positive REDO: 1234.37 gives 0.37.
                    mREDO_ = .Item("TOTA").Total - mTOTA

                    ' Rounding to cents removes the residue of the Double subtraction, so REDO
                    ' holds 0.37 rather than a long binary tail.
                    mREDO_ = Math.Round(mREDO_, 2)

                    .Item("REDO").Total = mREDO_
                    ' TOTA is replaced only after REDO has been taken from its old value.
                    .Item("TOTA").Total = mTOTA
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region " Faltas "

#Region " Faltas FTAS."
    ''' <summary>
    ''' Counts unexcused absence days (tipo 'F' in gdtFALTAS) in the cut window and writes the
    ''' count to DIASF. A category starting with "S" is held to six days.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 2007-03-23.
        ' Dias Faltas Injustificadas, presenta el diferencial.  
        ' Se inspiro de Dias Incapacidades, por eso los nombres de algunas variables.
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDIAS As Integer
        Dim lPeriodo As CLS_PERIODO
        Dim mrowsINCAPACIDADES() As DataRow
        Dim mstrFiltro As String

        Try
            With mTRABAJADOR
                Dim lTrabajador As CLS_TRABAJADORc
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS
                lTrabajador = mTRABAJADOR
                lConceptos = mCONCEPTOS
                lPeriodo = mPERIODO
                mDIAS = 0
                ' Si este concepto tiene captura se pone el dato capturado 
                If lConceptos.Item("DIASF").Capturado = True Then
                    ' A captured value wins, and no table is read. Otherwise counting runs
                    ' only when PagoVigencia is "NO". With any other value, Cap1 and Total
                    ' keep whatever they already held.
                    lConceptos.Item("DIASF").Total = lConceptos.Item("DIASF").Cap1
                Else
                    ' Si no forma parte de la captura de ausentismo hay que calcularlo.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Los dias faltas de incapacidad habra que calcularlo de acuerdo con vigencia de calculo.
                        ' Si en los parámetros se especifico Tipo Calculo Incap = "A"  el corte es A-A
                        ' Caso contrario el corte sera periodico.

                        ' Busca fecha inicial de corte 
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            ' When TipoCorteAusentismo is "A", the count uses the period's cut
                            ' dates. Any other value uses the period's own start and end
                            ' dates.
                            mFechaInicial = lPeriodo.FechaCorteInicial
                            mFechaFinal = lPeriodo.FechaCorteFinal
                        Else
                            mFechaInicial = lPeriodo.FechaInicial
                            mFechaFinal = lPeriodo.FechaFinal
                        End If

                        ' Analiza si el periodo sera ajustado 
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            ' A last movement inside the window moves the window start to that
                            ' date, so absences before it are not counted. The end date stays
                            ' the same.
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Ahora si lee las faltas aplicables para nomina
                        mstrFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        ' Each matching row counts as one day, so two rows on the same date
                        ' count twice. No matching rows gives zero.
                        mrowsINCAPACIDADES = gdtFALTAS.Select(mstrFiltro)
                        ' Ahora si contamos los dias que realmente se aplicarán.
                        mDIAS = mrowsINCAPACIDADES.Length

                        ' Si la categoria es "Sindicalizado" entonces sólo aplican "hasta 6 dias".
                        If Mid(lPeriodo.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6


                        ' Pone resultados al concepto
                        lConceptos.Item("DIASF").Cap1 = mDIAS
                        ' Cap1 and Total both get the capped count. For example, 8 rows give 6
                        ' for a category starting with "S" and 8 for any other category.
                        lConceptos.Item("DIASF").Total = mDIAS

                    End If
                End If
            End With
        Catch ex As Exception
            ' After an exception, DIASF keeps whatever had been set so far, and the method
            ' returns normally once the message box closes.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

#End Region

#Region " Faltas PP "
    ''' <summary>
    ''' Counts paternity leave days (tipo 'PP' in gdtAUSENTISMOSc) into DPXP. Unlike the other
    ''' absence counts, it does not check PagoVigencia and applies no category cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 2006-11-16.
        ' Dias Permiso de Paternidad los da copy. presenta el diferencial.  
        ' Se inspiro de Dias Incapacidades, por eso los nombres de algunas variables.
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDIAS As Integer
        Dim lPeriodo As CLS_PERIODO
        Dim mrowsINCAPACIDADES() As DataRow
        Dim mstrFiltro As String

        Try
            With mTRABAJADOR
                Dim lTrabajador As CLS_TRABAJADORc
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS
                lTrabajador = mTRABAJADOR
                lConceptos = mCONCEPTOS
                lPeriodo = mPERIODO
                mDIAS = 0
                ' Si este concepto tiene captura se pone el dato capturado 
                If lConceptos.Item("DPXP").Capturado = True Then
                    lConceptos.Item("DPXP").Total = lConceptos.Item("DPXP").Cap1
                Else

                    ' Ahora sin importar el tipo de cálculo
                    ' SIEMPRE DEBERA AFECTAR AL VIGENTE

                    ' Busca fecha inicial de corte 
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        ' The window still follows TipoCorteAusentismo, the same as for
                        ' unexcused absences.
                        mFechaInicial = lPeriodo.FechaCorteInicial
                        mFechaFinal = lPeriodo.FechaCorteFinal
                    Else
                        mFechaInicial = lPeriodo.FechaInicial
                        mFechaFinal = lPeriodo.FechaFinal
                    End If

                    ' Analiza si el periodo sera ajustado 
                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        ' As in the other counts, a last movement inside the window moves only
                        ' the start date.
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Ahora si lee las faltas aplicables para nomina
                    mstrFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    ' This reads gdtAUSENTISMOSc, not gdtFALTAS, with the same column names.
                    ' One matching row is one day.
                    mrowsINCAPACIDADES = gdtAUSENTISMOSc.Select(mstrFiltro)
                    ' Ahora si contamos los dias que realmente se aplicarán.
                    mDIAS = mrowsINCAPACIDADES.Length


                    ' Pone resultados al concepto
                    lConceptos.Item("DPXP").Cap1 = mDIAS
                    ' Cap1 and Total both get the raw row count.
                    lConceptos.Item("DPXP").Total = mDIAS

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function


#End Region

#Region " Faltas FTAJ."
    ''' <summary>
    ''' Counts excused absence days (tipo 'J' in gdtFALTAS) into DIASJ. It uses the same
    ''' capture, PagoVigencia, window and six-day rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 2007-04-11.
        ' Dias Faltas Justificadas, presenta el diferencial.  
        ' Se inspiro de Dias Incapacidades, por eso los nombres de algunas variables.
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDIAS As Integer
        Dim lPeriodo As CLS_PERIODO
        Dim mrowsINCAPACIDADES() As DataRow
        Dim mstrFiltro As String

        Try
            With mTRABAJADOR
                Dim lTrabajador As CLS_TRABAJADORc
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS
                lTrabajador = mTRABAJADOR
                lConceptos = mCONCEPTOS
                lPeriodo = mPERIODO
                mDIAS = 0
                ' Si este concepto tiene captura se pone el dato capturado 
                If lConceptos.Item("DIASJ").Capturado = True Then
                    lConceptos.Item("DIASJ").Total = lConceptos.Item("DIASJ").Cap1
                Else
                    ' Si no forma parte de la captura de ausentismo hay que calcularlo.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Los dias faltas de incapacidad habra que calcularlo de acuerdo con vigencia de calculo.
                        ' Si en los parámetros se especifico Tipo Calculo Incap = "A"  el corte es A-A
                        ' Caso contrario el corte sera periodico.

                        ' Busca fecha inicial de corte 
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = lPeriodo.FechaCorteInicial
                            mFechaFinal = lPeriodo.FechaCorteFinal
                        Else
                            mFechaInicial = lPeriodo.FechaInicial
                            mFechaFinal = lPeriodo.FechaFinal
                        End If

                        ' Analiza si el periodo sera ajustado 
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Ahora si lee las faltas aplicables para nomina
                        mstrFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='J')"
                        mrowsINCAPACIDADES = gdtFALTAS.Select(mstrFiltro)
                        ' Ahora si contamos los dias que realmente se aplicarán.
                        mDIAS = mrowsINCAPACIDADES.Length

                        ' Si la categoria es "Sindicalizado" entonces sólo aplican "hasta 6 dias".
                        If Mid(lPeriodo.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6


                        ' Pone resultados al concepto
                        lConceptos.Item("DIASJ").Cap1 = mDIAS
                        ' Cap1 and Total both get the count after the six-day cap.
                        lConceptos.Item("DIASJ").Total = mDIAS

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Incapacidades INCAP."
    ''' <summary>
    ''' Counts general-illness disability days (tipo 'I' in gdtINCAPACIDADES) into DINCAP. The
    ''' window follows TipoCorteIncapacidades, not TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 2007-02-07.
        ' Dias incapacidad enfermedad general, presenta el diferencial.
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDIAS, mDIAS2 As Integer
        Dim lPeriodo As CLS_PERIODO
        Dim mrowsINCAPACIDADES() As DataRow
        Dim mstrFiltro As String

        Try
            With mTRABAJADOR
                Dim lTrabajador As CLS_TRABAJADORc
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS
                lTrabajador = mTRABAJADOR
                lConceptos = mCONCEPTOS
                lPeriodo = mPERIODO
                mDIAS = 0
                mDIAS2 = 0
                ' Si este concepto tiene captura se pone el dato capturado 
                If lConceptos.Item("DINCAP").Capturado = True Then
                    lConceptos.Item("DINCAP").Total = lConceptos.Item("DINCAP").Cap1
                Else
                    ' Si no forma parte de la captura de ausentismo hay que calcularlo.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Los dias incapacidad habra que calcularlo de acuerdo con vigencia de calculo.
                        ' Si en los parámetros se especifico Tipo Calculo Incap = "A"  el corte es A-A
                        ' Caso contrario el corte sera periodico.

                        ' Busca fecha inicial de corte 

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            ' TipoCorteIncapacidades "A" selects the cut dates. Any other
                            ' value selects the period dates.
                            mFechaInicial = lPeriodo.FechaCorteInicial
                            mFechaFinal = lPeriodo.FechaCorteFinal
                        Else
                            mFechaInicial = lPeriodo.FechaInicial
                            mFechaFinal = lPeriodo.FechaFinal
                        End If

                        ' Analiza si el periodo sera ajustado 
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Ahora si lee las faltas aplicables para nomina
                        mstrFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I')"
                        mrowsINCAPACIDADES = gdtINCAPACIDADES.Select(mstrFiltro)
                        ' Ahora si contamos los dias que realmente se aplicarán.
                        mDIAS = mrowsINCAPACIDADES.Length

                        ' Si la categoria es "Sindicalizado" entonces sólo aplican "Hasta 6" dias pagados.
                        If Mid(lPeriodo.Categoria.Trim, 1, 1) = "S" And mDIAS >= 6 Then mDIAS = 7

                        ' Pone resultados al concepto
                        lConceptos.Item("DINCAP").Cap1 = mDIAS
                        lConceptos.Item("DINCAP").Total = mDIAS

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try

    End Function

#End Region
#Region " Incapacidades FTAM."
    ''' <summary>
    ''' Counts maternity disability days (tipo 'M' in gdtINCAPACIDADES) into DIASM. The window
    ''' follows TipoCorteIncapacidades, and a category starting with "S" is held to six days.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 2007-02-22.
        ' Dias incapacidad de maternidad, presenta el diferencial.  
        ' Se inspiro de Dias Incapacidades, por eso los nombres de algunas variables.
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDIAS As Integer
        Dim lPeriodo As CLS_PERIODO
        Dim mrowsINCAPACIDADES() As DataRow
        Dim mstrFiltro As String

        Try
            With mTRABAJADOR
                Dim lTrabajador As CLS_TRABAJADORc
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS
                lTrabajador = mTRABAJADOR
                lConceptos = mCONCEPTOS
                lPeriodo = mPERIODO
                mDIAS = 0
                ' Si este concepto tiene captura se pone el dato capturado 
                If lConceptos.Item("DIASM").Capturado = True Then
                    lConceptos.Item("DIASM").Total = lConceptos.Item("DIASM").Cap1
                Else
                    ' Si no forma parte de la captura de ausentismo hay que calcularlo.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Los dias faltas de incapacidad habra que calcularlo de acuerdo con vigencia de calculo.
                        ' Si en los parámetros se especifico Tipo Calculo Incap = "A"  el corte es A-A
                        ' Caso contrario el corte sera periodico.

                        ' Busca fecha inicial de corte 
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaInicial = lPeriodo.FechaCorteInicial
                            mFechaFinal = lPeriodo.FechaCorteFinal
                        Else
                            mFechaInicial = lPeriodo.FechaInicial
                            mFechaFinal = lPeriodo.FechaFinal
                        End If

                        ' Analiza si el periodo sera ajustado 
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Ahora si lee las faltas aplicables para nomina
                        mstrFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='M')"
                        mrowsINCAPACIDADES = gdtINCAPACIDADES.Select(mstrFiltro)
                        ' Ahora si contamos los dias que realmente se aplicarán.
                        mDIAS = mrowsINCAPACIDADES.Length

                        ' Si la categoria es "Sindicalizado" entonces sólo aplican "hasta 6 dias".
                        If Mid(lPeriodo.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6


                        ' Pone resultados al concepto
                        lConceptos.Item("DIASM").Cap1 = mDIAS
                        ' Cap1 and Total both get the count after the six-day cap.
                        lConceptos.Item("DIASM").Total = mDIAS

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region
#Region " Incapacidades FTAT."
    ''' <summary>
    ''' Counts work-risk disability days (tipo 'T' in gdtINCAPACIDADES) into DIAST. It uses the
    ''' same window and six-day rules as DIASM.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 2007-02-22.
        ' Dias incapacidad riesgo de trabajo, presenta el diferencial.  
        ' Se inspiro de Dias Incapacidades, por eso los nombres de algunas variables.
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDIAS As Integer
        Dim lPeriodo As CLS_PERIODO
        Dim mrowsINCAPACIDADES() As DataRow
        Dim mstrFiltro As String

        Try
            With mTRABAJADOR
                Dim lTrabajador As CLS_TRABAJADORc
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS
                lTrabajador = mTRABAJADOR
                lConceptos = mCONCEPTOS
                lPeriodo = mPERIODO
                mDIAS = 0
                ' Si este concepto tiene captura se pone el dato capturado 
                If lConceptos.Item("DIAST").Capturado = True Then
                    lConceptos.Item("DIAST").Total = lConceptos.Item("DIAST").Cap1
                Else
                    ' Si no forma parte de la captura de ausentismo hay que calcularlo.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Los dias faltas de incapacidad habra que calcularlo de acuerdo con vigencia de calculo.
                        ' Si en los parámetros se especifico Tipo Calculo Incap = "A"  el corte es A-A
                        ' Caso contrario el corte sera periodico.

                        ' Busca fecha inicial de corte 
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaInicial = lPeriodo.FechaCorteInicial
                            mFechaFinal = lPeriodo.FechaCorteFinal
                        Else
                            mFechaInicial = lPeriodo.FechaInicial
                            mFechaFinal = lPeriodo.FechaFinal
                        End If

                        ' Analiza si el periodo sera ajustado 
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Ahora si lee las faltas aplicables para nomina
                        mstrFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='T')"
                        mrowsINCAPACIDADES = gdtINCAPACIDADES.Select(mstrFiltro)
                        ' Ahora si contamos los dias que realmente se aplicarán.
                        mDIAS = mrowsINCAPACIDADES.Length

                        ' Si la categoria es "Sindicalizado" entonces sólo aplican "hasta 6 dias" (la operacion pagada corresponde a 7)
                        If Mid(lPeriodo.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6

                        ' Pone resultados al concepto
                        lConceptos.Item("DIAST").Cap1 = mDIAS
                        ' Cap1 and Total both get the count after the six-day cap.
                        lConceptos.Item("DIAST").Total = mDIAS

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region

#Region " Faltas FTAO."
    ''' <summary>
    ''' Counts solidarity leave days (tipo 'O' in gdtFALTAS) into DIASO. It uses the same rules
    ''' as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 2007-03-02.
        ' Dias Permiso Solidario, presenta el diferencial.  
        ' Se inspiro de Dias Incapacidades, por eso los nombres de algunas variables.
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDIAS As Integer
        Dim lPeriodo As CLS_PERIODO
        Dim mrowsINCAPACIDADES() As DataRow
        Dim mstrFiltro As String

        Try
            With mTRABAJADOR
                Dim lTrabajador As CLS_TRABAJADORc
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS
                lTrabajador = mTRABAJADOR
                lConceptos = mCONCEPTOS
                lPeriodo = mPERIODO
                mDIAS = 0
                ' Si este concepto tiene captura se pone el dato capturado 
                If lConceptos.Item("DIASO").Capturado = True Then
                    lConceptos.Item("DIASO").Total = lConceptos.Item("DIASO").Cap1
                Else
                    ' Si no forma parte de la captura de ausentismo hay que calcularlo.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Los dias faltas solidarios habra que calcularlo de acuerdo con vigencia de calculo.
                        ' Si en los parámetros se especifico Tipo Calculo Incap = "A"  el corte es A-A
                        ' Caso contrario el corte sera periodico.

                        ' Busca fecha inicial de corte 
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = lPeriodo.FechaCorteInicial
                            mFechaFinal = lPeriodo.FechaCorteFinal
                        Else
                            mFechaInicial = lPeriodo.FechaInicial
                            mFechaFinal = lPeriodo.FechaFinal
                        End If

                        ' Analiza si el periodo sera ajustado 
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Ahora si lee las faltas aplicables para nomina
                        mstrFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                        mrowsINCAPACIDADES = gdtFALTAS.Select(mstrFiltro)
                        ' Ahora si contamos los dias que realmente se aplicarán.
                        mDIAS = mrowsINCAPACIDADES.Length

                        ' Si la categoria es "Sindicalizado" entonces sólo aplican "hasta 6 dias".
                        If Mid(lPeriodo.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6


                        ' Pone resultados al concepto
                        lConceptos.Item("DIASO").Cap1 = mDIAS
                        ' Cap1 and Total both get the count after the six-day cap.
                        lConceptos.Item("DIASO").Total = mDIAS

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try


    End Function

#End Region

#Region " Faltas FTAP."
    ''' <summary>
    ''' Counts unpaid leave days (tipo 'P' in gdtFALTAS) into DIASP. It uses the same rules as
    ''' DIASF.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' 2007-02-26.
        ' Dias Permiso sin sueldo, presenta el diferencial.  
        ' Se inspiro de Dias Incapacidades, por eso los nombres de algunas variables.
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Dim mDIAS As Integer
        Dim lPeriodo As CLS_PERIODO
        Dim mrowsINCAPACIDADES() As DataRow
        Dim mstrFiltro As String

        Try
            With mTRABAJADOR
                Dim lTrabajador As CLS_TRABAJADORc
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS
                lTrabajador = mTRABAJADOR
                lConceptos = mCONCEPTOS
                lPeriodo = mPERIODO
                mDIAS = 0
                ' Si este concepto tiene captura se pone el dato capturado 
                If lConceptos.Item("DIASP").Capturado = True Then
                    lConceptos.Item("DIASP").Total = lConceptos.Item("DIASP").Cap1
                Else
                    ' Si no forma parte de la captura de ausentismo hay que calcularlo.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Los dias faltas sin sueldo habra que calcularlo de acuerdo con vigencia de calculo.
                        ' Si en los parámetros se especifico Tipo Calculo Incap = "A"  el corte es A-A
                        ' Caso contrario el corte sera periodico.

                        ' Busca fecha inicial de corte 
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = lPeriodo.FechaCorteInicial
                            mFechaFinal = lPeriodo.FechaCorteFinal
                        Else
                            mFechaInicial = lPeriodo.FechaInicial
                            mFechaFinal = lPeriodo.FechaFinal
                        End If

                        ' Analiza si el periodo sera ajustado 
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Ahora si lee las faltas aplicables para nomina
                        mstrFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                        mrowsINCAPACIDADES = gdtFALTAS.Select(mstrFiltro)
                        ' Ahora si contamos los dias que realmente se aplicarán.
                        mDIAS = mrowsINCAPACIDADES.Length

                        ' Si la categoria es "Sindicalizado" entonces sólo aplican "hasta 6 dias".
                        If Mid(lPeriodo.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6


                        ' Pone resultados al concepto
                        lConceptos.Item("DIASP").Cap1 = mDIAS
                        ' Cap1 and Total both get the count after the six-day cap.
                        lConceptos.Item("DIASP").Total = mDIAS

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

#End Region
#End Region


End Class
