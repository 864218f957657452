Imports System.Windows.Forms

Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO

    ''' <summary>
    ''' Writes the employee IMSS deduction into concept 52 and its invalidity and retirement share
    ''' into 52A. A captured amount replaces the calculation, and the function returns no value.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim CPTO As CLS_CONCEPTO
            Dim TR As CLS_TRABAJADORc                                           'Classe para trabajador
            Dim pr As CLS_PERIODO                                               'Classe para periodo
            Dim COL As CLS_COLLECTION_CONCEPTOS                                 'Clase para Colleccion de Conceptos
            Dim COL1 As CLS_COLLECTION_CONCEPTOS                                'Clase para Colleccion de Conceptos
            Dim rows1 As DataRow() 'VARIABLE PARA GUARDAR SI EXISTEN PORCENTAJES PARA EL EJERCICIO A PROCESAR
            Dim row1 As DataRow 'VARIABLE PARA GUARDAR SI EXISTEN PORCENTAJES PARA EL EJERCICIO A PROCESAR

            Dim SME As Double 'SALARIO MINIMO VIGENTE
            Dim CPT As Double 'CUOTA PATRONAL DEL TRABAJADOR
            Dim PDT As Double 'PORCENTAJE SOBRE DIFERENCIA TRABAJADOR
            Dim CRPT As Double 'CUOTA REDUCIDA PATRONAL DEL TRABAJADOR
            Dim IVT As Double 'INVALIDEZ VIDA DEL TRABAJADOR

            Dim IBC As Double 'VARIABLE PARA GUARDAR SUELDO INTEGRADO BASE PARA CALCULO
            Dim VALORSM As Double 'SALARIO MINIMO

            Dim CVT As Double 'CESANTIA VEJEZ DEL TRABAJADOR
            Dim CVST As Integer 'CESANTIA VEJEZ DEL TRABAJADOR
            Dim IVST As Integer 'INVALIDEZ VIDA DEL TRABAJADOR

            Dim CUOTAFIJA As Double
            Dim EXCDT As Double
            Dim EXCPT As Double
            Dim GMP As Double
            Dim GMPT As Double

            Dim _d_52 As Double
            Dim UMA As Double

            Dim mes As Integer  'Mes de fecha inicio del periodo
            Dim dia_28 As Integer 'Checar si el periodo en su fecha inicial es 28 de febrero
            Dim DPagadosQuin12 As Integer
            Dim DPagadosQuin13 As Integer
            Dim DPagadosMes13 As Integer   'Variable para almacenar los dias pagados, incluyendo faltas, pero sin incluir vacaciones ni tiempo pendiente
            Dim DPagadoMesAnt13 As Integer
            Dim DPagadosQuin14 As Integer
            Dim DPagadosMes14 As Integer   'Variable para almacenar los dias pagados, incluyendo faltas, pero sin incluir vacaciones ni tiempo pendiente
            Dim DPagadoMesAnt14 As Integer

            Dim dias As Integer

            Dim AplicaPagoConfianza As Integer = 0

            COL = mCONCEPTOS
            pr = mPERIODO
            TR = mTRABAJADOR
            COL1 = mANUALES

            ' The flag on concept 52 chooses between the daily UMA and the minimum wage as the
            ' unit for caps and limits.
            UMA = IIf(COL("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            VALORSM = IIf(COL("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)   'Se toma el salario VIGENTE


            ' mes holds the number of days in the start month (28 to 31), not the month number. A
            ' February start in a leap year gives 29.
            mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


            DPagadosQuin13 = CInt(mANUALES("DAUS").AcumuladoMensual)
            DPagadosQuin13 = DPagadosQuin13 - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)

            If dias >= 7 Then
                DPagadosQuin13 -= 7
            Else
                DPagadosQuin13 = 0
            End If

            Dim DPagadasMesAct13 As Integer = CInt(COL("DAUS").Total)
            DPagadasMesAct13 = DPagadasMesAct13 - (COL("DINCAP").Total + COL("DIASM").Total + COL("DIAST").Total)

            DPagadosMes13 = DPagadosQuin13 + DPagadasMesAct13
            DPagadosMes13 = IIf(DPagadosMes13 < 0, 0, DPagadosMes13)


            Dim DPagadosMes12 As Integer = CInt(COL("DVIG").Total + COL("DPEND").Total)
            Dim DPagadosMes = DPagadosMes12

            '   Agregados de Tiempo Pendiente -> día 29 y 30 de Febrero y día 31 de marzo, abril, mayo, junio, julio, agosto, octubre, noviembre y diciembre
            '   Como sólo descuentan faltas todos los meses, al sumarse vacaciones en el entero hace que se tenga que restar un día pues queda pagado doble, sucede similar con los pagos completos malos.

            Dim TPend As Integer = 0

            ' One extra paid day is added only for a 31-day month, a period category starting with
            ' Q or M, the last period of the month, category C, PagoConfianza on and operation
            ' "N".
            If ((mes = 31) And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M")) And (mPERIODO.IsMesFin = True) And (TR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And (operacion = "N") Then
                TPend = 1
            End If
            CPTO = mCONCEPTOS("52")
            DPagadosMes += TPend

            ' These three counts are the same: paid days plus the extra day, less DINCAP, DIASM
            ' and DIAST. For example, 15 + 1 - 2 = 14.
            DPagadosQuin14 = CInt(DPagadosMes - (COL("DINCAP").Total + COL("DIASM").Total + COL("DIAST").Total))
            DPagadosMes14 = CInt(DPagadosMes - (COL("DINCAP").Total + COL("DIASM").Total + COL("DIAST").Total))
            DPagadoMesAnt14 = CInt(DPagadosMes - (COL("DINCAP").Total + COL("DIASM").Total + COL("DIAST").Total))

            ' Also removes the days paid this month counted from DAUS, which leaves the days to
            ' pay for invalidity and retirement.
            DPagadoMesAnt13 = DPagadosMes - DPagadasMesAct13 - (COL("DINCAP").Total + COL("DIASM").Total + COL("DIAST").Total)
            DPagadosMes13 = CInt(DPagadosMes - DPagadasMesAct13 - (COL("DINCAP").Total + COL("DIASM").Total + COL("DIAST").Total)) 'Dias Pagados sin faltas pero con incapacidades.


            ' Counts are floored at zero, so heavy absences never turn the contributions negative.
            DPagadosQuin14 = IIf(DPagadosQuin14 < 0, 0, DPagadosQuin14)
            DPagadosMes14 = IIf(DPagadosMes14 < 0, 0, DPagadosMes14)
            DPagadoMesAnt14 = IIf(DPagadoMesAnt14 < 0, 0, DPagadoMesAnt14)
            DPagadoMesAnt13 = IIf(DPagadoMesAnt13 < 0, 0, DPagadoMesAnt13)
            DPagadosMes13 = IIf(DPagadosMes13 < 0, 0, DPagadosMes13)


            ' The first nonzero capture out of Cap1, Cap2 and Cap3 wins, and all zero gives 0.
            ' Only Cap1 is also added to DNOM.
            If CPTO.Capturado = True Then
                If CPTO.Cap1 <> 0 Then
                    CPTO.Total = CPTO.Cap1
                    COL("DNOM").Total += CPTO.Cap1
                Else
                    If CPTO.Cap2 <> 0 Then
                        CPTO.Total = CPTO.Cap2
                    Else
                        If CPTO.Cap3 <> 0 Then
                            CPTO.Total = CPTO.Cap3
                        Else
                            CPTO.Total = 0
                        End If
                    End If
                End If
            Else
                ' No deduction when the daily wage is at or below the minimum wage. 52A is not
                ' touched in this branch.
                If TR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    COL("52").Total = 0
                Else


                    EXCDT = (COL("DVAC").Total * COL("21").Total + COL("30").Total) / 365
                    EXCPT = (COL("10").Total + COL("19").Total + COL("18").Total + COL("17").Total + COL("45").Total) / DPagadosMes
                    GMP = TR.SueldoIntegrado

                    ' Takes the newest rate row dated on or before the period start date.
                    rows1 = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' When no rate row is found, every rate stays 0, and both 52 and 52A end up as
                    ' 0.
                    If rows1.Length > 0 Then
                        row1 = rows1(0)
                        CPT = IIf(Not IsDBNull(row1("cpt")), row1("cpt"), 0)                    'OBTIENE VARIABLE DESDE LA TABLA
                        PDT = IIf(Not IsDBNull(row1("pdt")), row1("pdt"), 0)                    'OBTIENE VARIABLE DESDE LA TABLA
                        CRPT = IIf(Not IsDBNull(row1("crpt")), row1("crpt"), 0)                    'OBTIENE VARIABLE DESDE LA TABLA
                        IVT = IIf(Not IsDBNull(row1("ivt")), row1("ivt"), 0)                    'OBTIENE VARIABLE DESDE LA TABLA

                        CVT = IIf(Not IsDBNull(row1("cvt")), row1("cvt"), 0)                    'OBTIENE VARIABLE DESDE LA TABLA
                        ' CVST and IVST are Integer, so fractional values from the table are
                        ' rounded to whole multiples of UMA.
                        CVST = IIf(Not IsDBNull(row1("cvst")), row1("cvst"), 0)            'OBTIENE VARIABLE DESDE LA TABLA
                        IVST = IIf(Not IsDBNull(row1("ivst")), row1("ivst"), 0)            'OBTIENE VARIABLE DESDE LA TABLA
                    End If

                    ' Only the part of the integrated wage above three UMA is charged, and a wage
                    ' under that leaves a negative that is set to zero. For example, (500 - 300) *
                    ' 0.004 * 15 days = 12.
                    CUOTAFIJA = (GMP - (UMA * 3)) * (CPT / 100) * DPagadosQuin14   'CUOTA FIJA PATRONAL DEL TRABAJADOR
                    If CUOTAFIJA < 0 Then CUOTAFIJA = 0
                    EXCDT = GMP * (PDT / 100) * DPagadosMes14   'EXCEDEN DE SUELDO TRABAJADOR
                    GMPT = GMP * (CRPT / 100) * DPagadoMesAnt14   'GASTOS MEDICOS POR PENSIONADO TRABAJADOR

                    ' Invalidity and life is charged on the integrated wage capped at IVST times
                    ' UMA. For example, with UMA 100, IVST 25, IVT 0.625, a wage of 3000 and 15
                    ' days, the cap gives 2500 * 0.00625 * 15 = 234.375.
                    If TR.SueldoIntegrado >= (IVST * UMA) Then
                        EXCPT = (UMA * IVST * (IVT / 100)) * DPagadoMesAnt13   'INVALIDEZ Y VIDA PATRONAL AL TRABAJADOR
                    Else
                        EXCPT = (TR.SueldoIntegrado * (IVT / 100)) * DPagadoMesAnt13   'INVALIDEZ Y VIDA PATRONAL AL TRABAJADOR
                    End If

                    ' CVT holds the rate read from the table until this point and holds the amount
                    ' afterwards, so any use of the rate must come before this block. The base is
                    ' capped at CVST times UMA, in the same way as invalidity and life.
                    If TR.SueldoIntegrado >= (CVST * UMA) Then
                        CVT = (UMA * CVST * (CVT / 100)) * DPagadosMes13   'CESANTIA VEJEZ DEL TRABAJADOR
                    Else
                        CVT = (TR.SueldoIntegrado * (CVT / 100)) * DPagadosMes13   'CESANTIA VEJEZ DEL TRABAJADOR
                    End If



                    If CUOTAFIJA < 0 Then CUOTAFIJA = 0
                    ' 52A carries the invalidity, life and retirement part, which is also included
                    ' in the 52 total.
                    COL("52").Total = CUOTAFIJA + EXCDT + GMPT + EXCPT + CVT
                    COL("52A").Total = EXCPT + CVT
                End If
            End If

        Catch ex As Exception
            ' The error is shown and swallowed, and any totals already assigned before the failure
            ' remain.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total changes only when the concept is captured. Otherwise it keeps the value set earlier,
    ''' for example by d_52_Imss, so this has to run after it. Exento and Gravado are always
    ''' cleared.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado = True Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total changes only when the concept is captured. Exento and Gravado are always cleared.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado = True Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 also overwrites concept 45. Otherwise 53 copies 45, so 45 must already be
    ''' calculated.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CPTO As CLS_CONCEPTO
            Dim TR As CLS_TRABAJADORc                                           'Classe para trabajador
            Dim pr As CLS_PERIODO                                               'Classe para periodo
            Dim COL As CLS_COLLECTION_CONCEPTOS                                 'Clase para Colleccion de Conceptos

            COL = mCONCEPTOS
            TR = mTRABAJADOR
            pr = mPERIODO

            CPTO = COL("53")
            If CPTO.Capturado = True Then        'Si el concepto esta capturado no se calcula
                CPTO.Total = COL("53").Cap1
                COL("45").Total = COL("53").Cap1
            Else
                CPTO.Total = COL("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado = True Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc                                           'Classe para trabajador
            Dim pr As CLS_PERIODO                                               'Classe para periodo
            Dim COL As CLS_COLLECTION_CONCEPTOS                                 'Clase para Colleccion de Conceptos

            COL = mCONCEPTOS
            TR = mTRABAJADOR
            pr = mPERIODO

            If COL("53B").Capturado = True Then
                COL("53B").Total = COL("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc                                           'Classe para trabajador
            Dim pr As CLS_PERIODO                                               'Classe para periodo
            Dim COL As CLS_COLLECTION_CONCEPTOS                                 'Clase para Colleccion de Conceptos

            COL = mCONCEPTOS
            TR = mTRABAJADOR
            pr = mPERIODO

            If COL("53C").Capturado = True Then
                COL("53C").Total = COL("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc                                           'Classe para trabajador
            Dim pr As CLS_PERIODO                                               'Classe para periodo
            Dim COL As CLS_COLLECTION_CONCEPTOS                                 'Clase para Colleccion de Conceptos

            COL = mCONCEPTOS
            TR = mTRABAJADOR
            pr = mPERIODO

            If COL("53D").Capturado = True Then        'Si el concepto esta capturado no se calcula
                COL("53D").Total = COL("53D").Cap1
            Else
                ' One tenth of one percent of concept 53, so 1000 gives 1. This needs d_53 to run
                ' first.
                COL("53D").Total = COL("53").Total * 0.001
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture with Cap1 zero leaves both totals unchanged. Uncaptured, both copy concept 42,
    ''' except that TipoNomina 6 forces them to zero.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CPTO1 As CLS_CONCEPTO
            Dim CPTO As CLS_CONCEPTO
            Dim TR As CLS_TRABAJADORc                                           'Classe para trabajador
            Dim pr As CLS_PERIODO                                               'Classe para periodo
            Dim COL As CLS_COLLECTION_CONCEPTOS                                 'Clase para Colleccion de Conceptos
            COL = mCONCEPTOS
            pr = mPERIODO
            If COL("54").Capturado = True Then
                CPTO = COL("54")
                If CPTO.Cap1 <> 0 Then
                    COL("54").Total = CPTO.Cap1
                    COL("54A").Total = CPTO.Cap1
                End If

            Else
                COL("54").Total = COL("42").Total
                COL("54A").Total = COL("42").Total

                If pr.TipoNomina = 6 Then
                    COL("54").Total = 0
                    COL("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc                                           'Classe para trabajador
            Dim pr As CLS_PERIODO                                               'Classe para periodo
            Dim COL As CLS_COLLECTION_CONCEPTOS                                 'Clase para Colleccion de Conceptos

            COL = mCONCEPTOS
            TR = mTRABAJADOR
            pr = mPERIODO

            If COL("54D").Capturado = True Then
                COL("54D").Total = COL("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Needs 51, 51A, 51B, 51C, 52, PERC and NOGR already calculated. SBC is the contribution base
    ''' used for the cap.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc                                           'Classe para trabajador
            Dim pr As CLS_PERIODO                                               'Classe para periodo
            Dim COL As CLS_COLLECTION_CONCEPTOS                                 'Clase para Colleccion de Conceptos
            Dim SBC As Double                                                   'Variable para guardar el sueldo base de cotizacion
            Dim COTIZACION As String                                            'Va a dar nombre al archivo de cotizacion

            COL = mCONCEPTOS
            TR = mTRABAJADOR
            pr = mPERIODO

            If COL("55").Capturado = True Then
                COL("55").Total = COL("55").Cap1
            Else
                SBC = COL("51").Total + COL("51B").Total + COL("51C").Total  ' OBTENGO EN SALARIO BASE DE COTIZACION PORQUE SE NECESITA PARA SACAR EL TOPE
                ' Kardex data is loaded before the alimony calculation.
                TR.LoadKardexBasico()
                COL("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TR.ClaveCompania, TR.Clave, pr.TipoNomina, pr.Clave, COL("PERC").Total, SBC, COL("51A").Total, COL("52").Total, 0, 0, 0, 0, 0, 0, COL("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    'Infonavit
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO
            Dim pr As CLS_PERIODO
            Dim COL As CLS_COLLECTION_CONCEPTOS
            Dim TR As CLS_TRABAJADORc
            Dim DCuota As Double = 0
            Dim Dias As Double
            Dim UMA As Double
            Dim CuotaUMA As Double
            Dim TfactorCuota As Double            'Tasa de descuento
            Dim FactorAjuste As Double
            Dim row As DataRow()
            pr = mPERIODO
            COL = mANUALES
            TR = mTRABAJADOR
            ' Category C uses a 30-day month, and the rest use the real days in the start month,
            ' so DiasMes is never zero.
            Dim DiasMes As Double = IIf(TR.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(pr.FechaInicial.Year, pr.FechaInicial.Month))
            Dim FactorConfianza As Integer = 0
            ' Adds one day under the same 31-day, last-period, category C and PagoConfianza rule
            ' used for IMSS, with no check on the operation.
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And (mPERIODO.IsMesFin = True) And (TR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) Then
                FactorConfianza = 1
            End If
            CPTO = mCONCEPTOS("56")

            ' Same priority as concept 52: first nonzero of Cap1, Cap2 and Cap3, or else 0.
            If CPTO.Capturado = True Then
                If CPTO.Cap1 <> 0 Then
                    CPTO.Total = CPTO.Cap1
                Else
                    If CPTO.Cap2 <> 0 Then
                        CPTO.Total = CPTO.Cap2
                    Else
                        If CPTO.Cap3 <> 0 Then
                            CPTO.Total = CPTO.Cap3
                        Else
                            CPTO.Total = 0
                        End If
                    End If
                End If
            Else
                ' Movement type 1 sets the deduction to zero. Credit types other than 1 to 4 leave
                ' the total as it was.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        'Verifica cual tipo de descuento
                        If mTRABAJADOR.InfonavitProporcional = True Then 'Descuento por minutos, este se obtine de los dias faltados y el tiempo pendiente
                            ' Proportional discount: each absence row of types F, O, P, R, S and
                            ' each incapacity row of types I, M, T between credit start and period
                            ' end takes off one day, with a floor of zero.
                            Dias = mTRABAJADOR.DiasCalculoInfonavit
                            Dim SQL As String
                            ' Single quotes in the key are doubled so the filter literal stays
                            ' intact. Dates are written as dd/MM/yyyy.
                            SQL = "(cve146='" & TR.Clave.Trim.Replace("'", "''") & "') " &
                                    "and (fha194>='" & Format(TR.FechaIniciaCredito, "dd/MM/yyyy") & "' " &
                                    "and fha194<='" & Format(pr.FechaFinal, "dd/MM/yyyy") & "') " &
                                    "and (tipo IN ('F','O','P','R','S'))"
                            Dim rowFllta() As DataRow = gdtFALTAS.Select(SQL)
                            Dim NoFaltas As Integer = rowFllta.Length

                            SQL = "(CLAVE_TRABAJADOR='" & TR.Clave.Trim.Replace("'", "''") & "') " &
                                    "and (FECHA>='" & Format(TR.FechaIniciaCredito, "dd/MM/yyyy") & "' " &
                                    "and FECHA<='" & Format(pr.FechaFinal, "dd/MM/yyyy") & "') " &
                                    "and (tipo in ('I','M','T'))"
                            Dim rowIncapa() As DataRow = gdtINCAPACIDADES.Select(SQL)

                            NoFaltas = rowFllta.Length + rowIncapa.Length

                            Dias = Dias - NoFaltas
                            If Dias <= 0 Then Dias = 0
                        Else
                            ' Non-proportional discount: days paid, on vacation, DIASC, pending
                            ' and SEPD, plus the extra day.
                            Dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Dias += FactorConfianza
                        End If

                        ' Si es cuota en %
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted no later than 30/1/1998 take the rate from the
                            ' discount range table, and later ones use ValorCredito as the
                            ' percentage.
                            If (TR.FechaOtorgamiento > "30/1/1998") = False Then

                                ' Se obtine la UMA según la Base de Cotización
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' The wage as a multiple of UMA, for example 450 / 100 = 4.5. A
                                ' range matches when the multiple is above Rango_inferior and at
                                ' or below Rango_superior.
                                Dim vQuotasCount As Double = TR.SueldoIntegrado / UMA
                                '->  9/JULIO/2015 -> Busca el porcentaje de descuento en la tabla de Rangos de descuento, conforme al total de quitas del trabajador
                                Dim rowsDiscount As DataRow() =
                                        gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vQuotasCount & " AND Rango_superior >= " & vQuotasCount)

                                ' Se obtine el % de descuento
                                If rowsDiscount.Length > 0 Then
                                    ' Only 20, 25 and 30 map to table columns. Any other value is
                                    ' used directly as the percentage. When no range matches, the
                                    ' rate stays 0 and the deduction is 0.
                                    If TR.ValorCredito = 20 Then
                                        TfactorCuota = rowsDiscount(0)("20%")
                                    ElseIf TR.ValorCredito = 25 Then
                                        TfactorCuota = rowsDiscount(0)("25%")
                                    ElseIf TR.ValorCredito = 30 Then
                                        TfactorCuota = rowsDiscount(0)("30%")
                                    Else
                                        TfactorCuota = mTRABAJADOR.ValorCredito
                                    End If
                                End If

                            Else
                                TfactorCuota = mTRABAJADOR.ValorCredito
                            End If

                            ' A percentage of the integrated wage for the days. For example, 20 *
                            ' (500 * 15) / 100 = 1500.
                            CPTO.Total = TfactorCuota * (mTRABAJADOR.SueldoIntegrado * Dias) / 100
                            CuotaUMA = mTRABAJADOR.SueldoIntegrado * DiasMes * (TfactorCuota / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'Cuota en pesos
                            ' A monthly peso amount prorated by days, so 3000 / 30 * 15 = 1500.
                            CPTO.Total = mTRABAJADOR.ValorCredito / DiasMes * Dias
                            CuotaUMA = mTRABAJADOR.ValorCredito
                            CuotaUMA = CuotaUMA / 30 * DiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'Cuota en VSM
                            'Variable para generar expresion
                            Dim Factor As Double
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Factor = gPARAMS02.FactorSubcidio
                                ' The monthly amount in wage units is doubled for the bimester and
                                ' spread over its days. For example, 100 * 10 * 2 / 61 * 15 ≈
                                ' 491.80.
                                CPTO.Total = Factor * mTRABAJADOR.ValorCredito * 2 / pr.Dias_Bim * Dias
                                CuotaUMA = Factor * mTRABAJADOR.ValorCredito
                                CuotaUMA = CuotaUMA / 30 * DiasMes
                            Else
                                'Segun Circular numero 12 Seccion VII, para calculo de descuento se debe usar el valor de la VSM, valor de la UMA para calcular CuotaUMA
                                'El siguiente codigo se sustituyo, ya que habia trabajadores que tenian SM mayores a 42.03, deberia venir desde inicio de año o si hay aumento al SM hay que cambiar el codigo
                                Dim VSM As Double
                                ' Without FactorSubcidio, the unit is the daily UMA or the minimum
                                ' wage, depending on the flag on concept 56.
                                VSM = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                CPTO.Total = VSM * mTRABAJADOR.ValorCredito * 2 / pr.Dias_Bim * Dias
                                CuotaUMA = VSM * mTRABAJADOR.ValorCredito
                                CuotaUMA = CuotaUMA / 30 * DiasMes
                            End If
                        End If
                    End If
                Else
                    CPTO.Total = 0
                End If

            End If

        Catch ex As Exception
            ' The error is shown and swallowed, and the deduction keeps any value assigned before
            ' the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TR As CLS_TRABAJADORc
            Dim pr As CLS_PERIODO
            Dim COL As CLS_COLLECTION_CONCEPTOS

            COL = mCONCEPTOS
            TR = mTRABAJADOR
            pr = mPERIODO

            If COL("56B").Capturado = True Then
                COL("56B").Total = COL("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check here: the first nonzero capture wins. When all three are zero,
    ''' the total is left unchanged rather than set to 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
