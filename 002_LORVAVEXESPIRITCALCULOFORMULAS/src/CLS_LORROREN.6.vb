' Computes payroll concept amounts for one worker and one period. Each function writes Total,
' Exento and Gravado into concepts that it looks up by key in the concept collection passed to it.
' Most functions follow one pattern: when the concept is Capturado, the first nonzero of Cap1,
' Cap2 and Cap3 becomes the Total; otherwise the amount is derived from day counts held in other
' concepts, salary data on the worker and values in gPARAMS02. Several functions read totals
' written by others (44Z may sum 44, 44A and 28; 45A subtracts 45; 51B reads 08A, 31, EX31 and
' 31A), so the caller must fill those inputs first. Accumulators such as EXEN, EX44 and PGR1 are
' increased with +=, so running a function twice on the same collection adds its amount twice.
' Errors are caught inside each function and shown in a message box, and every function returns
' Nothing.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULO_NOMINA
Imports LORVAVEX.ESPIRIT.CLS_COL_RECORDSET
Imports CONSOFT.DB.CONEXIONES
Imports CONSOFT_CONEX.DB
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_INTERFASE



Partial Public Class CLS_LORROREN
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Sets concept 42 and its mirror EX42, adds the amount to EXEN, and can rewrite concept 13 for
    ''' workers flagged COMP_EJECUTIVA. The cap ImporteExcedente is computed before the
    ''' captured/calculated branch, but only the calculated path clamps to it.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        Dim SuperExento As Double = 0
        Dim ImporteExcedente As Double = 0
        Try
            Dim gPeriodo As CLS_PERIODO
            Dim gTrabajador As CLS_TRABAJADORc
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim SalMinimoZona As Double

            Dim Dias As Integer
            Dim DiasVac As Double
            Dim Base As Double

            Dim DiasCredito As Double
            Dim DiasAusencia As Double
            Dim FactorPg As Double
            Dim SP_CLASIFICACION As String
            Dim FiltroCampo As String

            Dim rRow As DataRow()
            gPeriodo = mPERIODO
            gTrabajador = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS

            SalMinimoZona = gPARAMS02.SalarioMinimoZona
            DiasVac = gCONCEPTOS.Item("DVAC").Total

            ' In mode "F" the DVAC days are left out of both the cap and the day base below.
            If MOD_CALCULO = "F" Then
                DiasVac = 0
            End If

            ' Worked example: SalMinimoZona 100 gives 100*30*10*0.13 = 3900. The next line turns
            ' that into 130 per day and multiplies it by DNOM+DVAC+SEPD+DPEND+DIASO, so 15 days
            ' give a cap of 1950.
            ImporteExcedente = (SalMinimoZona * 30 * 10 * 0.13)
            ImporteExcedente = (ImporteExcedente / 30) * (gCONCEPTOS.Item("DNOM").Total + DiasVac + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total + gCONCEPTOS.Item("DIASO").Total)

            Dias = gPeriodo.Dias
            ' Captured path: a nonzero Cap1 becomes both the Total and the whole exempt amount,
            ' with no cap applied. A zero Cap1 forces everything to 0.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    SuperExento = mCONCEPTOS.Item("42").Total
                Else
                    SuperExento = 0
                    mCONCEPTOS.Item("42").Total = SuperExento
                End If

                ' In mode "F" a concept not marked IsFiniquito is zeroed and uncaptured, so it
                ' contributes nothing. VB's And evaluates both sides here.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    SuperExento = 0
                    mCONCEPTOS.Item("42").Cap1 = SuperExento
                    mCONCEPTOS.Item("42").Cap2 = SuperExento
                    mCONCEPTOS.Item("42").Cap3 = SuperExento
                    mCONCEPTOS.Item("42").Total = SuperExento
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                ' These values are written again after the branch from the same SuperExento, so
                ' the final Gravado of 42 is 0.
                gCONCEPTOS.Item("42").Exento = SuperExento
                gCONCEPTOS.Item("42").Gravado = gCONCEPTOS.Item("42").Total - gCONCEPTOS.Item("42").Exento
            Else

                ' NoPagaFondoDepto is searched as a comma-delimited list, with the key wrapped in
                ' commas so that "1" does not match inside "12". The first and last entries match
                ' only if the list itself starts and ends with a comma. Exiting here skips every
                ' later write, including EXEN and concept 13, so 42 keeps whatever values it
                ' already had.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & gTrabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                    Exit Function
                End If
                ' Same exclusion test against the list of positions.
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & gTrabajador.ClavePuesto.Trim & ",") <> 0 Then
                    Exit Function
                End If

                Base = gCONCEPTOS.Item("DVIG").Total + DiasVac + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DPEND").Total
                ' DiasCredito adds vacation, DIASC, DPEND and SEPD days, and DiasAusencia nets
                ' DIASO out of DAUS.
                DiasCredito = DiasVac + gCONCEPTOS.Item("DIASC").Total + gCONCEPTOS.Item("DPEND").Total + gCONCEPTOS.Item("SEPD").Total
                DiasAusencia = gCONCEPTOS.Item("DAUS").Total - gCONCEPTOS.Item("DIASO").Total

                ' Example: DVIG 15, DiasCredito 0, DAUS 2, DIASO 0 gives Base 13. A negative
                ' result is floored at zero on the next line.
                Base = gCONCEPTOS.Item("DVIG").Total + DiasCredito - DiasAusencia

                If Base <= 0 Then Base = 0

                ' A worker type starting with "S" uses FondoAhorroSp, and any other type,
                ' including an empty one, uses FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    FactorPg = gPARAMS02.FondoAhorroSp
                Else
                    FactorPg = gPARAMS02.FondoAhorroCp
                End If
                ' Example: SueldoDiario 500, Base 13 and factor 0.1 give 650. Cap1 keeps the day
                ' base for reference.
                SuperExento = gTrabajador.SueldoDiario * Base * FactorPg
                gCONCEPTOS.Item("42").Cap1 = Base
                gCONCEPTOS.Item("42").Total = SuperExento
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    SuperExento = 0
                    mCONCEPTOS.Item("42").Cap1 = SuperExento
                    mCONCEPTOS.Item("42").Cap2 = SuperExento
                    mCONCEPTOS.Item("42").Cap3 = SuperExento
                    mCONCEPTOS.Item("42").Total = SuperExento
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                ' The clamp is applied before the final Total write, so in this path the stored
                ' Total is the clamped amount. With the 1950 cap above, 650 stays unchanged.
                If SuperExento > ImporteExcedente Then
                    SuperExento = ImporteExcedente
                End If

            End If

            ' Final write for both paths: Total and Exento both equal SuperExento, and EX42
            ' mirrors it. EXEN is increased rather than set, so it also carries whatever earlier
            ' functions added.
            gCONCEPTOS.Item("42").Total = SuperExento
            gCONCEPTOS.Item("EX42").Total = SuperExento
            gCONCEPTOS.Item("EXEN").Total += gCONCEPTOS.Item("EX42").Total
            gCONCEPTOS.Item("42").Exento = SuperExento
            gCONCEPTOS.Item("42").Gravado = gCONCEPTOS.Item("42").Total - gCONCEPTOS.Item("42").Exento


            ' Looks up the worker's trimmed Clave in gdtDATOsEXTRAS and uses only the first
            ' matching row. A DBNull COMP_EJECUTIVA, or no row at all, counts as False.
            rRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & gTrabajador.Clave.Trim & "'")
            Dim tIsCompEjecutivo As Boolean = False
            If rRow.Length > 0 Then
                tIsCompEjecutivo = IIf(Not IsDBNull(rRow(0).Item("COMP_EJECUTIVA")), rRow(0).Item("COMP_EJECUTIVA"), False)
            End If

            If tIsCompEjecutivo = True Then

                ' For flagged workers whose 13 is positive, concept 13 becomes the room left under
                ' the cap and is fully taxed. Example: cap 1950 and 42 = 650 give 13 = 1300. In
                ' the captured path 42 is not clamped, so 13 can turn negative.
                If gCONCEPTOS.Item("13").Total > 0 Then
                    gCONCEPTOS.Item("13").Total = ImporteExcedente - gCONCEPTOS.Item("42").Total
                    gCONCEPTOS.Item("13").Exento = 0
                    gCONCEPTOS.Item("13").Gravado = gCONCEPTOS.Item("13").Total - gCONCEPTOS.Item("13").Exento
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 42A takes the first nonzero Cap, or 0 when all three are zero. An uncaptured 42A
    ''' keeps its prior Total. Exento and Gravado are zeroed in both cases, so the Total is split
    ''' into neither part.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim rConcepto As CLS_CONCEPTO
        Try

            rConcepto = mCONCEPTOS("42A")

            If rConcepto.Capturado Then

                If rConcepto.Cap1 <> 0 Then
                    rConcepto.Total = rConcepto.Cap1
                ElseIf rConcepto.Cap2 <> 0 Then
                    rConcepto.Total = rConcepto.Cap2
                ElseIf rConcepto.Cap3 <> 0 Then
                    rConcepto.Total = rConcepto.Cap3
                Else
                    rConcepto.Total = 0

                End If
            End If


            rConcepto.Exento = 0
            rConcepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 43 takes Cap1 even when it is zero. The Total is then added to PGR1 and is fully
    ''' taxed.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim rConcepto As CLS_COLLECTION_CONCEPTOS

            ' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so the function that
            ' runs later decides its Total. If this one runs after that Total is set, the amount
            ' it adds to PGR1 is that Total.
            rConcepto = mCONCEPTOS

            If rConcepto.Item("43").Capturado Then
                rConcepto.Item("43").Total = rConcepto.Item("43").Cap1
            End If

            rConcepto.Item("PGR1").Total += rConcepto.Item("43").Total
            rConcepto.Item("43").Exento = 0
            rConcepto.Item("43").Gravado = rConcepto.Item("43").Total - rConcepto.Item("43").Exento

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured: the first nonzero Cap becomes the Total, and Exento, Gravado and EX44 are left
    ''' untouched. Not captured: the accumulated amount for the trimmed worker and payroll type with
    ''' flag "T" becomes a fully exempt Total that is also added to EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim Acumulado As Double
        Dim rManuales As CLS_COLLECTION_CONCEPTOS
        Dim rConcepto As CLS_CONCEPTO
        Dim gTrabajador As CLS_TRABAJADORc

        Try

            rManuales = mANUALES
            gTrabajador = mTRABAJADOR

            rConcepto = mCONCEPTOS.Item("44")

            If rConcepto.Capturado Then

                If rConcepto.Cap1 <> 0 Then
                    rConcepto.Total = rConcepto.Cap1
                ElseIf rConcepto.Cap2 <> 0 Then
                    rConcepto.Total = rConcepto.Cap2
                ElseIf rConcepto.Cap3 <> 0 Then
                    rConcepto.Total = rConcepto.Cap3
                Else
                    rConcepto.Total = 0
                End If
            Else

                Acumulado = CLS_TRABAJADORc.GetFAEspecial(gTrabajador.Clave.Trim, gTrabajador.ClaveTipoNomina.Trim, "T")

                rConcepto.Total = Acumulado
                rConcepto.Exento = Acumulado
                rConcepto.Gravado = 0

                mCONCEPTOS.Item("EX44").Total += Acumulado
            End If

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_44_DevolucionFondoAhorroTrabajador but for 44A, using flag "E". Both functions add
    ''' into EX44, so when neither concept is captured EX44 receives the sum of both amounts.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim Acumulado As Double
        Dim rManuales As CLS_COLLECTION_CONCEPTOS
        Dim rConcepto As CLS_CONCEPTO
        Dim gTrabajador As CLS_TRABAJADORc
        Try

            rManuales = mANUALES
            gTrabajador = mTRABAJADOR

            rConcepto = mCONCEPTOS.Item("44A")

            If rConcepto.Capturado Then

                If rConcepto.Cap1 <> 0 Then
                    rConcepto.Total = rConcepto.Cap1
                ElseIf rConcepto.Cap2 <> 0 Then
                    rConcepto.Total = rConcepto.Cap2
                ElseIf rConcepto.Cap3 <> 0 Then
                    rConcepto.Total = rConcepto.Cap3
                Else
                    rConcepto.Total = 0
                End If
            Else

                Acumulado = CLS_TRABAJADORc.GetFAEspecial(gTrabajador.Clave.Trim, gTrabajador.ClaveTipoNomina.Trim, "E")

                rConcepto.Total = Acumulado
                rConcepto.Exento = Acumulado
                rConcepto.Gravado = 0

                mCONCEPTOS.Item("EX44").Total += Acumulado
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, 43 becomes the AcumuladoAnual of 54 minus half the Total of 71. Example:
    ''' 10000 - 2000/2 = 9000. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim rConcepto As CLS_CONCEPTO

        Try

            rConcepto = mCONCEPTOS.Item("43")

            If rConcepto.Capturado Then
                If rConcepto.Cap1 <> 0 Then
                    rConcepto.Total = rConcepto.Cap1
                ElseIf rConcepto.Cap2 <> 0 Then
                    rConcepto.Total = rConcepto.Cap2
                ElseIf rConcepto.Cap3 <> 0 Then
                    rConcepto.Total = rConcepto.Cap3
                Else
                    rConcepto.Total = 0
                End If
            Else
                rConcepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as p_43_LiquidacionFondoAhorroTrabajador, so when neither is captured
    ''' 43 and 43A get the same amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim rConcepto As CLS_CONCEPTO

        Try

            rConcepto = mCONCEPTOS.Item("43A")

            If rConcepto.Capturado Then
                If rConcepto.Cap1 <> 0 Then
                    rConcepto.Total = rConcepto.Cap1
                ElseIf rConcepto.Cap2 <> 0 Then
                    rConcepto.Total = rConcepto.Cap2
                ElseIf rConcepto.Cap3 <> 0 Then
                    rConcepto.Total = rConcepto.Cap3
                Else
                    rConcepto.Total = 0
                End If
            Else
                rConcepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rConcepto As CLS_COLLECTION_CONCEPTOS

        Try

            rConcepto = mCONCEPTOS

            ' Unlike the other captured branches, all three Caps being zero leaves the Total of
            ' 44Z unchanged instead of setting it to 0.
            If rConcepto.Item("44Z").Capturado Then
                If rConcepto.Item("44Z").Cap1 <> 0 Then
                    rConcepto.Item("44Z").Total = rConcepto.Item("44Z").Cap1
                ElseIf rConcepto.Item("44Z").Cap2 <> 0 Then
                    rConcepto.Item("44Z").Total = rConcepto.Item("44Z").Cap2
                ElseIf rConcepto.Item("44Z").Cap3 <> 0 Then
                    rConcepto.Item("44Z").Total = rConcepto.Item("44Z").Cap3
                End If
            Else
                ' Must run after 44, 44A and 28 have their Totals, or it sums stale or zero
                ' values.
                rConcepto.Item("44Z").Total = rConcepto.Item("44").Total + rConcepto.Item("44A").Total + rConcepto.Item("28").Total
            End If

            ' Only the Totals of 44, 44A and 28 are cleared, so the amount is carried once, by
            ' 44Z. Their Exento values and EX44 keep what earlier functions wrote.
            rConcepto.Item("44").Total = 0
            rConcepto.Item("44A").Total = 0
            rConcepto.Item("28").Total = 0

            rConcepto.Item("44Z").Exento = 0
            rConcepto.Item("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the amount of 45 from payable days, caps it, and writes the exempt part into 49.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim rConcepto As CLS_COLLECTION_CONCEPTOS
        Dim rManuales As CLS_COLLECTION_CONCEPTOS

        Dim gPeriodo As CLS_PERIODO
        Dim gTrabajador As CLS_TRABAJADORc = Nothing

        Dim Acumulado As Double
        Dim TopeGravado As Double
        Dim Base As Double
        Dim BaseAcum As Double

        Dim Dias As Integer

        Dim mMontoExento As Double
        Dim MontoValesExento As Double

        Dim SalarioMinimo As Double
        Dim PagoPorDia As Double
        Dim Factor As Double

        Dim ImporteExcedente As Double
        Dim sumaTotales As Double

        Dim DiasPago As Double

        Try

            gPeriodo = mPERIODO
            gTrabajador = mTRABAJADOR

            rConcepto = mCONCEPTOS
            rManuales = mANUALES

            ' Base is the period's day count: DVIG + DVAC + SEPD + DPEND, minus absences net of
            ' DIASO.
            Base = rConcepto.Item("DVIG").Total + rConcepto.Item("DVAC").Total + rConcepto.Item("SEPD").Total + rConcepto.Item("DPEND").Total
            Base -= (rConcepto.Item("DAUS").Total - rConcepto.Item("DIASO").Total)

            ' A worker hired inside the period gets an inclusive day count from FechaIngreso to
            ' FechaFinal instead. Example: hired on the 10th with the period ending on the 15th
            ' gives 6.
            If gTrabajador.FechaIngreso >= gPeriodo.FechaInicial And gTrabajador.FechaIngreso <= gPeriodo.FechaFinal Then
                Base = DateDiff(DateInterval.Day, gTrabajador.FechaIngreso, gPeriodo.FechaFinal) + 1
            End If

            BaseAcum = rManuales.Item("DVIG").AcumuladoMensual + rManuales.Item("DVAC").AcumuladoMensual + rManuales.Item("SEPD").AcumuladoMensual + rManuales.Item("DPEND").AcumuladoMensual
            BaseAcum -= (rManuales.Item("DAUS").AcumuladoMensual - rManuales.Item("DIASO").AcumuladoMensual)

            Acumulado = Base + BaseAcum
            ' Dias is the number of days in the month of the period's start date, for example 28
            ' or 29 for February.
            Dias = DateTime.DaysInMonth(Year(gPeriodo.FechaInicial), Month(gPeriodo.FechaInicial))
            ' The daily base is UMA_Diario only when Aplica_Uma is exactly "SI". Any other value
            ' uses SalarioMinimoDf.
            SalarioMinimo = IIf(gTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Example: daily base 100 and DPEND 0 give a cap of 1500.
            ImporteExcedente = SalarioMinimo * (15 + rConcepto.Item("DPEND").Total)

            MontoValesExento = 0

            ' A captured Cap1 replaces the calculated amount but is still subject to the cap
            ' below.
            If rConcepto.Item("45").Capturado Then
                MontoValesExento = rConcepto.Item("45").Cap1
            Else
                ' For S-type workers the monthly amount 100*30*0.4 = 1200 is spread over the real
                ' days of the month (about 42.86 per day in a 28-day month). Other types spread it
                ' over 30 (40 per day). With 15 base days the other types get 600.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Factor = gPARAMS02.ValesDespensaSp
                    PagoPorDia = SalarioMinimo * 30 * 0.4 / Dias
                Else
                    Factor = gPARAMS02.ValesDespensaCp
                    PagoPorDia = SalarioMinimo * 30 * 0.4 / 30
                End If
                MontoValesExento = PagoPorDia * Base

            End If

            If MontoValesExento > ImporteExcedente Then MontoValesExento = ImporteExcedente

            rConcepto.Item("45").Total = MontoValesExento
            ' The Total was already capped, so mMontoExento equals it, and 45 ends with Gravado 0
            ' while 49 holds the same amount as its Total and Exento.
            mMontoExento = IIf(rConcepto.Item("45").Total <= ImporteExcedente, rConcepto.Item("45").Total, ImporteExcedente)

            rConcepto.Item("49").Total = mMontoExento
            rConcepto.Item("49").Exento = mMontoExento
            rConcepto.Item("45").Gravado = rConcepto.Item("45").Total - rConcepto.Item("49").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" + gTrabajador.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim rConcepto As CLS_COLLECTION_CONCEPTOS
            Dim rManuales As CLS_COLLECTION_CONCEPTOS

            Dim SalarioMinimo As Double
            Dim SalarioTotal As Double
            Dim SalarioGravado As Double
            Dim Acum As Double
            Dim Dias As Double
            Dim DiasPago As Double
            Dim gPeriodo As CLS_PERIODO
            Dim gTrabajador As CLS_TRABAJADORc


            rConcepto = mCONCEPTOS
            gTrabajador = mTRABAJADOR
            rManuales = mANUALES
            gPeriodo = mPERIODO

            ' The Total is reset first, so an uncaptured worker whose type is not exactly "CEN"
            ' ends with 45A = 0.
            rConcepto.Item("45A").Total = 0

            gTrabajador.LoadKardexBasico()

            Dias = DateTime.DaysInMonth(Year(gPeriodo.FechaInicial), Month(gPeriodo.FechaInicial))
            ' Despite its name, SalarioTotal is a day count: DVIG+DVAC+SEPD+DPEND-DAUS+DIASO.
            SalarioTotal = rConcepto.Item("DVIG").Total + rConcepto.Item("DVAC").Total + rConcepto.Item("SEPD").Total + rConcepto.Item("DPEND").Total
            SalarioTotal -= rConcepto.Item("DAUS").Total
            SalarioTotal += rConcepto.Item("DIASO").Total
            Acum = rManuales.Item("DVIG").AcumuladoMensual + rManuales.Item("DVAC").AcumuladoMensual + rManuales.Item("SEPD").AcumuladoMensual + rManuales.Item("DPEND").AcumuladoMensual
            Acum -= rManuales.Item("DAUS").AcumuladoMensual
            Acum += rManuales.Item("DIASO").AcumuladoMensual
            DiasPago = SalarioTotal + Acum
            SalarioMinimo = gPARAMS02.SalarioMinimoDf
            SalarioGravado = SalarioMinimo * SalarioTotal
            SalarioGravado = Math.Round(SalarioGravado, 0)

            If rConcepto.Item("45A").Capturado Then
                ' A captured Cap1 is treated as a monthly amount and prorated by days. Example:
                ' Cap1 3000 in a 30-day month with 15 days gives 1500.
                rConcepto.Item("45A").Total = rConcepto.Item("45A").Cap1 / Dias * SalarioTotal

            ElseIf gTrabajador.TipoTrabajador.Trim = "CEN" Then
                ' Reads the Total of 45, so it must run after p_45_ValesDespensa. Example:
                ' 100*30/30*15 = 1500, minus 600 from 45, gives 900. The result is fully taxed.
                rConcepto.Item("45A").Total = (SalarioMinimo * 30 / Dias * SalarioTotal) - rConcepto.Item("45").Total
            End If

            rConcepto.Item("45A").Exento = 0
            rConcepto.Item("45A").Gravado = rConcepto.Item("45A").Total - rConcepto.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " + ex.Message)
        End Try
    End Function


    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim rConcepto As CLS_COLLECTION_CONCEPTOS
            Dim gTrabajador As CLS_TRABAJADORc

            rConcepto = mCONCEPTOS
            gTrabajador = mTRABAJADOR

            ' A zero Subsidio_Incap exits without writing anything, leaving 46 as it was.
            If gPARAMS02.Subsidio_Incap = 0 Then Exit Function

            ' Capturado is not checked. Cap1 counts days paid at 40% of SueldoDiario, Cap2 counts
            ' days at the full daily wage, and Cap3 is a direct amount. Example: SueldoDiario 500
            ' with Cap1 3 gives 600. If all three are zero, the previous Total is kept.
            If rConcepto.Item("46").Cap1 <> 0 Then
                rConcepto.Item("46").Total = gTrabajador.SueldoDiario * 0.4 * rConcepto.Item("46").Cap1
            ElseIf rConcepto.Item("46").Cap2 <> 0 Then
                rConcepto.Item("46").Total = gTrabajador.SueldoDiario * rConcepto.Item("46").Cap2
            ElseIf rConcepto.Item("46").Cap3 <> 0 Then
                rConcepto.Item("46").Total = rConcepto.Item("46").Cap3
            End If

            ' Subsidio_Incap 1 makes the whole amount taxed. Any other nonzero value makes it
            ' fully exempt.
            rConcepto.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, rConcepto.Item("46").Total)
            rConcepto.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, rConcepto.Item("46").Total, 0)

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
        End Try
    End Function


    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim rConcepto As CLS_COLLECTION_CONCEPTOS
        Dim Acumulado As Double
        Dim Dias As Integer
        Dim DiasCredito As Double
        Dim DiasCreditoIMSS As Double

        Try
            rConcepto = mCONCEPTOS

            ' Capturado is not checked: the first nonzero Cap wins, and all zeros keep the
            ' previous Total. That Total is added to PGR1 and is fully taxed.
            If rConcepto.Item("50").Cap1 <> 0 Then
                rConcepto.Item("50").Total = rConcepto.Item("50").Cap1
            ElseIf rConcepto.Item("50").Cap2 <> 0 Then
                rConcepto.Item("50").Total = rConcepto.Item("50").Cap2
            ElseIf rConcepto.Item("50").Cap3 <> 0 Then
                rConcepto.Item("50").Total = rConcepto.Item("50").Cap3
            End If

            rConcepto.Item("PGR1").Total += rConcepto.Item("50").Total
            rConcepto.Item("50").Exento = 0
            rConcepto.Item("50").Gravado = rConcepto.Item("50").Total - rConcepto.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " + ex.Message)
        End Try
    End Function

    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim rConcepto As CLS_COLLECTION_CONCEPTOS

        Try

            rConcepto = mCONCEPTOS

            ' Same rules as concept 50: no Capturado check, the first nonzero Cap wins, and the
            ' Total is added to PGR1 and fully taxed.
            If rConcepto.Item("56B").Cap1 <> 0 Then
                rConcepto.Item("56B").Total = rConcepto.Item("56B").Cap1
            ElseIf rConcepto.Item("56B").Cap2 <> 0 Then
                rConcepto.Item("56B").Total = rConcepto.Item("56B").Cap2
            ElseIf rConcepto.Item("56B").Cap3 <> 0 Then
                rConcepto.Item("56B").Total = rConcepto.Item("56B").Cap3
            End If

            rConcepto.Item("PGR1").Total += rConcepto.Item("56B").Total
            rConcepto.Item("56B").Exento = 0
            rConcepto.Item("56B").Gravado = rConcepto.Item("56B").Total - rConcepto.Item("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51B from concepts 08A, 31 and 31A when their Reglamento is 86. Each amount
    ''' gets an average rate: it is spread as a monthly share, the tax on salary plus that share is
    ''' compared with the tax on salary alone, and the ratio is applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim i_TOTAL_GRAVADO As Double
        Dim i_DIAS_MES As Integer
        Dim SalarioMensual As Double

        Dim rConcepto As CLS_COLLECTION_CONCEPTOS

        Dim o_IMPUESTO_SUELDO_TRA As New CLS_IMPUESTOS
        Dim _PTU_MENOS_ISPT As Double

        Dim o_IMPUESTO_MES As New CLS_IMPUESTOS
        Dim o_IMPUESTO_MES_ANTES As New CLS_IMPUESTOS

        Dim i_TOTAL_GRAVADO_PTU As Double
        Dim i_ISR_PTU As Double

        Dim ImportalGravado As Double
        Dim i_MONTO_GRAVADO_PROMEDIO_PTU As Double
        Dim i_TOTAL_ISR_86 As Double
        Dim ISR_PROMEDIO As Double
        Dim TOTAL_ISR_PROMEDIO As Double
        Dim ISR_PROMEDIO_70 As Double

        Try

            rConcepto = mCONCEPTOS

            i_DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' SalarioMensual uses 30 days regardless of the month, and its tax is the baseline
            ' subtracted in every block below.
            SalarioMensual = mTRABAJADOR.SueldoDiario * 30

            i_TOTAL_ISR_86 = 0
            TOTAL_ISR_PROMEDIO = 0

            o_IMPUESTO_SUELDO_TRA.CalculoReglamento113_(SalarioMensual)

            ' A captured 51B takes Cap1 and skips the calculation entirely.
            If rConcepto.Item("51B").Capturado Then
                rConcepto.Item("51B").Total = rConcepto.Item("51B").Cap1
            Else
                If rConcepto.Item("08A").Reglamento = 86 Then
                    _PTU_MENOS_ISPT = rConcepto.Item("08A").Total
                    ' Example: an amount of 36500 gives a monthly share of 36500/365*30.4 = 3040.
                    ' If that raises ISPT by 304, the rate is 0.1 and the tax on the whole amount
                    ' is 3650.
                    i_MONTO_GRAVADO_PROMEDIO_PTU = _PTU_MENOS_ISPT / 365 * 30.4
                    ImportalGravado = SalarioMensual + i_MONTO_GRAVADO_PROMEDIO_PTU
                    o_IMPUESTO_MES.CalculoReglamento113_(ImportalGravado)

                    ISR_PROMEDIO_70 = o_IMPUESTO_MES.ISPT - o_IMPUESTO_SUELDO_TRA.ISPT
                    ' A zero share would divide by zero, so the tax is set to 0 instead.
                    If i_MONTO_GRAVADO_PROMEDIO_PTU <> 0 Then
                        ISR_PROMEDIO = ISR_PROMEDIO_70 / i_MONTO_GRAVADO_PROMEDIO_PTU
                        TOTAL_ISR_PROMEDIO = _PTU_MENOS_ISPT * ISR_PROMEDIO
                    Else
                        TOTAL_ISR_PROMEDIO = 0
                    End If

                Else
                    TOTAL_ISR_PROMEDIO = 0
                End If

                If rConcepto.Item("31").Reglamento = 86 Then
                    ' For 31 only the part above EX31 is used as the amount.
                    _PTU_MENOS_ISPT = rConcepto.Item("31").Total - rConcepto.Item("EX31").Total
                    i_MONTO_GRAVADO_PROMEDIO_PTU = _PTU_MENOS_ISPT / 365 * 30.4
                    ImportalGravado = SalarioMensual + i_MONTO_GRAVADO_PROMEDIO_PTU
                    o_IMPUESTO_MES.CalculoReglamento113_(ImportalGravado)

                    ISR_PROMEDIO_70 = o_IMPUESTO_MES.ISPT - o_IMPUESTO_SUELDO_TRA.ISPT
                    If i_MONTO_GRAVADO_PROMEDIO_PTU <> 0 Then
                        ISR_PROMEDIO = ISR_PROMEDIO_70 / i_MONTO_GRAVADO_PROMEDIO_PTU
                        i_TOTAL_ISR_86 += _PTU_MENOS_ISPT * ISR_PROMEDIO
                    Else
                        i_TOTAL_ISR_86 += 0
                    End If

                Else
                    i_TOTAL_ISR_86 += 0
                End If

                If rConcepto.Item("31A").Reglamento = 86 Then
                    _PTU_MENOS_ISPT = rConcepto.Item("31A").Total
                    i_MONTO_GRAVADO_PROMEDIO_PTU = _PTU_MENOS_ISPT / 365 * 30.4
                    ImportalGravado = SalarioMensual + i_MONTO_GRAVADO_PROMEDIO_PTU
                    o_IMPUESTO_MES.CalculoReglamento113_(ImportalGravado)

                    ISR_PROMEDIO_70 = o_IMPUESTO_MES.ISPT - o_IMPUESTO_SUELDO_TRA.ISPT
                    If i_MONTO_GRAVADO_PROMEDIO_PTU <> 0 Then
                        ISR_PROMEDIO = ISR_PROMEDIO_70 / i_MONTO_GRAVADO_PROMEDIO_PTU
                        i_TOTAL_ISR_86 += _PTU_MENOS_ISPT * ISR_PROMEDIO
                    Else
                        i_TOTAL_ISR_86 += 0
                    End If

                Else
                    i_TOTAL_ISR_86 += 0
                End If

                ' The 08A result and the accumulated 31/31A results are added together, and a
                ' negative sum is stored as 0.
                rConcepto.Item("51B").Total = i_TOTAL_ISR_86 + TOTAL_ISR_PROMEDIO
                If rConcepto.Item("51B").Total < 0 Then rConcepto.Item("51B").Total = 0 '28/02/2008

            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " + ex.Message)
        End Try
    End Function

End Class
