Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Calcula los dias de Incapacidad de rIesgos de Trabajos (I rama)
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Every absence counter follows the same steps: a captured value wins, PagoVigencia must
        ' be "NO", the date range is chosen, rows are counted, and caps are applied. On an
        ' exception the message is only shown. The function returns Nothing and the concept keeps
        ' whatever was written before the failure, so the run goes on with those values.
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdiast As Integer
            Vdiast = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DIAST").Capturado Then
                values02("DIAST").Total = values02("DIAST").Cap1
                Exit Function
            End If

            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                ' The comparison is exact and case-sensitive. On exit, Cap1 and Total keep the
                ' values they had before this call.
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            ' An "A" setting counts against the cut-off dates. Any other value, empty included,
            ' uses the period's own dates. Incapacities have their own setting, separate from the
            ' absence one.
            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            ' Doubling the apostrophe keeps a key that contains one inside the quoted filter
            ' value. The range is inclusive at both ends.
            mSelect = "(CLAVE_TRABAJADOR='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(FECHA>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "FECHA<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(tipo ='I')" & " and " & "(clasificacion = 'T')"
            ' Incapacity rows use CLAVE_TRABAJADOR and FECHA and must have both tipo "I" and
            ' clasificacion "T".
            dsTABLA = gdtINCAPACIDADES.Select(mSelect)
            ' Each matching row counts as one day. Two rows with the same date count as two, and
            ' no rows give 0.
            Vdiast = dsTABLA.Length

            'VALIDACIONES ESPECIALES --------------------------------------------------------------------------
            'validacion SINDICATO 
            If Mid(values03.Categoria, 1, 1) = "S" And Vdiast > 6 Then Vdiast = 6

            'validacion PAGO DE CONFIANZA 
            If Mid(values03.Categoria, 1, 1) = "Q" And values01.CategoriaFactor = "C" Then
                ' A cap of 15 applies only when the category starts with "Q", CategoriaFactor is
                ' "C" and PagoConfianza is set. The union cap above already holds the count at 6
                ' or less for "S" categories, so the two caps never apply together.
                If gPARAMS02.PagoConfianza Then If Vdiast > 15 Then Vdiast = 15
            End If

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DIAST").Cap1 = Vdiast
            values02("DIAST").Total = Vdiast

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Calcula los dias de DIASO PERMISO SOLIDARIO
    ''' Faltas con Solidario
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdiaso As Integer
            Vdiaso = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DIASO").Capturado Then
                values02("DIASO").Total = values02("DIASO").Cap1
                Exit Function
            End If

            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            mSelect = "(cve146='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(fha194>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "fha194<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(tipo ='O')"
            ' Absence rows use columns cve146 and fha194, and tipo "O" selects this concept in
            ' gdtFALTAS.
            dsTABLA = gdtFALTAS.Select(mSelect)
            Vdiaso = dsTABLA.Length

            'VALIDACIONES ESPECIALES --------------------------------------------------------------------------
            'Solo es maximo de 6 faltas para tipo de Nomina Semanal 
            If values01.ClaveTipoNomina.Trim = "1" And Vdiaso > 6 Then Vdiaso = 6

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DIASO").Cap1 = Vdiaso
            values02("DIASO").Total = Vdiaso

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Calcula los dias de DIASP PERMISO SIN SUELDO
    ''' PFALT
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdiasp As Integer
            Vdiasp = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DIASP").Capturado Then
                values02("DIASP").Total = values02("DIASP").Cap1
                Exit Function
            End If

            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            mSelect = "(cve146='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(fha194>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "fha194<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(tipo ='P')"
            ' In gdtFALTAS, tipo "P" selects this concept. The cap of 6 below applies to this
            ' count alone.
            dsTABLA = gdtFALTAS.Select(mSelect)
            Vdiasp = dsTABLA.Length

            'VALIDACIONES ESPECIALES --------------------------------------------------------------------------
            'Solo es maximo de 6 faltas para tipo de Nomina Semanal 
            If values01.ClaveTipoNomina.Trim = "1" And Vdiasp > 6 Then Vdiasp = 6

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DIASP").Cap1 = Vdiasp
            values02("DIASP").Total = Vdiasp

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Calcula los dias de DIASR RETARDO
    ''' PRET
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdiasr As Integer
            Vdiasr = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DIASR").Capturado Then
                values02("DIASR").Total = values02("DIASR").Cap1
                Exit Function
            End If

            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            mSelect = "(cve146='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(fha194>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "fha194<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(tipo ='R')"
            ' In gdtFALTAS, tipo "R" selects this concept. Each row counts as one day, whatever it
            ' records.
            dsTABLA = gdtFALTAS.Select(mSelect)
            Vdiasr = dsTABLA.Length

            'VALIDACIONES ESPECIALES --------------------------------------------------------------------------
            'Solo es maximo de 6 faltas para tipo de Nomina Semanal 
            If values01.ClaveTipoNomina.Trim = "1" And Vdiasr > 6 Then Vdiasr = 6

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DIASR").Cap1 = Vdiasr
            values02("DIASR").Total = Vdiasr

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Calcula los dias de DIASS SUSPENDIDO https://www.memoria-chile.cl/602/w3-article-3486.html#:~:text=En%20cuanto%20a%20su%20duraci%C3%B3n,no%20pasen%20del%20mismo%20a%C3%B1o.
    ''' Son dias de suspension de labores que no se pagan 
    ''' PSUSPT
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdiass As Integer
            Vdiass = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DIASS").Capturado Then
                values02("DIASS").Total = values02("DIASS").Cap1
                Exit Function
            End If

            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            mSelect = "(cve146='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(fha194>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "fha194<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(tipo ='S')"
            ' In gdtFALTAS, tipo "S" selects this concept. The count is capped independently of
            ' the other absence types.
            dsTABLA = gdtFALTAS.Select(mSelect)
            Vdiass = dsTABLA.Length

            'VALIDACIONES ESPECIALES --------------------------------------------------------------------------
            'Solo es maximo de 6 faltas para tipo de Nomina Semanal 
            If values01.ClaveTipoNomina.Trim = "1" And Vdiass > 6 Then Vdiass = 6

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DIASS").Cap1 = Vdiass
            values02("DIASS").Total = Vdiass

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Procesa la suma de dias DIASF + DIASP + DIASO + DIASR + DIASS --> iguales al DAUS
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' El concepto DAUS (dias de ausentismo) es procesado como la suma de DIASF + DIASO + DIASP + DIASR + DIASS.
    ''' </remarks>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdaus As Integer
            Vdaus = 0


            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                ' Any PagoVigencia other than "NO" leaves DAUS unchanged, including its value from
                ' earlier steps.
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            ' This sums only DIASF, DIASO, DIASP, DIASR and DIASS, so it must run after those five
            ' functions. DAUS is never checked for Capturado, so a captured DAUS is always
            ' overwritten here. Each part is capped at 6 on its own, so the sum can reach 30.
            values02("DAUS").Cap1 = values02("DIASF").Cap1 + values02("DIASO").Cap1 + values02("DIASP").Cap1 + values02("DIASR").Cap1 + values02("DIASS").Cap1
            values02("DAUS").Total = values02("DIASF").Total + values02("DIASO").Total + values02("DIASP").Total + values02("DIASR").Total + values02("DIASS").Total

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Calcula los dias de DIASC PERMISO CON SUELDO
    ''' PERMI
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdiasc As Integer
            Vdiasc = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DIASC").Capturado Then
                values02("DIASC").Total = values02("DIASC").Cap1
                Exit Function
            End If

            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            mSelect = "(cve146='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(fha194>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "fha194<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(tipo ='C')"
            ' These rows come from gdtAUSENTISMOSc rather than gdtFALTAS, and no cap applies. Only
            ' Total is written, so Cap1 keeps its earlier value.
            dsTABLA = MOD_TABLAS.gdtAUSENTISMOSc.Select(mSelect)
            Vdiasc = dsTABLA.Length

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DIASC").Total = Vdiasc

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Calcula los dias de DDESC DIAS DE DESCANSO > PDESC
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vddesc As Integer
            Vddesc = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DDESC").Capturado Then
                values02("DDESC").Total = values02("DDESC").Cap1
                Exit Function
            End If

            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            mSelect = "(cve146='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(fha194>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "fha194<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(tipo ='D')"
            ' Tipo "D" in gdtAUSENTISMOSc selects this concept. There is no cap, and Cap1 is left
            ' unchanged.
            dsTABLA = MOD_TABLAS.gdtAUSENTISMOSc.Select(mSelect)
            Vddesc = dsTABLA.Length

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DDESC").Total = Vddesc

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Calcula los dias de DESCANSO X VACACIONES PDESC
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdiasx As Integer
            Vdiasx = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DIASX").Capturado Then
                values02("DIASX").Total = values02("DIASX").Cap1
                Exit Function
            End If

            'si tiene dias de vigencia no calcula el concepto para este trabajador y periodo 
            If gPARAMS02.PagoVigencia <> "NO" Then
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            mSelect = "(cve146='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(fha194>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "fha194<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(tipo ='X')"
            ' Tipo "X" in gdtAUSENTISMOSc selects this concept. There is no cap, and Cap1 is left
            ' unchanged.
            dsTABLA = MOD_TABLAS.gdtAUSENTISMOSc.Select(mSelect)
            Vdiasx = dsTABLA.Length

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DIASX").Total = Vdiasx

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Procesa el numero de dias de vacaciones
    ''' DVACT
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'PARAMETROS 
            Dim values01 = mTRABAJADOR 'trabajador actual
            Dim values02 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            Dim values03 = mPERIODO 'rangos de fecha

            'BUSCA LOS VALORES EN EL COLLECTION 
            Dim Vdvac As Integer
            Vdvac = 0

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado, rescata el valor y termina 
            If values02("DVAC").Capturado Then
                values02("DVAC").Total = values02("DVAC").Cap1
                Exit Function
            End If

            'CONCEPTOS-----------------------------------------------------------------------------------------
            Dim dsTABLA As DataRow()
            Dim mSelect As String
            Dim Vfecha0 As Date 'fecha de referencia 
            Dim Vfecha1 As Date 'fecha de referencia

            ' The range follows TipoCorteVacaciones. Unlike the absence counters, there is no
            ' PagoVigencia check here, so the vacation days are counted in every case.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                Vfecha0 = values03.FechaCorteInicial : Vfecha1 = values03.FechaCorteFinal
            Else
                Vfecha0 = values03.FechaInicial : Vfecha1 = values03.FechaFinal
            End If

            'si tiene fecha de alta, reduce el periodo 
            If values01.FechaUltimoMov >= Vfecha0 And values01.FechaUltimoMov <= Vfecha1 Then Vfecha0 = values01.FechaUltimoMov

            mSelect = "(CLAVE_TRABAJADOR='" & values01.Clave.Trim.Replace("'", "''") & "')" & " and " & _
                      "(FECHA>='" & Format(Vfecha0, "dd/MM/yyyy") & "'" & " and " & "FECHA<='" & Format(Vfecha1, "dd/MM/yyyy") & "')" & " and " & _
                      "(CLAVE_AUSENTISMO ='V')"
            ' Rows match on CLAVE_AUSENTISMO "V". Only Total is written, and DNOM subtracts it
            ' together with DIASC.
            dsTABLA = gdtVACACIONES.Select(mSelect)
            Vdvac = dsTABLA.Length

            'CALCULA ELEMENTOS DEL CONCEPTO -------------------------------------------------------------------
            values02("DVAC").Total = Vdvac

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' CALCULA LOS DIAS DE NOMINA del trabajador 
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim values01 As CLS_TRABAJADORc
        Dim values02 As CLS_PERIODO
        Dim values03 As CLS_COLLECTION_CONCEPTOS
        Dim DVACT, DCALC, DAUS As Double
        DVACT = 0 : DCALC = 0 : DAUS = 0

        Try
            'PARAMETROS 
            values01 = mTRABAJADOR 'trabajador actual
            values02 = mPERIODO 'rangos de fecha
            values03 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual

            'VALIDACIONES DEL CONCEPTO------------------------------------------------------------------------
            'si el concepto fue capturado,rescata el valor y termina 
            If values03("DNOM").Capturado Then
                values03("DNOM").Total = values03("DNOM").Cap1
                values03("DVIG").Total = values03("DNOM").Cap1

            'si ya fue calculado, usa el valor para procesar el concepto 
            ElseIf values03("DVIG").Capturado Then
                values03("DNOM").Total = values03("DVIG").Total

            'valida si tiene pago de vigencia --------------------------------------------------------------------
            'asigna prioridad a dvig t que no afectan la normalidad de la planta 
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' The result of this branch is DiasTrabajados minus DVAC plus SEPD, because DVACT
                ' and DAUS are still at their starting zero here. For example, 15 worked days, 3
                ' vacation days and 0 SEPD give 12.
                values03("DNOM").Total = (values01.DiasTrabajados - (values03("DVAC").Total))
                DCALC = values03("DNOM").Total
                values03("DNOM").Total = DCALC - (DVACT + DAUS) + values03("SEPD").Total

            'bloque principal sin pago de vigencia ---------------------------------------------------------------
            Else
                ' This is the main formula: DNOM = (DiasTrabajados + SEPD) - (DVAC + DIASC) - (the
                ' eight absence totals). For example, 7 worked days, 0 SEPD, 2 DVAC and 1 DIASC
                ' give 4. With 1 DIASF and 1 DIASR the result is 2.
                DCALC = values01.DiasTrabajados + values03("SEPD").Total
                DVACT = values03("DVAC").Total + values03("DIASC").Total
                DAUS = values03("DIASF").Total + values03("DINCAP").Total + values03("DIASM").Total + values03("DIAST").Total + values03("DIASO").Total + values03("DIASP").Total + values03("DIASR").Total + values03("DIASS").Total
                values03("DNOM").Total = DCALC - DVACT

                'Filtro de Maximo de Dias en Ausentismo aprobado a activos 
                'Ojo los ausentismos son devueltos a la sobra 
                If values03("DNOM").Total < 0 Then values03("DNOM").Total = 0

                'asigna los valores iniciales a las faltas
                values03("DIASF").Cap1 = values03("DIASF").Total
                values03("DINCAP").Cap1 = values03("DINCAP").Total
                values03("DIASM").Cap1 = values03("DIASM").Total
                values03("DIAST").Cap1 = values03("DIAST").Total
                values03("DIASO").Cap1 = values03("DIASO").Total
                values03("DIASP").Cap1 = values03("DIASP").Total
                values03("DIASR").Cap1 = values03("DIASR").Total
                values03("DIASS").Cap1 = values03("DIASS").Total

                'solo suma las faltas 
                values03("DAUS").Cap1 = values03("DINCAP").Cap1 + values03("DIASM").Cap1 + values03("DIAST").Cap1 + values03("DIASF").Cap1 + values03("DIASO").Cap1 + values03("DIASP").Cap1 + values03("DIASR").Cap1 + values03("DIASS").Cap1
                values03("DAUS").Total = values03("DINCAP").Total + values03("DIASM").Total + values03("DIAST").Total + values03("DIASF").Total + values03("DIASO").Total + values03("DIASP").Total + values03("DIASR").Total + values03("DIASS").Total
                values03("DAUS").Total = values03("DIASF").Total + values03("DINCAP").Total + values03("DIASM").Total + values03("DIAST").Total + values03("DIASO").Total + values03("DIASP").Total + values03("DIASR").Total + values03("DIASS").Total

                'Descuento de Ausentismos 
                values03("DNOM").Total = values03("DNOM").Total - values03("DAUS").Total
            End If

            If values03("DNOM").Total < 0 Then
                values03("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' The worker's key is shown with the message so the failing worker can be found. DNOM
            ' keeps whatever was assigned before the error.
            MessageBox.Show("c_DNOM_DiasDeNomina(" + values01.Clave.Trim + "): " + ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Procesa el concepto 49 de previsión social en base a los conceptos marcados 
    ''' en la fornula del concepto
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim values01 As CLS_TRABAJADORc
        Dim values02 As CLS_PERIODO
        Dim values03 As CLS_COLLECTION_CONCEPTOS
        Dim Valor49, Valor50, TOTAL As Double
        Dim Vdiast, Vestatus As Integer


        Try

            'PARAMETROS 
            values01 = mTRABAJADOR 'trabajador actual
            values02 = mPERIODO 'rangos de fecha
            values03 = mCONCEPTOS 'conceptos que se calcularan para el trabajador actual
            ' The sum is a Double stored in an Integer, so it is rounded half to even. For
            ' example, 6.5 becomes 6 and 7.5 becomes 8.
            Vdiast = values03.Item("DNOM").Total + values03.Item("DPEND").Total
            ' The daily base is the UMA only when the concept's AplicaUma is exactly "SI". Any
            ' other value uses SalarioMinimoDf.
            Valor49 = IIf(values03("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Valor50 = Valor49 * Vdiast
            ' Truncate drops the fraction toward zero. For example, 103.74 × 7 = 726.18 becomes
            ' 726.
            Valor50 = System.Math.Truncate(CDec(Valor50))


            'se busca el valor en los conceptos activos y sumar con el concepto DNOM y DPEND a 
            'la EX49 
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CODIGO As String
            For Each CONCEPTO In mCONCEPTOS
                CODIGO = CONCEPTO.Clave.Trim + ","
                ' InStr gives the match position, and And with True (-1) keeps that position, so
                ' the test passes whenever the code is found and the type is "P". Each key is
                ' searched between commas, with a comma put before the list, so every entry in
                ' ConceptosPrevisionSocial, the last one included, must end in a comma.
                If InStr("," + gPARAMS02.ConceptosPrevisionSocial.Replace(" ", ""), "," + CODIGO) And CONCEPTO.TipoConcepto.Trim = "P" Then
                    ' This adds onto the existing Total rather than replacing it. The starting
                    ' value of "49" must be set before this runs, and running the function twice
                    ' adds the matching concepts twice.
                    values03("49").Total += CONCEPTO.Total
                End If
            Next

            ' EX49 takes the accumulated amount up to the limit of base times days.
            values03("EX49").Total = Math.Min(values03("49").Total, Valor50)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Calcula los dias de vacaciones 
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con los datos del trabajador</param>
    ''' <param name="mPERIODO">Objeto con los datos del periodo de la nomina</param>
    ''' <param name="mCONCEPTOS">Collection de conceptos que tiene el trabajador</param>
    ''' <remarks>
    ''' </remarks>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim values01 As CLS_TRABAJADORc
        Dim values02 As CLS_PERIODO
        Dim values03 As CLS_COLLECTION_CONCEPTOS
        Dim Vdiasv As Integer
        Dim Vsaldo As Integer = 0

        Try

            'PARAMETROS 
            values01 = mTRABAJADOR 'trabajador actual
            values02 = mPERIODO 'rangos de fecha
            values03 = mCONCEPTOS ' conceptos que se calcularan para el trabajador actual

            'validaciones del concepto 
            'si el concepto fue capturado, rescata el valor y termina 
            If values03("DVAC").Capturado Then
                ' A captured Cap1 of 0 does not overwrite Total, so DVAC keeps its earlier value
                ' instead of being cleared.
                If values03("DVAC").Cap1 <> 0 Then
                    values03("DVAC").Total = values03("DVAC").Cap1
                End If
            Else
                'con info del matrix 
                Vdiasv = values01.DiasVacaciones

                'carga sueldo cuando es positivo 
                'no se toma en cuenta el sueldo 
                If Vdiasv > 0 Then
                    values03("DVAC").Total = Vdiasv
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
            Exit Function
        End Try
    End Function

End Class
