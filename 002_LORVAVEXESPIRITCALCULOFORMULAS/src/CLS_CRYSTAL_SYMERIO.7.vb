' These routines work out payroll deduction concepts for one worker in one period. Each one writes
' its result into the shared mCONCEPTOS collection, keyed by concept code, instead of returning a
' value. The usual pattern is that a manually captured concept copies its Cap1 (or the first
' nonzero of Cap1 to Cap3) into Total, and an uncaptured one is derived from other concepts'
' totals, worker data, the period or the global gPARAMS02 parameters. Several routines read totals
' that other concepts write, such as 45, 42, 53, 40, 41, PERC and the day counters, so those
' concepts must be calculated first. Every routine catches its own exceptions, shows them in a
' message box and lets the run go on with whatever totals were already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.CONTABILIZACION

Partial Public Class CLS_CRYSTAL_SYMERIO
  Implements I_FORMULARIO

#Region " 52 A IMSS_CESENTIA_VEJEZ_"
  ''' <summary>
  ''' Only a captured concept gets a new Total, taken from Cap1; otherwise Total keeps its value.
  ''' Exento and Gravado are set to zero in both cases, so the concept never adds to the exempt or
  ''' taxed bases.
  ''' </summary>
  Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    '1	52A	Cesantia y Vejez IMSS
    '2	Titular	
    '3	P

    Try
      With mCONCEPTOS
        If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1
        .Item("52A").Exento = 0
        .Item("52A").Gravado = 0
      End With

    Catch ex As Exception 'esto es para manejar el error
      ' The error is only displayed and is not rethrown, so the caller cannot tell that this
      ' concept failed and keeps any totals set before the failure.
      MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function
#End Region

#Region " 52D IMSS PATRON DEVOLUCION"
  ''' <summary>
  ''' Follows the same rule as 52A: a captured Cap1 replaces Total, and the exempt and taxed parts
  ''' are always cleared.
  ''' </summary>
  Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    '1	52D	Devolucion IMSS
    '2	Titular	
    '3	P

    Try
      With mCONCEPTOS
        If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1
        .Item("52D").Exento = 0
        .Item("52D").Gravado = 0
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function
#End Region

#Region " 53 VALES DE DESPENSA"
  ''' <summary>
  ''' Links concepts 53 and 45 both ways. A captured value is copied into both, and without a
  ''' capture 53 mirrors 45, so 45 must already be calculated. Concept 53D later reads 53's total.
  ''' </summary>
  Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    '1	53	Vales de despensa
    '2	Titular	IMSS
    '3	P

    Try
      With mCONCEPTOS
        If .Item("53").Capturado Then
          .Item("53").Total = .Item("53").Cap1
          ''Agregado 2020-02-11 se pidio que cuando su captura de script la copeara a la 45
          .Item("45").Total = .Item("53").Cap1
        Else
          ' Without a capture, 53 simply takes 45's current total, for example 1200 becomes 1200.
          ' If 45 has not been calculated yet, its old or zero value carries over.
          .Item("53").Total = .Item("45").Total
        End If
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function
#End Region

#Region " 53 A CUOTA SINDICAL EXTRAORDINARIA"
  ''' <summary>
  ''' Same pattern as 52A: a captured Cap1 becomes Total, and Exento and Gravado are always zeroed.
  ''' </summary>
  Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    '1	53A	Cuota Sindical Extraordinaria
    '2	Patron	
    '3	P

    Try
      With mCONCEPTOS
        If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
        .Item("53A").Exento = 0
        .Item("53A").Gravado = 0
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function
#End Region

#Region " 53 B CUOTA SINDICAL POR DEFUNCION"
  ''' <summary>
  ''' Only a captured concept is touched. Otherwise Total keeps whatever value it already had, and
  ''' no exempt or taxed split is reset here.
  ''' </summary>
  Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    '1	53B	Cuota Sindical por Defuncion
    '2	Titular	
    '3	P

    Try
      With mCONCEPTOS
        If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function

#End Region

