' Computes the "06A" bonus concept for one worker and payroll period, working on the shared
' concepts collection. It sums the worker's "DNOM", "DPEND", "SEPD" and "DAUS" totals into a base
' and, only for qualifying workers, sets "06A" from a captured amount or a multiple of that base.
' It then clamps the total at zero and marks all of it as taxable. It reads "DNOM", "DPEND",
' "SEPD" and "DAUS" from the collection, so their totals must be filled before this runs.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CORE

Partial Public Class CLS_OBMEVAN : Implements I_FORMULARIO


#Region "Percepciones"


    ''' <summary>
    ''' The result is written into the "06A" item of mCONCEPTOS; the other collection parameters are
    ''' not read here.
    ''' </summary>
    Public Function p_06A_BonoAuxiliar(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim TotalPercepciones As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
                    ' "SEPD" is added only when the first two totals sum to more than zero, so a
                    ' zero or negative base gets no "SEPD".
                    TotalPercepciones = IIf(TotalPercepciones > 0, TotalPercepciones + mCONCEPTOS.Item("SEPD").Total, TotalPercepciones)
                    ' Example: DNOM 1, DPEND 1, SEPD 0.5, DAUS 0.5 gives 2, then 2.5, then 2.0.
                    TotalPercepciones -= mCONCEPTOS.Item("DAUS").Total

                    ' Any other category or payroll type skips the calculation and leaves the
                    ' existing "06A" total, which is still clamped below.
                    If .CategoriaFactor = "S" And mPERIODO.TipoNomina = 3 Then
                        Select Case Trim(.ClavePuesto)
                            Case "001", "001021", "002021", "004021", "005021", _
                                 "007021", "008021", "011021", "012021", "015021", "016021", "017021", "020021", _
                                 "021021", "022021", "023021", "025021", "026021", "027021", "028021", "029021", _
                                 "030021", "032021", "033021", "035021", "036021", "038021", "040021", "045201", _
                                 "047021", "048021", "049021", "050021", "051021", "052021", "053021", "054021", _
                                 "055021", "056021", "058021", "059021", "060021", "061021", "062021", "063021", _
                                 "064021", "065021", "066021", "067021", "068021", "069021", "073021", "074021", _
                                 "075021", "076021", "077021", "079021", "080021", "081021", "082021", "083021", _
                                 "084021", "085021", "086021", "087021", "088021", "089021", "090021", "093021", _
                                 "096021", "097021", "098021", "099021", "100021", "101021", "102021", "103021", _
                                 "104021", "105021", "106021", "107021", "108021", "109021", "110021", "111021", _
                                 "112021", "113021", "114021", "115021", "116021", "118021", "119021", "120021", _
                                 "121021", "125021", "126021", "127021", "128021", "131021", "132021", "134021", _
                                 "135021", "136021", "137021", "138021", "139021", "140021", "141021", "142021", _
                                 "143021", "145021", "146021", "147021", "148021", "150021", "152021", "153021", _
                                 "154021", "155021", "156021", "157021", "158021", "161021", "162021", "163021", _
                                 "166021", "167021", "168021", "169021", "170021", "171021", "172021", "173021", _
                                 "174021", "175021", "176021", "177001", "178021", "182021", "183021", "184021", _
                                 "185021", "186021", "200", "200021", "201", "202", "204", "209012", "244021", "245021", "246021", "247021", "248021", "249021"
                                ' A captured value takes precedence over the formula.
                                If mCONCEPTOS.Item("06A").Capturado Then
                                    mCONCEPTOS.Item("06A").Total = mCONCEPTOS.Item("06A").Cap1
                                Else
                                    ' With the base of 2.0 from the example above, the total is
                                    ' about 38.57.
                                    mCONCEPTOS.Item("06A").Total = 19.285714285714285 * TotalPercepciones
                                End If
                        End Select
                    End If
                End With
                ' A negative total from a negative base becomes zero.
                If .Item("06A").Total <= 0 Then .Item("06A").Total = 0
                .Item("06A").Exento = 0
                ' Exento is forced to zero, so the whole total is taxable.
                .Item("06A").Gravado = .Item("06A").Total - .Item("06A").Exento

            End With
        Catch ex As Exception
            ' Errors are shown to the user rather than rethrown, so any fields already changed
            ' keep their new values.
            MessageBox.Show("p_06A_BonoAuxiliar : " & ex.Message)
        End Try
    End Function

#End Region


End Class
