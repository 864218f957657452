' Computes payroll deduction concepts for one worker and period by reading and writing entries of
' a concept collection keyed by codes such as "52", "53" and "54". Each function first applies a
' captured amount and otherwise derives the total from other concepts, the global parameters in
' gPARAMS02 or rate rows from dbPORCIMSS. Several totals are read from other concepts, so call
' order matters: "53" must be settled before "53D", "42" before "54", and "51", "51A", "51B",
' "51C", "52", "PERC" and "NOGR" before "55". Every function catches its own exceptions, shows the
' message in a message box and returns Nothing, so a failure can leave the collection partly
' updated.
Imports System.Windows.Forms
Imports Minetra.Logic.Interfaces
Imports Minetra.Logic
Imports LORVAVEX.ESPIRIT.MODELO
Imports Minetra.Principal
Imports Minetra.Entidades
Imports Minetra.Ventana

Partial Public Class CLS_CRYSTAL_LANRANIA_512 : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept "52" from a captured amount or, if not captured, as the sum of five
    ''' contributions, each a daily base times a percentage from the latest dbPORCIMSS row times a
    ''' day count. It also stores the two capped contributions in "52A", which
    ''' d_52A_IMSS_CESENTIA_VEJEZ_ later keeps unless "52A" is captured. Reads the "D..." day
    ''' concepts and the worker's integrated salary, so those must already hold this period's
    ''' values.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal operacion As String) As Object

        Try


            Dim dr As System.Data.DataRow()
            Dim campo As System.Data.DataRow
            Dim octubre As Double
            Dim noviembre As Double
            Dim diciembre As Double
            Dim apcEnf_Mat As Double
            Dim pdtEnf_Mat As Double
            Dim crpt As Double
            Dim ivt As Double
            Dim cvt As Double
            Dim cvst As Integer
            Dim ivst As Integer
            Dim UMA As Double
            Dim SalMin As Double
            Dim DiasMes As Integer
            Dim dias_Stps As Integer
            Dim Dias_Lab As Integer


            Dim Dias_LaboradosI As Integer
            Dim Dias_LaboradosII As Integer
            Dim Dias_LaboradosIII As Integer
            Dim Dias_LaboradosIV As Integer
            Dim Dias_LaboradosV As Integer

            Dim ExcedentePatronalPercepcion As Double
            Dim ExcedentePatronal As Double

            Dim RiesgoPatronal As Double

            Dim cesantiaVejez As Double

            Dim cesantiaVejezSuel As Double


            ' The daily base is the UMA when concept "52" is flagged AplicaUma = "SI", otherwise
            ' the minimum wage; it scales the 3x threshold and both capped bases below.
            UMA = IIf(mCONCEPTOS("52").AplicaUma = "SI",
                       gPARAMS02.UMA_Diario,
                       gPARAMS02.SalarioMinimoDf)
            SalMin = IIf(mCONCEPTOS("52").AplicaUma = "SI",
                       gPARAMS02.UMA_Diario,
                       gPARAMS02.SalarioMinimoDf)
            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            dias_Stps = mANUALES("DAUS").AcumuladoMensual
            dias_Stps = dias_Stps - (mANUALES("DINCAP").AcumuladoMensual +
                                            mANUALES("DIASM").AcumuladoMensual +
                                            mANUALES("DIAST").AcumuladoMensual)
            If Dias_Lab < 7 Then dias_Stps = 0 Else dias_Stps = dias_Stps - 7
            ' Days counted under DAUS in this period, minus incapacity, DIASM and DIAST days;
            ' these are taken off only the fourth and fifth day counts. Example: DAUS 3, DINCAP 1,
            ' others 0 gives 2.
            Dim Dias_Stps_Coincidencia As Integer = mCONCEPTOS("DAUS").Total
            Dias_Stps_Coincidencia = Dias_Stps_Coincidencia - (mCONCEPTOS("DINCAP").Total +
                                            mCONCEPTOS("DIASM").Total +
                                            mCONCEPTOS("DIAST").Total)
            Dim Dias_Stps_Real As Integer = dias_Stps + Dias_Stps_Coincidencia

            Dias_Stps_Real = IIf(Dias_Stps_Real < 0, 0, Dias_Stps_Real)

            Dim DiasPagados As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total

            Dim Entra As Integer = 0
            ' One extra paid day is added only when every condition holds: a 31-day month, a
            ' period category starting with Q or M, the month-closing period, worker factor "C",
            ' the PagoConfianza parameter on, and operacion "N".
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                'Solo una vez al mes
                Entra = 1
            End If


            Dim ConceptoImss = mCONCEPTOS("52")

            ' Example: a closing quincena of a 31-day month with DVIG 15 and DPEND 0 gives 16 paid
            ' days when the extra day applies, otherwise 15.
            DiasPagados = DiasPagados + Entra

            ' The first three day counts are identical: paid days less incapacity, DIASM and DIAST
            ' days. Example: 16 paid, DINCAP 2, others 0 gives 14.
            Dias_LaboradosI = DiasPagados -
                    (mCONCEPTOS("DINCAP").Total +
                    mCONCEPTOS("DIASM").Total +
                    mCONCEPTOS("DIAST").Total)
            Dias_LaboradosII = DiasPagados -
                    (mCONCEPTOS("DINCAP").Total +
                    mCONCEPTOS("DIASM").Total +
                    mCONCEPTOS("DIAST").Total)
            Dias_LaboradosIII = DiasPagados -
                    (mCONCEPTOS("DINCAP").Total +
                    mCONCEPTOS("DIASM").Total +
                    mCONCEPTOS("DIAST").Total)

            ' The fourth and fifth counts also drop the DAUS coincidence days. Example: 16 paid,
            ' DINCAP 2, coincidence 1 gives 13.
            Dias_LaboradosIV = DiasPagados -
                    Dias_Stps_Coincidencia -
                    (mCONCEPTOS("DINCAP").Total +
                    mCONCEPTOS("DIASM").Total +
                    mCONCEPTOS("DIAST").Total)

            Dias_LaboradosV = DiasPagados -
                    Dias_Stps_Coincidencia -
                    (mCONCEPTOS("DINCAP").Total +
                    mCONCEPTOS("DIASM").Total +
                    mCONCEPTOS("DIAST").Total)

            ' Negative counts are floored at 0, so heavy absences yield a zero contribution
            ' instead of a negative one.
            Dias_LaboradosI = IIf(Dias_LaboradosI < 0, 0, Dias_LaboradosI)
            Dias_LaboradosII = IIf(Dias_LaboradosII < 0, 0, Dias_LaboradosII)
            Dias_LaboradosIII = IIf(Dias_LaboradosIII < 0, 0, Dias_LaboradosIII)
            Dias_LaboradosIV = IIf(Dias_LaboradosIV < 0, 0, Dias_LaboradosIV)
            Dias_LaboradosV = IIf(Dias_LaboradosV < 0, 0, Dias_LaboradosV)

            'Cuota Fija
            With ConceptoImss
                ' A captured value overrides the whole calculation: the first nonzero of Cap1,
                ' Cap2 and Cap3 becomes the total, and "52A" is not touched on this path.
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                        ' Only a Cap1 amount is also added to the running DNOM total; Cap2 and
                        ' Cap3 amounts are not.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        'Imss por recuperar de la retroactividad
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    'Calcula NO CAPTURADO

                    If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        ' The floor always uses the minimum wage, whatever AplicaUma says.
                        ' Example: with a minimum wage of 100, any daily salary under 104.52 ends
                        ' here with "52" at 0 and "52A" left unchanged.
                        mCONCEPTOS("52").Total = 0
                        '1.0452 Se crea un tope para sueldos iguales o menores que 1.0452 SM
                        Exit Function
                    End If

                    'Calcula Vacaciones diarias y agrguinalodario....
                    octubre = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
                    'calcula las comisiones y bonos sobre el cual va la prima dominical
                    noviembre = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total +
                                mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / DiasPagados

                    'toma el sueldo Integrado
                    diciembre = mTRABAJADOR.SueldoIntegrado
                    ' Takes the newest rate row dated no later than the period's start date.
                    ' With no row, every rate stays 0 and so does the fee.
                    dr = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' With several rows on or before the start date, the descending sort puts the
                    ' newest first, so dr(0) is the rate row in force.
                    If dr.Length > 0 Then
                        campo = dr(0)
                        ' Null columns count as 0, so a missing rate silently drops its
                        ' contribution instead of raising an error.
                        apcEnf_Mat = CDbl(IIf(Not IsDBNull(campo("cpt")), campo("cpt"), 0))
                        pdtEnf_Mat = CDbl(IIf(Not IsDBNull(campo("pdt")), campo("pdt"), 0))
                        crpt = CDbl(IIf(Not IsDBNull(campo("crpt")), campo("crpt"), 0))
                        ivt = CDbl(IIf(Not IsDBNull(campo("ivt")), campo("ivt"), 0))
                        cvt = CDbl(IIf(Not IsDBNull(campo("cvt")), campo("cvt"), 0))
                        ' The two cap multipliers are converted to Integer with CInt, which
                        ' rounds, so a stored fractional value would be rounded before use.
                        cvst = CInt(IIf(Not IsDBNull(campo("cvst")), campo("cvst"), 0))
                        ivst = CInt(IIf(Not IsDBNull(campo("ivst")), campo("ivst"), 0))
                    End If

                    ' Only the part of the integrated salary above three times the daily base is
                    ' charged. Example: salary 500, base 100, rate 0.4, 14 days gives (500 - 300)
                    ' * 0.004 * 14 = 11.2; a salary at or under 300 gives 0 through the next
                    ' check.
                    ExcedentePatronalPercepcion = (diciembre - (UMA * 3)) * (apcEnf_Mat / 100) * Dias_LaboradosI 'Utilizar SBCimss * #dias e imss
                    If ExcedentePatronalPercepcion < 0 Then ExcedentePatronalPercepcion = 0
                    ' These two contributions charge the full integrated salary at their rates
                    ' over the first-type day count.
                    ExcedentePatronal = diciembre * (pdtEnf_Mat / 100) * Dias_LaboradosII
                    RiesgoPatronal = diciembre * (crpt / 100) * Dias_LaboradosIII

                    ' The base is capped at ivst times the daily base. Example: ivst 25 and base
                    ' 100 cap it at 2500, so a salary of 3000 is charged on 2500 and one of 2000
                    ' on 2000. With no rate row, ivst is 0 and the contribution is 0.
                    If mTRABAJADOR.SueldoIntegrado >= (ivst * UMA) Then
                        cesantiaVejez = UMA * ivst * (ivt / 100) * Dias_LaboradosIV
                    Else
                        cesantiaVejez = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * Dias_LaboradosIV
                    End If

                    ' Same cap rule with cvst and cvt over the fifth day count.
                    If mTRABAJADOR.SueldoIntegrado >= (cvst * UMA) Then
                        cesantiaVejezSuel = UMA * cvst * (cvt / 100) * Dias_LaboradosV
                    Else
                        cesantiaVejezSuel = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * Dias_LaboradosV
                    End If


                    If ExcedentePatronalPercepcion < 0 Then ExcedentePatronalPercepcion = 0
                    ' The calculated total is written through the collection index "52", the same
                    ' key ConceptoImss was read from.
                    mCONCEPTOS("52").Total = ExcedentePatronalPercepcion + ExcedentePatronal + RiesgoPatronal +
                    cesantiaVejez + cesantiaVejezSuel

                    ' "52A" receives just the two capped contributions, which are also included in
                    ' "52".
                    mCONCEPTOS("52A").Total = cesantiaVejez + cesantiaVejezSuel

                End If

            End With


        Catch ex As Exception
            ' Any exception is only shown to the user; totals already written before the failure
            ' stay as they are.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Repeats the day preparation of d_52_Imss but only applies a captured amount: the first
    ''' nonzero of Cap1, Cap2 and Cap3 becomes the "52" total, and a Cap1 amount is also added to
    ''' DNOM. When "52" is not captured its total is not written here.
    ''' </summary>
    Public Function d_52_Imss_Especial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim UMA As Double
            Dim SalMin As Double
            Dim DiasMes As Integer
            Dim dias_Stps As Integer
            Dim Dias_Lab As Integer
            Dim Dias_Stps_Coincidencia As Integer
            Dim Dias_Stps_Real As Integer


            UMA = IIf(mCONCEPTOS("52").AplicaUma = "SI",
                       gPARAMS02.UMA_Diario,
                       gPARAMS02.SalarioMinimoDf)
            SalMin = IIf(mCONCEPTOS("52").AplicaUma = "SI",
                       gPARAMS02.UMA_Diario,
                       gPARAMS02.SalarioMinimoDf)
            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            dias_Stps = mANUALES("DAUS").AcumuladoMensual
            dias_Stps = dias_Stps - (mANUALES("DINCAP").AcumuladoMensual +
                                            mANUALES("DIASM").AcumuladoMensual +
                                            mANUALES("DIAST").AcumuladoMensual)
            If Dias_Lab < 7 Then dias_Stps = 0 Else dias_Stps = dias_Stps - 7
            Dias_Stps_Coincidencia = mCONCEPTOS("DAUS").Total
            Dias_Stps_Coincidencia = Dias_Stps_Coincidencia - (mCONCEPTOS("DINCAP").Total +
                                            mCONCEPTOS("DIASM").Total +
                                            mCONCEPTOS("DIAST").Total)
            Dias_Stps_Real = dias_Stps + Dias_Stps_Coincidencia

            Dias_Stps_Real = IIf(Dias_Stps_Real < 0, 0, Dias_Stps_Real)

            Dim DiasPagados As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total

            Dim Entra As Integer = 0
            ' The extra-day rule here differs from d_52_Imss: only categories starting with Q
            ' qualify, the worker test uses the first letter of the trimmed TipoTrabajador, and
            ' there is no operacion check.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q") And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                'Solo una vez al mes
                Entra = 1
            End If


            Dim ConceptoImss = mCONCEPTOS("52")

            Dim AUSI, AUSII, AUSIII, AUSIV, AUSV As Integer

            ' Unlike d_52_Imss, the first three counts here add the DAUS coincidence days and the
            ' last two leave them out, and the extra day is added after the absences are
            ' subtracted.
            AUSI = DiasPagados + Dias_Stps_Coincidencia -
                                (mCONCEPTOS("DINCAP").Total +
                                mCONCEPTOS("DIASM").Total +
                                mCONCEPTOS("DIAST").Total) + Entra
            AUSII = DiasPagados + Dias_Stps_Coincidencia -
                                (mCONCEPTOS("DINCAP").Total +
                                mCONCEPTOS("DIASM").Total +
                                mCONCEPTOS("DIAST").Total) + Entra
            AUSIII = DiasPagados + Dias_Stps_Coincidencia -
                                (mCONCEPTOS("DINCAP").Total +
                                mCONCEPTOS("DIASM").Total +
                                mCONCEPTOS("DIAST").Total) + Entra

            AUSIV = DiasPagados - (mCONCEPTOS("DINCAP").Total +
                                mCONCEPTOS("DIASM").Total +
                                mCONCEPTOS("DIAST").Total) + Entra

            AUSV = DiasPagados - (mCONCEPTOS("DINCAP").Total +
                mCONCEPTOS("DIASM").Total +
                mCONCEPTOS("DIAST").Total) + Entra

            AUSI = IIf(AUSI < 0, 0, AUSI)
            AUSII = IIf(AUSII < 0, 0, AUSII)
            AUSIII = IIf(AUSIII < 0, 0, AUSIII)
            AUSIV = IIf(AUSIV < 0, 0, AUSIV)
            AUSV = IIf(AUSV < 0, 0, AUSV)

            'Cuota Fija
            With ConceptoImss
                ' Same precedence as d_52_Imss: Cap1, then Cap2, then Cap3, otherwise 0.
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                        mCONCEPTOS("DNOM").Total += .Cap1
                        'Imss por recuperar de la retroactividad
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces "52A"; otherwise the value written by d_52_Imss is kept. Exento and
    ''' Gravado are cleared in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                'Cuota Fija
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
            End With
            ' Zeroed whether or not the concept is captured, so this concept never contributes an
            ' exempt or taxable part.
            mCONCEPTOS.Item("52A").Exento = 0
            mCONCEPTOS.Item("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as "52A" for "52D": a captured Cap1 becomes the total, any earlier total is
    ''' kept otherwise, and Exento and Gravado are always cleared.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                'Cuota Fija
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
            End With
            mCONCEPTOS.Item("52D").Exento = 0
            mCONCEPTOS.Item("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Keeps "53" and "45" equal: a captured Cap1 is written to both, otherwise "53" copies the
    ''' current "45" total. This must run before d_53D_VALES_DESPENSA_, which reads "53".
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                'Vales de despensa. Son neto. al despachar poner exento
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    ' Overwriting "45" here means anything that read "45" earlier in the run saw
                    ' the pre-capture value.
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Captured Cap1 becomes the "53A" total; Exento and Gravado are cleared either way.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                'Cuota Fija
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
            End With
            mCONCEPTOS.Item("53A").Exento = 0
            mCONCEPTOS.Item("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "53B"; otherwise its total and its Exento and Gravado values are
    ''' left unchanged.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                'Cuota Fija
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "53C"; otherwise the existing total is kept.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                'Cuota Fija
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                'Vales de despensa para Caja de Ahorro
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' Uncaptured, the amount is one thousandth of "53". Example: a "53" total of
                    ' 1000 gives 1.
                    .Item("53D").Total = mCONCEPTOS("53").Total * (0.001)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Copies the fund amount into both "54" and "54A" so they stay equal, from Cap1 when captured
    ''' or from concept "42" otherwise.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                'Fondo de Ahorro
                If .Item("54").Capturado Then
                    ' A captured concept with Cap1 equal to 0 changes neither total, so both keep
                    ' whatever they held before.
                    If Not .Item("54").Cap1 = 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' For payroll type 6 both totals are forced to 0 after the copy, so "42" is
                    ' ignored there.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "54D"; otherwise the existing total stays.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                'Deduccion de ANTICIPO DE FONDO DE AHORRO COMO DEFUNCION)
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Uses a captured Cap1 as the "55" total, or otherwise asks
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia to compute it from this period's totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else

                    Dim TotEXT As Double
                    ' Sums the three "51" variants into one argument; "51A" is passed on its own.
                    TotEXT = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

                    ' The kardex is loaded on the worker before the calculation, which receives
                    ' only keys and totals, not the worker object.
                    mTRABAJADOR.LoadKardexBasico()
                    ' Reads "PERC", "51A", "52" and "NOGR" as they stand now, so d_52_Imss and the
                    ' concepts feeding these totals must run before this call; the six literal
                    ' zeros are passed unchanged.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave,
                                                                               .Item("PERC").Total, TotEXT, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If

            End With

        Catch ex As Exception
            ' On failure "55" keeps its previous total and only a message box reports the error.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function


End Class
