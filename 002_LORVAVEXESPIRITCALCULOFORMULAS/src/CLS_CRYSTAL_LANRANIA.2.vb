' Computes individual payroll concepts for one worker and period. Each method reads captured
' inputs (Cap1, Cap2, Cap3, Capturado) from the shared concept collection and writes that
' concept's Total, Exento and Gravado back into it. Most methods also add into running aggregate
' concepts such as PGR1, EXEN, EX10 and EX19 with +=, so each should run once per calculation.
' Several read results left by other formulas: 10C reads the exempt parts of 10, 17 and 18, while
' 13, 19 and 20 read day counters such as DVIG, DAUS and DVAC, so those must be filled first.
' Every method catches any exception, shows it in a message box and returns with the collection
' partly updated.
#Region "IMPORTS"

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL



#End Region

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Only acts when 10C was captured; Cap1 is an hour count. The exempt part is half of the pay,
    ''' limited to five minimum wages, and is zeroed when concepts 10, 17 and 18 already exceed that
    ''' limit on their own. Those three must therefore be computed before this method runs.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lTOTAL_10 As Double
            Dim lSALARIO_MINIMO As Double
            Dim lDIOSALARIOMIN As Double

            Dim mPeriodo_ As CLS_PERIODO
            Dim mTrabajador_ As CLS_TRABAJADORc


            mPeriodo_ = mPERIODO
            lCOL_CONCEPTOS = mCONCEPTOS
            mTrabajador_ = mTRABAJADOR

            If lCOL_CONCEPTOS("10C").Capturado Then

                ' Hours are paid at the daily wage spread over 7 and doubled. Example: Cap1 = 4
                ' and SueldoDiario = 350 gives 4 * 50 * 2 = 400.
                lCOL_CONCEPTOS("10C").Total = lCOL_CONCEPTOS("10C").Cap1 * (mTrabajador_.SueldoDiario / 7) * 2
                ' Reset before branching, so a zero Total leaves both parts at 0 and adds nothing
                ' to the aggregates below.
                lCOL_CONCEPTOS("10C").Exento = 0
                lCOL_CONCEPTOS("10C").Gravado = 0
                lSALARIO_MINIMO = GetSalarioMinimo_(mTrabajador_, mPeriodo_)
                ' Cap on the exempt amount. With a minimum wage of 200 the cap is 1000.
                lDIOSALARIOMIN = lSALARIO_MINIMO * 5

                If lCOL_CONCEPTOS("10C").Total <> 0 Then
                    ' Continuing the example: 350 is above a minimum wage of 200, so the else
                    ' branch runs. A worker earning 200 or less would have the whole 400 exempt.
                    If mTrabajador_.SueldoDiario <= lSALARIO_MINIMO Then
                        'LOS SALARIOS DIARIOS MENORES AL SALARIO MINIMO SON EXENTOS
                        lCOL_CONCEPTOS("10C").Exento = lCOL_CONCEPTOS("10C").Total
                        lCOL_CONCEPTOS("10C").Gravado = 0
                    Else
                        ' Half of 400 is 200, which is within the 1000 cap, so 200 is exempt and
                        ' 200 is taxed. With a Total of 2400, half is 1200, so 1000 is exempt and
                        ' 1400 is taxed.
                        If lCOL_CONCEPTOS("10C").Total / 2 <= lDIOSALARIOMIN Then
                            lCOL_CONCEPTOS("10C").Exento = lCOL_CONCEPTOS("10C").Total / 2
                            lCOL_CONCEPTOS("10C").Gravado = lCOL_CONCEPTOS("10C").Total / 2
                        Else
                            lCOL_CONCEPTOS("10C").Exento = lDIOSALARIOMIN
                            lCOL_CONCEPTOS("10C").Gravado = lCOL_CONCEPTOS("10C").Total - lDIOSALARIOMIN
                        End If
                        ' Reads the exempt parts already stored by the other overtime and
                        ' worked-rest formulas. This check runs only for workers above the minimum
                        ' wage.
                        lTOTAL_10 = lCOL_CONCEPTOS("10").Exento + lCOL_CONCEPTOS("17").Exento + lCOL_CONCEPTOS("18").Exento
                        'LOS TOTALES EXENTOS DE LAS HORAS TRIPLES NO PUEDEN SER MAYORES AL SALARIO MIN DE 5 VECES ELSALARIO MINIMO
                        If lTOTAL_10 > lDIOSALARIOMIN Then
                            ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                            lCOL_CONCEPTOS("10C").Exento = 0
                            lCOL_CONCEPTOS("10C").Gravado = lCOL_CONCEPTOS("10C").Total
                        End If
                    End If

                    ' Adds rather than assigns, so EX10 and EXEN keep whatever earlier formulas
                    ' accumulated.
                    lCOL_CONCEPTOS("EX10").Total += lCOL_CONCEPTOS("10C").Exento
                    lCOL_CONCEPTOS("EXEN").Total += lCOL_CONCEPTOS("10C").Exento

                End If
            End If
        Catch lEX As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed amount. A captured Cap1 replaces Total; otherwise Total keeps whatever value it
    ''' already held. The whole amount is added to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(
                           ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS


            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("12").Capturado Then
                mCONCEPTOS_.Item("12").Total = mCONCEPTOS_.Item("12").Cap1
            End If
            ' Runs even when the concept was not captured, so a Total left from before is still
            ' added to PGR1.
            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("12").Total
            mCONCEPTOS_.Item("12").Exento = 0
            mCONCEPTOS_.Item("12").Gravado = mCONCEPTOS_.Item("12").Total - mCONCEPTOS_.Item("12").Exento


        Catch lEX As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only computes for the five company keys listed below. For any other company Total is reset
    ''' to 0 and Exento and Gravado are left untouched. A nonzero captured Cap1 is used as is; Cap3
    ''' = 1, or no capture at all, triggers the automatic amount. That amount also requires the
    ''' worker's COMP_EJECUTIVA flag in gdtDATOsEXTRAS.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'ESTA COMPENSACION SOLAMENTE SE VERIFICA PARA LOS EJECUTIVOS QUE YALOS HAN MARCADO EN SU INFORMACION ADICIONAL
        '  POR MEDIO DE UNA MARCA DE SI, YA QUE NO SE PUEDE HACER DIRECTAMENTE EN LA PESTAÑA
        'POR EL PROBLEMA DE COMPLEJIDAD DE LA FORMULA.


        Dim lBANDERA As Boolean = False
        Dim lTOTAL_20 As Double = 0
        Dim lFONDO_DEPTO As Double = 0
        Dim lCOMPENSACION_EJECUTIVO As Boolean = False

        Try


            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim lTOTAL_VACACIONES As Double
            Dim lSALARIO_MINIMO As Double
            Dim mDIASMES As Integer
            Dim lTOTALGANADO As Double
            Dim lDPROM20 As Double

            Dim mPERIODO_ As CLS_PERIODO
            Dim lTRABAJADOR As String


            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            ' Uses the global minimum-wage parameter directly, not GetSalarioMinimo_ as the other
            ' formulas here do.
            lSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            mDIASMES = mPERIODO_.Dias
            lTOTALGANADO = 0

            ' Cleared first so every early exit below leaves concept 13 at 0.
            mCONCEPTOS_.Item("13").Total = lTOTALGANADO

            If mTRABAJADOR_.ClaveCompania.Trim = "001" Or _
                  mTRABAJADOR_.ClaveCompania.Trim = "002" Or _
                  mTRABAJADOR_.ClaveCompania.Trim = "003" Or _
                  mTRABAJADOR_.ClaveCompania.Trim = "004" Or _
                  mTRABAJADOR_.ClaveCompania.Trim = "005" Then



                If mCONCEPTOS_.Item("13").Capturado Then

                    If mCONCEPTOS_.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS_.Item("13").Total = mCONCEPTOS_.Item("13").Cap1
                        lTOTALGANADO = mCONCEPTOS_.Item("13").Total
                        'LA CAPTURA MANUAL TOMA PRIORIDAD PARA EJECUTIVO

                    ElseIf mCONCEPTOS_.Item("13").Cap3 = 1 Then


                        lBANDERA = True


                    Else

                        lTOTALGANADO = 0
                        mCONCEPTOS_.Item("13").Total = lTOTALGANADO

                    End If
                Else

                    lBANDERA = True
                End If

                If lBANDERA Then

                    'SI DEBE DE APLICAR LA COMPENSACION

                    Dim dr() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "'")

                    lCOMPENSACION_EJECUTIVO = False

                    If dr.Length > 0 Then
                        ' Only the first matching row is read. A DBNull flag counts as False, and
                        ' so does a missing row.
                        lCOMPENSACION_EJECUTIVO = IIf(Not IsDBNull(dr(0).Item("COMP_EJECUTIVA")), _
                                                             dr(0).Item("COMP_EJECUTIVA"), False)
                    End If


                    If lCOMPENSACION_EJECUTIVO Then

                        ' Plain substring search with no delimiters: any occurrence of the
                        ' department key anywhere in the parameter string excludes the worker.
                        ' Exiting here skips the Exento and Gravado assignment at the end.
                        If (InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR_.ClaveDepartamento.Trim) <> 0) Then
                            Exit Function
                        End If

                        If (InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR_.ClavePuesto.Trim) <> 0) Then
                            Exit Function
                        End If


                        'ANTIGUEDAD + Vacaciones pendientes al 20 de marzo + SERIE DE VACACIONES PENDIENTES
                        'OJO: las vigentes ya incluyen las de serie
                        lFONDO_DEPTO = mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("SEPD").Total

                        ' Days accrued for the year: DVAC plus DIASC plus DPEND.
                        lTOTAL_20 = mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DIASC").Total + mCONCEPTOS_("DPEND").Total

                        lTOTAL_VACACIONES = mCONCEPTOS_("DAUS").Total
                        ' Total days = DVIG + DVAC + DIASC + DPEND - DAUS, plus DIASO on the next
                        ' step. A negative total is floored at 0 afterward.
                        lFONDO_DEPTO = mCONCEPTOS_("DVIG").Total + lTOTAL_20 - lTOTAL_VACACIONES

                        'Sumamos las vacaciones usadas en otro sistema.
                        lFONDO_DEPTO += mCONCEPTOS_.Item("DIASO").Total

                        If lFONDO_DEPTO <= 0 Then
                            lFONDO_DEPTO = 0
                        End If

                        Dim lDIASDEVACACIONES As Double = 0.13
                        ' Simplifies to minimum wage * 1.3 * days. Example: a minimum of 200 and
                        ' 10 days gives a cap of 2600.
                        lDPROM20 = lSALARIO_MINIMO * 10 * 30 * 0.13 / 30 * lFONDO_DEPTO
                        ' With SueldoDiario = 2500 and 10 days this gives 3250, so the cap of 2600
                        ' applies. The cap only binds when the daily wage exceeds ten minimum
                        ' wages.
                        lTOTALGANADO = mTRABAJADOR_.SueldoDiario * 0.13 * lFONDO_DEPTO

                        If lTOTALGANADO > lDPROM20 Then

                            lTOTALGANADO = lDPROM20

                        End If
                        ' Cap2 keeps the computed amount alongside Total.
                        mCONCEPTOS_.Item("13").Cap2 = lTOTALGANADO
                        mCONCEPTOS_.Item("13").Total = lTOTALGANADO

                    End If
                End If
                ' Inside the company check, so for any listed company the whole amount, captured
                ' or computed, is taxed.
                mCONCEPTOS_("13").Exento = 0
                mCONCEPTOS_("13").Gravado = lTOTALGANADO

            End If
        Catch lEX As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept 12: a captured Cap1 sets Total, the full Total goes into PGR1, and
    ''' the concept is fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS


            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("13A").Capturado Then
                mCONCEPTOS_.Item("13A").Total = mCONCEPTOS_.Item("13A").Cap1
            End If
            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("13A").Total
            mCONCEPTOS_.Item("13A").Exento = 0
            mCONCEPTOS_.Item("13A").Gravado = mCONCEPTOS_.Item("13A").Total - mCONCEPTOS_.Item("13A").Exento


        Catch lEX As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike 12 and 13A, this uses a nonzero Cap1 rather than the Capturado flag to decide whether
    ''' Total is replaced.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(
                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS


            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("14").Cap1 <> 0 Then mCONCEPTOS_.Item("14").Total = mCONCEPTOS_.Item("14").Cap1
            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("14").Total
            mCONCEPTOS_.Item("14").Exento = 0
            mCONCEPTOS_.Item("14").Gravado = mCONCEPTOS_.Item("14").Total - mCONCEPTOS_.Item("14").Exento


        Catch lEX As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double shifts are paid at twice the daily wage per unit of Cap1, plus Cap2 as an extra
    ''' amount. Example: Cap1 = 2, SueldoDiario = 300 and Cap2 = 100 give 1200 + 100 = 1300, all of
    ''' it taxed and added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(
                        ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("15").Capturado Then
                If mCONCEPTOS_.Item("15").Cap1 <> 0 Then

                    mCONCEPTOS_.Item("15").Total = mCONCEPTOS_.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    ' A captured entry with Cap1 = 0 pays no shifts, though Cap2 is still added
                    ' below.
                    mCONCEPTOS_.Item("15").Total = 0
                End If
            Else
                mCONCEPTOS_.Item("15").Total = mCONCEPTOS_.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If

            ' Cap2 is added on top in every branch.
            mCONCEPTOS_.Item("15").Total += mCONCEPTOS_.Item("15").Cap2

            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("15").Total
            mCONCEPTOS_.Item("15").Exento = 0
            mCONCEPTOS_.Item("15").Gravado = mCONCEPTOS_.Item("15").Total - mCONCEPTOS_.Item("15").Exento


        Catch lEX As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' The amount is Cap1 days times the daily wage, or the fixed Cap2 when Cap1 is 0. When not
    ''' captured, Total keeps its existing value.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_.Item("16").Capturado Then
                If mCONCEPTOS_.Item("16").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("16").Total = mCONCEPTOS_.Item("16").Cap1 * (mTRABAJADOR_.SueldoDiario)
                Else
                    mCONCEPTOS_.Item("16").Total = mCONCEPTOS_.Item("16").Cap2
                End If
            End If

            ' Fully exempt, and added to neither PGR1 nor EXEN here.
            mCONCEPTOS_.Item("16").Exento = mCONCEPTOS_.Item("16").Total
            mCONCEPTOS_.Item("16").Gravado = 0


        Catch lEX As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total and Cap2 is always added. When not captured, Cap2 is added
    ''' onto whatever Total already held, so a second call adds it again.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(
                                  ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mcONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mTRABAJADOR_ = mTRABAJADOR
            mcONCEPTOS_ = mCONCEPTOS

            If mcONCEPTOS_.Item("16A").Capturado Then mcONCEPTOS_.Item("16A").Total = mcONCEPTOS_.Item("16A").Cap1
            mcONCEPTOS_.Item("16A").Total += mcONCEPTOS_.Item("16A").Cap2
            mcONCEPTOS_.Item("PGR1").Total += mcONCEPTOS_.Item("16A").Total
            mcONCEPTOS_.Item("16A").Exento = 0
            mcONCEPTOS_.Item("16A").Gravado = mcONCEPTOS_.Item("16A").Total - mcONCEPTOS_.Item("16A").Exento


        Catch lEX As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & lEX.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same rule as 16A: Cap1 replaces Total only when captured, Cap2 is always added, and the
    ''' result is fully taxed into PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(
                               ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mcONCEPTOS_ As CLS_COLLECTION_CONCEPTOS


            mTRABAJADOR_ = mTRABAJADOR
            mcONCEPTOS_ = mCONCEPTOS


            If mcONCEPTOS_.Item("16B").Capturado Then mcONCEPTOS_.Item("16B").Total = mcONCEPTOS_.Item("16B").Cap1
            mcONCEPTOS_.Item("16B").Total += mcONCEPTOS_.Item("16B").Cap2

            mcONCEPTOS_.Item("PGR1").Total += mcONCEPTOS_.Item("16B").Total
            mcONCEPTOS_.Item("16B").Exento = 0
            mcONCEPTOS_.Item("16B").Gravado = mcONCEPTOS_.Item("16B").Total - mcONCEPTOS_.Item("16B").Exento


        Catch lEX As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as 16A and 16B, applied to concept 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(
                            ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mcONCEPTOS_ As CLS_COLLECTION_CONCEPTOS


            mTRABAJADOR_ = mTRABAJADOR
            mcONCEPTOS_ = mCONCEPTOS


            If mcONCEPTOS_.Item("17B").Capturado Then mcONCEPTOS_.Item("17B").Total = mcONCEPTOS_.Item("17B").Cap1
            mcONCEPTOS_.Item("17B").Total += mcONCEPTOS_.Item("17B").Cap2

            mcONCEPTOS_.Item("PGR1").Total += mcONCEPTOS_.Item("17B").Total
            mcONCEPTOS_.Item("17B").Exento = 0
            mcONCEPTOS_.Item("17B").Gravado = mcONCEPTOS_.Item("17B").Total - mcONCEPTOS_.Item("17B").Exento


        Catch lEX As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worked holidays pay Cap1 days at double the daily wage, plus Cap2. Half of Total is exempt,
    ''' limited to five minimum wages when Cap1 is below 2 and ten minimum wages otherwise. Example:
    ''' Cap1 = 1, SueldoDiario = 400 and a minimum of 200 give 800, of which 400 is exempt against a
    ''' 1000 limit.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim lSALARIO_MINIMO As Double

            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            lSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)

            mCONCEPTOS_("17").Total = (mCONCEPTOS_("17").Cap1 * mTRABAJADOR_.SueldoDiario * 2 + _
                          mCONCEPTOS_("17").Cap2)

            ' PGR1 receives the full Total, exempt part included.
            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("17").Total
            mCONCEPTOS_.Item("17").Exento = 0

            If mCONCEPTOS_.Item("17").Cap1 < 2 Then
                If ((mCONCEPTOS_.Item("17").Total / 2)) > (lSALARIO_MINIMO * 5) Then
                    mCONCEPTOS_.Item("17").Exento = lSALARIO_MINIMO * 5
                Else
                    mCONCEPTOS_.Item("17").Exento = mCONCEPTOS_.Item("17").Total / 2
                End If
            Else
                ' Example: Cap1 = 3 with SueldoDiario = 1000 gives 6000, whose half of 3000
                ' exceeds 10 * 200 = 2000, so 2000 is exempt and 4000 is taxed.
                If ((mCONCEPTOS_.Item("17").Total / 2)) > (lSALARIO_MINIMO * 10) Then
                    mCONCEPTOS_.Item("17").Exento = lSALARIO_MINIMO * 10
                Else
                    mCONCEPTOS_.Item("17").Exento = mCONCEPTOS_.Item("17").Total / 2
                End If
            End If

            ' Assigned, not accumulated, so EX17 always holds this concept's exempt part. It is
            ' not added to EXEN here. Concept 10C reads this exempt part, so this method must run
            ' before it.
            mCONCEPTOS_.Item("EX17").Total = mCONCEPTOS_.Item("17").Exento
            mCONCEPTOS_.Item("17").Gravado = mCONCEPTOS_.Item("17").Total - mCONCEPTOS_.Item("17").Exento


        Catch lEX As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & lEX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors the worked-holiday rule for worked rest days: Cap1 days at double the daily wage
    ''' plus Cap2, with half exempt up to five minimum wages (Cap1 below 2) or ten minimum wages.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim lSALARIO_MINIMO As Double

            Dim mPeriodo_ As CLS_PERIODO
            Dim mTrabajador_ As CLS_TRABAJADORc

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS

            mTrabajador_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPeriodo_ = mPERIODO
            lSALARIO_MINIMO = GetSalarioMinimo_(mTrabajador_, mPeriodo_)

            mCONCEPTOS_("18").Total = (mCONCEPTOS_("18").Cap1 * mTrabajador_.SueldoDiario * 2 + _
                         mCONCEPTOS_("18").Cap2)

            mCONCEPTOS_.Item("PGR1").Total += mCONCEPTOS_.Item("18").Total


            mCONCEPTOS_.Item("18").Exento = 0

            If mCONCEPTOS_.Item("18").Cap1 < 2 Then
                If ((mCONCEPTOS_.Item("18").Total / 2)) > (lSALARIO_MINIMO * 5) Then
                    mCONCEPTOS_.Item("18").Exento = lSALARIO_MINIMO * 5
                Else
                    mCONCEPTOS_.Item("18").Exento = mCONCEPTOS_.Item("18").Total / 2
                End If
            Else
                If ((mCONCEPTOS_.Item("18").Total / 2)) > (lSALARIO_MINIMO * 10) Then
                    mCONCEPTOS_.Item("18").Exento = lSALARIO_MINIMO * 10
                Else
                    mCONCEPTOS_.Item("18").Exento = mCONCEPTOS_.Item("18").Total / 2
                End If
            End If

            ' Overwrites EX18 rather than adding to it. Concept 10C reads this exempt part
            ' afterward.
            mCONCEPTOS_.Item("EX18").Total = mCONCEPTOS_.Item("18").Exento
            mCONCEPTOS_.Item("18").Gravado = mCONCEPTOS_.Item("18").Total - mCONCEPTOS_.Item("18").Exento


        Catch lEX As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & lEX.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only calculated when the worker's day counters give a nonzero DVIG - DAUS. There are three
    ''' modes: Cap3 as a rate over Cap2 days; Cap2 days at the global PrimaDominical rate; or Cap1
    ''' days at that rate after exclusion checks. The exempt part is limited to one minimum wage per
    ''' day, and only the taxed excess goes into PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lPREMIODOMINICAL As Double
            Dim lSALMIN As Double

            Dim lCOL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc

            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            lCOL_CONCEPTOS = mCONCEPTOS

            lPREMIODOMINICAL = lCOL_CONCEPTOS("DVIG").Total - lCOL_CONCEPTOS("DAUS").Total

            If lPREMIODOMINICAL <> 0 Then

                ' Captured or not, any nonzero Cap value starts the calculation.
                If lCOL_CONCEPTOS("19").Cap1 <> 0 Or lCOL_CONCEPTOS("19").Cap2 <> 0 Or lCOL_CONCEPTOS("19").Cap3 <> 0 _
                   Or lCOL_CONCEPTOS("19").Capturado Then

                    If lCOL_CONCEPTOS("19").Cap3 <> 0 Then
                        lCOL_CONCEPTOS("19").Total = lCOL_CONCEPTOS("19").Cap2 * mTRABAJADOR_.SueldoDiario * lCOL_CONCEPTOS("19").Cap3
                        lSALMIN = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                        ' Example: Cap2 = 4, SueldoDiario = 1000 and Cap3 = 0.25 give 1000. That
                        ' exceeds 200 * 4 = 800, so 800 is exempt and 200 is added to PGR1.
                        If lCOL_CONCEPTOS("19").Total > (lSALMIN * lCOL_CONCEPTOS("19").Cap2) Then
                            lCOL_CONCEPTOS("EX19").Total = lSALMIN * lCOL_CONCEPTOS("19").Cap2
                            lCOL_CONCEPTOS("PGR1").Total += (lCOL_CONCEPTOS("19").Total - (lSALMIN * lCOL_CONCEPTOS("19").Cap2))
                            lCOL_CONCEPTOS("19").Exento = lSALMIN * lCOL_CONCEPTOS("19").Cap2
                            lCOL_CONCEPTOS("19").Gravado = lCOL_CONCEPTOS("19").Total - lCOL_CONCEPTOS("19").Exento
                        Else
                            ' When the premium fits under the limit it is wholly exempt, and PGR1
                            ' gets nothing.
                            lCOL_CONCEPTOS("EX19").Total = lCOL_CONCEPTOS("19").Total
                            lCOL_CONCEPTOS("19").Exento = lCOL_CONCEPTOS("19").Total
                            lCOL_CONCEPTOS("19").Gravado = lCOL_CONCEPTOS("19").Total - lCOL_CONCEPTOS("19").Exento
                        End If

                    ElseIf lCOL_CONCEPTOS("19").Cap2 <> 0 Then

                        lCOL_CONCEPTOS("19").Total = lCOL_CONCEPTOS("19").Cap2 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical
                        lSALMIN = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                        If lCOL_CONCEPTOS("19").Total > (lSALMIN * lCOL_CONCEPTOS("19").Cap2) Then
                            lCOL_CONCEPTOS("EX19").Total = lSALMIN * lCOL_CONCEPTOS("19").Cap2
                            lCOL_CONCEPTOS("PGR1").Total += (lCOL_CONCEPTOS("19").Total - (lSALMIN * lCOL_CONCEPTOS("19").Cap2))
                            lCOL_CONCEPTOS("19").Exento = lSALMIN * lCOL_CONCEPTOS("19").Cap2
                            lCOL_CONCEPTOS("19").Gravado = lCOL_CONCEPTOS("19").Total - lCOL_CONCEPTOS("19").Exento
                        Else
                            lCOL_CONCEPTOS("EX19").Total = lCOL_CONCEPTOS("19").Total
                            lCOL_CONCEPTOS("19").Exento = lCOL_CONCEPTOS("19").Total
                            lCOL_CONCEPTOS("19").Gravado = lCOL_CONCEPTOS("19").Total - lCOL_CONCEPTOS("19").Exento
                        End If

                    ElseIf lCOL_CONCEPTOS("19").Cap1 <> 0 Then


                        ' Wrapping the key in commas means a match occurs only when the parameter
                        ' string is comma-delimited around the key. Any exclusion exit here also
                        ' skips the EXEN addition at the end.
                        If (InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR_.TipoTrabajador.Trim & ",") <> 0) _
                                    Then Exit Function


                        If (InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR_.ClaveDepartamento.Trim & ",") <> 0) _
                                    Then Exit Function


                        If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR_.ClavePuesto.Trim & ",") <> 0) _
                                    Then Exit Function

                        ' Workers who rest on Sunday get no premium in Cap1 mode.
                        If mTRABAJADOR_.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR_.Descanso2.Trim = "DOMINGO" Then
                            Exit Function
                        Else
                            lCOL_CONCEPTOS("19").Total = lCOL_CONCEPTOS("19").Cap1 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical
                            lSALMIN = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                            If lCOL_CONCEPTOS("19").Total > (lSALMIN * lCOL_CONCEPTOS("19").Cap1) Then
                                lCOL_CONCEPTOS("EX19").Total = lSALMIN * lCOL_CONCEPTOS("19").Cap1
                                lCOL_CONCEPTOS("PGR1").Total += (lCOL_CONCEPTOS("19").Total - (lSALMIN * lCOL_CONCEPTOS("19").Cap1))
                                lCOL_CONCEPTOS("19").Exento = lSALMIN * lCOL_CONCEPTOS("19").Cap1
                                lCOL_CONCEPTOS("19").Gravado = lCOL_CONCEPTOS("19").Total - lCOL_CONCEPTOS("19").Exento
                            Else
                                lCOL_CONCEPTOS("EX19").Total = lCOL_CONCEPTOS("19").Total
                                lCOL_CONCEPTOS("19").Exento = lCOL_CONCEPTOS("19").Total
                                lCOL_CONCEPTOS("19").Gravado = lCOL_CONCEPTOS("19").Total - lCOL_CONCEPTOS("19").Exento
                            End If
                        End If

                    End If
                End If
            End If

            ' Runs even when no premium was computed. In that case it adds whatever EX19 already
            ' held.
            lCOL_CONCEPTOS("EXEN").Total += lCOL_CONCEPTOS("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured Cap1 pays that many vacation days at the daily wage and copies the count into
    ''' DVAC.Cap1; a captured Cap1 of 0 pays the fixed Cap2. Without a capture, the DVAC.Total days
    ''' are paid and recorded in Cap1. Example: DVAC = 6 and SueldoDiario = 300 give 1800. The whole
    ''' amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim lCON As CLS_COLLECTION_CONCEPTOS

            mTRABAJADOR_ = mTRABAJADOR
            lCON = mCONCEPTOS

            If lCON("20").Capturado Then
                If lCON("20").Cap1 <> 0 Then
                    lCON("20").Total = lCON("20").Cap1 * mTRABAJADOR_.SueldoDiario
                    lCON("DVAC").Cap1 = lCON("20").Cap1


                Else
                    lCON("20").Total = lCON("20").Cap2
                End If
            Else
                ' With no capture and DVAC at 0 or below, Total keeps its existing value, which is
                ' still added to PGR1.
                If lCON("DVAC").Total > 0 Then
                    lCON("20").Total = mTRABAJADOR_.SueldoDiario * lCON("DVAC").Total
                    lCON("20").Cap1 = lCON("DVAC").Total
                End If
            End If

            lCON("PGR1").Total = lCON("PGR1").Total + lCON("20").Total
            lCON("20").Exento = 0
            lCON("20").Gravado = lCON("20").Total - lCON("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    'Implementacion de Integracion de factor por anios
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Accrues a proportional vacation amount per payroll from a lookup of vacation days by
        ' worker type and seniority year. The rate is those days divided by 365. The result is
        ' fully taxed and, unlike concept 20, not added to PGR1.
        Try

            Dim lCOL_20 As CLS_COLLECTION_CONCEPTOS
            Dim lCOL As CLS_COLLECTION_CONCEPTOS
            Dim aniosdediferencia As Integer


            Dim mPeriodo_ As CLS_PERIODO
            Dim mTrabajador_ As CLS_TRABAJADORc
            Dim lDIAS_MES_A_DIVIDIR As Integer


            lCOL = mCONCEPTOS
            mTrabajador_ = mTRABAJADOR
            mPeriodo_ = mPERIODO

            'Implementacion de la fecha de pago del periodo , ya qu enormalmente en quincena pagan el 16 y en el mes pagan el 31
            'si la nomina es mensual y el pago es el 16 o el 31 siempre los trabajadores dbe cobrar 15 dias
            'sin importar si el mes tien 28,29,30 o 31 
            Dim llDias As Integer
            ' Days in the month of the period's start date, used only for the 31-day check below.
            llDias = DateTime.DaysInMonth(Year(mPeriodo_.FechaInicial), Month(mPeriodo_.FechaInicial))

            lDIAS_MES_A_DIVIDIR = 0
            ' One extra day is added to the accrual only when all of these hold: a 31-day month, a
            ' category starting with "Q", a period that ends the month, a worker type starting
            ' with "C", and PagoConfianza enabled.
            If llDias = 31 And _
                Mid(mPeriodo_.Categoria, 1, 1) = "Q" And _
                    mPeriodo_.IsMesFin And _
                        Mid(mTrabajador_.TipoTrabajador.Trim, 1, 1) = "C" And _
                        gPARAMS02.PagoConfianza Then
                lDIAS_MES_A_DIVIDIR = 1
            End If


            ' Completed years plus one. A hire in December and a period ending the next January
            ' count as year 1 in the lookup below.
            aniosdediferencia = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            ' The seniority value is compared as a quoted string in the filter. A worker type with
            ' no row for that year yields a rate of 0, so Total becomes 0.
            Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "'" & _
                                                        " AND antiguedad = '" & aniosdediferencia & "'")

            'Cuando no esta en la estructura, por lo tanto no tiene vacaciones
            Dim ldiasdevacaciones As Integer = 0
            Dim lporcentajeprima As Double = 0
            Dim lporcentaje As Double = 0.0
            'Modificacion para que calcule el porcentaje de vacaciones dividido 365 y no 360
            If drs.Length > 0 Then
                ' Only the first matching row is used.
                ldiasdevacaciones = drs(0)("dias_vacaciones")
                lporcentajeprima = drs(0)("porcentaje_prima")
                ' Example: 12 vacation days give 12 / 365, about 0.0329.
                lporcentaje = ldiasdevacaciones / 365
            End If

            ' Stores the rate in concept 21 and marks it captured, so anything reading concept 21
            ' afterward sees this rate as a captured value.
            mCONCEPTOS.Item("21").Cap1 = lporcentaje
            mCONCEPTOS.Item("21").Capturado = True

            lCOL("20A").Cap1 = lporcentaje
            ' Example: a rate of 12/365, DNOM = 15, DPEND = 0, the extra day and SueldoDiario =
            ' 365 give 12 * 16 = 192.
            lCOL("20A").Total = lporcentaje * (lCOL("DNOM").Total + lCOL("DPEND").Total + lDIAS_MES_A_DIVIDIR) * mTrabajador_.SueldoDiario
            lCOL("20A").Exento = 0
            lCOL("20A").Gravado = lCOL("20A").Total
        Catch ex As Exception

            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)

        End Try

    End Function


End Class