#Region " 53 C  SEGURO DE DEFUNCION"
  ''' <summary>
  ''' Like 53B, Total changes only when the concept was captured.
  ''' </summary>
  Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    '1	53C	Seguro de Defuncion
    '2	Titular	ImPS
    '3	Q

    Try
      With mCONCEPTOS
        If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function

#End Region

#Region " 53 D VALES DESPENSA"
  Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    '1	53D	Vales de despensa
    '2	Titular	ImPS
    '3	P

    Try
      With mCONCEPTOS
        If .Item("53D").Capturado Then
          .Item("53D").Total = .Item("53D").Cap1
        Else
          ' The fallback is one thousandth of concept 53's total. For example, a total of 1500 in
          ' 53 gives 1.5 here. Concept 53 must be calculated before this one.
          .Item("53D").Total = .Item("53").Total * 0.001
        End If
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function
#End Region

#Region " 54 FONDO AHORRO"
  ''' <summary>
  ''' Concepts 54 and 54A are always set together, so both hold the same amount after any branch
  ''' that writes them.
  ''' </summary>
  Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

    '1	54	Fondo Ahorro
    '2	Titular	IMSS
    '3	P

    Try
      With mCONCEPTOS
        If .Item("54").Capturado Then
          ' A capture whose Cap1 is zero leaves both 54 and 54A unchanged rather than zeroing
          ' them.
          If .Item("54").Cap1 <> 0 Then
            .Item("54").Total = .Item("54").Cap1
            .Item("54A").Total = .Item("54").Cap1
          End If
        Else
          ' Without a capture, both concepts copy concept 42's total. The check that follows then
          ' forces both to zero for payroll type 6, overriding the copy.
          .Item("54").Total = .Item("42").Total
          .Item("54A").Total = .Item("42").Total
          If mPERIODO.TipoNomina = 6 Then
            .Item("54").Total = 0
            .Item("54A").Total = 0
          End If
        End If

      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function
#End Region

#Region " 54D ANTICIPO FONDO AHORRO"
  Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    '1	54D	Anticipo Fondo Ahorro
    '2	 	IMSS
    '3	P

    Try
      With mCONCEPTOS
        If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function
#End Region

#Region " 55 PENSION DERIVADO DE UNA PENSION ALIMENTICIA"
  ''' <summary>
  ''' A captured Cap1 is used as is. Otherwise the amount comes from CalculaPensionAlimenticia, fed
  ''' with the company, worker, payroll type, period, the PERC total, the summed 51, 51B and 51C
  ''' totals, the 51A and 52 totals, and five zero arguments. All of those concepts must be
  ''' calculated first.
  ''' </summary>
  Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try
      With mCONCEPTOS

        If .Item("55").Capturado Then
          .Item("55").Total = .Item("55").Cap1
        Else

          Dim mACUMULADO As Double

          mACUMULADO = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

          '============== lee de tabla= =======================================================
          mTRABAJADOR.LoadKardexBasico()

          ' The worker's basic kardex is loaded just before this call, and only on the uncaptured
          ' path.
          .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, _
                                        mPERIODO.Clave, .Item("PERC").Total, _
                                        mACUMULADO, _
                                        .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0)

        End If
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function
#End Region

#Region "56 Credito Infonavit"
  ''' <summary>
  ''' A captured value is taken as the first nonzero of Cap1, Cap2 and Cap3, or zero if all three
  ''' are zero. Otherwise the amount depends on the credit type: types 1 and 4 use a percentage of
  ''' the integrated salary, type 2 a monthly amount prorated by the days in the month, and type 3 a
  ''' daily UMA or minimum-wage amount over the bimonthly days. Every type multiplies by the number
  ''' of discount days.
  ''' </summary>
  Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try

      Dim mPORCENTAJE As Double
      Dim mACUMULADO As Double

      Dim DiasMes As Double

      ' Takes the month length from the period's start date, so a period that crosses into another
      ' month still uses the first month's day count.
      DiasMes = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
      Dim DiasAgregar As Integer = 0

      ' One extra discount day is added only when all of these hold: the month has 31 days, the
      ' period category starts with Q or M, the period closes the month, the worker's factor is C,
      ' and the PagoConfianza parameter is on.
      If DiasMes = 31 And (Mid$(mPERIODO.Categoria, 1, 1) = "Q" Or Mid$(mPERIODO.Categoria, 1, 1) = "M") _
          And mPERIODO.IsMesFin And (mTRABAJADOR.CategoriaFactor = "C") _
          And gPARAMS02.PagoConfianza Then
        DiasAgregar = 1
      End If

      With mCONCEPTOS.Item("56")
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
          ' A worker with movement type 1 gets zero. Credit types other than 1 to 4 leave Total
          ' unchanged.
          If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then 'Cambio de patrón
            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
              'genera descuento INFONAVIT
              Dim DiasDescuento As Double

              If mTRABAJADOR.InfonavitProporcional Then
                ' The proportional days start from DiasCalculoInfonavit. Each matching row in the
                ' absences table (types F, O, P, R, S) and the incapacities table (types I, M, T),
                ' dated from the credit start to the period's end, takes off one day, and the
                ' result is floored at zero. For example, 15 days with 2 absences and 1 incapacity
                ' gives 12.
                DiasDescuento = mTRABAJADOR.DiasCalculoInfonavit

                ' The date bounds are written into the filter as dd/MM/yyyy strings, so the
                ' filter's matches depend on how those columns compare against text in that
                ' format.
                Dim QueryCliente = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                Dim fila = gdtFALTAS.Select(QueryCliente)
                Dim mDIASINC As Integer = fila.Length

                QueryCliente = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                fila = gdtINCAPACIDADES.Select(QueryCliente)
                mDIASINC += fila.Length
                DiasDescuento -= mDIASINC
                If DiasDescuento <= 0 Then DiasDescuento = 0

              Else
                ' The non-proportional days are the sum of the DNOM, DVAC, DIASC, DPEND and SEPD
                ' totals, and only this branch adds DiasAgregar.
                DiasDescuento = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total _
                              + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                DiasDescuento += DiasAgregar
              End If


              If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                Dim mDESCUENTO As Double = 0
                Dim mSALARIO_MINIMO As Double
                Dim PagoMaximo As Double

                ' For credits granted on or before 30 January 1998, the percentage comes from the
                ' discount table. The table row is the one where the integrated salary divided by
                ' the minimum wage lies above Rango_inferior and at or below Rango_superior, and
                ' the column is chosen by ValorCredito being 20, 25 or 30. If no row matches, the
                ' percentage stays 0, so the deduction is zero.
                If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                  mSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                  PagoMaximo = mTRABAJADOR.SueldoIntegrado / mSALARIO_MINIMO

                  Dim resMax() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & PagoMaximo & " AND Rango_superior >= " & PagoMaximo)

                  If resMax.Length > 0 Then
                    If mTRABAJADOR.ValorCredito = 20 Then
                      mDESCUENTO = resMax(0).Item("20%")
                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                      mDESCUENTO = resMax(0).Item("25%")
                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                      mDESCUENTO = resMax(0).Item("30%")
                    Else
                      'En el caso de que los valores no sean 20, 25 o 30 ponemos el capturado
                      mDESCUENTO = mTRABAJADOR.ValorCredito
                    End If
                  End If
                Else
                  ' Credits granted later use ValorCredito directly as the percentage.
                  mDESCUENTO = mTRABAJADOR.ValorCredito
                End If

                ' For example, a percentage of 20, an integrated salary of 500 and 15 days give 20
                ' * 500 * 15 / 100 = 1500.
                .Total = mDESCUENTO * (mTRABAJADOR.SueldoIntegrado * DiasDescuento) / 100

                ' actualizar el saldo
                'ajuste 20 nov 2008
                mPORCENTAJE = mDESCUENTO
                mACUMULADO = mTRABAJADOR.SueldoIntegrado * DiasMes * (mPORCENTAJE / 100)

              ElseIf mTRABAJADOR.TipoCredito = 2 Then
                'Caso 2 VSMGDF

                .Total = mTRABAJADOR.ValorCredito / DiasMes * DiasDescuento
                ' actualizar el saldo
                mACUMULADO = (mTRABAJADOR.ValorCredito)
                mACUMULADO = ((mACUMULADO / 30) * DiasMes)
              ElseIf mTRABAJADOR.TipoCredito = 3 Then
                'Caso 3 UMA
                Dim Monto_por_Dia As Double

                Monto_por_Dia = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' For example, a daily amount of 100, ValorCredito of 10, Dias_Bim of 60 and 15
                ' days give 100 * 10 * 2 / 60 * 15 = 500. The type 2 formula above works the same
                ' way: 3000 / 30 days * 15 days = 1500.
                .Total = Monto_por_Dia * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasDescuento
                ' actualizar el saldo
                mACUMULADO = (Monto_por_Dia * mTRABAJADOR.ValorCredito)
                mACUMULADO = ((mACUMULADO / 30) * DiasMes)

              End If

            End If
          Else
            .Total = 0
          End If
        End If
      End With

    Catch ex As Exception

      MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message) 'imprimimos el error en pantalla

    End Try

  End Function
