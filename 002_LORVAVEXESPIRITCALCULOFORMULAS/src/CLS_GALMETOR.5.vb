' Computes attendance, productivity, fuel-voucher and savings-fund payroll concepts for one worker
' and one period by reading and writing entries of a shared concept collection keyed by concept
' code. Each method follows the same pattern. When a value was captured, the captured amount wins;
' otherwise an automatic rule applies or the prior Total stays. Then it sets Exento and Gravado
' and, for perks, adds the Total into the running PGR1 sum. Methods depend on entries other
' methods fill first, for example 41B and 41C with 40B, 44Z with 44, 44A and 28, and the fund with
' DVAC, DNOM and related day counts. Errors are not rethrown; each method shows a message box and
' leaves the collection partly updated.
Option Strict Off
Option Explicit On


Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_SALDOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_RECIBOS
Imports LORVAVEX.ESPIRIT.MOD_COMUNES
Imports MINETRA.ESPIRITLIB.CLS_CSFT_CLASE_BASE

Imports System.Data.SqlClient
Imports System.Data
Imports System.Windows.Forms

Partial Public Class CLS_GALMETOR
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    '-----------------------------------------------------------------******************
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception, such as a missing concept key, is reported in a message box and the
        ' calculation continues with whatever was already written.
        Try
            Dim mCOLLECTION_CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOc As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            With mCOLLECTION_CONCEPTOS
                If .Item("41A").Capturado Then
                    ' A nonzero Cap2 takes precedence over Cap1; a worker with Cap1 500 and Cap2 0
                    ' gets 500.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                '20120124
                If mTRABAJADORc.ClaveCompania.Trim = "012" And mPERIODOc.IsMesFin Then
                    ' The three characters starting at position 5 of the trimmed position key
                    ' select the bonus; a key shorter than five characters yields an empty or
                    ' short string and matches no group. Example: captured 500 with code 610 gives
                    ' 650.
                    If Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADORc.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                '20120124-FIN
                .Item("53E").Total = .Item("41A").Total
                ' PGR1 is a running sum, so this method must run once per calculation or the
                ' amount is counted twice.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                ' Exento is zero, so the whole Total is taxable.
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION_CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR

            With mCOLLECTION_CONCEPTOS
                ' Without a capture, only company 005 branch 005 gets an automatic value, copied
                ' from 40B's Cap1; for everyone else Total keeps whatever it already held.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADORc.ClaveCompania.Trim = "005" And mTRABAJADORc.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION_CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            With mCOLLECTION_CONCEPTOS
                ' Captured Cap1 is a number of days paid at the daily salary; 2 days at 300 gives
                ' 600. The result is also copied into 40B as fully taxable.
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADORc.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The automatic premium needs company 002, factor category S, worker type SNA
                    ' or SPA and department 304 or 1022; all other workers keep the prior 41C
                    ' Total and 40B is not touched.
                    If mTRABAJADORc.ClaveCompania.Trim = "002" And mTRABAJADORc.CategoriaFactor = "S" And (mTRABAJADORc.TipoTrabajador.Trim = "SNA" Or mTRABAJADORc.TipoTrabajador.Trim = "SPA") And (mTRABAJADORc.ClaveDepartamento.Trim = "304" Or mTRABAJADORc.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADORc.SueldoDiario
                        ' DAUS minus DIASO is used as the absence count; any nonzero value, or any
                        ' DIASR days, cancels the one-day premium.
                        Dim mINCAPACIDAD As Double = .Item("DAUS").Total - .Item("DIASO").Total
                        If mINCAPACIDAD <> 0 Or .Item("DIASR").Total <> 0 Then .Item("41C").Total = 0
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION_CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCOLLECTION_CONCEPTOS
                ' Only a capture sets the amount; otherwise the prior Total is still summed into
                ' PGR1 and made fully taxable.
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION_CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCOLLECTION_CONCEPTOS
                ' Same pattern as 41D: the captured Cap1 wins, otherwise Total stays as it was.
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------------******************
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        ' Savings-fund contribution: the employer amount is daily salary times paid days times a
        ' contribution rate, capped by a limit derived from the zone minimum wage. The result is
        ' fully exempt.
        Dim mACUMULADO_NOMINA As Double = 0
        Dim mACUMULADO_AUSENTISMO As Double = 0
        Dim mAUSENTISMO As Double = 0
        Dim mSUELDO_TOPE_FONDO As Double
        Dim mDIAS_ANO As Integer
        Dim mANTERIOR As Double
        Dim mPERCEPCIONES As Double
        Dim mPORCENTAJE_APORTACION As Double
        Try
            Dim mPERIODOc As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCOLLECTION_CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _SMZONA As Double = gPARAMS02.SalarioMinimoZona
            '20170508-CALC_FONACOT
            Dim vTOT_CRE_FONA As Double = mCOLLECTION_CONCEPTOS("DVAC").Total
            If MOD_CALCULO = "F" Then
                vTOT_CRE_FONA = 0
            End If
            ' The cap is the zone minimum wage times 30 times 10 times 0.13, turned into a daily
            ' rate and multiplied by the period's paid days. With a minimum wage of 100: 3900 / 30
            ' = 130 per day, times 15 days = 1950.
            mSUELDO_TOPE_FONDO = _SMZONA * 30 * 10 * 0.13
            mSUELDO_TOPE_FONDO = mSUELDO_TOPE_FONDO / 30 * (mCOLLECTION_CONCEPTOS("DNOM").Total + vTOT_CRE_FONA + mCOLLECTION_CONCEPTOS("SEPD").Total + mCOLLECTION_CONCEPTOS("DPEND").Total + mCOLLECTION_CONCEPTOS("DIASO").Total)
            '----------------------------------------------------------------------------------------------------------
            mDIAS_ANO = mPERIODOc.Dias


            With mCOLLECTION_CONCEPTOS
                ' A captured 42 uses Cap1 as the fund amount; a zero Cap1 means no contribution.
                ' The cap is not applied to captured amounts.
                If mCONCEPTOS("42").Capturado Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        mANTERIOR = mCONCEPTOS("42").Total
                    Else
                        mANTERIOR = 0
                        mCONCEPTOS("42").Total = mANTERIOR
                    End If
                    ' In mode F, a concept not flagged as a final-settlement concept is wiped and
                    ' unmarked as captured, so nothing is paid in that run.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mANTERIOR = 0
                        mCONCEPTOS("42").Cap1 = mANTERIOR
                        mCONCEPTOS("42").Cap2 = mANTERIOR
                        mCONCEPTOS("42").Cap3 = mANTERIOR
                        mCONCEPTOS("42").Total = mANTERIOR
                        mCONCEPTOS("42").Capturado = False
                    End If
                    ' Exento equals Total here, so Gravado becomes zero; both are written again
                    ' after the If block.
                    .Item("42").Exento = mANTERIOR
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                Else
                    ' The department key is wrapped in commas before the search. It matches only
                    ' an entry delimited by commas in the parameter list, so the first and last
                    ' entries match only if the list itself begins and ends with a comma. Excluded
                    ' workers leave the function early, so 42, EX42 and EXEN are not updated.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADORc.ClaveDepartamento.Trim & ",") Then
                        Exit Function
                    Else
                        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADORc.ClavePuesto.Trim & ",") Then
                            Exit Function
                        End If
                    End If

                    mPERCEPCIONES = .Item("DVIG").Total + vTOT_CRE_FONA + .Item("SEPD").Total + .Item("DPEND").Total

                    ' Paid days are the DVIG days plus DVAC (unless mode F), DIASC, DPEND and
                    ' SEPD, minus absences computed as DAUS minus DIASO; a negative result is
                    ' clamped to zero.
                    mACUMULADO_NOMINA = vTOT_CRE_FONA + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    mACUMULADO_AUSENTISMO = .Item("DAUS").Total - .Item("DIASO").Total

                    mPERCEPCIONES = .Item("DVIG").Total + mACUMULADO_NOMINA - mACUMULADO_AUSENTISMO

                    If mPERCEPCIONES <= 0 Then mPERCEPCIONES = 0

                    ' Worker types starting with S use the FondoAhorroSp rate; all others use
                    ' FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPORCENTAJE_APORTACION = gPARAMS02.FondoAhorroSp
                    Else
                        mPORCENTAJE_APORTACION = gPARAMS02.FondoAhorroCp
                    End If

                    ' Example: salary 200, 15 days and rate 0.13 give 390. That is below the 1950
                    ' cap, so it is kept; Cap1 records the 15 days used.
                    mANTERIOR = mTRABAJADORc.SueldoDiario * mPERCEPCIONES * mPORCENTAJE_APORTACION
                    .Item("42").Cap1 = mPERCEPCIONES
                    .Item("42").Total = mANTERIOR
                    '20170905...ENTRA A MODIF.....
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mANTERIOR = 0
                        mCONCEPTOS("42").Cap1 = mANTERIOR
                        mCONCEPTOS("42").Cap2 = mANTERIOR
                        mCONCEPTOS("42").Cap3 = mANTERIOR
                        mCONCEPTOS("42").Total = mANTERIOR
                        mCONCEPTOS("42").Capturado = False
                    End If
                    ' The cap check comes after the mode F reset, so a zeroed amount stays zero.
                    If mANTERIOR > mSUELDO_TOPE_FONDO Then
                        mANTERIOR = mSUELDO_TOPE_FONDO
                    End If

                End If

                ' The final amount is fully exempt. It goes to 42 and EX42 and is added into the
                ' running EXEN total.
                .Item("42").Total = mANTERIOR
                .Item("EX42").Total = mANTERIOR
                .Item("EXEN").Total += .Item("EX42").Total
                .Item("42").Exento = mANTERIOR
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                ' Payroll type 6 zeroes the concept and its exempt mirror after they were set.
                If mPERIODOc.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If
                '20170705...PARA QUE DEVOLUCION FA
                'SE RESPETE PARA LA EMPRESA
                If mTRABAJADORc.ClaveCompania.Trim = "001" Then
                    ' The worker key has single quotes doubled so it can sit inside the DataTable
                    ' filter expression.
                    Dim mDATOS_EXTRAS As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADORc.Clave.Trim.Replace("'", "''") & "'")
                    Dim mCOMP_EJECUTIVA As Boolean = False
                    If mDATOS_EXTRAS.Length > 0 Then
                        ' Only the first matching row is read, and a null flag counts as false.
                        mCOMP_EJECUTIVA = IIf(IsDBNull(mDATOS_EXTRAS(0)("COMP_EJECUTIVA")) = False, mDATOS_EXTRAS(0)("COMP_EJECUTIVA"), False)
                    End If
                    If mCOMP_EJECUTIVA Then
                        ' For workers of company 001 with the flag set, a positive concept 13 is
                        ' reduced by the fund amount and made fully taxable.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                ' Captured values are tried in order Cap1, Cap2, Cap3; the first nonzero one is
                ' used, and all zero gives zero. Without a capture the Total is left as it was.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                ' Both Exento and Gravado are zero, so this amount feeds neither tax bucket.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mCOLLECTION_CONCEPTOS
                ' Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, so the last
                ' of the two to run decides its Total.
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION_ANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mANUALES
            With mCONCEPTOS.Item("44")
                ' Captured values follow the Cap1, Cap2, Cap3 first-nonzero order. Otherwise the
                ' amount is the worker's balance of concept 54, and it stays unchanged when there
                ' is no such balance.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS("54") Is Nothing Then .Total = mSALDOS("54").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCOLLECTION_ANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mANUALES
            With mCONCEPTOS.Item("44A")
                ' Same rule as concept 44, but the automatic amount comes from balance 54A.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    If Not mSALDOS("54A") Is Nothing Then .Total = mSALDOS("54A").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
                ' Captured values follow the Cap1, Cap2, Cap3 first-nonzero order; Exento and
                ' Gravado are not set here.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Division binds first, so half of 71's Total is subtracted from 54's annual
                    ' accumulation: 1000 and 300 give 850.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------******************
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    ' Captured values follow the Cap1, Cap2, Cap3 first-nonzero order, as in the
                    ' other liquidation concepts.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' This uses the same formula as concept 43, based on 54A and 71.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------------******************
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCOLLECTION_CONCEPTOS
                ' Captured values follow the Cap1, Cap2, Cap3 order, but if all three are zero the
                ' previous Total is kept rather than zeroed.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    Else
                        If .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        Else
                            If .Item("44Z").Cap3 <> 0 Then
                                .Item("44Z").Total = .Item("44Z").Cap3
                            End If
                        End If
                    End If
                Else
                    ' The combined liquidation adds 44, 44A and 28, so it must run after the
                    ' methods that set them.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source concepts are zeroed even when 44Z was captured. A second run would
                ' therefore compute 44Z as zero.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The combined amount is put in neither the exempt nor the taxable bucket.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
End Class
