' Per-concept payroll formulas for CLS_RSA. Each method looks up one concept in the collection it
' receives by key, sets that concept's Total, and usually sets its Exento and Gravado as well.
' When a concept is captured, the first nonzero of Cap1, Cap2 and Cap3 replaces any calculated
' amount. Several methods also add into shared running totals: PGR1, PGR2 and EXEN.
' d_51_ISPT_SegunTabla reads PGR1 only once, so every method that adds to PGR1 must run before it.
' Each method catches its own exceptions and shows them in a message box, which can leave a
' concept partly updated.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_NOMINA


Partial Public Class CLS_RSA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Only the captured branch can change Total. When 32B is not captured, its incoming Total
    ''' still feeds PGR2 and is treated as fully taxable. PGR2 is incremented rather than assigned,
    ''' so calling this twice on the same collection counts the amount twice.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try


            oCONCEPTOS = mCONCEPTOS
            ' Cap1 takes priority over Cap2, and Cap3 is ignored here. A captured concept whose
            ' Cap1 and Cap2 are both zero is forced to 0.
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If


            End If
            '----------IMSS-----------
            oCONCEPTOS("PGR2").Total += oCONCEPTOS("32B").Total
            '-----------------
            mCONCEPTOS("32B").Exento = 0#
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount overrides the calculation. Otherwise a flat amount from gPARAMS02 is
    ''' chosen by the worker's category, and it is paid only when concept DAUS totals zero. Exento
    ''' is always 0, so Gravado equals Total.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim salmin As Double, uma As Double
            salmin = gPARAMS02.SalarioMinimoDf
            Dim oFORMULA As CLS_CONCEPTO

            oFORMULA = mCONCEPTOS("40")


            If oFORMULA.Capturado Then


                If oFORMULA.Cap1 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap1

                ElseIf oFORMULA.Cap2 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap2

                ElseIf oFORMULA.Cap3 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap3

                Else
                    oFORMULA.Total = 0

                End If


            Else
                ' When DAUS is nonzero, Total is not written at all. Concept 40 keeps whatever it
                ' held before, and that value is still taxed below.
                If mCONCEPTOS("DAUS").Total = 0 Then
                    ' The comparison is made after trimming. Any category other than exactly "C",
                    ' including an empty one, gets PremioPuntualidadSc.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        oFORMULA.Total = gPARAMS02.PremioPuntualidadCc
                    Else
                        oFORMULA.Total = gPARAMS02.PremioPuntualidadSc
                    End If

                End If

            End If


            oFORMULA.Exento = 0

            oFORMULA.Gravado = oFORMULA.Total - oFORMULA.Exento

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' On the non-captured path, only the branch/position pair "003"/"005" gets a value, and that
    ''' value is the concept's own Cap1. For every other worker, Total keeps its prior value and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim salmin As Double, uma As Double
            salmin = gPARAMS02.SalarioMinimoDf
            Dim oFORMULA As CLS_CONCEPTO

            oFORMULA = mCONCEPTOS("41")


            If oFORMULA.Capturado Then
                If oFORMULA.Cap1 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap1
                ElseIf oFORMULA.Cap2 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap2
                ElseIf oFORMULA.Cap3 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap3
                Else
                    oFORMULA.Total = 0
                End If

            Else
                ' VB's And evaluates both operands, so ClavePuesto is trimmed even when the branch
                ' test already failed.
                If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                    oFORMULA.Total = oFORMULA.Cap1

                End If

            End If


            oFORMULA.Exento = 0

            oFORMULA.Gravado = oFORMULA.Total - oFORMULA.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The calculated contribution is daily salary × counted days × a percentage. It is capped at a
    ''' ceiling derived from GetSalarioMinimo_, and the whole result is recorded as exempt, both on
    ''' the concept and in EX42/EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTOPE_EXENTO As Double = 0
        Dim mTOPE_NO_EXENTO As Double = 0
        Try
            Dim Str_Path As String
            Dim Obj_CLS_Trabajador As CLS_TRABAJADORc
            Dim Dbl_DiasTrabajados As Double
            Dim Int_DiasPeriodo As Integer
            Dim Obj_CLS_Periodo As CLS_PERIODO
            Dim Dbl_FondoAhorro As Double
            Dim Dbl_PorcentajeFondoAhorro As Double
            Dim Dbl_DiasAusentismos As Double
            Dim Dbl_Exento As Double, Dbl_UMA As Double
            Dim Obj_CLS_CONCEPTOs_COL As CLS_COLLECTION_CONCEPTOS

            Obj_CLS_Periodo = mPERIODO
            Obj_CLS_Trabajador = mTRABAJADOR
            Obj_CLS_CONCEPTOs_COL = mCONCEPTOS


            ' The captured branch looks only at Cap1 and sets only Total. Exento, Gravado, EX42
            ' and EXEN are left untouched in that case.
            If mCONCEPTOS("42").Capturado Then
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                Else
                    mCONCEPTOS("42").Total = 0
                End If

            Else
                '------------------PARAMETROS-----------------

                '--------LEYES-------------
                Dbl_UMA = GetSalarioMinimo_(Obj_CLS_Trabajador, Obj_CLS_Periodo)
                ' Example: a GetSalarioMinimo_ result of 100 gives 100 × 30.4166 × 10 × 0.13 =
                ' 3954.158. This is then halved to 1977.079, which becomes the cap on the
                ' contribution.
                Dbl_Exento = Dbl_UMA * 30.4166 * 10 * 0.13
                Dbl_Exento = Dbl_Exento / 2

                '------------------
                Int_DiasPeriodo = Obj_CLS_Periodo.Dias
                ' Counted days are DVIG + DVAC + SEPD. A sum at or below zero is forced to 0,
                ' which makes the contribution 0.
                Dbl_DiasTrabajados = Obj_CLS_CONCEPTOs_COL("DVIG").Total + Obj_CLS_CONCEPTOs_COL("DVAC").Total + Obj_CLS_CONCEPTOs_COL("SEPD").Total

                Dbl_DiasAusentismos = Obj_CLS_CONCEPTOs_COL("DVAC").Total + Obj_CLS_CONCEPTOs_COL("DIASC").Total + Obj_CLS_CONCEPTOs_COL("DPEND").Total + Obj_CLS_CONCEPTOs_COL("DDESC").Total + Obj_CLS_CONCEPTOs_COL("SEPD").Total
                mTOPE_NO_EXENTO = Obj_CLS_CONCEPTOs_COL("DAUS").Total


                If Dbl_DiasTrabajados <= 0 Then
                    Dbl_DiasTrabajados = 0
                End If

                ' The first character of the trimmed TipoTrabajador selects the rate: "S" gives
                ' FondoAhorroSp, and anything else gives FondoAhorroCp. An empty value yields ""
                ' from Mid, so it falls to Cp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Dbl_PorcentajeFondoAhorro = gPARAMS02.FondoAhorroSp
                Else
                    Dbl_PorcentajeFondoAhorro = gPARAMS02.FondoAhorroCp
                End If

                ' Example: SueldoDiario 300 × 15 days × 0.13 = 585. That is below a 1977.079 cap,
                ' so Total is 585.
                Dbl_FondoAhorro = Obj_CLS_Trabajador.SueldoDiario * Dbl_DiasTrabajados * Dbl_PorcentajeFondoAhorro


                ' After this cap, the amount never exceeds Dbl_Exento. Because Exento is then set
                ' equal to Total, Gravado on this branch is always 0.
                If Dbl_FondoAhorro > Dbl_Exento Then
                    Dbl_FondoAhorro = Dbl_Exento
                End If



                ' Cap1 is overwritten with the counted days. After a non-captured run, Cap1 of
                ' concept 42 therefore holds days, not an amount.
                mCONCEPTOS("42").Cap1 = Dbl_DiasTrabajados
                mCONCEPTOS("42").Total = Dbl_FondoAhorro
                mCONCEPTOS("EX42").Total = Dbl_FondoAhorro
                ' EXEN is a running total and is incremented, not assigned. Repeating the call
                ' would add EX42 again.
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX42").Total
                mCONCEPTOS("42").Exento = Dbl_FondoAhorro
                mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no calculated branch. An uncaptured 42A keeps its prior Total. Exento and Gravado
    ''' are both zeroed, so the amount counts as neither exempt nor taxable.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oFORMULA As CLS_CONCEPTO

            oFORMULA = mCONCEPTOS("42A")


            If oFORMULA.Capturado Then
                If oFORMULA.Cap1 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap1
                ElseIf oFORMULA.Cap2 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap2
                ElseIf oFORMULA.Cap3 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap3
                Else
                    oFORMULA.Total = 0
                End If


            End If


            oFORMULA.Exento = 0
            oFORMULA.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked: any nonzero Cap overrides, with Cap1 before Cap2 before Cap3. If
    ''' all three are zero, the existing Total is kept and is still added to PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            oCONCEPTOS = mCONCEPTOS


            If oCONCEPTOS("43").Cap1 <> 0 Then
                oCONCEPTOS("43").Total = oCONCEPTOS("43").Cap1
            ElseIf oCONCEPTOS("43").Cap2 <> 0 Then
                oCONCEPTOS("43").Total = oCONCEPTOS("43").Cap2
            ElseIf oCONCEPTOS("43").Cap3 <> 0 Then
                oCONCEPTOS("43").Total = oCONCEPTOS("43").Cap3

            End If

            ' PGR1 is the taxable base that d_51_ISPT_SegunTabla turns into tax. This method must
            ' therefore run before that one.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("43").Total
            oCONCEPTOS("43").Exento = 0

            oCONCEPTOS("43").Gravado = oCONCEPTOS("43").Total - oCONCEPTOS("43").Exento
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is not captured and the period is flagged IsFondoAhorro, Total becomes the
    ''' annual accumulation of concept 54 from mANUALES. In other periods Total is left unchanged.
    ''' Both Exento and Gravado are zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mMOVIMIENTOS As CLS_COLLECTION_CONCEPTOS
            Dim oFORMULA As CLS_CONCEPTO
            mMOVIMIENTOS = mANUALES
            oFORMULA = mCONCEPTOS("44")


            If oFORMULA.Capturado Then

                If oFORMULA.Cap1 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap1

                ElseIf oFORMULA.Cap2 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap2

                ElseIf oFORMULA.Cap3 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap3


                Else
                    oFORMULA.Total = 0
                End If

            Else
                '-------------

                If mPERIODO.IsFondoAhorro Then
                    oFORMULA.Total = mMOVIMIENTOS("54").AcumuladoAnual
                End If
            End If

            oFORMULA.Exento = 0

            oFORMULA.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador, using concept 44A and the annual accumulation
    ''' of 54A from mANUALES.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mMOVIMIENTOS As CLS_COLLECTION_CONCEPTOS
            Dim oFORMULA As CLS_CONCEPTO
            mMOVIMIENTOS = mANUALES

            oFORMULA = mCONCEPTOS("44A")

            If oFORMULA.Capturado Then
                If oFORMULA.Cap1 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap1

                ElseIf oFORMULA.Cap2 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap2

                ElseIf oFORMULA.Cap3 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap3

                Else
                    oFORMULA.Total = 0

                End If

            Else
                '---------------
                If mPERIODO.IsFondoAhorro Then
                    oFORMULA.Total = mMOVIMIENTOS("54A").AcumuladoAnual
                End If
            End If

            oFORMULA.Exento = 0
            oFORMULA.Gravado = 0


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This method writes to concept key "43", the same key p_43_ValesGasolina_ uses, so whichever
    ''' runs later decides Total. When not captured, the value comes from the current collection,
    ''' not mANUALES. Example: AcumuladoAnual 5000 for concept 54 and a Total of 800 for concept 71
    ''' give 5000 − 800 / 2 = 4600. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oFORMULA As CLS_CONCEPTO
            oFORMULA = mCONCEPTOS("43")

            If oFORMULA.Capturado Then

                If oFORMULA.Cap1 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap1
                ElseIf oFORMULA.Cap2 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap2
                ElseIf oFORMULA.Cap3 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap3

                Else
                    oFORMULA.Total = 0
                End If

            Else
                oFORMULA.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule as p_43_LiquidacionFondoAhorroTrabajador, but it writes 43A and starts from the
    ''' annual accumulation of 54A. For example, 3000 − 400 / 2 = 2800.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oFORMULA As CLS_CONCEPTO

            oFORMULA = mCONCEPTOS("43A")

            If oFORMULA.Capturado Then

                If oFORMULA.Cap1 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap1
                ElseIf oFORMULA.Cap2 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap2
                ElseIf oFORMULA.Cap3 <> 0 Then
                    oFORMULA.Total = oFORMULA.Cap3

                Else
                    oFORMULA.Total = 0
                End If


            Else
                oFORMULA.Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is a percentage of daily salary over a day count returned for the previous
    ''' accumulation month. It is capped at a whole-number ceiling, rounded, and recorded as exempt.
    ''' It is paid only in the first sequence of payroll types 1 and 2.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            Dim Dbl_DiasAcumula As Double
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ldtTRABAJADOR As DataTable
            Dim ldtDIAS As DataTable
            Dim Int_Ejercicio As Integer
            Dim MesInicio As Integer
            Dim mFECHA As DateTime
            Dim mFECHA2 As DateTime
            Dim DIAS_DEL_MES As Integer
            Dim SALMIN As Double
            Dim UMA As Double
            Dim IMP As Double
            Dim EXE As Double
            Dim GRA As Double
            Dim mYEAR As Integer
            Dim mMONTH As Integer
            Dim oPERIODO As CLS_PERIODO
            Dim mDIAS As Double
            Dim mMAXEXE As Double
            Dim rw() As DataRow
            Dim Str_Where_Adicional As String, Str_Path As String

            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            ' When this day count is 0, the method skips everything. Concept 45, EX49, EXEN and
            ' PGR1 all keep their previous values.
            Dbl_DiasAcumula = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(oTRABAJADOR.Clave.Trim, oPERIODO.Ejercicio, oPERIODO.MesAcumula)


            If Dbl_DiasAcumula <> 0 Then
                Dim Dia As Integer
                Dim UMA_Entero As Integer
                Dim VMDMCPDF As Double
                Dim VMMPD As Double

                Dim Remanente As Integer


                ' CInt rounds halves to even, so 14.5 becomes 14 and 15.5 becomes 16 days.
                Dia = CInt(Dbl_DiasAcumula)
                UMA = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)

                ' The ceiling is UMA × 30 rounded to a whole number. Example: 108.57 × 30 =
                ' 3257.1, which becomes 3257.
                VMDMCPDF = UMA * 30
                VMDMCPDF = Math.Round(VMDMCPDF, 0)


                '----------------------------------------------------------------------------
                Dim PP As Double = 0


                '-----------
                oCONCEPTOS("45").Total = 0.0
                ' And binds tighter than Or, so this reads (type 1 and sequence 1) or (type 2 and
                ' sequence 1). In every other case PP stays 0, and the concept ends with Total 0
                ' after the reset above.
                If oPERIODO.TipoNomina = 1 And oPERIODO.SecuenciaActual = 1 Or oPERIODO.TipoNomina = 2 And oPERIODO.SecuenciaActual = 1 Then
                    'Se paga 100%

                    If oCONCEPTOS("45").Capturado Then
                        'ESPECIAL
                        PP = oCONCEPTOS("45").Cap1
                    Else
                        ' A captured concept uses Cap1 only. Otherwise the amount is SueldoDiario
                        ' × Dia × the Sp or Cp rate, chosen by the first letter of TipoTrabajador.
                        If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            GRA = gPARAMS02.ValesDespensaSp
                            PP = (oTRABAJADOR.SueldoDiario * Dia * GRA)
                        Else
                            GRA = gPARAMS02.ValesDespensaCp
                            PP = (oTRABAJADOR.SueldoDiario * Dia * GRA)
                        End If


                    End If
                End If
                '----------------------------------------------------------------------------

                If PP > VMDMCPDF Then
                    PP = VMDMCPDF
                End If
                ' The fraction is rounded up only when it exceeds 0.5. Example: 315.525 becomes
                ' 316, while 315.5 becomes 315. Negative amounts are truncated toward zero.
                If PP - Decimal.Truncate(PP) > 0.5 Then
                    PP = Decimal.Add(Decimal.Truncate(PP), 1)
                Else
                    PP = Decimal.Truncate(PP)
                End If

                oCONCEPTOS("45").Total = PP
                '--------Todo a pago-------

                Dim UMA_PX49 As Double = IIf(oCONCEPTOS("45").Total <= VMDMCPDF, oCONCEPTOS("45").Total, VMDMCPDF)

                ' PP was capped at the whole-number ceiling before rounding, so Total cannot
                ' exceed VMDMCPDF. As a result UMA_PX49 equals Total, EX49 takes the full amount,
                ' the PGR1 increment is 0, and Gravado is 0.
                oCONCEPTOS("EX49").Total = UMA_PX49
                oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX49").Total


                oCONCEPTOS("PGR1").Total += (oCONCEPTOS("45").Total - oCONCEPTOS("EX49").Total)
                oCONCEPTOS("45").Exento = UMA_PX49
                oCONCEPTOS("45").Gravado = oCONCEPTOS("45").Total - oCONCEPTOS("45").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is a day count paid at 40% of daily salary, Cap2 is a day count paid at full salary,
    ''' and Cap3 is a fixed amount. Example: SueldoDiario 250 with Cap1 3 gives 250 × 0.4 × 3 = 300.
    ''' With all caps zero, the prior Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc


            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            If oCONCEPTOS("46").Cap1 <> 0 Then
                oCONCEPTOS("46").Total = oTRABAJADOR.SueldoDiario * 0.4 * oCONCEPTOS("46").Cap1
            ElseIf oCONCEPTOS("46").Cap2 <> 0 Then
                oCONCEPTOS("46").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("46").Cap2
            ElseIf oCONCEPTOS("46").Cap3 <> 0 Then
                oCONCEPTOS("46").Total = oCONCEPTOS("46").Cap3

            End If
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("46").Total
            oCONCEPTOS("46").Exento = 0.0

            oCONCEPTOS("46").Gravado = oCONCEPTOS("46").Total - oCONCEPTOS("46").Exento
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Any nonzero Cap sets Total, in the order Cap1, Cap2, Cap3. Otherwise Total is kept. Either
    ''' way it is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim MES As Integer
            Dim SALMIN As Double
            Dim UMA As Double
            Dim DIARIO As Double

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("50").Cap1 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
            ElseIf oCONCEPTOS("50").Cap2 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap2
            ElseIf oCONCEPTOS("50").Cap3 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap3

            End If
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("50").Total
            oCONCEPTOS("50").Exento = 0.0

            oCONCEPTOS("50").Gravado = oCONCEPTOS("50").Total - oCONCEPTOS("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same cap-priority rule as p_50_AJUSTE_SUELDOS_NETOS_, applied to concept 56B. Its
    ''' Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("56B").Cap1 <> 0 Then
                oCONCEPTOS("56B").Total = oCONCEPTOS("56B").Cap1
            ElseIf oCONCEPTOS("56B").Cap2 <> 0 Then
                oCONCEPTOS("56B").Total = oCONCEPTOS("56B").Cap2
            ElseIf oCONCEPTOS("56B").Cap3 <> 0 Then
                oCONCEPTOS("56B").Total = oCONCEPTOS("56B").Cap3
            End If
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("56B").Total
            oCONCEPTOS("56B").Exento = 0
            oCONCEPTOS("56B").Gravado = oCONCEPTOS("56B").Total - oCONCEPTOS("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes, into 51B, the tax attributable to the taxable part of concept 31, but only when 31
    ''' carries Reglamento 86. It finds a marginal rate by comparing CalculoReglamento113_ on the
    ''' monthly salary alone against the monthly salary plus a monthly share of that amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oIMPS1 As New CLS_IMPUESTOS
        Dim oIMPS2 As New CLS_IMPUESTOS
        Dim oIMPS3 As New CLS_IMPUESTOS
        Try
            Dim PGRAVADO As Double
            Dim PTU As Double
            Dim Sueldo_Mensual As Double
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim DIAS_MES As Integer
            Dim RESULT As Double
            Dim dblIMPUESTO As Double
            Dim dblPARCIAL As Double
            Dim dblPARCIAL2 As Double
            Dim dblSUELDO_PTU_DIA As Double
            Dim dblSUELDO_PTU_DIA_2 As Double

            oCONCEPTOS = mCONCEPTOS

            ' The month length is taken from the period's FechaInicial. Example: in a 30-day
            ' month, a SueldoDiario of 200 gives Sueldo_Mensual 6000, which oIMPS1 uses as the
            ' baseline.
            DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Sueldo_Mensual = mTRABAJADOR.SueldoDiario * DIAS_MES
            '-----------------------------------------------------------------------

            oIMPS1.CalculoReglamento113_(Sueldo_Mensual)

            '--------------------------------------------------------
            If oCONCEPTOS("31").Reglamento = 86 Then
                ' The taxable part of 31 is its Total minus the exempt EX31. Dividing by 365 and
                ' multiplying by 30.4 (evaluated left to right) gives the monthly share. Example:
                ' 3650 / 365 × 30.4 = 304.
                PTU = oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total
                dblSUELDO_PTU_DIA = PTU / 365 * 30.4
                dblSUELDO_PTU_DIA_2 = Sueldo_Mensual + dblSUELDO_PTU_DIA
                oIMPS2.CalculoReglamento113_(dblSUELDO_PTU_DIA_2)
                '--------------------------------------------------------
                dblIMPUESTO = oIMPS2.ISPT - oIMPS1.ISPT
                '--------------------------------------------------------
                If dblSUELDO_PTU_DIA <> 0 Then
                    ' The rate is the extra ISPT divided by the monthly share, and it is applied
                    ' to the whole taxable amount. Example: an extra 30.4 over a share of 304
                    ' gives 0.1, so 3650 × 0.1 = 365 goes to 51B. A zero share skips the division
                    ' and yields 0.
                    dblPARCIAL = dblIMPUESTO / dblSUELDO_PTU_DIA
                    dblPARCIAL2 = PTU * dblPARCIAL

                Else
                    dblPARCIAL2 = 0
                End If
                '------------------------- REGLAMENTO 86

            Else
                ' 51B is always overwritten. It is 0 whenever concept 31 is not under Reglamento
                ' 86.
                dblPARCIAL2 = 0

            End If
            oCONCEPTOS("51B").Total = dblPARCIAL2


        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Turns the accumulated PGR1 into tax (IMP1) and subsidy (CRED) using the period's Tabla_Ispt
    ''' tables. The net goes to 51 if positive or to 51A if negative, and captured values on 51 or
    ''' 51A can then override it. Only additions to PGR1 made before this call are taxed.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            Dim PGRAVADO As Double
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim IMPUESTO As Double
            Dim SUBSIDIO As Double
            Dim RESULTADO As Double
            Dim oPERIODO As CLS_PERIODO

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            PGRAVADO = oCONCEPTOS("PGR1").Total

            IMPUESTO = 0.0
            SUBSIDIO = 0.0

            ' When PGR1 is zero or negative, no table lookup happens, and IMP1 and CRED are both
            ' written as 0.
            If PGRAVADO > 0.0 Then
                IMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGRAVADO)
                SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGRAVADO)
            End If

            oCONCEPTOS("IMP1").Total = IMPUESTO
            oCONCEPTOS("CRED").Total = SUBSIDIO
            RESULTADO = (oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total)

            ' When tax and subsidy are exactly equal, neither 51 nor 51A is written, so both keep
            ' their previous totals. Example: IMPUESTO 500 and SUBSIDIO 120 put 380 in 51 and 0 in
            ' 51A.
            If RESULTADO > 0.0 Then

                oCONCEPTOS("51").Total = RESULTADO
                oCONCEPTOS("51A").Total = 0.0

            ElseIf RESULTADO < 0.0 Then

                oCONCEPTOS("51").Total = 0.0
                ' 51A stores the negative net as is. Example: IMPUESTO 90 and SUBSIDIO 150 leave
                ' −60 in 51A.
                oCONCEPTOS("51A").Total = RESULTADO

            End If
            '-----------------------
            If oCONCEPTOS("51").Capturado Then
                ' Capturing 51 clears 51A. If all three caps are zero, 51 keeps the calculated
                ' value.
                oCONCEPTOS("51A").Total = 0
                If oCONCEPTOS("51").Cap1 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                ElseIf oCONCEPTOS("51").Cap2 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
                ElseIf oCONCEPTOS("51").Cap3 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3

                End If
            End If
            '-----------------------
            If oCONCEPTOS("51A").Capturado Then
                ' 51A is checked last. If both concepts are captured, 51 ends at 0 and 51A takes
                ' its own first nonzero cap.
                oCONCEPTOS("51").Total = 0
                If oCONCEPTOS("51A").Cap1 <> 0 Then
                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1
                ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then
                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2
                ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then
                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3
                End If

            End If
            '-----------------------

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