#End Region

#Region " 56 B REEMBOLSO INFONAVIT"
  ''' <summary>
  ''' Total changes only when the concept was captured, in which case it takes Cap1.
  ''' </summary>
  Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    '1	56B	Reembolso de Infonavit
    '2	Titular	
    '3	Q

    Try
      With mCONCEPTOS
        If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------


  End Function
#End Region

#Region " 56 A AJUSTE INFONAVIT MONTO / PERCEPCION  "
  ''' <summary>
  ''' There is no Capturado check here. Total takes the first nonzero of Cap1, Cap2 and Cap3, and if
  ''' all three are zero Total keeps its previous value instead of being cleared.
  ''' </summary>
  Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    '1	56A	Ajuste Infonavit
    '2	Titular	
    '3	Q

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

      MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message) 'imprimimos el error en pantalla

    End Try

  End Function
#End Region

#Region " 56 C COMPLEMENTO INFONAVIT   "
  ''' <summary>
  ''' Same selection as 56A: the first nonzero of Cap1 to Cap3 wins, and with all three at zero the
  ''' existing Total stays.
  ''' </summary>
  Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    'NOTA PARA INSERT
    '1	56C	Complemento infonavit
    '2	Titular	
    '3	Q

    Try
      With mCONCEPTOS
        If .Item("56C").Cap1 <> 0 Then
          .Item("56C").Total = .Item("56C").Cap1
        ElseIf .Item("56C").Cap2 <> 0 Then
          .Item("56C").Total = .Item("56C").Cap2
        ElseIf .Item("56C").Cap3 <> 0 Then
          .Item("56C").Total = .Item("56C").Cap3
        End If
      End With

    Catch ex As Exception

      MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message) 'imprimimos el error en pantalla

    End Try

  End Function
#End Region

#Region " 58 CUOTA_SINDICAL "
  Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

    Try
      Dim mSALARIO_MINIMO As Double

      mSALARIO_MINIMO = gPARAMS02.SalarioMinimoZona

      With mCONCEPTOS.Item("58")
        ' A captured Cap1 is used. Otherwise only workers with factor S get the fixed
        ' CuotaSindicalMonto, and any other worker's Total is left unchanged.
        If .Capturado Then
          .Total = .Cap1
        Else
          If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
            .Total = gPARAMS02.CuotaSindicalMonto
          End If
        End If
      End With

    Catch ex As Exception

      MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message) 'imprimimos el error en pantalla

    End Try

  End Function
#End Region

#Region " 58 A SEGURO_VIDA_CROC_ "
  Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

    Try
      ' This applies only to companies 009 and 012 and to workers with factor S. Everyone else is
      ' skipped, so their Total is not touched.
      If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

          With mCONCEPTOS.Item("58A")
            If .Capturado Then
              .Total = .Cap1
            Else
              ' Outside month end, each period charges 34.5. At month end the charge tops the
              ' monthly accumulation up to 69: with 34.5 already accumulated it charges 34.5, and
              ' with 0 it charges 69. If 69 or more is already accumulated, it still charges 34.5.
              If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                .Total = 69 - mANUALES.Item("58A").AcumuladoMensual
              Else
                .Total = 34.5
              End If
            End If
          End With
        End If
      End If

    Catch ex As Exception

      MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message) 'imprimimos el error en pantalla

    End Try

  End Function
#End Region

#Region " 58 B OTROS_DESCUENTOS_SINDICAL_ "
  Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

    Try
      ' Uses the same company and factor filter as 58A.
      If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

          With mCONCEPTOS.Item("58B")
            If .Capturado Then
              .Total = .Cap1
            Else
              ' Works like 58A with a target of 5 and a regular charge of 2.5. For example, 2.5
              ' accumulated at month end gives 2.5, and nothing accumulated gives 5.
              If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                .Total = 5 - mANUALES.Item("58B").AcumuladoMensual
              Else
                .Total = 2.5
              End If
            End If
          End With
        End If
      End If

    Catch ex As Exception

      MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message) 'imprimimos el error en pantalla

    End Try

  End Function
#End Region

#Region " 59 COMEDOREMPLEADOS_ "
  Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try
      Dim mSALARIO_DIA As Double
      Dim mSALARIO_MINIMO As Double

      mSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
      mSALARIO_DIA = mSALARIO_MINIMO * 2 * 1.2


      With mCONCEPTOS

        ' Resetting Total first means that an uncaptured worker who does not qualify ends with
        ' zero rather than a leftover amount.
        .Item("59").Total = 0

        ' For a capture, a nonzero Cap1 is the amount. If Cap1 is zero, Cap2 is multiplied by the
        ' Alimentos parameter, for example 10 * 45 = 450. If both are zero the result is zero.
        If .Item("59").Capturado Then
          If .Item("59").Cap1 <> 0 Then
            .Item("59").Total = .Item("59").Cap1

          ElseIf .Item("59").Cap2 <> 0 Then

            .Item("59").Total = (.Item("59").Cap2 * gPARAMS02.Alimentos)
          Else

            .Item("59").Total = 0
          End If

        Else
          ' Without a capture, only workers with factor C and one of the types CEM, CJG, CAL or
          ' SAJ are charged the sum of the concept 40 and 41 totals, so those concepts must be
          ' calculated first.
          If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
            If mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" _
            Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ" Then
              .Item("59").Total = .Item("40").Total + .Item("41").Total

            End If
          End If
        End If

      End With

    Catch ex As Exception

      MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message) 'imprimimos el error en pantalla

    End Try

  End Function
#End Region

#Region " 60 A SEGURO VIDA  "
  Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try
      With mCONCEPTOS.Item("60A")
        ' Total is cleared first. A captured Cap1 is then used; otherwise only workers with factor
        ' S in company 005 and branch 005 get SeguroVidaSindicato, and everyone else ends with
        ' zero.
        .Total = 0
        If .Capturado Then

          .Total = .Cap1

        Else
          If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
            'SEGURO DE VIDA
            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
              .Total = gPARAMS02.SeguroVidaSindicato
            End If
          End If
        End If
      End With

    Catch ex As Exception

      MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message) 'imprimimos el error en pantalla

    End Try

  End Function
#End Region

#Region "61 Anticipo sueldo"
  Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try
      With mCONCEPTOS
        ' This is calculated on every call, whether or not the concept was captured. Cap1 is taken
        ' as a number of days at the daily salary and Cap2 as a fixed amount. For example, 400 * 3
        ' + 200 = 1400, and with both captures at zero the total is zero.
        .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2

      End With
    Catch ex As Exception
      MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message) 'imprimimos el error en pantalla
    End Try
  End Function
#End Region


End Class
