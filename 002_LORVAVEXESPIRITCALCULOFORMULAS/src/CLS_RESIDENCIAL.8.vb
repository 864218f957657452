' Computes a worker's per-period payroll concepts as methods of CLS_RESIDENCIAL. Each method reads
' and writes Total (and sometimes Cap1) entries in the shared concepts collection, keyed by codes
' such as "DAUS", "DNOM" or "PERC". Day-count methods fill DAUS, DPE, DDESC and DINCAP from
' captured values, the worker object or its absence table, and c_SEPD_SeptimoDia then scales
' absence-type counts and rewrites DAUS. Provision methods combine DAUS, DINCAP, DNOM and DPEND
' with rate tables and parameters that are not passed in, while c_PERC and c_DEDU total the
' concepts and c_CHEQ splits their difference by payment type, so each result depends on what
' earlier methods left in the collection. Every method catches any exception, shows it in a
' message box and returns without rethrowing, so totals it had not yet written keep their previous
' values.
Imports LORVAVEX.ESPIRIT
Imports System.Math

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

#Region "SEPTIMO DIA"

    ''' <summary>
    ''' Sets SEPD from DNOM and DVIG and, under the "NO" vigencia rule, scales the absence-type
    ''' counts and rebuilds DAUS from them. It reads DAUS.Total as it already stands, so the value
    ''' from c_DAUS_DiasAusentismos needs to be in the collection before this runs.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lDIAS_SEMANA As Integer = 0
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lNUMERO_DE_DIAS As Double
        Try

            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                lNUMERO_DE_DIAS = lCONCEPTOS("DNOM").Total / 6
            Else
                lNUMERO_DE_DIAS = lCONCEPTOS("DVIG").Total / 6
            End If

            ' Cap1 always holds DNOM/6 and Total always holds DVIG/6, whatever PagoVigencia says;
            ' DNOM 12 and DVIG 14 give Cap1 2 and Total about 2.333.
            lCONCEPTOS("SEPD").Cap1 = lCONCEPTOS("DNOM").Total / 6
            lCONCEPTOS("SEPD").Total = lCONCEPTOS("DVIG").Total / 6
            ' VB's And evaluates both sides. The scaling branch runs only when PagoVigencia is
            ' exactly "NO" (case-sensitive) and the incoming DAUS is below 7, so 6.9 qualifies and
            ' 7 does not.
            If gPARAMS02.PagoVigencia = "NO" And lCONCEPTOS("DAUS").Total < 7 Then

                ' Each count of at least 1 is multiplied by 1.1666 and anything below 1 becomes 0,
                ' so 3 becomes 3.4998 and 0.5 becomes 0. Running this method twice on the same
                ' collection scales the counts twice.
                lCONCEPTOS("DIASF").Total = IIf(lCONCEPTOS("DIASF").Total >= 1, lCONCEPTOS("DIASF").Total * 1.1666, 0)
                lCONCEPTOS("DIASM").Total = IIf(lCONCEPTOS("DIASM").Total >= 1, lCONCEPTOS("DIASM").Total * 1.1666, 0)
                lCONCEPTOS("DIAST").Total = IIf(lCONCEPTOS("DIAST").Total >= 1, lCONCEPTOS("DIAST").Total * 1.1666, 0)
                lCONCEPTOS("DIASO").Total = IIf(lCONCEPTOS("DIASO").Total >= 1, lCONCEPTOS("DIASO").Total * 1.1666, 0)
                lCONCEPTOS("DIASP").Total = IIf(lCONCEPTOS("DIASP").Total >= 1, lCONCEPTOS("DIASP").Total * 1.1666, 0)
                lCONCEPTOS("DIASR").Total = IIf(lCONCEPTOS("DIASR").Total >= 1, lCONCEPTOS("DIASR").Total * 1.1666, 0)
                lCONCEPTOS("DIASS").Total = IIf(lCONCEPTOS("DIASS").Total >= 1, lCONCEPTOS("DIASS").Total * 1.1666, 0)
                lCONCEPTOS("DIASC").Total = IIf(lCONCEPTOS("DIASC").Total >= 1, lCONCEPTOS("DIASC").Total * 1.1666, 0)
                lCONCEPTOS("DDESC").Total = IIf(lCONCEPTOS("DDESC").Total >= 1, lCONCEPTOS("DDESC").Total * 1.1666, 0)
                lCONCEPTOS("DIASX").Total = IIf(lCONCEPTOS("DIASX").Total >= 1, lCONCEPTOS("DIASX").Total * 1.1666, 0)
                lCONCEPTOS("DVAC").Total = IIf(lCONCEPTOS("DVAC").Total >= 1, lCONCEPTOS("DVAC").Total * 1.1666, 0)

                ' DAUS is rebuilt from the scaled DIASF, DIASM, DIAST, DIASO, DIASP, DIASR and
                ' DIASS plus DINCAP, which is not scaled. DIASC, DDESC, DIASX and DVAC are scaled
                ' above but do not enter this sum. For example, DIASF 3 and DINCAP 1 give DAUS
                ' 4.4998.
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DIASF").Total _
                                         + lCONCEPTOS("DINCAP").Total _
                                         + lCONCEPTOS("DIASM").Total _
                                         + lCONCEPTOS("DIAST").Total _
                                         + lCONCEPTOS("DIASO").Total _
                                         + lCONCEPTOS("DIASP").Total _
                                         + lCONCEPTOS("DIASR").Total _
                                         + lCONCEPTOS("DIASS").Total


            Else
                ' DAUS is forced to 7 whenever PagoVigencia is not "NO", including when it was 0.
                ' Under "NO" it is also forced to 7 when it was already 7 or more, so 10 becomes
                ' 7.
                lCONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            ' The message carries the trimmed worker key so the failing worker can be identified.
            MessageBox.Show("c_SEPD_SeptimoDia (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

#End Region

#Region "Dias Ausentismos"

    ''' <summary>
    ''' Fills DAUS.Total, the absence count that c_SEPD_SeptimoDia rewrites and that the IMSS,
    ''' INFONAVIT and SAR provisions subtract from the period days.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            ' A captured value wins: Cap1 is used when it is nonzero or when Capturado is set, so
            ' a captured 0 counts only if Capturado is true. Otherwise the worker's DiasAusentismo
            ' is used.
            If lCONCEPTOS("DAUS").Cap1 <> 0 Or lCONCEPTOS("DAUS").Capturado Then
                lCONCEPTOS("DAUS").Total = lCONCEPTOS("DAUS").Cap1
            Else
                lCONCEPTOS("DAUS").Total = lTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)

        End Try

    End Function

#End Region

#Region "Dias Permisos Especiales"

    ''' <summary>
    ''' Counts the worker's absence rows of type PE dated within the period, inclusive at both ends,
    ''' and stores that count in DPE.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lPERIODO As CLS_PERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ltabla As DataTable
            Dim filtro As String
            Dim filas() As DataRow
            Dim t As Integer

            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS


            lPERIODO = mPERIODO

            ' Debug.WriteLine output is produced only in DEBUG builds and has no effect on the
            ' stored total.
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & lPERIODO.FechaInicial & "   FechaFinal : " & lPERIODO.FechaFinal)

            ' If GetAusentismos returns Nothing, t keeps its default of 0 and DPE is set to 0.
            ltabla = lTRABAJADOR.GetAusentismos

            If ltabla IsNot Nothing Then
                ' DataTable expressions expect date literals between # signs in month/day/year
                ' order. tipo_ausentismo must equal 'PE' exactly for a row to count.
                filtro = "(fecha_ausentismo>=#" & Format(lPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(lPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                filas = ltabla.Select(filtro)
                ' Each matching row counts as one, so two PE rows on the same date give 2.
                t = filas.Length
            End If

            System.Diagnostics.Debug.WriteLine("FechaInicial : " & lPERIODO.FechaInicial & "   FechaFinal : " & lPERIODO.FechaFinal & "  total: " & t)
            lCONCEPTOS("DPE").Total = t
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)

        End Try

    End Function
#End Region

#Region "Dias de Descanso"

    ''' <summary>
    ''' DDESC takes the worker's DiasDescanso directly, with no captured override unlike DAUS and
    ''' DINCAP. c_SEPD_SeptimoDia may later scale it by 1.1666.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            lCONCEPTOS = mCONCEPTOS

            lCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)

        End Try
    End Function

#End Region

#Region "Dias de Incapacidad (Captura Manual)"

    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            lCONCEPTOS = mCONCEPTOS
            ' Same rule as for DAUS: Cap1 is used when it is nonzero or Capturado is set,
            ' otherwise the worker's DiasIncapacidad. DINCAP later feeds the DAUS sum in
            ' c_SEPD_SeptimoDia and the day factors in c_PIMSP_PROVISION_IMSS_.
            If lCONCEPTOS("DINCAP").Cap1 <> 0 Or lCONCEPTOS("DINCAP").Capturado Then
                lCONCEPTOS("DINCAP").Total = lCONCEPTOS("DINCAP").Cap1
            Else
                lCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try
    End Function

#End Region

#Region "CALCULO DE PIMSS (Provision IMSS)"

    ''' <summary>
    ''' Builds IMSS-related employer provisions from the rate row in effect at the period start, the
    ''' worker's SueldoIntegrado, the minimum wage parameter and the DINCAP and DAUS day counts. It
    ''' stores PROIV, PROCV and PIMSP, the sum of eight components.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim lPERIODO As CLS_PERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lENFERMEDAD_GENERAL_PORCENTAJE As Double
            Dim lENFERMEDAD_GENERAL As Double
            Dim lINVALIDEZ_PORCENTAJE As Double
            Dim lINVALIDEZ As Double
            Dim lINVALIDEZ_PATRON_PORCENTAJE As Double
            Dim lINVALIDEZ_PATRON As Double
            Dim lGUARDERIAS_PORCENTAJE As Double
            Dim lGUARDERIAS As Double
            Dim lRETIRO_PORCENTAJE As Double
            Dim lCAT_VEJ_PORCENTAJE As Double
            Dim lCESANTIA_PORCENTAJE As Double
            Dim lCESANTIA_PATRON As Double
            Dim lNUMERO_DE_DIAS As Integer
            Dim lDIAS_INCAPACIDADES As Integer
            Dim lCON_EXENCION As Double
            Dim lRIESGO_TRABAJO_PORCENTAJE As Double
            Dim lRIESGO_TRABAJO_PATRON As Double
            Dim lAPORTACION_INFONAVIT_PORCENTAJE As Double
            Dim lAPORTACION_INFONAVIT As Double
            Dim lAPORTACION_INFONAVIT_SI_EXENTO As Double
            Dim lRIESGO_CALPERIODO As Double
            Dim filas() As DataRow
            Dim fila As DataRow
            Dim lbaseprima As Double
            Dim lbaseextra As Double
            Dim lSoloEspecie As Double
            Dim lSalarioMinimo As Double


            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            lSalarioMinimo = gPARAMS02.SalarioMinimoDf

            ' lbaseprima, at 25 minimum wages, decides whether PROIV and PROCV use a capped base.
            ' lbaseextra, at 3 minimum wages, is the level above which INVALIDEZ is charged. With
            ' a minimum wage of 100 they are 2500 and 300.
            lbaseprima = lSalarioMinimo * 25
            lbaseextra = lSalarioMinimo * 3

            ' This takes the rate row with the latest FECHA on or before the period's start. If
            ' no row matches, every rate stays 0 and all contributions below are 0.
            filas = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            If filas.Length > 0 Then
                fila = filas(0)
                lENFERMEDAD_GENERAL_PORCENTAJE = fila("cfp")
                lINVALIDEZ_PORCENTAJE = fila("cpp")
                lINVALIDEZ_PATRON_PORCENTAJE = fila("pdp")
                lCESANTIA_PORCENTAJE = fila("crpp")
                lAPORTACION_INFONAVIT_PORCENTAJE = fila("ivp")
                lGUARDERIAS_PORCENTAJE = fila("guard")
                lSoloEspecie = fila("ivst")
                ' Only retiro, cvp and APINF fall back to 0 when DBNull; the other rate columns
                ' are assigned as read.
                lRETIRO_PORCENTAJE = IIf(Not IsDBNull(fila("retiro")), fila("retiro"), 0)
                lCON_EXENCION = IIf(Not IsDBNull(fila("cvp")), fila("cvp"), 0)
                lCAT_VEJ_PORCENTAJE = IIf(Not IsDBNull(fila("APINF")), fila("APINF"), 0)
            End If

            ' Implicit Double-to-Integer conversion rounds to the nearest integer with halves
            ' going to even, so a DAUS of 4.4998 becomes 4 and 2.5 becomes 2. lDIAS_INCAPACIDADES
            ' holds DAUS and lNUMERO_DE_DIAS holds DINCAP.
            lDIAS_INCAPACIDADES = lCONCEPTOS("DAUS").Total
            lNUMERO_DE_DIAS = lCONCEPTOS("DINCAP").Total

            ' Apostrophes in the worker key are doubled so the key stays a single string literal
            ' in the filter. Only the first matching row's RIESGO_TRABAJO is used, and no match
            ' gives a 0 rate.
            filas = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            If filas.Length > 0 Then
                fila = filas(0)
                lRIESGO_TRABAJO_PORCENTAJE = fila("RIESGO_TRABAJO")
            Else
                lRIESGO_TRABAJO_PORCENTAJE = 0
            End If

            ' ENFERMEDAD_GENERAL uses the minimum wage, not the worker's wage, over the period
            ' days minus DINCAP only. Minimum 100, 7 days, DINCAP 1 and cfp 20 give 100 × 6 × 0.20
            ' = 120.
            lENFERMEDAD_GENERAL = lSalarioMinimo _
                                * (lPERIODO.Dias - lNUMERO_DE_DIAS) _
                                * (lENFERMEDAD_GENERAL_PORCENTAJE / 100)
            ' INVALIDEZ is charged only on the part of SueldoIntegrado above 3 minimum wages. A
            ' wage of 500 against a base of 300, with 6 days and cpp 1, gives 200 × 6 × 0.01 = 12.
            ' A wage at or below the base gives 0.
            If mTRABAJADOR.SueldoIntegrado > lbaseextra Then
                lINVALIDEZ = (mTRABAJADOR.SueldoIntegrado - lbaseextra) _
                                * (lPERIODO.Dias - lNUMERO_DE_DIAS) _
                                * (lINVALIDEZ_PORCENTAJE / 100)
            Else
                lINVALIDEZ = 0
            End If

            ' INVALIDEZ_PATRON and CESANTIA_PATRON subtract only the DINCAP days. RIESGO_TRABAJO,
            ' PROIV, GUARDERIAS and PROCV below subtract DINCAP plus DAUS.
            lINVALIDEZ_PATRON = mTRABAJADOR.SueldoIntegrado _
                                * (lPERIODO.Dias - lNUMERO_DE_DIAS) _
                                * (lINVALIDEZ_PATRON_PORCENTAJE / 100)
            lCESANTIA_PATRON = mTRABAJADOR.SueldoIntegrado _
                                * (lPERIODO.Dias - lNUMERO_DE_DIAS) _
                                * (lCESANTIA_PORCENTAJE / 100)
            ' If DINCAP plus DAUS exceeds the period days, the day factor becomes negative and so
            ' does each component that uses it; nothing clamps the factor at zero.
            lRIESGO_TRABAJO_PATRON = mTRABAJADOR.SueldoIntegrado _
                   * (lPERIODO.Dias - (lNUMERO_DE_DIAS + lDIAS_INCAPACIDADES)) _
                   * (lRIESGO_TRABAJO_PORCENTAJE / 100)

            ' At 25 minimum wages or more, the base switches from SueldoIntegrado to the minimum
            ' wage times ivst. Minimum 100 and ivst 25 give a daily base of 2500 however high the
            ' wage is. PROCV below applies the same switch with the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= lbaseprima Then
                lAPORTACION_INFONAVIT_SI_EXENTO = lSalarioMinimo * lSoloEspecie _
                                        * (lPERIODO.Dias - (lNUMERO_DE_DIAS + lDIAS_INCAPACIDADES)) _
                                        * (lAPORTACION_INFONAVIT_PORCENTAJE / 100)
            Else
                lAPORTACION_INFONAVIT_SI_EXENTO = mTRABAJADOR.SueldoIntegrado _
                                        * (lPERIODO.Dias - (lNUMERO_DE_DIAS + lDIAS_INCAPACIDADES)) _
                                        * (lAPORTACION_INFONAVIT_PORCENTAJE / 100)
            End If

            lGUARDERIAS = mTRABAJADOR.SueldoIntegrado _
                                * (lPERIODO.Dias - (lNUMERO_DE_DIAS + lDIAS_INCAPACIDADES)) _
                                * (lGUARDERIAS_PORCENTAJE / 100)

            If mTRABAJADOR.SueldoIntegrado >= lbaseprima Then
                lAPORTACION_INFONAVIT = lSalarioMinimo * lSoloEspecie _
                                * (lPERIODO.Dias - (lNUMERO_DE_DIAS + lDIAS_INCAPACIDADES)) _
                                * (lCON_EXENCION / 100)

                lRIESGO_CALPERIODO = (lSalarioMinimo * lSoloEspecie) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * (lCAT_VEJ_PORCENTAJE / 100)
            Else
                lAPORTACION_INFONAVIT = mTRABAJADOR.SueldoIntegrado _
                                      * (lPERIODO.Dias - (lNUMERO_DE_DIAS + lDIAS_INCAPACIDADES)) _
                                      * (lCON_EXENCION / 100)

                lRIESGO_CALPERIODO = mTRABAJADOR.SueldoIntegrado * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * (lCAT_VEJ_PORCENTAJE / 100)
            End If


            ' PROIV and PROCV are stored separately and are also counted again inside PIMSP, which
            ' adds all eight components.
            lCONCEPTOS("PROIV").Total = lAPORTACION_INFONAVIT_SI_EXENTO
            lCONCEPTOS("PROCV").Total = lAPORTACION_INFONAVIT
            lCONCEPTOS("PIMSP").Total = lENFERMEDAD_GENERAL _
                                        + lINVALIDEZ _
                                        + lINVALIDEZ_PATRON _
                                        + lCESANTIA_PATRON _
                                        + lRIESGO_TRABAJO_PATRON _
                                        + lAPORTACION_INFONAVIT_SI_EXENTO _
                                        + lGUARDERIAS _
                                        + lAPORTACION_INFONAVIT

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try
    End Function

#End Region

#Region "PROVISION INFONAVIT (PINFP)"

    ''' <summary>
    ''' PINFP is 5% of SueldoIntegrado over the period days minus DAUS, with DAUS rounded to an
    ''' integer as in c_PIMSP_PROVISION_IMSS_. A wage of 400, 7 days and DAUS 2 give 400 × 5 × 0.05
    ''' = 100.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lDIAS_AUSENTISMOS As Integer

            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS

            lDIAS_AUSENTISMOS = lCONCEPTOS("DAUS").Total
            lCONCEPTOS("PINFP").Total = lTRABAJADOR.SueldoIntegrado _
                                   * (mPERIODO.Dias - lDIAS_AUSENTISMOS) _
                                   * (5 / 100)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)

        End Try

    End Function

#End Region

#Region "PPROVISION DEL AGUINALDO (PROAG) Y (AGUI)"

    ''' <summary>
    ''' Pro-rates the yearly bonus-day entitlement over the days paid as dias_aguinaldo / 365 ×
    ''' (DNOM + DPEND) × SueldoDiario. 15 days, DNOM + DPEND of 7 and SueldoDiario 200 give about
    ''' 57.53.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lAGUINALDO As Double
            Dim lANTIGUEDAD As Integer
            Dim lDIAS_AGUINALDO As Integer
            Dim filas() As DataRow

            lCONCEPTOS = mCONCEPTOS

            ' Seniority is the completed years plus 1. A hire on the last day of one year with a
            ' period ending the next day gives seniority 1.
            lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The trimmed worker type is matched against CLAVE_FACTOR and the seniority is matched
            ' as a quoted literal. If no row matches, lAGUINALDO stays 0 and PROAG is still
            ' overwritten with 0.
            filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lANTIGUEDAD & "'")
            If filas.Length > 0 Then
                ' dias_aguinaldo is converted to Integer, so a fractional table value is rounded
                ' before the division by 365.
                lDIAS_AGUINALDO = filas(0)("dias_aguinaldo")
                lAGUINALDO = (lDIAS_AGUINALDO / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            lCONCEPTOS("PROAG").Total = lAGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same seniority lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes AGUI,
    ''' so both hold equal values when computed from the same collection state.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lAGUINALDO As Double
            Dim lANTIGUEDAD As Integer
            Dim lDIAS_AGUINALDO As Integer
            Dim filas() As DataRow

            lCONCEPTOS = mCONCEPTOS
            lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lANTIGUEDAD & "'")
            If filas.Length > 0 Then
                lDIAS_AGUINALDO = filas(0)("dias_aguinaldo")
                lAGUINALDO = (lDIAS_AGUINALDO / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            lCONCEPTOS("AGUI").Total = lAGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try
    End Function

#End Region

#Region "PROVISION VACACIONES (PVAC)"

    ''' <summary>
    ''' Same lookup, this time using dias_vacaciones. 12 days, DNOM + DPEND of 7 and SueldoDiario
    ''' 200 give 16800 / 365 ≈ 46.03. No matching row stores 0.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lANTIGUEDAD As Integer
            Dim lDIAS_VACACIONES As Integer
            Dim filas() As DataRow
            Dim lVACACIONES As Double

            lCONCEPTOS = mCONCEPTOS

            lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lANTIGUEDAD & "'")
            If filas.Length > 0 Then
                lDIAS_VACACIONES = filas(0)("dias_vacaciones")
                lVACACIONES = (lDIAS_VACACIONES / 365) _
                              * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) _
                              * mTRABAJADOR.SueldoDiario
            End If
            lCONCEPTOS("PVAC").Total = lVACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try
    End Function

#End Region

#Region "PROVISION PRIMA DE VACACION (PROPV)"

    ''' <summary>
    ''' The vacation provision scaled by porcentaje_prima from the same seniority row. 12 days, 7
    ''' days paid, SueldoDiario 200 and 25% give 16800 / 365 × 0.25 ≈ 11.51.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lANTIGUEDAD As Integer
            Dim lDIAS_VACACIONES As Integer
            Dim lPORCENTAJE_PRIMA As Double
            Dim filas() As DataRow
            Dim lPRIMA_VACACIONES As Double

            lCONCEPTOS = mCONCEPTOS
            lANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & lANTIGUEDAD & "'")
            If filas.Length > 0 Then
                lDIAS_VACACIONES = filas(0)("dias_vacaciones")
                lPORCENTAJE_PRIMA = filas(0)("porcentaje_prima")
                lPRIMA_VACACIONES = (lDIAS_VACACIONES / 365) _
                                   * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total) _
                                   * mTRABAJADOR.SueldoDiario _
                                   * (lPORCENTAJE_PRIMA / 100)
            End If
            lCONCEPTOS("PROPV").Total = lPRIMA_VACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try

    End Function

