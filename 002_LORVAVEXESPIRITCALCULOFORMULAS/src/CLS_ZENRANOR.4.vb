' Computes earning concepts for one worker and one period, writing results in place into the
' concept collection passed in, looked up by concept code. Each routine picks an amount from the
' captured values Cap1, Cap2 and Cap3, or derives it from wage and day counts, then sets Total,
' Exento and Gravado. Several routines also add into shared accumulators such as PGR1, PGR2, PGR3,
' EXEN and the EX-prefixed exempt concepts, so each routine must run only once per calculation or
' those sums double. Some routines read concepts that must already be filled (DNOM, DVAC, DIASC,
' 14, 54, 71). Routines return nothing, and any exception is shown in a message box after whatever
' fields were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO


#Region "PERCEPCIONES"

#Region "Ayuda Renta"
    ''' <summary>
    ''' Pays concept 27 only on the month-closing run of a CATORCENAL period. It takes the first
    ''' non-zero of Cap1, Cap2 and Cap3, adds it to PGR1, and treats all of it as taxable. Total is
    ''' zeroed first, so on any other period it stays 0 and adds nothing.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cols As CLS_COLLECTION_CONCEPTOS
            Dim oCon As CLS_PERIODO
            cols = mCONCEPTOS
            oCon = mPERIODO

            cols("27").Total = 0
            ' Plain And evaluates both sides, so IsMesFin is read even when the category does not
            ' match.
            If oCon.Categoria = "CATORCENAL" And oCon.IsMesFin Then
                If cols("27").Cap1 <> 0 Then
                    cols("27").Total = cols("27").Cap1
                ElseIf cols("27").Cap2 <> 0 Then
                    cols("27").Total = cols("27").Cap2
                ElseIf cols("27").Cap3 <> 0 Then
                    cols("27").Total = cols("27").Cap3
                End If
                cols("PGR1").Total += cols("27").Total

                cols("27").Exento = 0
                cols("27").Gravado = cols("27").Total - cols("27").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Variant of concept 27 that depends only on the captured flag. Total is reset to 0 and then
    ''' set to Cap1 when captured. It is added to PGR1 in every case, which adds nothing when it is
    ''' 0.
    ''' </summary>
    Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cols As CLS_COLLECTION_CONCEPTOS
            Dim oCon As CLS_PERIODO
            cols = mCONCEPTOS
            oCon = mPERIODO

            cols("27B").Total = 0
            If cols("27B").Capturado Then
                cols("27B").Total = cols("27B").Cap1
            End If
            cols("PGR1").Total += cols("27B").Total

            cols("27B").Exento = 0
            cols("27B").Gravado = cols("27B").Total - cols("27B").Exento

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Total is not reset here, so when Cap1, Cap2 and Cap3 are all zero the Total already stored
    ''' in concept 28 is what gets added to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cols As CLS_COLLECTION_CONCEPTOS
            cols = mCONCEPTOS

            If cols("28").Cap1 <> 0 Then
                cols("28").Total = cols("28").Cap1
            ElseIf cols("28").Cap2 <> 0 Then
                cols("28").Total = cols("28").Cap2
            ElseIf cols("28").Cap3 <> 0 Then
                cols("28").Total = cols("28").Cap3
            End If
            cols("PGR1").Total += cols("28").Total

            cols("28").Exento = 0
            cols("28").Gravado = cols("28").Total - cols("28").Exento

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 28: first non-zero capture wins, otherwise the stored Total stays
    ''' and is still added to PGR1. Nothing is exempt.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cols As CLS_COLLECTION_CONCEPTOS
            cols = mCONCEPTOS

            If cols("29").Cap1 <> 0 Then
                cols("29").Total = cols("29").Cap1
            ElseIf cols("29").Cap2 <> 0 Then
                cols("29").Total = cols("29").Cap2
            ElseIf cols("29").Cap3 <> 0 Then
                cols("29").Total = cols("29").Cap3
            End If
            cols("PGR1").Total += cols("29").Total

            cols("29").Exento = 0
            cols("29").Gravado = cols("29").Total - cols("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    ' ---------------------------------------------------------
    ' Aguinaldo
    ' ---------------------------------------------------------
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 is a number of days multiplied by the daily wage. When captured, a zero Cap1 falls
        ' back to Cap2 as a direct amount. When not captured, Cap1 times the wage is always used.
        ' Example: Cap1 15, SueldoDiario 200 gives Total 3000.
        Try

            ' Calculo el total
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If

            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim sManuales As Double

            ' Calculo la exencion del concepto
            sManuales = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            sManuales -= mANUALES("EX30").AcumuladoAnual
            sManuales = IIf(sManuales < 0, 0, sManuales)

            ' Calculamos los exentos de aguinaldo de momento solo por salarios minimos
            If mCONCEPTOS("30").Total > sManuales Then
                mCONCEPTOS("EX30").Total = sManuales
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)     ' Flujos libres de impuestos neto
                mCONCEPTOS("30").Exento = IIf(sManuales <= 0, 0.01, sManuales)
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' At or under the ceiling the whole amount is exempt. PGR2 therefore receives 0,
                ' and Gravado is 0.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)     ' Flujos libres de impuestos neto
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ' ---------------------------------------------------------
    ' Ptu pago
    ' ---------------------------------------------------------
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCon As CLS_PERIODO = mPERIODO
            Dim oCols As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCols("31").Capturado Then
                If oCols("31").Cap1 <> 0 Then
                    oCols("31").Total = oCols("31").Cap1
                ElseIf oCols("31").Cap2 <> 0 Then
                    oCols("31").Total = oCols("31").Cap2
                ElseIf oCols("31").Cap3 <> 0 Then
                    oCols("31").Total = oCols("31").Cap3
                Else
                    oCols("31").Total = 0
                End If
            End If

            Dim sManuales As Double

            ' SOLO salarios mínimos
            sManuales = GetSalarioMinimo_(oTrab, oCon) * 15

            If oCols("31").Total > sManuales Then
                oCols("EX31").Total = sManuales
                oCols("PGR3").Total += (oCols("31").Total - oCols("EX31").Total)    ' Flujos libres de impuestos neto
                oCols("31").Exento = sManuales
                oCols("31").Gravado = oCols("31").Total - oCols("31").Exento
            Else
                ' The whole amount is exempt, so PGR3 receives 0 here.
                oCols("EX31").Total = oCols("31").Total
                oCols("PGR3").Total += (oCols("31").Total - oCols("EX31").Total)    ' Flujos libres de impuestos
                oCols("31").Exento = oCols("31").Total
                oCols("31").Gravado = oCols("31").Total - oCols("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap3 is used, and only when captured. Otherwise the stored Total is kept. The amount is
    ''' fully taxable and is not added to any PGR group.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cols As CLS_COLLECTION_CONCEPTOS
            Cols = mCONCEPTOS

            ' Compensacion del ptu
            If Cols("31A").Capturado Then
                mCONCEPTOS("31A").Total = mCONCEPTOS("31A").Cap3
            End If
            mCONCEPTOS("31A").Exento = 0
            mCONCEPTOS("31A").Gravado = mCONCEPTOS("31A").Total - mCONCEPTOS("31A").Exento

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function


    ' ------------------------------------------------------------------------------------------------------
    ' Gratificacion por retiro
    ' ------------------------------------------------------------------------------------------------------
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCols As CLS_COLLECTION_CONCEPTOS
            oCols = mCONCEPTOS

            ' Calcula el total
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If

            oCols("PGR2").Total += oCols("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ' ---------------------------------------------------------
    ' Premio de puntualidad
    ' ---------------------------------------------------------
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim SalarioMinimo As Double
            Dim SalarioMinimoZona As Double
            Dim O As CLS_CONCEPTO

            SalarioMinimo = gPARAMS02.SalarioMinimoDf
            O = mCONCEPTOS("40")

            If O.Capturado Then
                If O.Cap1 <> 0 Then
                    O.Total = O.Cap1
                ElseIf O.Cap2 <> 0 Then
                    O.Total = O.Cap2
                ElseIf O.Cap3 <> 0 Then
                    O.Total = O.Cap3
                Else
                    O.Total = 0
                End If
            Else
                If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                    O.Total = O.Cap1
                End If
            End If

            O.Exento = 0
            O.Gravado = O.Total - O.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ' ---------------------------------------------------------
    ' Premio de asistencia
    ' ---------------------------------------------------------
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim SalarioMinimo As Double
            Dim SalarioMinimoZona As Double
            Dim O As CLS_CONCEPTO

            SalarioMinimo = gPARAMS02.SalarioMinimoDf
            O = mCONCEPTOS("41")

            If O.Capturado Then
                If O.Cap1 <> 0 Then
                    O.Total = O.Cap1
                ElseIf O.Cap2 <> 0 Then
                    O.Total = O.Cap2
                ElseIf O.Cap3 <> 0 Then
                    O.Total = O.Cap3
                Else
                    O.Total = 0
                End If
            Else
                If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                    O.Total = O.Cap1
                End If
            End If

            O.Exento = 0
            O.Gravado = O.Total - O.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


    ' ---------------------------------------------------------
    ' Fondo de ahorro
    ' ---------------------------------------------------------
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try

            Dim diasvigentes As Double
            Dim diasNoLaborados As Double = 0
            Dim diasActuales As Double = 0
            Dim diasNormales As Double

            Dim TotalFondo As Double
            Dim Porcentaje As Double
            Dim SalarioMinimo As Double
            Dim Cols As CLS_COLLECTION_CONCEPTOS
            Dim Per As CLS_PERIODO
            Dim Trab As CLS_TRABAJADORc
            Dim Preciosalariominimo As Double
            Dim Salarioquincenal As Double


            Per = mPERIODO
            Trab = mTRABAJADOR

            Cols = mCONCEPTOS
            SalarioMinimo = GetSalarioMinimo_(Trab, Per)

            ' The cap is the minimum wage times 30.4166 times 10 times 0.13, divided by 30 and
            ' multiplied by 14. Example: wage 100 gives 3041.66, then 30416.6, then 3954.158, then
            ' 131.805, then about 1845.27.
            Salarioquincenal = SalarioMinimo * 30.4166
            Preciosalariominimo = Salarioquincenal * 10 * 0.13
            Preciosalariominimo = Preciosalariominimo / 30
            Preciosalariominimo = Preciosalariominimo * 14

            ' Total is cleared before the captured check. Cap1 is cleared only when the amount
            ' is not captured.
            If Not Cols("42").Capturado Then Cols("42").Cap1 = 0
            Cols("42").Total = 0

            ' A captured Cap1 is taken as the amount. Exento and Gravado set in this branch are
            ' overwritten after the cap further down.
            If mCONCEPTOS("42").Capturado Then

                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    TotalFondo = mCONCEPTOS("42").Total
                Else
                    TotalFondo = 0
                    mCONCEPTOS("42").Total = TotalFondo
                End If

                Cols("42").Exento = TotalFondo
                Cols("42").Gravado = Cols("42").Total - Cols("42").Exento

            Else

                ' Whole keys of the comma-separated parameter lists are matched. These exits skip
                ' the cap and the EX42/EXEN updates, so those keep their earlier values.
                If InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & Trab.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                If InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & Trab.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                ' PL workers get Cap1, Total and Exento cleared and leave early. Gravado, EX42 and
                ' EXEN are left untouched.
                If Trab.TipoTrabajador.Trim = "PL" Then

                    Cols("42").Cap1 = 0
                    Cols("42").Total = 0
                    Cols("42").Exento = 0

                    Exit Function

                End If

                ' Dias 
                diasvigentes = Cols("DVIG").Total + Cols("DVAC").Total + Cols("SEPD").Total
                diasActuales = Cols("DVAC").Total + Cols("DIASC").Total + Cols("DPEND").Total + Cols("SEPD").Total
                diasNoLaborados = Cols("DAUS").Total

                diasNormales = Cols("DNOM").Total + diasActuales - diasNoLaborados
                If diasNormales <= 0 Then
                    diasNormales = 0
                End If

                ' A CategoriaFactor starting with S selects FondoAhorroSp, and anything else
                ' selects FondoAhorroCp.
                If Mid(mTRABAJADOR.CategoriaFactor.Trim, 1, 1) = "S" Then
                    Porcentaje = gPARAMS02.FondoAhorroSp
                Else
                    Porcentaje = gPARAMS02.FondoAhorroCp
                End If

                ' The rate applies to wage times days plus concept 14. Example: wage 200 over 14
                ' days plus 100 gives 2900, and a rate of 0.13 turns that into 377.
                TotalFondo = (Trab.SueldoDiario * diasNormales + Cols("14").Total) * Porcentaje

                ' Cap1 stores the day count used, so it can be shown alongside the amount.
                Cols("42").Cap1 = diasNormales
                Cols("42").Total = TotalFondo

                'Seleccionando entre normal o finiquito
                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                    TotalFondo = 0
                    mCONCEPTOS("42").Cap1 = TotalFondo
                    mCONCEPTOS("42").Cap2 = TotalFondo
                    mCONCEPTOS("42").Cap3 = TotalFondo
                    mCONCEPTOS("42").Total = TotalFondo
                    mCONCEPTOS("42").Capturado = False
                End If

            End If

            ' The cap also applies to captured amounts, so a captured value above it is reduced as
            ' well.
            If TotalFondo > Preciosalariominimo Then
                TotalFondo = Preciosalariominimo
            End If

            Cols("42").Total = TotalFondo

            Cols("EX42").Total = TotalFondo
            Cols("EXEN").Total += Cols("EX42").Total

            Cols("42").Exento = TotalFondo
            Cols("42").Gravado = Cols("42").Total - Cols("42").Exento

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest on the savings fund. When captured, the first non-zero capture becomes Total. When
    ''' not captured, the stored Total is kept. Both Exento and Gravado are set to 0 rather than
    ''' derived from Total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim T As CLS_CONCEPTO = mCONCEPTOS("42A")

            If T.Capturado Then
                If T.Cap1 <> 0 Then
                    T.Total = T.Cap1
                ElseIf T.Cap2 <> 0 Then
                    T.Total = T.Cap2
                ElseIf T.Cap3 <> 0 Then
                    T.Total = T.Cap3
                Else
                    T.Total = 0
                End If
            End If

            T.Exento = 0
            T.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    '-------------------------------------------------------------------------------'
    '       Vales de Gasolina
    '-------------------------------------------------------------------------------'
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cols As CLS_COLLECTION_CONCEPTOS
            cols = mCONCEPTOS

            If cols("43").Cap1 <> 0 Then
                cols("43").Total = cols("43").Cap1
            ElseIf cols("43").Cap2 <> 0 Then
                cols("43").Total = cols("43").Cap2
            ElseIf cols("43").Cap3 <> 0 Then
                cols("43").Total = cols("43").Cap3
            End If
            cols("PGR1").Total += cols("43").Total

            cols("43").Exento = 0
            cols("43").Gravado = cols("43").Total - cols("43").Exento

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker's share of the fund refund. It comes from the first non-zero capture, or from balance
    ''' 54 when not captured. If no balance 54 exists, the stored Total stays. EX44 is assigned
    ''' rather than added to, so this must run before p_44A or the company share would be
    ''' overwritten.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Cols As CLS_COLLECTION_CONCEPTOS
            Cols = mANUALES

            Dim C As CLS_CONCEPTO = mCONCEPTOS("44")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                If Not mSALDOS("54") Is Nothing Then
                    C.Total = mSALDOS("54").Saldo
                End If
            End If

            mCONCEPTOS("EX44").Total = C.Total
            C.Exento = C.Total
            C.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company share, taken from balance 54A when not captured. It adds onto the EX44 value set by
    ''' p_44, so the two together give the full exempt refund. Like p_44, it is fully exempt.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Cols As CLS_COLLECTION_CONCEPTOS
            Cols = mANUALES

            Dim C As CLS_CONCEPTO = mCONCEPTOS("44A")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                If Not mSALDOS("54A") Is Nothing Then
                    C.Total = mSALDOS("54A").Saldo
                End If
            End If

            mCONCEPTOS("EX44").Total += C.Total
            C.Exento = C.Total
            C.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, only Total of concept 71 is halved, because division binds tighter than
    ''' subtraction. Example: an annual amount of 4000 for 54 and a 71 Total of 600 give 4000 minus
    ''' 300, which is 3700. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("43")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                C.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 43A with the same formula as concept 43 when not captured: the annual
    ''' amount of 54 minus half of the 71 Total. Captured values take priority in Cap1, Cap2, Cap3
    ''' order.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim C As CLS_CONCEPTO = mCONCEPTOS("43A")

            If C.Capturado Then
                If C.Cap1 <> 0 Then
                    C.Total = C.Cap1
                ElseIf C.Cap2 <> 0 Then
                    C.Total = C.Cap2
                ElseIf C.Cap3 <> 0 Then
                    C.Total = C.Cap3
                Else
                    C.Total = 0
                End If
            Else
                C.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


#End Region

End Class
