' Computes individual payroll concepts for one worker in one period, with one public function per
' concept code. Every function takes the same six arguments, reads and writes CLS_CONCEPTO entries
' in the concepts collection by code, and returns no explicit value; the results live in each
' concept's Total, Exento and Gravado. A manually captured concept (Capturado, with Cap1, Cap2 or
' Cap3) overrides the computed path. An uncaptured concept derives its amount from day counters
' held in other concepts such as DVIG, SEPD or DIASF, so those counters must be filled before
' these functions run. Some functions add their Total into the PGR1 accumulator, and p_01 and p_02
' share the DNOM counter, so call order matters and each function should run once per calculation.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data
Imports Consoft
Imports Consoft_Logic
Imports System.Windows.Forms


Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO 'codigofuente: V2.2

    Private OPERACION As String
#Region "FORMULAS"

    ''' <summary>
    ''' Base salary (concept 01). A captured entry wins; otherwise days come from DVIG and are paid
    ''' at the daily wage. When the worker had a movement inside the period, the days are split
    ''' between the new and the previous wage. The result is added to PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim SueldoNuevo As Double
        Dim SueldoAnterior As Double
        ' Holds 0 or 1: the number of days taken off the days paid at the new wage and handed to
        ' the previous wage instead.
        Dim Dervengado As Integer

        Dim mTRABAJADORr As CLS_TRABAJADORc
        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOr As CLS_PERIODO


        Try

            mTRABAJADORr = mTRABAJADOR
            mCONCEPTOSr = mCONCEPTOS
            mPERIODOr = mPERIODO

            ' Captured values replace the computation. Cap1 is checked first as a day count, then
            ' Cap2 as a ready amount; a nonzero value counts as true.
            If mCONCEPTOSr.Item("01").Capturado = True Then
                If mCONCEPTOSr.Item("01").Cap1 Then
                    ' DNOM is assigned here but incremented in p_02_SeptimoDia, so this function
                    ' must run before that one or the rest days added there are overwritten.
                    mCONCEPTOSr.Item("DNOM").Total = mCONCEPTOSr.Item("01").Cap1
                    mCONCEPTOSr.Item("01").Total = mTRABAJADORr.SueldoDiario * mCONCEPTOSr.Item("01").Cap1
                ElseIf mCONCEPTOSr.Item("01").Cap2 Then
                    mCONCEPTOSr.Item("01").Total = mCONCEPTOSr.Item("01").Cap2
                Else
                    mCONCEPTOSr.Item("01").Total = 0
                End If
            Else

                ' In both branches Cap1 receives the DVIG total, so the stored day count always
                ' matches the valid days of the period.
                If gPARAMS02.PagoVigencia = "NO" Then
                    mCONCEPTOSr.Item("01").Cap1 = mCONCEPTOSr.Item("DVIG").Total
                Else
                    mCONCEPTOSr.Item("01").Cap1 = mCONCEPTOSr.Item("DVIG").Total
                End If
                ' With a movement in the period, DiasMovimiento days are paid at SueldoDiario and
                ' the remaining DVIG days at SalarioAnterior.
                If mTRABAJADORr.MovimientoEnPeriodoActual(mTRABAJADORr, mPERIODOr.FechaInicial, mPERIODOr.FechaFinal) = True Then
                    Dervengado = 0
                    ' The extra day applies only when all of these hold: a category starting with
                    ' "Q", a 16-day period, factor category "C", the PagoConfianza parameter on,
                    ' and a month-end period. VB's And evaluates every operand here.
                    If Mid(mPERIODOr.Categoria, 1, 1) = "Q" And mPERIODOr.Dias = 16 And mTRABAJADORr.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODOr.IsMesFin Then
                        Dervengado = 1
                    End If
                    ' Example: SueldoDiario 300, SalarioAnterior 250, DVIG 15, DiasMovimiento 5.
                    ' With Dervengado 0 the total is 300*5 + 250*10 = 4000. With Dervengado 1 it
                    ' is 300*4 + 250*11 = 3950.
                    SueldoNuevo = mTRABAJADORr.SueldoDiario * (mTRABAJADORr.DiasMovimiento - Dervengado)
                    SueldoAnterior = mTRABAJADORr.SalarioAnterior * (mCONCEPTOSr.Item("DVIG").Total - (mTRABAJADORr.DiasMovimiento - Dervengado))
                    mCONCEPTOSr.Item("01").Total = SueldoNuevo + SueldoAnterior
                Else
                    ' Without a movement every DVIG day is paid at the current daily wage, e.g. 15
                    ' days * 300 = 4500.
                    mCONCEPTOSr.Item("01").Total = mTRABAJADORr.SueldoDiario * mCONCEPTOSr.Item("01").Cap1
                End If

            End If

            ' The whole salary is treated as taxable: Exento is fixed at 0, so Gravado equals
            ' Total.
            mCONCEPTOSr.Item("01").Exento = 0
            mCONCEPTOSr.Item("01").Gravado = mCONCEPTOSr.Item("01").Total - mCONCEPTOSr.Item("01").Exento

            'ACTUALIZAR TOTALES
            mCONCEPTOSr.Item("PGR1").Total += mCONCEPTOSr.Item("01").Total

        Catch ex As Exception
            ' Any exception ends the function here after a message box. Writes made before the
            ' failure stay in the collection, and the PGR1 accumulation is skipped, so the
            ' calculation carries on with partial values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Fees concept 01A. A captured Cap1 is used as the amount itself, not as days. Otherwise the
    ''' worker's full monthly salary is used, with no proration by period days. The result is added
    ''' to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mTRABAJADORr As CLS_TRABAJADORc
        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOr As CLS_PERIODO

        Try
            mCONCEPTOSr = mCONCEPTOS

            mTRABAJADORr = mTRABAJADOR
            If mCONCEPTOSr.Item("01A").Capturado Then
                mCONCEPTOSr.Item("01A").Total = mCONCEPTOSr.Item("01A").Cap1
            Else
                ' SueldoMensual is taken unchanged whatever the period length.
                mCONCEPTOSr.Item("01A").Total = mTRABAJADORr.SueldoMensual
            End If

            'ACTUALIZAR TOTALES
            mCONCEPTOSr.Item("PGR1").Total += mCONCEPTOSr.Item("01A").Total

            ' Exento and Gravado are set after the PGR1 addition; PGR1 reads only Total, so this
            ' order does not change the sum.
            mCONCEPTOSr.Item("01A").Exento = 0
            mCONCEPTOSr.Item("01A").Gravado = mCONCEPTOSr.Item("01A").Total - mCONCEPTOSr.Item("01A").Exento

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 01B is set only when captured. Otherwise its existing Total is left as it is and
    ''' only Gravado is refreshed from it. Unlike 01, 01A, 03 and 04, it is not added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS

        Try

            mCONCEPTOSr = mCONCEPTOS
            ' Cap1 is the amount itself here.
            If mCONCEPTOSr.Item("01B").Capturado Then
                mCONCEPTOSr.Item("01B").Total = mCONCEPTOSr.Item("01B").Cap1
            End If

            mCONCEPTOSr.Item("01B").Exento = 0
            mCONCEPTOSr.Item("01B").Gravado = mCONCEPTOSr.Item("01B").Total - mCONCEPTOSr.Item("01B").Exento

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest-day pay (concept 02), paid at the daily wage from the SEPD day count. A captured day
    ''' count also updates DNOM and SEPD. The result is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("02")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ' Adds to the DNOM value that p_01_Sueldo assigned. Running this function
                    ' twice, or before p_01_Sueldo, leaves DNOM wrong.
                    mCONCEPTOS.Item("DNOM").Total += mCONCEPTO.Cap1
                    ' Records the captured rest days in SEPD so later readers of SEPD see the
                    ' manual value.
                    mCONCEPTOS.Item("SEPD").Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' When PagoVigencia is "NO", the days come from SEPD's Cap1; otherwise they come
                ' from SEPD's Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    mCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Total
                End If

                ' Example: 2 rest days * SueldoDiario 300 = 600.
                mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario

            End If

            ' Fully taxable: Exento is 0, so Gravado equals Total.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified absences (concept 02A), a deduction. The amount is days * daily wage * -1, with
    ''' days taken from DIASF or from a captured Cap1. Cap2 and Cap3 are copied as given, so their
    ''' sign is whatever was captured.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02A")
            If mCONCEPTO.Capturado Then
                ' A captured day count is also written into DIASF so other concepts that read it
                ' see the manual value.
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIASF").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' Cap1 mirrors DIASF so the stored days match the computed amount.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASF").Total
                ' Both branches compute the same product. Example: DIASF 2, SueldoDiario 300 gives
                ' -600; DIASF 16 gives -4800.
                If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                    mCONCEPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                Else
                    mCONCEPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                End If

            End If

            ' With Exento 0 the negative Total passes straight into Gravado, so the deduction
            ' lowers the taxable amount.
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sickness incapacity (concept 02B). Same shape as 02A, using the DINCAP day counter: days *
    ''' daily wage * -1 when uncaptured or when Cap1 is captured, and Cap2/Cap3 as given amounts.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02B")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DINCAP").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento


        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Maternity incapacity (concept 02C). Same deduction pattern using the DIASM day counter; a
    ''' captured Cap1 is also copied into DIASM.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02C")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIASM").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASM").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento


        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Work-risk incapacity (concept 02D). Same deduction pattern using the DIAST day counter,
    ''' which receives a captured Cap1.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02D")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIAST").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIAST").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Solidarity leave (concept 02E). Deducted at the daily wage per day from DIASO, or from Cap1,
    ''' which is then written back to DIASO.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02E")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIASO").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASO").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unpaid leave (concept 02F). Deducted at the daily wage per day recorded in DIASP; a captured
    ''' Cap1 overrides and updates DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02F")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIASP").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASP").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Late arrivals (concept 02G). Deducted as a whole daily wage per unit in DIASR, e.g. 3 * 300
    ''' = -900; a captured Cap1 updates DIASR.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02G")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIASR").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASR").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Suspension (concept 02H). Deducted at the daily wage per day in DIASS; a captured Cap1
    ''' updates DIASS.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02H")


            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIASS").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASS").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Paid leave (concept 02I). Same structure as the deductions but with no -1 factor, so the
    ''' total is positive, e.g. DIASC 2 * 300 = 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02I")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIASC").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASC").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Paternity leave (concept 02P). Unlike its siblings, a captured Cap1 is the final amount
    ''' rather than days, and Cap2/Cap3 are ignored. Uncaptured, it pays DPXP days at the daily wage
    ''' as a positive value.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO


        Try
            mCONCEPTO = mCONCEPTOS.Item("02P")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    ' A captured Cap1 of 1500 gives a Total of 1500, not 1500 days.
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                ' DPXP is only read here; nothing in this function writes it back.
                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rest for vacation (concept 02J). Deducted at the daily wage per day in DIASX, so vacation
    ''' days are not also paid as ordinary days; a captured Cap1 updates DIASX.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTO = mCONCEPTOS.Item("02J")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 Then
                    mCONCEPTOS.Item("DIASX").Total = mCONCEPTO.Cap1
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION
                ElseIf mCONCEPTO.Cap2 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else

                mCONCEPTO.Cap1 = mCONCEPTOS.Item("DIASX").Total
                mCONCEPTO.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1 'MENOS PORQUE ES DEDUCCION

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try


    End Function

#End Region

#Region "COMISIONES"

    ''' <summary>
    ''' Commissions (concept 03). There is no Capturado check: the first nonzero of Cap1, Cap2 and
    ''' Cap3 becomes the Total. If all three are zero, the Total keeps whatever value it already
    ''' had. The result is added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTOSr As CLS_COLLECTION_CONCEPTOS


        Try
            mCONCEPTOSr = mCONCEPTOS

            If mCONCEPTOSr.Item("03").Cap1 Then
                mCONCEPTOSr.Item("03").Total = mCONCEPTOSr.Item("03").Cap1
            ElseIf mCONCEPTOSr.Item("03").Cap2 Then
                mCONCEPTOSr.Item("03").Total = mCONCEPTOSr.Item("03").Cap2
            ElseIf mCONCEPTOSr.Item("03").Cap3 Then
                ' The priority is Cap1 first, then Cap2, then Cap3. For example, Cap1 0, Cap2 800,
                ' Cap3 500 gives 800.
                mCONCEPTOSr.Item("03").Total = mCONCEPTOSr.Item("03").Cap3
            End If


            'ACTUALIZAR TOTALES
            mCONCEPTOSr.Item("PGR1").Total += mCONCEPTOSr.Item("03").Total

            mCONCEPTOSr.Item("03").Exento = 0
            mCONCEPTOSr.Item("03").Gravado = mCONCEPTOSr.Item("03").Total - mCONCEPTOSr.Item("03").Exento

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "CUARTOS EXTRAS"

    ''' <summary>
    ''' Extra rooms (concept 04). The Total is reset to 0 first. Captured input is priced with the
    ''' CuartosExtras parameter; otherwise the count and cost come from
    ''' CLS_CALCULO.CalculoCuartosExtras for the worker and period dates. The result is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'control de movimientos V 2.1.31.42
        Dim mCUARTOS_EXTRAS As New DataTable
        Dim mSUELDO_CUARTOS As Double = 0.0R 'double
        Dim mNUMERO_CUARTOS As Integer = 0 'int
        Dim mRowCuartosExtra As DataRow

        Dim mCONCEPTOSp As CLS_COLLECTION_CONCEPTOS 'CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOp As CLS_PERIODO 'CLS_PERIODO
        Dim mTRABAJADORp As CLS_TRABAJADORc

        Try

            mCONCEPTOSp = mCONCEPTOS
            mTRABAJADORp = mTRABAJADOR
            mPERIODOp = mPERIODO

            'INICIALIZAR
            mSUELDO_CUARTOS = 0
            mNUMERO_CUARTOS = 0


            ' Resetting first means a failed or missing lookup leaves 0 rather than an amount from
            ' an earlier run.
            mCONCEPTOSp.Item("04").Total = 0
            If mCONCEPTOSp.Item("04").Capturado Then
                ' Cap1 is a room count priced at gPARAMS02.CuartosExtras, and Cap2 is an extra
                ' flat amount. Example: 3 rooms * 150 + 50 = 500.
                mCONCEPTOSp.Item("04").Total = mCONCEPTOSp.Item("04").Cap1 * gPARAMS02.CuartosExtras
                mCONCEPTOSp.Item("04").Total += mCONCEPTOSp.Item("04").Cap2
            Else


                ' Keys are trimmed and the form key is upper-cased before the lookup. The period's
                ' start and end dates bound the rooms counted.
                mCUARTOS_EXTRAS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADORp.ClaveCompania.Trim, mTRABAJADORp.Clave.Trim, mPERIODOp.FechaInicial, mPERIODOp.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                ' When the lookup returns Nothing, Total stays 0 and Cap1 keeps its previous
                ' value.
                If Not mCUARTOS_EXTRAS Is Nothing Then
                    ' Only the first row is read. An empty table leaves both values at 0, so Cap1
                    ' and Total are both set to 0 below.
                    If mCUARTOS_EXTRAS.Rows.Count > 0 Then
                        mRowCuartosExtra = mCUARTOS_EXTRAS.Rows(0)
                        ' A DBNull column is read as 0 instead of failing the conversion.
                        mSUELDO_CUARTOS = CDbl(IIf(Not IsDBNull(mRowCuartosExtra.Item("COSTO_TOTAL")), mRowCuartosExtra.Item("COSTO_TOTAL"), 0))
                        mNUMERO_CUARTOS = CInt(IIf(Not IsDBNull(mRowCuartosExtra.Item("TOTAL_CUARTOS")), mRowCuartosExtra.Item("TOTAL_CUARTOS"), 0))
                    End If
                    ' Cap1 records the room count, so the displayed quantity matches the cost used
                    ' as Total.
                    mCONCEPTOSp.Item("04").Cap1 = mNUMERO_CUARTOS
                    mCONCEPTOSp.Item("04").Total = mSUELDO_CUARTOS


                End If


            End If


            'ACTUALIZAR TOTALES
            mCONCEPTOSp.Item("PGR1").Total += mCONCEPTOSp.Item("04").Total

            ' Fully taxable: Gravado equals the Total added to PGR1.
            mCONCEPTOSp.Item("04").Exento = 0
            mCONCEPTOSp.Item("04").Gravado = mCONCEPTOSp.Item("04").Total - mCONCEPTOSp.Item("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try


    End Function


#End Region

End Class
