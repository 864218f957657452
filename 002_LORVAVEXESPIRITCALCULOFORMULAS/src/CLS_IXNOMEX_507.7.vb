' Computes a group of payroll deduction concepts for one worker and one period by reading and
' writing entries of a concept collection keyed by codes such as "52", "53", "54" and "56". Each
' method first checks whether its concept is captured and, if so, takes a captured amount.
' Otherwise it derives the total from other concepts, from gPARAMS02 and from tables in
' MOD_TABLAS. Results are written into the collection, so call order matters: d_53 reads 45, d_53D
' reads 53, d_54 reads 42, and d_55 reads 52 and the 51 group. Any exception is shown in a message
' box, and totals already written stay as they are.
Option Strict Off

Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class CLS_IXNOMEX_507 : Implements I_FORMULARIO
    ''' <summary>
    ''' Builds concept 52 from rates in the latest dbPORCIMSS row, applied to the worker's
    ''' integrated daily wage over several day counts. It also writes concept 52A with the capped
    ''' parts, which d_52A then keeps or overrides.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim SalarioMinimo As Double = IIf(mCONCEPTOS1("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The daily unit is the UMA when concept 52 has AplicaUma = "SI", and SalarioMinimoDf
            ' otherwise. It is the base for the three-unit threshold and the ivst and cvst caps
            ' below.
            Dim dblUSMGT As Double = IIf(mCONCEPTOS1("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Real length of the month that contains the period start, for example 31 for a period
            ' beginning in January. It is used only for the 31st-day rule below.
            Dim DiasPeriodoMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DiasFondoAhorro As Integer
            '**********************29/01/2024
            Dim DiasAusentismosMesAcumulado As Integer
            DiasAusentismosMesAcumulado = mANUALES1("DAUS").AcumuladoMensual
            DiasAusentismosMesAcumulado -= (mANUALES1("DINCAP").AcumuladoMensual + mANUALES1("DIASM").AcumuladoMensual + mANUALES1("DIAST").AcumuladoMensual)
            If Not (DiasFondoAhorro) < 7 Then
                DiasAusentismosMesAcumulado -= 7
            Else
                DiasAusentismosMesAcumulado = 0
            End If
            Dim DiasAusentismos As Integer
            ' Absence days for this period, net of the DINCAP, DIASM and DIAST totals, so those
            ' day types are not counted twice. Example: DAUS 3 and DINCAP 2 give 1.
            DiasAusentismos = mCONCEPTOS1("DAUS").Total
            DiasAusentismos -= (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)
            Dim DiasAusentismos1 As Integer
            DiasAusentismos1 = (DiasAusentismosMesAcumulado + DiasAusentismos)
            DiasAusentismos1 = IIf((DiasAusentismos1 < 0), 0, DiasAusentismos1)
            '******************************************************
            Dim DiasVigentes As Integer = (mCONCEPTOS1("DVIG").Total + mCONCEPTOS1("DPEND").Total)

            Dim DiasPend As Integer = 0
            ' Adds one day only when all of these hold: a 31-day month, a period category starting
            ' with "Q" or "M", a period that closes the month, a worker factor "C", PagoConfianza
            ' on, and operacion "N". This covers the 31st day that a 30-day scheme would leave
            ' out.
            If DiasPeriodoMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR1.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then DiasPend = 1
            mCONCEPTO = mCONCEPTOS("52")


            DiasVigentes += DiasPend

            Dim DiasVigentes1 As Integer
            ' Parts 1 to 3 (excess, dblCoex, dblGr) subtract only the DINCAP, DIASM and DIAST
            ' days. Parts 4 and 5 also subtract the period's absences. Example: 15 base days,
            ' DINCAP 2 and net absences 1 give 13 for parts 1 to 3 and 12 for parts 4 and 5.
            DiasVigentes1 = DiasVigentes - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)

            Dim DiasVigentes2 As Integer
            DiasVigentes2 = DiasVigentes - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)

            Dim DiasVigentes3 As Integer
            DiasVigentes3 = DiasVigentes - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)

            Dim DiasVigentes4 As Integer
            DiasVigentes4 = DiasVigentes - DiasAusentismos - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)

            Dim DiasVigentes5 As Integer
            DiasVigentes5 = DiasVigentes - DiasAusentismos - (mCONCEPTOS1("DINCAP").Total + mCONCEPTOS1("DIASM").Total + mCONCEPTOS1("DIAST").Total)

            ' Each day count is clamped at zero, so large absences give a zero part rather than a
            ' negative charge.
            DiasVigentes1 = IIf((DiasVigentes1 < 0), 0, DiasVigentes1)
            DiasVigentes2 = IIf((DiasVigentes2 < 0), 0, DiasVigentes2)
            DiasVigentes3 = IIf((DiasVigentes3 < 0), 0, DiasVigentes3)
            DiasVigentes4 = IIf((DiasVigentes4 < 0), 0, DiasVigentes4)
            DiasVigentes5 = IIf((DiasVigentes5 < 0), 0, DiasVigentes5)

            ' Captured values take priority: the first non-zero of Cap1, Cap2, Cap3 wins, and all
            ' zero gives 0.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mConcepto.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Variables Locales
                Dim SueldoVariable As Double
                Dim PrimasFijas As Double
                Dim PrimasVariables As Double
                Dim cpt As Double
                Dim pdt As Double
                Dim crpt As Double
                Dim ivt As Double
                Dim cvt As Double
                Dim cvst As Integer
                Dim ivst As Integer
                'Cambios para la Revision Bimensual
                Dim dblEx As Double
                Dim dblCoex As Double
                Dim dblGr As Double
                Dim dblIv As Double

                ' The zero rule compares the daily wage with SalarioMinimoDf, even when AplicaUma
                ' chooses the UMA as the unit. Wages at or below that value owe nothing under 52.
                If mTRABAJADOR1.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS1("52").Total = 0
                Else
                    SueldoVariable = (mCONCEPTOS1("DVAC").Total * mCONCEPTOS1("21").Total + mCONCEPTOS1("30").Total) / 365
                    PrimasFijas = (mCONCEPTOS1("10").Total + mCONCEPTOS1("19").Total + mCONCEPTOS1("18").Total + mCONCEPTOS1("17").Total + mCONCEPTOS1("45").Total) / DiasVigentes

                    Dim wd_SueldoIntegrado As Double = mTRABAJADOR1.SueldoIntegrado

                    Dim wArr_Limite() As DataRow
                    ' Takes the rates row with the latest FECHA not after the current moment. If
                    ' no row matches, every rate stays 0 and every part below comes out 0. A null
                    ' column also reads as 0.
                    wArr_Limite = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
                    If wArr_Limite.Length > 0 Then
                        Dim wLimite As DataRow = wArr_Limite(0)
                        cpt = IIf(Not IsDBNull(wLimite("cpt")), wLimite("cpt"), 0)
                        pdt = IIf(Not IsDBNull(wLimite("pdt")), wLimite("pdt"), 0)
                        crpt = IIf(Not IsDBNull(wLimite("crpt")), wLimite("crpt"), 0)
                        ivt = IIf(Not IsDBNull(wLimite("ivt")), wLimite("ivt"), 0)
                        cvt = IIf(Not IsDBNull(wLimite("cvt")), wLimite("cvt"), 0)
                        cvst = IIf(Not IsDBNull(wLimite("cvst")), wLimite("cvst"), 0)
                        ivst = IIf(Not IsDBNull(wLimite("ivst")), wLimite("ivst"), 0)
                    End If

                    ' Excess part: only the wage above three daily units is charged. Example: wage
                    ' 500, unit 100, cpt 0.4 and 15 days give (500 - 300) * 0.004 * 15 = 12. A
                    ' wage under three units gives a negative value, which is reset to 0.
                    dblEx = ((wd_SueldoIntegrado - (dblUSMGT * 3)) * (cpt / 100) * DiasVigentes1)
                    If dblEx < 0 Then dblEx = 0
                    ' dblCoex and dblGr apply their rates to the whole integrated wage, with no
                    ' cap.
                    dblCoex = (wd_SueldoIntegrado * (pdt / 100) * DiasVigentes2)
                    ' Gastos médicos pensionados
                    dblGr = (wd_SueldoIntegrado * (crpt / 100) * DiasVigentes3)
                    ' invalidez y vida
                    If mTRABAJADOR1.SueldoIntegrado >= (ivst * dblUSMGT) Then
                        dblIv = ((dblUSMGT * ivst) * (ivt / 100) * DiasVigentes4)
                    Else
                        dblIv = ((mTRABAJADOR1.SueldoIntegrado * (ivt / 100)) * DiasVigentes4)
                    End If

                    ' Same cap scheme with cvst and cvt, over DiasVigentes5. The result is stored
                    ' in PrimasVariables.
                    If mTRABAJADOR1.SueldoIntegrado >= (cvst * dblUSMGT) Then
                        PrimasVariables = ((dblUSMGT * cvst) * (cvt / 100) * DiasVigentes5)
                    Else
                        PrimasVariables = ((mTRABAJADOR1.SueldoIntegrado * (cvt / 100)) * DiasVigentes5)
                    End If

                    If dblEx < 0 Then dblEx = 0

                    ' Concept 52 is the sum of all five parts. 52A gets only the two capped parts,
                    ' so it is always a subset of 52 when computed here.
                    mCONCEPTOS1("52").Total = dblEx + dblCoex + dblGr + dblIv + PrimasVariables
                    mCONCEPTOS1("52A").Total = dblIv + PrimasVariables
                End If
            End If
        Catch ex1 As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex1.Message)
        End Try
    End Function

    ''' <summary>
    ''' Leaves the 52A total written by d_52 unless the concept is captured, in which case Cap1
    ''' replaces it. d_52 overwrites 52A whenever it computes, so a captured value survives only if
    ''' this runs after d_52. Exento and Gravado are cleared in every case.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex1.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 52D: a captured Cap1 replaces the total, any other total is left as is, and
    ''' Exento and Gravado are always set to 0.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is written to both 53 and 45, so anything reading 45 later sees the captured
    ''' amount. Without capture, 53 copies 45, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR, mperiodo1 As CLS_PERIODO = mPERIODO
                If mconceptos.Item("53").Capturado Then
                    mCONCEPTOS.Item("53").Total = mCONCEPTOS.Item("53").Cap1
                    mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only concept: the total changes only when captured, while Exento and Gravado are
    ''' zeroed every time.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only: the total is replaced by Cap1 when captured and is otherwise untouched. Unlike
    ''' 53A, Exento and Gravado are not reset here.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mperiodo1 As CLS_PERIODO = mPERIODO, mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-only rule as 53B, applied to 53C.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mperiodo1 As CLS_PERIODO = mPERIODO, mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without capture, 53D is set only for company "002" at month end with TipoFactor SPA, SNA or
    ''' SMB. It is then 0.001 of 53, for example 1500 gives 1.5. Any other case leaves the existing
    ''' total. It reads 53, so it must run after d_53.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR, mperiodo1 As CLS_PERIODO = mPERIODO
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    If mtrab.ClaveCompania.Trim() = "002" And mperiodo1.IsMesFin = True And (mtrab.TipoFactor.Trim() = "SPA" Or mtrab.TipoFactor.Trim() = "SNA" Or mtrab.TipoFactor.Trim() = "SMB") Then
                        .Item("53D").Total = .Item("53").Total * 0.001
                    End If
                End If
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex1.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 54 and its mirror 54A always get the same value. A captured Cap1 of 0 leaves both
    ''' unchanged instead of zeroing them.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mperiodo1 As CLS_PERIODO = mPERIODO
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without capture, both copy concept 42, so 42 must be computed first. A
                    ' PrimaVacacional payroll type then forces both to 0.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPeriodo1.TipoNomina = eTipoPeriodo.PrimaVacacional Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only: Cap1 replaces the total when captured. Otherwise the existing value stays, and
    ''' Exento and Gravado are untouched.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mperiodo1 As CLS_PERIODO = mPERIODO, mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without capture, the amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia. It receives
    ''' PERC, the sum of 51, 51B and 51C as the limit, 51A, 52, six zero arguments and NOGR. All of
    ''' those concepts must already hold their totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mtrab As CLS_TRABAJADORc = mTRABAJADOR, mconc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, mperiodo1 As CLS_PERIODO = mPERIODO
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else

                    Dim LimiteMensualp As Double = mconc.Item("51").Total + mconc.Item("51B").Total + mconc.Item("51C").Total
                    ' Loads the worker's basic kardex before the calculation call, which takes the
                    ' company and worker keys.
                    mtrab.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mtrab.ClaveCompania, mtrab.Clave, mperiodo1.TipoNomina, mperiodo1.Clave, mconc.Item("PERC").Total, LimiteMensualp, mconc.Item("51A").Total, mconc.Item("52").Total, 0, 0, 0, 0, 0, 0, mconc.Item("NOGR").Total)
                End If
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 56 from the worker's credit type and a day count. The day count is either
    ''' proportional, from absence and incapacity records since the credit started, or taken from
    ''' the period's day concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' 1 = Porcentaje del salario mensual
        ' 2 = Monto en pesos
        ' 3 = Subsidio
        ' 4 = Porcentaje del salario mensual por salario Minimo
        Try
            Dim wPorcen As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim AuxN As Double
            Dim AuxSMGVzf As Double
            Dim ValorCredito As Double
            Dim wDias_Credito As Integer
            ' Month length for prorating: a fixed 30 for factor "C" workers, otherwise the real
            ' length of the month, for example 28 for a February period.
            Dim wDias_del_Mes As Double = IIf(mTRABAJADOR1.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPERIODO1.FechaInicial.Year, mPERIODO1.FechaInicial.Month))
            Dim wArr() As DataRow
            Dim wCriterio As String
            Dim PagoConfianza As Integer = 0
            '''''''''''''''''''''''' 02/02/2021
            If DateTime.DaysInMonth(mPERIODO1.FechaInicial.Year, mPERIODO1.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR1.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then PagoConfianza = 1

            mCONCEPTO = mCONCEPTOS("56")

            ' Captured values take priority in the same order as in d_52: the first non-zero of
            ' Cap1, Cap2 and Cap3 wins.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Tipo_mov_infonavit = 1 forces a zero total. Credit types outside 1 to 4 leave
                ' the total unchanged.
                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' The proportional count starts from DiasCalculoInfonavit. It subtracts
                        ' one day per matching row in gdtFALTAS (types F, O, P, R, S) and in
                        ' gdtINCAPACIDADES (types I, M, T) dated from FechaIniciaCredito to the
                        ' period's FechaFinal, with a floor of 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            AuxN = mTRABAJADOR.DiasCalculoInfonavit
                            'Proporcional
                            wCriterio = "(cve146='" & mTRABAJADOR1.Clave.Trim & "') and " _
                            & "(fha194>='" & Format(mTRABAJADOR1.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO1.FechaFinal, "dd/MM/yyyy") & "') and " _
                            & "(" & "tipo IN ('F','O','P','R','S'))"
                            wArr = MOD_TABLAS.gdtFALTAS.Select(wCriterio)
                            wDias_Credito = wArr.Length
                            wCriterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR1.Clave.Trim & "') and " _
                            & "(FECHA>='" & Format(mTRABAJADOR1.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO1.FechaFinal, "dd/MM/yyyy") & "') and " _
                            & "(" & "tipo in ('I','M','T'))"
                            wArr = MOD_TABLAS.gdtINCAPACIDADES.Select(wCriterio)
                            wDias_Credito += wArr.Length
                            AuxN = AuxN - (wDias_Credito)
                            If AuxN <= 0 Then
                                AuxN = 0
                            End If
                        Else
                            ' The non-proportional count adds the DNOM, DVAC, DIASC, DPEND and
                            ' SEPD totals plus the 31st-day adjustment. Example: 15 payroll days
                            ' plus 1 gives 16.
                            AuxN = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            AuxN += PagoConfianza

                        End If
                        ' For types 1 and 4, the percentage comes from the credit itself, or, for
                        ' credits granted on or before 30/1/1998, from a table row chosen by the
                        ' wage in daily units.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'Porcentaje del Salario
                            If mTRABAJADOR1.FechaOtorgamiento <= CDate("30/1/1998") Then
                                AuxSMGVzf = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The wage in daily units selects the row whose range holds it,
                                ' with the lower bound exclusive and the upper bound inclusive. A
                                ' ValorCredito of 20, 25 or 30 picks that column, and any other
                                ' ValorCredito is used directly. If no row matches, wPorcen stays
                                ' 0.
                                Dim wSMG_30 As Double = mTRABAJADOR1.SueldoIntegrado / AuxSMGVzf
                                Dim R() As DataRow = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & wSMG_30 & " AND Rango_superior >= " & wSMG_30)
                                If R.Length > 0 Then
                                    If mTRABAJADOR1.ValorCredito = 20 Then
                                        wPorcen = R(0)("20%")
                                    ElseIf mTRABAJADOR1.ValorCredito = 25 Then
                                        wPorcen = R(0)("25%")
                                    ElseIf mTRABAJADOR1.ValorCredito = 30 Then
                                        wPorcen = R(0)("30%")
                                    Else
                                        wPorcen = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                wPorcen = mTRABAJADOR.ValorCredito
                            End If
                            'CALCULAR EL DESCUENTO DE INFONAVIT
                            mCONCEPTO.Total = (((wPorcen * (mTRABAJADOR.SueldoIntegrado * AuxN)) / 100))
                            'asignar el valor normal en salarios minimos al concepto si no, si sera cero no se podra agregar nada
                            ValorCredito = ((mTRABAJADOR.SueldoIntegrado * wDias_del_Mes) * (wPorcen / 100))
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed monthly amount by days. Example: 3000 over a
                            ' 30-day month for 15 days gives 1500.
                            mCONCEPTO.Total = (mTRABAJADOR.ValorCredito / wDias_del_Mes) * AuxN
                            ValorCredito = mTRABAJADOR.ValorCredito
                            ValorCredito = (ValorCredito / 30) * wDias_del_Mes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'Subsidio
                            ' Type 3 charges the factor times ValorCredito twice, spread over the
                            ' bimester days and multiplied by the day count. It uses
                            ' gPARAMS02.FactorSubcidio when positive, and otherwise the daily unit
                            ' chosen by AplicaUma.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim FactorSubcidio = gPARAMS02.FactorSubcidio
                                mCONCEPTO.Total = (FactorSubcidio * mTRABAJADOR.ValorCredito * 2) / mPERIODO1.Dias_Bim * AuxN
                                ValorCredito = FactorSubcidio * mTRABAJADOR.ValorCredito
                                ValorCredito = (ValorCredito / 30) * wDias_del_Mes
                            Else
                                Dim ValorPagoMes As Double
                                ValorPagoMes = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Example: unit 100, ValorCredito 10, Dias_Bim 61 and 15 days give
                                ' 100 * 10 * 2 / 61 * 15 ≈ 491.80. A Dias_Bim of zero makes the
                                ' division invalid.
                                mCONCEPTO.Total = (ValorPagoMes * mTRABAJADOR.ValorCredito * 2) / mPERIODO1.Dias_Bim * AuxN
                                ValorCredito = ValorPagoMes * mTRABAJADOR.ValorCredito
                                ValorCredito = (ValorCredito / 30) * wDias_del_Mes
                            End If
                            '*** Fin de la validacion del credito infonavit ***
                        End If
                    End If
                Else
                    mCONCEPTO.Total = 0
                End If
            End If
        Catch ex1 As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex1.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only: Cap1 replaces the 56B total when captured. Otherwise the existing value stays.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mperiodo1 As CLS_PERIODO = mPERIODO, mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
            End With
        Catch ex1 As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex1.Message)
        End Try
    End Function
End Class
