' Calculates pay concepts for a worker and period: punctuality and attendance premiums, savings
' fund contributions, interest, returns and settlements, grocery vouchers and incapacity subsidy.
' Each method receives the worker, the period and a collection of concepts keyed by code. It
' writes its results into the concepts' Total, Exento and Gravado fields and returns no value of
' its own. Several methods add into shared running totals (PGR1, PERC, PSGR, EX44), so each should
' run once per worker and period. Inputs such as 01, 02P, 05, 14, 20, DVIG, DIAS, DPXP and 71 must
' already hold their values. In most methods a captured amount replaces the formula, and any
' exception is shown in a message box, leaving whatever was already written.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class CLS_FLAMENCO_CV
  Implements I_FORMULARIO
  Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' A captured premium uses Cap1 as-is, is added to the PGR1 and PERC running totals, and is
        ' fully taxable (Exento 0). GoTo then jumps to the label just before Catch, skipping the
        ' formula.
        If .Item("40").Capturado Then
          .Item("40").Total = .Item("40").Cap1
          .Item("PGR1").Total += .Item("40").Total
          .Item("PERC").Total += .Item("40").Total
          .Item("40").Exento = 0
          .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
          GoTo Liquidado
        End If
        Dim SMG As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

        ' These worker types get the premium with no absence check: the sum of concepts 01, 02P,
        ' 05 and 20 times PremioPuntualidadCp. For example, totals adding to 1,000 with a
        ' parameter of 0.1 give 100.
        If mTRABAJADOR.TipoTrabajador.Trim() = "CA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim() = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CG" Or mTRABAJADOR.TipoTrabajador.Trim() = "CH" Or mTRABAJADOR.TipoTrabajador.Trim() = "CI" Then
          .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
        ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
          ' For this second group, the premium is paid only with fewer than two absences in the
          ' cut-off dates, so 0 or 1 qualify. With two or more, 40's Total is not assigned here.
          If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
          End If
        End If
        'SOMBRAS
        If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB" Then
          ' Types SA and SB qualify only with zero absences. For any worker type outside the three
          ' lists, 40's Total keeps whatever it held on entry, and that value is still accumulated
          ' below.
          If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
            ' Only the exact job codes 0605 and 0626 take this branch.
            If InStr(",0605,0626,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
              ' A flat amount per day counted in DVIG + DIAS + DPXP: 7 days give 11 × 7 = 77. In
              ' the Else branch, 8.33333 × 7 ≈ 58.33.
              .Item("40").Total = (11 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total))
            Else
              .Item("40").Total = (8.33333 * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPXP").Total))
            End If
          End If
        End If
        ' PGR1 and PERC are added to, not assigned, so calling this twice for the same worker
        ' doubles the premium in both totals.
        .Item("PGR1").Total += .Item("40").Total
        .Item("PERC").Total += .Item("40").Total
        .Item("40").Exento = 0
        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
      End With
Liquidado:
    Catch ex As Exception
      MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " + ex.Message)
    End Try
  End Function

  Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' The capture checks run in order, and the first match wins. If Capturado is true while
        ' Cap1 is zero, the total becomes 0 and Cap2/Cap3 are never looked at.
        If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
          .Item("41").Total = .Item("41").Cap1
          .Item("PGR1").Total += .Item("41").Total
          .Item("PERC").Total += .Item("41").Total
          .Item("41").Exento = 0
          .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
          GoTo Liquidado
        End If
        ' Cap2, then Cap3, are each used as the full premium only when every earlier capture field
        ' is zero. Each follows the same accumulation and fully-taxable split as Cap1.
        If .Item("41").Cap2 <> 0 Then
          .Item("41").Total = .Item("41").Cap2
          .Item("PGR1").Total += .Item("41").Total
          .Item("PERC").Total += .Item("41").Total
          .Item("41").Exento = 0
          .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
          GoTo Liquidado
        End If
        If .Item("41").Cap3 <> 0 Then
          .Item("41").Total = .Item("41").Cap3
          .Item("PGR1").Total += .Item("41").Total
          .Item("PERC").Total += .Item("41").Total
          .Item("41").Exento = 0
          .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
          GoTo Liquidado
        End If
        Dim SMG As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
        If mTRABAJADOR.TipoTrabajador.Trim() = "CA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CAA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim() = "CDA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim() = "CG" Or mTRABAJADOR.TipoTrabajador.Trim() = "CH" Or mTRABAJADOR.TipoTrabajador.Trim() = "CI" Then
          .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
        ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
          If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
          End If
        End If
        'SOMBRAS
        If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB" Then
          If fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
            ' SA and SB use the same base as the other types but the separate rate
            ' PremioAsistenciaSp, and only with zero absences.
            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
          End If
        End If

        ' As in p_40, these are accumulating totals, and a worker type not matched above
        ' contributes whatever 41 already held.
        .Item("PGR1").Total += .Item("41").Total
        .Item("PERC").Total += .Item("41").Total
        .Item("41").Exento = 0
        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
      End With
Liquidado:
    Catch ex As Exception
      MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " + ex.Message)
    End Try
  End Function

  Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mt As CLS_TRABAJADORc = mTRABAJADOR
      Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mp As CLS_PERIODO = mPERIODO
      Dim md As CLS_COLLECTION_CONCEPTOS = mANUALES

      Dim SMG As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      Dim SMGExento As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      'IMPORTE CHAMBA
      Dim LimiteExentoAutorizado As Double = SMG * 30 * 10 * 0.13
      LimiteExentoAutorizado = LimiteExentoAutorizado / 2

      Dim Disponible As Double = SMGExento * 30 * 10 * 0.13
      ' The exempt room left uses SMGExento and subtracts the EX42 amount already accumulated this
      ' month. With SMGExento at 100 and 3,000 accumulated, 3,900 − 3,000 = 900 remains, and a
      ' negative result is floored to 0.
      Disponible = Disponible - md.Item("EX42").AcumuladoMensual

      Disponible = IIf(Disponible <= 0, 0, Disponible)

      'Obtener Grati05=0  y Vales14=0
      Dim Dias = mp.Dias
      Dim DiasLaborados As Double = (mc.Item("DVIG").Total + mc.Item("DIAS").Total + mc.Item("DPXP").Total)
      '----- IMPORTE MENOR A LIMITE EXCENTO AUTORIZADO
      Dim Importe As Double = 0

      ' A captured Cap1 is used whole as the contribution without the 1,950-style cap, and only
      ' its exempt part is limited by Disponible.
      If mc.Item("42").Capturado Then
        mc.Item("42").Total = mc.Item("42").Cap1
        Importe = mc.Item("42").Total
        If Importe > Disponible Then
          mc.Item("42").Exento = Disponible
        Else
          mc.Item("42").Exento = Importe
        End If
      Else

        Dim P As Double  'Porcentaje
        'Obtener el porcentaje
        If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB" Then
          P = gPARAMS02.FondoAhorroSp
        Else
          P = gPARAMS02.FondoAhorroCp
        End If

        ' Base contribution is daily wage × days in DVIG + DIAS + DPXP × the rate for the worker's
        ' type. For example, 500 × 7 × 0.13 = 455.
        Importe = (mt.SueldoDiario * DiasLaborados * P)

        '----- FONDO DE AHORRO05
        Dim FA05 As Double = 0
        ' Concept 05 contributes whenever it is not negative, and concept 14 whenever it is
        ' nonzero, so a negative 14 reduces the contribution.
        If mc.Item("05").Total >= 0 Then
          FA05 = mc.Item("05").Total * P
        End If
        'FONDO DE AHORRO14
        Dim FA14 As Double = 0
        If mc.Item("14").Total <> 0 Then
          FA14 = mc.Item("14").Total * P
        End If

        '---------- GRATIFICACION y VALES
        Importe = Importe + FA05 + FA14

        ' The contribution is capped first, then the exempt part is the smaller of it and
        ' Disponible. With 455 and Disponible 900, all 455 is exempt. With Disponible 300, 300 is
        ' exempt and 155 goes to PSGR below.
        If Importe > LimiteExentoAutorizado Then
          Importe = LimiteExentoAutorizado
        End If
        If Importe > Disponible Then
          mc.Item("42").Exento = Disponible
        Else
          mc.Item("42").Exento = Importe
        End If
      End If
      ' The same amount is assigned, not added, to 42, 54A and 54. Codes 54 and 54A are the ones
      ' the liquidation and return methods below read.
      mc.Item("42").Total = Importe
      mc.Item("54A").Total = Importe
      mc.Item("54").Total = Importe

      mc.Item("EX42").Total = mc.Item("42").Exento
      ' PSGR accumulates only the taxable remainder (Total − exempt), so repeated calls add it
      ' again.
      mc.Item("PSGR").Total += mc.Item("42").Total - mc.Item("EX42").Total

    Catch ex As Exception
      MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
    End Try
  End Function

  Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim c As CLS_CONCEPTO = mCONCEPTOS.Item("42A")
      ' When not captured, the Total already in 42A is kept. Either way the whole amount is exempt
      ' and mirrored into EX42A.
      If c.Capturado Then c.Total = c.Cap1
      c.Exento = c.Total
      c.Gravado = 0
      mCONCEPTOS.Item("EX42A").Total = c.Exento
    Catch ex As Exception
      MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
    End Try
  End Function

  Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, _
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      'DEFINICION DE COLECCIONES
      Dim md As CLS_COLLECTION_CONCEPTOS = mANUALES
      Dim c As CLS_CONCEPTO = mCONCEPTOS.Item("44")
      ' The captured amount is the first nonzero of Cap1, Cap2, Cap3, or 0 when all three are
      ' zero.
      If c.Capturado Then
        If c.Cap1 <> 0 Then
          c.Total = c.Cap1
        ElseIf c.Cap2 <> 0 Then
          c.Total = c.Cap2
        ElseIf c.Cap3 <> 0 Then
          c.Total = c.Cap3
        Else
          c.Total = 0
        End If
      Else
        ' Without capture, the amount is the saldo of code 54 when that entry exists. Otherwise
        ' 44's Total is left as it was.
        If mSALDOS.Item("54") IsNot Nothing Then c.Total = mSALDOS.Item("54").Saldo
      End If
      c.Exento = c.Total
      c.Gravado = c.Total - c.Exento
      ' EX44 is assigned here, while p_44A adds to it. p_44 must therefore run before p_44A, or
      ' the employer part is overwritten.
      mCONCEPTOS.Item("EX44").Total = c.Exento
    Catch ex As Exception
      MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
    End Try
  End Function


  Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      'DEFINICION DE COLECCIONES
      Dim md As CLS_COLLECTION_CONCEPTOS = mANUALES
      Dim c As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
      If c.Capturado Then
        If c.Cap1 <> 0 Then
          c.Total = c.Cap1
        ElseIf c.Cap2 <> 0 Then
          c.Total = c.Cap2
        ElseIf c.Cap3 <> 0 Then
          c.Total = c.Cap3
        Else
          c.Total = 0
        End If
      Else
        ' Same selection as p_44, but reading the saldo of code 54A.
        If mSALDOS.Item("54A") IsNot Nothing Then c.Total = mSALDOS.Item("54A").Saldo
      End If
      c.Exento = c.Total
      c.Gravado = c.Total - c.Exento
      ' Adds onto the EX44 value set by p_44, so EX44 ends up holding both exempt returns.
      mCONCEPTOS.Item("EX44").Total += c.Exento
    Catch ex As Exception
      MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
    End Try
  End Function

  Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION, _
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim c As CLS_CONCEPTO = mCONCEPTOS.Item("43")
      If c.Capturado Then
        If c.Cap1 <> 0 Then
          c.Total = c.Cap1
        ElseIf c.Cap2 <> 0 Then
          c.Total = c.Cap2
        ElseIf c.Cap3 <> 0 Then
          c.Total = c.Cap3
        Else
          c.Total = 0
        End If
      Else
        ' Division binds before subtraction: the annual accumulation of 54 minus half of 71's
        ' Total. With 10,000 and 2,000 this gives 9,000. Exento and Gravado are not set here.
        c.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
      End If
    Catch ex As Exception
      MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " + ex.Message)
    End Try
  End Function

  Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim c As CLS_CONCEPTO = mCONCEPTOS.Item("43A")

      If c.Capturado Then
        If c.Cap1 <> 0 Then
          c.Total = c.Cap1
        ElseIf c.Cap2 <> 0 Then
          c.Total = c.Cap2
        ElseIf c.Cap3 <> 0 Then
          c.Total = c.Cap3
        Else
          c.Total = 0
        End If
      Else
        ' Uses the same formula as p_43, reading concept 54 and half of 71.
        c.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
      End If
    Catch ex As Exception
      MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
    End Try
  End Function

  Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mt As CLS_TRABAJADORc = mTRABAJADOR
      Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mp As CLS_PERIODO = mPERIODO
      Dim mAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
      Dim mAnuales2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

      'CALCULAR LOS DIAS DE VIGENCIA MAS LOS DIAS DE SUSTITUCION
      Dim DIASLABORADOS As Double = (mc.Item("DVIG").Total + mc.Item("DIAS").Total + mc.Item("DPXP").Total)
      ' Days counted are this period's DVIG + DIAS + DPXP plus the same three concepts' amounts
      ' accumulated so far this month.
      DIASLABORADOS += mAnuales.Item("DVIG").AcumuladoMensual + mAnuales.Item("DIAS").AcumuladoMensual + mAnuales.Item("DPXP").AcumuladoMensual

      Dim Importe As Double = 0

      Dim SMG As Double = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      Dim SGExento As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      'OBTENER EL IMPORTE DEL SALARIO MINIMO *30
      Dim SM As Double = gPARAMS02.SalarioMinimoDf * 30
      SM = Redondea(SM)

      'OBTENER EL SALARIO MINIMO GENERAL MENSUAL
      Dim DISPONIBLE As Double = SGExento * 30

      ' Exempt room is SGExento × 30 minus the EX49 already accumulated this month, floored at 0
      ' and rounded. With SGExento at 100 and 2,600 used, 3,000 − 2,600 = 400 remains.
      DISPONIBLE -= mAnuales2.Item("EX49").AcumuladoMensual
      DISPONIBLE = IIf(DISPONIBLE <= 0, 0, DISPONIBLE)
      DISPONIBLE = Redondea(DISPONIBLE)

      ' Both branches set SM to 500, replacing the rounded amount computed above, so 500 is the
      ' cap applied at the limit check below.
      If mt.CategoriaFactor = "C" Then
        SM = 1000 * 0.5
      Else
        SM = 1000 * 0.5
      End If

      'CAPTURADO #  TOMA EL TOTAL Y EL EXCENTO SI
      'NO TOMA EN CUENTA EL EXCENTO DE LA FORMULA
      Dim VDespensa As Double
      Dim VDespensaExento As Double
      ' A captured Cap1 is taken whole, and all of it is exempt, with neither the 500 cap nor
      ' DISPONIBLE applied.
      If mc.Item("45").Capturado Then
        Importe = mc.Item("45").Cap1
        mc.Item("45").Total = Importe
        VDespensaExento = Importe
      Else
        ' The formula pays only in a month-end period, and only for categories S and C. For any
        ' other case Importe stays 0 and nothing is written below. For example, category S with
        ' ValesDespensaSc 900 and 30 days gives 900.
        If mt.CategoriaFactor = "S" And mp.IsMesFin Then
          Importe = (gPARAMS02.ValesDespensaSc / 30) * DIASLABORADOS
        ElseIf mt.CategoriaFactor = "C" And mp.IsMesFin Then
          VDespensa = gPARAMS02.ValesDespensaCp
          Importe = mt.SueldoDiario * DIASLABORADOS * (VDespensa)
        End If
        Importe = Redondea(Importe)
        ' Continuing the example, 900 is capped to 500. With DISPONIBLE at 400, 400 is exempt and
        ' 100 becomes taxable.
        If Importe > SM Then Importe = SM
        If Importe > DISPONIBLE Then
          VDespensaExento = DISPONIBLE
        Else
          VDespensaExento = Importe
        End If
      End If
      ' Only a positive amount updates the concepts. For a captured value, 45's Total was already
      ' set above.
      If Importe > 0 Then
        mc.Item("45").Total = Importe
        mc.Item("45").Exento = VDespensaExento
        'PSLR
        mc.Item("49").Total = VDespensaExento
        mc.Item("49").Exento = VDespensaExento

        'PARA 22
        mc.Item("EX49").Total = VDespensaExento
        ' PSGR accumulates only the taxable remainder of the vouchers.
        mc.Item("PSGR").Total += mc.Item("45").Total - mc.Item("45").Exento
      End If

    Catch ex As Exception
      MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim() + "): " + ex.Message)
    End Try
  End Function

  Function p_45A_COMPLEMENTO_VALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mt As CLS_TRABAJADORc = mTRABAJADOR
      Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mp As CLS_PERIODO = mPERIODO
      Dim mAnuales2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

      Dim DIASLABORADOS As Double
      Dim Importe As Double = 0

      'OBTENER EL IMPORTE DEL SALARIO MINIMO *30
      Dim SM As Double

      Dim SMG As Double = IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      'CAPTURADO #  TOMA EL TOTAL Y EL EXCENTO SI
      'NO TOMA EN CUENTA EL EXCENTO DE LA FORMULA
      If mc.Item("45A").Capturado Then
        Dim VDespensaC As Double = mc.Item("45A").Cap1
        mc.Item("45A").Total = VDespensaC
        SM = gPARAMS02.SalarioMinimoDf * 30
        ' The exempt limit is the daily minimum wage × 30. With 250 that is 7,500, so a captured
        ' 8,000 splits into 7,500 exempt and 500 taxable, and the 500 is added to PSGR.
        If VDespensaC > SM Then
          mc.Item("45A").Exento = SM
          mc.Item("45A").Gravado = (mc.Item("45A").Total - SM)
          mc.Item("PSGR").Total += (mc.Item("45A").Total - SM)
        Else
          mc.Item("45A").Exento = VDespensaC
          mc.Item("45A").Gravado = 0
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("p_45_VALES_DESPENSA_ (" + mTRABAJADOR.Clave.Trim() + "): " + ex.Message)
    End Try
  End Function

  Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS

        ' Subsidio_Incap
        ' 1 SOLO PARA FORMATO D
        ' 2 DESDE 2009 PARA TODOS LOS FORMATOS
        If gPARAMS02.Subsidio_Incap <> 0 Then
          ' Capture fields are checked in order, and the first nonzero wins. Cap1 is a day count
          ' paid at 40% of the daily wage (500 × 0.4 × 3 = 600), Cap2 is days at the full wage,
          ' and Cap3 is a fixed amount. With all three zero, Total keeps its prior value.
          If .Item("46").Cap1 <> 0 Then
            'EN EL GRAVADO
            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
          ElseIf .Item("46").Cap2 <> 0 Then
            'EN EL GRAVADO
            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
          ElseIf .Item("46").Cap3 <> 0 Then
            'EN EL GRAVADO
            .Item("46").Total = .Item("46").Cap3
          End If
          ' Mode 1 makes the whole subsidy taxable, and mode 2 makes it all exempt. Any other
          ' nonzero mode sets Total but leaves the split untouched.
          If gPARAMS02.Subsidio_Incap = 1 Then 'SOLO FORMATO DE RECIBO D
            .Item("46").Exento = 0
            .Item("46").Gravado = .Item("46").Total
          End If
          If gPARAMS02.Subsidio_Incap = 2 Then 'DESDE 2009 PARA TODOS LOS FORMATOS
            .Item("46").Exento = .Item("46").Total
            .Item("46").Gravado = 0
          End If
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " + ex.Message)
    End Try
  End Function

End Class
