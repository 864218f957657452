' Computes payroll perception concepts for one worker and one period. Each method reads captured
' inputs (Capturado, Cap1, Cap2, Cap3) from a concept collection keyed by code and writes Total,
' Exento and Gravado back into it. Accumulator concepts such as PGR1, EXEN and the EX-prefixed
' keys are added to rather than replaced, so call order matters: 10C reads the Exento already
' stored on 10, 17 and 18, and 13, 19, 20 and 20A read day counters (DVIG, DVAC, DAUS, DNOM, DPEND
' and others) that must already hold their values. Exemption limits are multiples of a minimum
' wage, taken from GetSalarioMinimo_ or gPARAMS02.SalarioMinimoDf. Any exception is caught and
' shown in a message box carrying the method name, and fields written before the failure keep
' their values.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LorvavexLogicaConsoft

Partial Public Class CLS_CRYSTAL_B2B
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


    ''' <summary>
    ''' Does nothing unless 10C is marked captured. An uncaptured 10C keeps whatever Total, Exento
    ''' and Gravado it already holds, and nothing is added to EX10 or EXEN.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mtotalsueldosgrav As Double
        Dim mSALARIO_MINIMO As Double
        Dim mLimit_inf As Double
        Dim oPeriodo As LORVAVEX.ESPIRIT.CLS_PERIODO
        Try
            oPeriodo = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR


            If mCONCEPTOS_("10C").Capturado = True Then

                ' Cap1 is multiplied by one seventh of the daily wage, then doubled. For example,
                ' SueldoDiario 700 and Cap1 3 give 3 × 100 × 2 = 600.
                mCONCEPTOS_("10C").Total = mCONCEPTOS_("10C").Cap1 * (oTrabajador.SueldoDiario / 7) * 2

                mCONCEPTOS_("10C").Exento = 0
                mCONCEPTOS_("10C").Gravado = 0

                mSALARIO_MINIMO = GetSalarioMinimo_(oTrabajador, oPeriodo)

                ' The exemption ceiling is five minimum wages. For example, a minimum wage of 200
                ' gives a ceiling of 1000.
                mLimit_inf = mSALARIO_MINIMO * 5

                If mCONCEPTOS_("10C").Total <> 0 Then

                    ' A worker earning at or below the minimum wage has the whole amount exempt.
                    If oTrabajador.SueldoDiario <= mSALARIO_MINIMO Then
                        mCONCEPTOS_("10C").Exento = mCONCEPTOS_("10C").Total
                        mCONCEPTOS_("10C").Gravado = 0
                    Else
                        ' Otherwise half is exempt, up to the ceiling. With a ceiling of 1000, a
                        ' Total of 600 splits 300 exempt and 300 taxed. A Total of 2400 has a half
                        ' of 1200, which is above 1000, so 1000 is exempt and 1400 taxed.
                        If mCONCEPTOS_("10C").Total / 2 <= mLimit_inf Then
                            mCONCEPTOS_("10C").Exento = mCONCEPTOS_("10C").Total / 2
                            mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total / 2
                        Else
                            mCONCEPTOS_("10C").Exento = mLimit_inf
                            mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total - mLimit_inf
                        End If

                        ' Uses the Exento values already stored on concepts 10, 17 and 18, so
                        ' those must be computed before this method. If their sum is above the
                        ' ceiling, the half-exempt split above is discarded and all of 10C becomes
                        ' taxable.
                        mtotalsueldosgrav = mCONCEPTOS_("10").Exento + mCONCEPTOS_("17").Exento + mCONCEPTOS_("18").Exento

                        If mtotalsueldosgrav > mLimit_inf Then
                            mCONCEPTOS_("10C").Exento = 0
                            mCONCEPTOS_("10C").Gravado = mCONCEPTOS_("10C").Total
                        End If
                    End If

                    ' Adds to the accumulators rather than setting them. Running this method twice
                    ' for the same worker and period counts the exemption twice.
                    mCONCEPTOS_("EX10").Total = mCONCEPTOS_("EX10").Total + mCONCEPTOS_("10C").Exento
                    mCONCEPTOS_("EXEN").Total = mCONCEPTOS_("EXEN").Total + mCONCEPTOS_("10C").Exento

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the Total is exactly Cap1. When not captured, the existing Total is still
    ''' added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Try
            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("12").Capturado = True Then
                mCONCEPTOS_("12").Total = mCONCEPTOS_("12").Cap1

            End If

            'se suma en compensacon salario gravable 2
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("12").Total
            ' Concept 12 has no exempt portion, so Gravado always equals Total.
            mCONCEPTOS_("12").Exento = 0
            mCONCEPTOS_("12").Gravado = mCONCEPTOS_("12").Total - mCONCEPTOS_("12").Exento


        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calculates concept 13 only for company keys 001 to 005. For any other company, Total is
    ''' reset to 0 and Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mDias As Integer
        Dim mAnioJustarefcha As String
        Dim oPeriodo As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim SALARIO_MINIMO As Double
        Dim mPrima_Vacacional As Double
        Dim mLimite_Prima_Vac As Double

        Dim mVacaciones As Double
        Dim mAusencias As Double = 0
        Dim mIncapacidades As Double = 0
        Dim pagoConfianza As Boolean = False
        Try
            oPeriodo = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS


            SALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            mDias = oPeriodo.Dias

            Dim mCompensacionEjecutiva As Double

            mCompensacionEjecutiva = 0
            ' Resetting Total first means every path that computes nothing leaves concept 13 at
            ' zero.
            mCONCEPTOS_("13").Total = mCompensacionEjecutiva


            If oTRABAJADOR.ClaveCompania.Trim = "001" Or oTRABAJADOR.ClaveCompania.Trim = "002" _
                Or oTRABAJADOR.ClaveCompania.Trim = "003" Or oTRABAJADOR.ClaveCompania.Trim = "004" Or oTRABAJADOR.ClaveCompania.Trim = "005" Then  'PARA LA UNIDAD SE CALCULA ASI

                If mCONCEPTOS("13").Capturado Then

                    'revisamos si meten cantidad de pago confianza o lo calculamos
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        ' A nonzero Cap1 is taken as the amount itself and skips the calculation
                        ' entirely.
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        mCompensacionEjecutiva = mCONCEPTOS("13").Total
                    Else

                        'revisamos si no toma compensacion ejecutiva por baja
                        If mCONCEPTOS("13").Cap3 = 1 Then
                            ' With Cap1 at zero, Cap3 = 1 asks for the amount to be calculated.
                            ' Any other Cap3 value pays zero.
                            pagoConfianza = True
                        Else
                            mCompensacionEjecutiva = 0
                            mCONCEPTOS("13").Total = mCompensacionEjecutiva
                        End If

                    End If



                Else
                    ' An uncaptured concept 13 is calculated by default, subject to the
                    ' eligibility check below.
                    pagoConfianza = True
                End If


                If pagoConfianza Then

                    Dim mDatosExtras As System.Data.DataRow()
                    ' Eligibility comes from the COMP_EJECUTIVA column of the first gdtDATOsEXTRAS
                    ' row for the worker. If there is no row or the value is DBNull, the worker is
                    ' treated as not eligible and the amount stays 0.
                    mDatosExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim & "'")

                    pagoConfianza = False
                    If mDatosExtras.Length > 0 Then
                        pagoConfianza = IIf(Not IsDBNull(mDatosExtras(0).Item("COMP_EJECUTIVA")), mDatosExtras(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    If pagoConfianza Then

                        ' A department or position found in the exclusion lists ends the method
                        ' here. This skips the Cap2, Total, Exento and Gravado writes below, so
                        ' Total stays at the 0 set earlier.
                        If oTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        ElseIf oTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & oTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        Else

                            mVacaciones = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total
                            mAusencias = mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("DIASC").Total + mCONCEPTOS_("DPEND").Total
                            mIncapacidades = mCONCEPTOS_("DAUS").Total
                            ' The day count is DVIG + DVAC + DIASC + DPEND − DAUS, and it replaces
                            ' the sum computed just above. DIASO is then added, and a negative or
                            ' zero result is floored at 0.
                            mVacaciones = (mCONCEPTOS_("DVIG").Total + mAusencias) - mIncapacidades


                            mVacaciones = mVacaciones + mCONCEPTOS_("DIASO").Total
                            If mVacaciones <= 0 Then
                                mVacaciones = 0
                            End If

                            mPrima_Vacacional = 0.13
                            ' The cap works out to SalarioMinimoDf × 1.3 × days. This minimum wage
                            ' comes from gPARAMS02, not from GetSalarioMinimo_.
                            mLimite_Prima_Vac = SALARIO_MINIMO * 10 * 30 * 0.13 / 30 * mVacaciones


                            ' For example, with SueldoDiario 3000 and 15 days the raw amount is
                            ' 3000 × 0.13 × 15 = 5850. With SalarioMinimoDf 200 the cap is 200 ×
                            ' 1.3 × 15 = 3900, so 3900 is paid.
                            mCompensacionEjecutiva = oTRABAJADOR.SueldoDiario * 0.13 * mVacaciones

                            If mCompensacionEjecutiva > mLimite_Prima_Vac Then
                                mCompensacionEjecutiva = mLimite_Prima_Vac

                            End If
                        End If
                        ' Cap2 keeps a record of the calculated amount, while Total holds the
                        ' amount paid.
                        mCONCEPTOS_("13").Cap2 = mCompensacionEjecutiva
                        mCONCEPTOS_("13").Total = mCompensacionEjecutiva
                    End If
                End If

                ' The whole amount is taxable. When Cap1 was entered directly, Gravado equals
                ' Cap1.
                mCONCEPTOS_("13").Exento = 0
                mCONCEPTOS_("13").Gravado = mCompensacionEjecutiva
            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 12. The Total is Cap1 when captured, the existing Total is added to
    ''' PGR1 either way, and the whole amount is taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Try
            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("13A").Capturado = True Then
                mCONCEPTOS_("13A").Total = mCONCEPTOS_("13A").Cap1

            End If

            'se suma en compensacon salario gravable 2
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("13A").Total
            mCONCEPTOS_("13A").Exento = 0
            mCONCEPTOS_("13A").Gravado = mCONCEPTOS_("13A").Total - mCONCEPTOS_("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike its neighbours, this method is driven by a nonzero Cap1 rather than by the Capturado
    ''' flag. A zero Cap1 keeps the existing Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Try
            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS


            If mCONCEPTOS_("14").Cap1 <> 0 Then
                mCONCEPTOS_("14").Total = mCONCEPTOS_("14").Cap1
            End If

            'se suma en compensacon salario gravable 2
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("14").Total
            mCONCEPTOS_("14").Exento = 0
            mCONCEPTOS_("14").Gravado = mCONCEPTOS_("14").Total - mCONCEPTOS_("14").Exento

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at twice the daily wage, plus the flat amount in Cap2. Both the captured and
    ''' uncaptured branches end up with Cap1 × SueldoDiario × 2, which is 0 when Cap1 is 0.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Try

            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("15").Capturado Then
                If mCONCEPTOS_("15").Cap1 <> 0 Then
                    mCONCEPTOS_("15").Total = mCONCEPTOS_("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mCONCEPTOS_("15").Total = 0
                End If
            Else
                mCONCEPTOS_("15").Total = mCONCEPTOS_("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If


            ' For example, SueldoDiario 500, Cap1 1 and Cap2 100 give 500 × 2 + 100 = 1100, all of
            ' it taxable and all added to PGR1.
            mCONCEPTOS_("15").Total = mCONCEPTOS_("15").Total + mCONCEPTOS_("15").Cap2


            'se suma en compensacon salario gravable 2
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("15").Total
            mCONCEPTOS_("15").Exento = 0
            mCONCEPTOS_("15").Gravado = mCONCEPTOS_("15").Total - mCONCEPTOS_("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 days at the daily wage, or the flat amount in Cap2 when Cap1 is zero. The result
    ''' is fully exempt and is added to neither PGR1 nor EXEN.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Try

            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("16").Capturado Then
                If mCONCEPTOS_("16").Cap1 <> 0 Then
                    mCONCEPTOS_("16").Total = mCONCEPTOS_("16").Cap1 * oTrabajador.SueldoDiario
                Else
                    mCONCEPTOS_("16").Total = mCONCEPTOS_("16").Cap2
                End If
            End If

            mCONCEPTOS_("16").Exento = mCONCEPTOS_("16").Total
            mCONCEPTOS_("16").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Total is the captured Cap1 plus Cap2, and Cap2 is added even when the concept is not
    ''' captured. The result is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Try
            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("16A").Capturado = True Then
                mCONCEPTOS_("16A").Total = mCONCEPTOS_("16A").Cap1
            End If
            mCONCEPTOS_("16A").Total = mCONCEPTOS_("16A").Total + mCONCEPTOS_("16A").Cap2

            'se suma en compensacon salario gravable 1
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("16A").Total
            mCONCEPTOS_("16A").Exento = 0
            mCONCEPTOS_("16A").Gravado = mCONCEPTOS_("16A").Total - mCONCEPTOS_("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same Cap1 + Cap2 rule as concept 16A. It feeds PGR1 and has no exempt portion.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Try
            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("16B").Capturado = True Then
                mCONCEPTOS_("16B").Total = mCONCEPTOS_("16B").Cap1
            End If
            mCONCEPTOS_("16B").Total = mCONCEPTOS_("16B").Total + mCONCEPTOS_("16B").Cap2

            'se suma en compensacon salario gravable 1
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("16B").Total
            mCONCEPTOS_("16B").Exento = 0
            mCONCEPTOS_("16B").Gravado = mCONCEPTOS_("16B").Total - mCONCEPTOS_("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap1 + Cap2 rule as concept 16A. It feeds PGR1 and has no exempt portion.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

        Try
            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("17B").Capturado = True Then
                mCONCEPTOS_("17B").Total = mCONCEPTOS_("17B").Cap1
            End If
            mCONCEPTOS_("17B").Total = mCONCEPTOS_("17B").Total + mCONCEPTOS_("17B").Cap2

            'se suma en compensacon salario gravable 1
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("17B").Total
            mCONCEPTOS_("17B").Exento = 0
            mCONCEPTOS_("17B").Gravado = mCONCEPTOS_("17B").Total - mCONCEPTOS_("17B").Exento


        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays Cap1 days at double the daily wage plus Cap2, then exempts half of it up to a ceiling
    ''' that depends on the number of days. This runs without a captured check.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodo As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mSALARIO_MINIMO As Double

        Try
            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            oPeriodo = mPERIODO
            mSALARIO_MINIMO = GetSalarioMinimo_(oTrabajador, oPeriodo)

            mCONCEPTOS_("17").Total = mCONCEPTOS_("17").Cap1 * oTrabajador.SueldoDiario * 2 + mCONCEPTOS_("17").Cap2

            'se suma en compensacon salario gravable 1
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("17").Total
            ' PGR1 has already received the full Total at this point, including the part about to
            ' be marked exempt.
            mCONCEPTOS_("17").Exento = 0


            ' Fewer than two days caps the exempt half at five minimum wages, and two or more days
            ' at ten. For example, with SueldoDiario 600, a minimum wage of 200 and Cap1 1, the
            ' Total is 1200 and the half of 600 stays under 1000, so it is all exempt. With
            ' SueldoDiario 1000 and Cap1 3, the Total is 6000 and the half of 3000 is capped at
            ' 2000.
            If mCONCEPTOS_("17").Cap1 < 2 Then
                If mCONCEPTOS_("17").Total / 2 > mSALARIO_MINIMO * 5 Then
                    mCONCEPTOS_("17").Exento = mSALARIO_MINIMO * 5
                Else
                    mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total / 2
                End If
            Else
                If mCONCEPTOS_("17").Total / 2 > mSALARIO_MINIMO * 10 Then
                    mCONCEPTOS_("17").Exento = mSALARIO_MINIMO * 10
                Else
                    mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total / 2
                End If
            End If


            ' EX17 is set, not added to, so it reflects only the latest call. Concept 10C reads
            ' concept 17's Exento, so this method must run before it.
            mCONCEPTOS_("EX17").Total = mCONCEPTOS_("17").Exento
            mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento
        Catch ex As Exception

            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Mirrors concept 17 for concept 18. The full Total goes to PGR1, and half of it is exempt,
    ''' capped at five minimum wages below two days and ten minimum wages from two days on.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oPeriodo As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim mSALARIO_MINIMO As Double
        Try
            oTrabajador = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            oPeriodo = mPERIODO
            mSALARIO_MINIMO = GetSalarioMinimo_(oTrabajador, oPeriodo)

            mCONCEPTOS_("18").Total = mCONCEPTOS_("18").Cap1 * oTrabajador.SueldoDiario * 2 + mCONCEPTOS_("18").Cap2

            'se suma en compensacon salario gravable 1
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("18").Total
            mCONCEPTOS_("18").Exento = 0

            If mCONCEPTOS_("18").Cap1 < 2 Then
                If mCONCEPTOS_("18").Total / 2 > mSALARIO_MINIMO * 5 Then
                    mCONCEPTOS_("18").Exento = mSALARIO_MINIMO * 5
                Else
                    mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total / 2
                End If
            Else
                If mCONCEPTOS_("18").Total / 2 > mSALARIO_MINIMO * 10 Then
                    mCONCEPTOS_("18").Exento = mSALARIO_MINIMO * 10
                Else
                    mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total / 2
                End If
            End If

            ' EX18 is overwritten rather than accumulated. Concept 18's Exento feeds the 10C
            ' combined-exemption test.
            mCONCEPTOS_("EX18").Total = mCONCEPTOS_("18").Exento
            mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento


        Catch ex As Exception

            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium and exempts one minimum wage per Sunday. Only the taxable excess
    ''' goes to PGR1, unlike the neighbouring concepts, which add their full Total.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mSALARIO_MINIMO As Double
        Dim oPeriodo As LORVAVEX.ESPIRIT.CLS_PERIODO

        Try
            Dim mDiasTrabajados As Double

            oTRABAJADOR = mTRABAJADOR
            oPeriodo = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            ' Days worked are DVIG − DAUS. When this is zero nothing is computed, but EX19's
            ' existing value is still added to EXEN at the end.
            mDiasTrabajados = mCONCEPTOS_("DVIG").Total - mCONCEPTOS_("DAUS").Total

            If mDiasTrabajados <> 0 Then

                '------------------------ prima dominical
                'Vacio1=tiatiac(##) de  descanso toma a partir de 2da tiatiac
                ' Cap2 vacio1=dominicales segun sean) cuando sean entrega directa
                'Cap1 vacio=trabajado tiatiac (##)cuando se calcula
                'Cap3 vacio1=trab.sesante. cuando tiene descanso es 2da tiatiac

                If mCONCEPTOS("19").Cap1 <> 0 Or mCONCEPTOS("19").Cap2 <> 0 Or mCONCEPTOS("19").Cap3 <> 0 _
                    Or mCONCEPTOS("19").Capturado = True Then
                    ' The nonzero fields are checked in order Cap3, Cap2, Cap1, and the first one
                    ' found picks the branch. With Cap3 set, Cap3 replaces PrimaDominical as the
                    ' rate applied to Cap2 Sundays.
                    If mCONCEPTOS("19").Cap3 <> 0 Then
                        mCONCEPTOS("19").Total = mCONCEPTOS("19").Cap2 * oTRABAJADOR.SueldoDiario * mCONCEPTOS("19").Cap3
                        mSALARIO_MINIMO = GetSalarioMinimo_(oTRABAJADOR, oPeriodo)
                        ' The exempt limit is the minimum wage times the number of Sundays. The
                        ' Total is compared against it, and only the excess is taxed and added to
                        ' PGR1.
                        If mCONCEPTOS("19").Total > mSALARIO_MINIMO * mCONCEPTOS("19").Cap2 Then
                            mCONCEPTOS("EX19").Total = mSALARIO_MINIMO * mCONCEPTOS("19").Cap2
                            mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + (mCONCEPTOS("19").Total - mSALARIO_MINIMO * mCONCEPTOS("19").Cap2)
                            mCONCEPTOS("19").Exento = mSALARIO_MINIMO * mCONCEPTOS("19").Cap2
                            mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                        Else
                            mCONCEPTOS("EX19").Total = mCONCEPTOS("19").Total
                            mCONCEPTOS("19").Exento = mCONCEPTOS("19").Total
                            mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                        End If
                    Else
                        If mCONCEPTOS("19").Cap2 <> 0 Then
                            ' For example, with SueldoDiario 1200, PrimaDominical 0.25 and Cap2 2,
                            ' the Total is 600. A minimum wage of 200 gives a limit of 400, so
                            ' EX19 is 400, PGR1 gains 200 and Gravado is 200.
                            mCONCEPTOS("19").Total = mCONCEPTOS("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mSALARIO_MINIMO = GetSalarioMinimo_(oTRABAJADOR, oPeriodo)
                            If mCONCEPTOS("19").Total > mSALARIO_MINIMO * mCONCEPTOS("19").Cap2 Then
                                mCONCEPTOS("EX19").Total = mSALARIO_MINIMO * mCONCEPTOS("19").Cap2
                                mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + (mCONCEPTOS("19").Total - mSALARIO_MINIMO * mCONCEPTOS("19").Cap2)
                                mCONCEPTOS("19").Exento = mSALARIO_MINIMO * mCONCEPTOS("19").Cap2
                                mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                            Else
                                mCONCEPTOS("EX19").Total = mCONCEPTOS("19").Total
                                mCONCEPTOS("19").Exento = mCONCEPTOS("19").Total
                                mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                            End If
                        Else
                            ' If the concept is only marked captured and all three Cap fields are
                            ' zero, no branch assigns anything, and Total, Exento and EX19 keep
                            ' their prior values.
                            If mCONCEPTOS("19").Cap1 <> 0 Then

                                ' The key and the parameter lists are wrapped in commas, so only a
                                ' whole key matches.
                                If oTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & oTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                    ' Each early Exit Function in this branch also skips the EXEN
                                    ' accumulation at the end of the method.
                                    Exit Function
                                End If

                                If oTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    Exit Function
                                End If

                                If oTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & oTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    Exit Function
                                End If

                                ' A worker whose rest day is Sunday gets no calculated premium
                                ' through Cap1.
                                If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    Exit Function
                                End If

                                mCONCEPTOS("19").Total = mCONCEPTOS("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                mSALARIO_MINIMO = GetSalarioMinimo_(oTRABAJADOR, oPeriodo)

                                If mCONCEPTOS("19").Total > mSALARIO_MINIMO * mCONCEPTOS("19").Cap1 Then

                                    mCONCEPTOS("EX19").Total = mSALARIO_MINIMO * mCONCEPTOS("19").Cap1
                                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + (mCONCEPTOS("19").Total - mSALARIO_MINIMO * mCONCEPTOS("19").Cap1)
                                    mCONCEPTOS("19").Exento = mSALARIO_MINIMO * mCONCEPTOS("19").Cap1
                                    mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                                Else
                                    mCONCEPTOS("EX19").Total = mCONCEPTOS("19").Total
                                    mCONCEPTOS("19").Exento = mCONCEPTOS("19").Total
                                    mCONCEPTOS("19").Gravado = mCONCEPTOS("19").Total - mCONCEPTOS("19").Exento
                                End If

                            End If
                        End If
                    End If
                End If
            End If

            ' Adds to the running EXEN total, so calling the method twice counts EX19 twice.
            mCONCEPTOS_("EXEN").Total = mCONCEPTOS_("EXEN").Total + mCONCEPTOS_("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays vacation days at the daily wage. When not captured, the days come from the DVAC
    ''' counter. The result is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc

            oTRABAJADOR = mTRABAJADOR
            Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_ = mCONCEPTOS

            If mCONCEPTOS_("20").Capturado = True Then
                If Not mCONCEPTOS_("20").Cap1 = 0 Then
                    mCONCEPTOS_("20").Total = mCONCEPTOS_("20").Cap1 * oTRABAJADOR.SueldoDiario
                    ' Copies the captured day count into DVAC.Cap1, so DVAC and concept 20 record
                    ' the same days.
                    mCONCEPTOS_("DVAC").Cap1 = mCONCEPTOS_("20").Cap1
                Else
                    ' A captured concept with a zero Cap1 is paid the flat amount in Cap2.
                    mCONCEPTOS_("20").Total = mCONCEPTOS_("20").Cap2
                End If
            Else
                ' When not captured and DVAC.Total is not positive, Total keeps its earlier value,
                ' and that value is still added to PGR1 below.
                If mCONCEPTOS_("DVAC").Total > 0 Then
                    mCONCEPTOS_("20").Total = oTRABAJADOR.SueldoDiario * mCONCEPTOS_("DVAC").Total
                    mCONCEPTOS_("20").Cap1 = mCONCEPTOS_("DVAC").Total
                End If
            End If

            'se suma en compensacon salario gravable 2
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("20").Total
            mCONCEPTOS_("20").Exento = 0
            mCONCEPTOS_("20").Gravado = mCONCEPTOS_("20").Total - mCONCEPTOS_("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the day-proportional share of annual vacation. A factor of vacation days ÷ 365 is
    ''' looked up by worker type and seniority, then multiplied by the days paid this period and the
    ''' daily wage.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS_ As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mPrimaVac As Double
        Dim mAntiguedad As Integer
        Dim oPeriodo As LORVAVEX.ESPIRIT.CLS_PERIODO

        Try
            mCONCEPTOS_ = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc

            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO


            Dim mDayMonth As Integer = System.DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))

            Dim mPagoConfianzaDiaExtra As Integer = 0
            ' One extra day is counted only when all of these hold: the period starts in a 31-day
            ' month, the category starts with Q, the period is flagged as closing the month, the
            ' worker type starts with C, and PagoConfianza is on.
            If mDayMonth = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                mPagoConfianzaDiaExtra = 1
            End If

            ' DateDiff with DateInterval.Year counts calendar-year boundaries crossed, not full
            ' anniversaries. For example, an entry date in December 2020 and a period end in
            ' January 2021 give 1 + 1 = 2.
            mAntiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim rowsFACTORIXTtvac As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
            Dim mDiasVac As Integer = 0
            Dim mPorcentajeDef As Double = 0
            mPrimaVac = 0

            ' If no row in dbTIPOSINTEGRACION matches this seniority, the factor stays 0 and both
            ' 20A and concept 21's Cap1 end up zero.
            If rowsFACTORIXTtvac.Length > 0 Then
                mDiasVac = rowsFACTORIXTtvac(0).Item("dias_vacaciones")
                mPorcentajeDef = rowsFACTORIXTtvac(0).Item("porcentaje_prima")
                mPrimaVac = mDiasVac / 365
            End If

            ' Hands the same factor to concept 21 through its Cap1 and marks it captured.
            mCONCEPTOS_("21").Cap1 = mPrimaVac
            mCONCEPTOS_("21").Capturado = True

            mCONCEPTOS_("20A").Cap1 = mPrimaVac
            ' For example, 12 vacation days give 12 ÷ 365 ≈ 0.032877. With DNOM 15, DPEND 0 and
            ' the extra day that is 16 × 0.032877 ≈ 0.526 days, and at SueldoDiario 500 about
            ' 263.01. Unlike most concepts here, this amount is not added to PGR1.
            mCONCEPTOS_("20A").Total = (mPrimaVac * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("DPEND").Total + mPagoConfianzaDiaExtra)) * mTRABAJADOR.SueldoDiario
            mCONCEPTOS_("20A").Exento = 0
            mCONCEPTOS_("20A").Gravado = mCONCEPTOS_("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

End Class