#End Region

#Region "PROVISION SAR (Sa/vo Divisores)"

    ''' <summary>
    ''' SAR is 2% of SueldoIntegrado over the period days minus DAUS, with DAUS rounded to an
    ''' integer. A wage of 400, 7 days and DAUS 2 give 400 × 5 × 0.02 = 40.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lSAR As Double
            Dim lDIAS_AUSENTISMOS As Integer

            lCONCEPTOS = mCONCEPTOS

            lDIAS_AUSENTISMOS = lCONCEPTOS("DAUS").Total

            lSAR = mTRABAJADOR.SueldoIntegrado _
                    * (mPERIODO.Dias - lDIAS_AUSENTISMOS) _
                    * (2 / 100)
            lCONCEPTOS("SAR").Total = lSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try
    End Function

#End Region

#Region "Calculo de Percepciones (PERC)"

    ''' <summary>
    ''' PERC is zeroed first so a rerun does not accumulate. Then each concept whose trimmed
    ''' TipoConcepto is exactly "P" and whose Totaliza is set adds its current Total, so the
    ''' perception concepts must already be computed.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)

        End Try
    End Function

#End Region

#Region "Deducciones (DEDU)"

    ''' <summary>
    ''' Works like c_PERC_PERCEPCIONES_ but sums concepts of type "D" into DEDU, after resetting
    ''' DEDU to 0.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)

        End Try
    End Function

#End Region

#Region "Calculo de Nomina Liquida (CHEQ)"

    ''' <summary>
    ''' Reads PERC and DEDU as the two totalling methods left them, so those methods need to run on
    ''' this collection first.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lNOMINA_LIQUIDAR As Double

            lCONCEPTOS = mCONCEPTOS
            lNOMINA_LIQUIDAR = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total

            ' The payment type is trimmed and upper-cased before comparison. TARJETA or CHEQUE put
            ' the net in CHEQ and zero TOTA, EFECTIVO does the reverse, and any other value leaves
            ' both untouched. A negative net is stored as it is, so PERC 1000 and DEDU 1200 give
            ' -200.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                lCONCEPTOS("CHEQ").Total = lNOMINA_LIQUIDAR
                lCONCEPTOS("TOTA").Total = 0

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                lCONCEPTOS("TOTA").Total = lNOMINA_LIQUIDAR
                lCONCEPTOS("CHEQ").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)

        End Try
    End Function

#End Region


End Class
