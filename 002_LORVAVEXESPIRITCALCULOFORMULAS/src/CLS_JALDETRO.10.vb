' Holds payroll formulas for deduction concepts and absence-day counts. Each method takes the
' worker, the period and the concept collection, reads a concept's capture fields (Capturado, Cap1
' to Cap3), and writes that concept's Total, returning nothing useful. Several formulas read
' Totals that other formulas must already have set: 58C and 59 use the day-count concepts, 66
' depends on 56, and AJUS and REDO adjust TOTA, CHEQ and DEDU after the net is known. The
' day-count methods count rows in the global tables gdtFALTAS and gdtAUSENTISMOSc, filtered by
' worker key, a date window and a type code. Any exception is shown in a MessageBox and swallowed,
' so a concept keeps whatever Total it had when the failure happened.
Imports procNomina
Imports System.data.oledb

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Concept 58B has no automatic formula. Total is reset to 0 first, so it stays 0 unless a
    ''' value was captured, in which case Cap1 is used.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            Dim per As CLS_PERIODO = mPERIODO
            con("58B").Total = 0
            If con("58B").Capturado Then
                con("58B").Total = con("58B").Cap1
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & error_Renamed.Message)
        End Try
    End Function
    Public Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim con, conm As CLS_COLLECTION_CONCEPTOS
        Dim anterior, diasdescuento As Double
        Dim per As CLS_PERIODO
        Dim tra As CLS_TRABAJADORc
        Try
            con = mCONCEPTOS
            per = mPERIODO
            tra = mTRABAJADOR
            conm = mANUALES
            ' The reset comes before the branches, so a non-"S" worker with nothing captured ends
            ' with 0.
            con("58C").Total = 0
            If con("58C").Capturado Then
                con("58C").Total = con("58C").Cap1
            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                ' Days to charge are DVIG+DVAC+SEPD+DPEND-DAUS, which must already be computed for
                ' this period. Example: DVIG 15, DAUS 1, the others 0, daily salary 300 gives 14
                ' days and a total of 300*14*0.02 = 84.
                diasdescuento = con("DVIG").Total + con("DVAC").Total + con("SEPD").Total + con("DPEND").Total - con("DAUS").Total
                anterior = conm("DVIG").AcumuladoMensual + conm("DVAC").AcumuladoMensual + conm("SEPD").AcumuladoMensual - conm("DAUS").AcumuladoMensual
                con("58C").Total = tra.SueldoDiario * diasdescuento * 0.02
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & error_Renamed.Message)
        End Try
    End Function
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim diasdesc As Integer
        Dim periodos() As DataRow
        Dim usarComedor As String
        Dim tra As CLS_TRABAJADORc
        Dim per As CLS_PERIODO
        Dim topeAyudaComer As Double
        Dim uma As Double
        Try
            con = mCONCEPTOS : tra = mTRABAJADOR : per = mPERIODO
            uma = gPARAMS02.UMA_Diario
            topeAyudaComer = uma * 2 * 1.2

            ' Total is reset so that a later branch that sets nothing, such as the meal discount
            ' being off, leaves 0 and not a stale amount.
            con("59").Total = 0
            If con("59").Capturado Then
                ' A captured Cap1 of 0 means no discount; it does not fall back to the automatic
                ' calculation.
                If con("59").Cap1 <> 0 Then
                    con("59").Total = con("59").Cap1
                Else
                    con("59").Total = 0
                End If
            Else
                ' Payable days are vigencia, pending and DIASC days, minus every absence type and
                ' then incapacity and DFXV days. diasdesc is an Integer, so the Double totals are
                ' rounded on assignment. Example: 15+0+0 minus DIASF 2 minus DINCAP 1 gives 12.
                diasdesc = con("DVIG").Total + con("DPEND").Total + con("DIASC").Total
                diasdesc = diasdesc - (con("DIASF").Total + con("DIASJ").Total + con("DIASM").Total _
                    + con("DIAST").Total + con("DIASP").Total + con("DIASR").Total + con("DIASS").Total _
                     + con("DIASX").Total + con("DIASO").Total)
                diasdesc = diasdesc - (con("DINCAP").Total + con("DFXV").Total)

                ' Cap2 records the computed days even when no discount ends up being applied
                ' below.
                con("59").Cap2 = diasdesc

                usarComedor = ""
                ' Apostrophes in the worker key are doubled so the DataTable filter expression
                ' stays valid.
                periodos = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & tra.Clave.Trim().Replace("'", "''") & "'")
                If periodos.Length > 0 Then
                    ' Only the first matching row is read, and a DBNull value becomes an empty
                    ' string.
                    usarComedor = IIf(Not IsDBNull(periodos(0)("uso_comedor")), periodos(0)("uso_comedor"), "")
                End If
                ' The discount applies when the global flag is on and the usage field does not
                ' start with "N". A missing row or empty value therefore counts as using the
                ' canteen. Example: Alimentos 20 times 12 days gives 240.
                If gPARAMS02.DescuentoComedor And Mid(usarComedor.Trim.ToUpper, 1, 1) <> "N" Then
                    con("59").Total = gPARAMS02.Alimentos * diasdesc
                End If
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & error_Renamed.Message)
        End Try
    End Function
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            ' Unlike 58B, Total is not reset here, so when nothing is captured it keeps its
            ' previous value.
            If con("60A").Capturado Then
                con("60A").Total = con("60A").Cap1
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & error_Renamed.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS

        Try
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            con = mCONCEPTOS
            ' Runs whether or not the concept is captured: Cap1 is a number of days at the daily
            ' salary, and Cap2 is a fixed amount added on top. Example: salary 300, Cap1 2, Cap2
            ' 100 gives 700.
            con("61").Total = tra.SueldoDiario * con("61").Cap1 + con("61").Cap2
        Catch error_Renamed As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & error_Renamed.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            ' The first non-zero field among Cap1, Cap2 and Cap3 wins. If all three are 0, Total
            ' is left unchanged rather than set to 0. Example: Cap1 0, Cap2 50 gives 50.
            If con("65").Cap1 <> 0 Then
                con("65").Total = con("65").Cap1
            ElseIf con("65").Cap2 <> 0 Then
                con("65").Total = con("65").Cap2
            ElseIf con("65").Cap3 <> 0 Then
                con("65").Total = con("65").Cap3
            End If
        Catch error_Renamed As System.Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            ' Same captured-only pattern as 60A; without a capture Total is not touched.
            If con("65A").Capturado Then
                con("65A").Total = con("65A").Cap1
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS

            ' Uses the same days-times-salary-plus-amount formula as concept 61.
            con("65B").Total = con("65B").Cap1 * mTRABAJADOR.SueldoDiario + _
                con("65B").Cap2

        Catch error_Renamed As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            ' Captured-only; otherwise Total keeps its prior value.
            If con("65C").Capturado Then
                con("65C").Total = con("65C").Cap1
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            ' Copies Cap1 without checking Capturado, so an uncaptured concept gets whatever Cap1
            ' holds.
            con("65F").Total = con("65F").Cap1
        Catch error_Renamed As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim con, conm As CLS_COLLECTION_CONCEPTOS
        Dim per As CLS_PERIODO
        Dim tra As CLS_TRABAJADORc
        Try
            tra = mTRABAJADOR : per = mPERIODO
            con = mCONCEPTOS : conm = mANUALES

            'PRENOMINA FUERA DE SIST RH
            If con("56").Total * 1 = 0 Then
                con("66").Total = 0
                Return Nothing
            End If

            ' When captured, the first non-zero Cap field is used. If all are zero the final
            ' branch assigns Cap1, which is then 0.
            If con("66").Capturado Then
                If con("66").Cap1 <> 0 Then
                    con("66").Total = con("66").Cap1
                ElseIf con("66").Cap2 <> 0 Then
                    con("66").Total = con("66").Cap2
                ElseIf con("66").Cap3 <> 0 Then
                    con("66").Total = con("66").Cap3
                Else
                    con("66").Total = con("66").Cap1
                End If
            Else
                ' The automatic charge runs only while the amount accumulated in the current
                ' bimester, read from the annual collection, is below the policy amount.
                If conm("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    'Bimestre
                    If per.IsBimestreFin Then
                        con("66").Total = gPARAMS02.PolizaSeguroInfonavit - conm("66").AcumuladoBimestral

                    ElseIf (per.IsBimestreInicio) Then
                        con("66").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        con("66").Total = gPARAMS02.PolizaSeguroInfonavit - conm("66").AcumuladoBimestral
                    End If

                Else
                    con("66").Total = 0
                End If
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS

        Try
            con = mCONCEPTOS
            ' Like 67B, 69, 73, 85 and 86 below, this is a straight copy of Cap1 into Total with
            ' no Capturado check.
            con("67A").Total = con("67A").Cap1
        Catch error_Renamed As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & error_Renamed.Message)
        End Try
    End Function
    Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS

        Try
            con = mCONCEPTOS
            con("67B").Total = con("67B").Cap1
        Catch error_Renamed As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & error_Renamed.Message)
        End Try
    End Function
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            con("69").Total = con("69").Cap1
        Catch error_Renamed As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            con("73").Total = con("73").Cap1
        Catch error_Renamed As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            con("85").Total = con("85").Cap1
        Catch error_Renamed As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & error_Renamed.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Try
            con = mCONCEPTOS
            con("86").Total = con("86").Cap1
        Catch error_Renamed As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & error_Renamed.Message)
        End Try
    End Function


    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS

        Try
            con = mCONCEPTOS
            With mPERIODO
                ' Cap1 is filled from CLS_CONCEPTO.GetSobreGiro, keyed by the trimmed worker key
                ' and the period's current sequence and key, and Total mirrors it, so any manual
                ' Cap1 is overwritten.
                con("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                con("99").Total = con("99").Cap1
            End With
        Catch error_Renamed As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & error_Renamed.Message)
        End Try
    End Function
    ''' <summary>
    ''' DEBE SER LO ULTIMO QUE SE EJECUTE
    ''' BUG 1.5 -AJUSTE  NO CUADRA EN MUCHOS RECALCULOS
    ''' AJUSTE TIENE QUE HACERSE UNA SOLA VEZ.
    ''' AQUI SE DETERMINA LA PARTE NUMERICA, EN OTROS CONCEPTOS DECIMALES Y QUE EMPRESAS
    ''' PUEDAN MANDAR ALGO INDEPENDIENTEMENTE DE REDONDEO , SOLO DEBE 
    ''' SI EMPRESAS MANDAN QUE HAGA REDONDEOS DISTINTOS DE MI 57 + AJUS ESTA FUNCION TENDRIA QUE MODIFICARSE
    ''' 30 04 2011
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Before the adjustment, the net amount has the previous period's leftover AJUSTE_anterior
        ' added. The net is then truncated toward zero to whole units. The fraction removed goes
        ' to AJUS and is added to DEDU, so net plus deductions keeps the same sum. DEDU is not
        ' reset here, so every extra run adds AJUS to it again.
        Dim u As CLS_CONCEPTO
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim dEntera As Integer
        Try
            c = mCONCEPTOS

            ' Cash payment adjusts TOTA; every other payment type adjusts CHEQ instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Example: TOTA 1234.56 plus AJUSTE_anterior 0.30 gives 1234.86, so TOTA becomes
                ' 1234, AJUS is 0.86 and DEDU grows by 0.86. Negative amounts truncate toward
                ' zero, so -5.3 becomes -5 with AJUS -0.3. A value outside the Integer range makes
                ' CInt throw.
                dEntera = CInt(Decimal.Truncate(CDec(c("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                c("AJUS").Total = (c("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - dEntera
                c("TOTA").Total = dEntera
                u = c("DEDU") : u.Total = u.Total + c("AJUS").Total
            Else
                dEntera = CInt(Decimal.Truncate(CDec(c("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                c("AJUS").Total = c("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - dEntera
                c("CHEQ").Total = dEntera
                u = c("DEDU") : u.Total = u.Total + c("AJUS").Total
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & error_Renamed.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pasó a d_AJUS_AJUSTES_()
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cash workers only: TOTA is rounded to the nearest whole number with Math.Round's default
        ' rounding to even. The difference, rounded to 2 decimals, goes to REDO and is added to
        ' DEDU. Example: 1234.56 becomes 1235, with REDO -0.44 and DEDU reduced by 0.44. Non-cash
        ' workers are left untouched.
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim dEntera As Double
        Dim dRedondeo As Double
        Try
            c = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                dEntera = Math.Round(c("TOTA").Total)
                dRedondeo = c("TOTA").Total - dEntera
                dRedondeo = Math.Round(dRedondeo, 2)
                c("REDO").Total = dRedondeo
                c("TOTA").Total = dEntera
                c("DEDU").Total = c("DEDU").Total + c("REDO").Total
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & error_Renamed.Message)
        End Try
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim per As CLS_PERIODO
        Dim tra As CLS_TRABAJADORc
        Dim periodos() As DataRow
        Dim dateINICIO, dateFINAL As Date
        Dim sql As String
        Dim dias As Integer

        Try
            tra = mTRABAJADOR
            con = mCONCEPTOS
            per = mPERIODO
            dias = 0 'cuenta de las faltas injustificadas
            ' A captured value wins. Automatic counting only happens when PagoVigencia is "NO";
            ' otherwise Total is not touched.
            If con("DIASF").Capturado Then
                con("DIASF").Total = con("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Setting "A" counts absences inside the period's cut-off dates, and any other
                    ' setting uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dateINICIO = per.FechaCorteInicial
                        dateFINAL = per.FechaCorteFinal
                    Else
                        dateINICIO = per.FechaInicial
                        dateFINAL = per.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, counting starts at
                    ' that movement, so earlier absences in the window are ignored.
                    If tra.FechaUltimoMov >= dateINICIO And _
                        tra.FechaUltimoMov <= dateFINAL Then
                        dateINICIO = tra.FechaUltimoMov
                    End If
                    ' The filter matches the worker key, the fha194 date between the window bounds
                    ' and type 'F'. The number of matching rows becomes the day count.
                    sql = "(cve146='" & tra.Clave.Trim.Replace("'", "''") & "')" _
                        & " and (fha194>='" & Format(dateINICIO, "dd/MM/yyyy") _
                        & "' and fha194<='" & Format(dateFINAL, "dd/MM/yyyy") _
                    & "') and (tipo ='F')"

                    periodos = gdtFALTAS.Select(sql)
                    dias = periodos.Length
                    ' Cap1 is set as well as Total, so the computed count stays visible in the
                    ' capture field.
                    con("DIASF").Cap1 = dias
                    con("DIASF").Total = dias
                End If
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & error_Renamed.Message)
        End Try

    End Function

    Public Overridable Function c_DPXP_DiasPermisoPaternidad(
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim per As CLS_PERIODO
        Dim tra As CLS_TRABAJADORc
        Dim periodos() As DataRow
        Dim dateINICIO, dateFINAL As Date
        Dim sql As String
        Dim dias As Integer
        Try
            tra = mTRABAJADOR : con = mCONCEPTOS : per = mPERIODO
            dias = 0
            ' Unlike DIASF and DIASJ, paternity days are counted regardless of PagoVigencia.
            If con("DPXP").Capturado Then
                con("DPXP").Total = con("DPXP").Cap1
            Else
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dateINICIO = per.FechaCorteInicial : dateFINAL = per.FechaCorteFinal
                Else
                    dateINICIO = per.FechaInicial : dateFINAL = per.FechaFinal
                End If

                If tra.FechaUltimoMov >= dateINICIO And tra.FechaUltimoMov <= dateFINAL Then dateINICIO = tra.FechaUltimoMov

                ' Same window and worker filter as DIASF, but with type 'PP' and read from
                ' gdtAUSENTISMOSc instead of gdtFALTAS.
                sql = "(cve146='" & tra.Clave.Trim.Replace("'", "''") & "')" _
                    & " and (fha194>='" & Format(dateINICIO, "dd/MM/yyyy") _
                    & "' and fha194<='" & Format(dateFINAL, "dd/MM/yyyy") _
                & "') and (tipo ='PP')"
                periodos = gdtAUSENTISMOSc.Select(sql)
                dias = periodos.Length

                con("DPXP").Cap1 = dias : con("DPXP").Total = dias
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & error_Renamed.Message)
        End Try
    End Function

    Public Overridable Function c_DIASJ_DiasFaltaJustificada(
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con As CLS_COLLECTION_CONCEPTOS
        Dim per As CLS_PERIODO
        Dim tra As CLS_TRABAJADORc
        Dim periodos() As DataRow
        Dim dateINICIO, dateFINAL As Date
        Dim sql As String
        Dim dias As Integer
        Try
            tra = mTRABAJADOR : con = mCONCEPTOS : per = mPERIODO
            dias = 0
            If con("DIASJ").Capturado Then
                con("DIASJ").Total = con("DIASJ").Cap1
            Else
                ' Justified absences follow the same PagoVigencia "NO" gate and window rules as
                ' DIASF, with type 'J'.
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dateINICIO = per.FechaCorteInicial : dateFINAL = per.FechaCorteFinal
                    Else
                        dateINICIO = per.FechaInicial : dateFINAL = per.FechaFinal
                    End If

                    If tra.FechaUltimoMov >= dateINICIO And tra.FechaUltimoMov <= dateFINAL Then dateINICIO = tra.FechaUltimoMov

                    sql = "(cve146='" & tra.Clave.Trim.Replace("'", "''") & "')" _
                        & " and (fha194>='" & Format(dateINICIO, "dd/MM/yyyy") _
                        & "' and fha194<='" & Format(dateFINAL, "dd/MM/yyyy") _
                    & "') and (tipo ='J')"
                    periodos = gdtFALTAS.Select(sql)
                    dias = periodos.Length

                    ' For periods whose category starts with "S", justified days are capped at 6.
                    ' Example: 8 matching rows give 6, and 4 rows stay 4.
                    If Mid(per.Categoria, 1, 1) = "S" And dias > 6 Then dias = 6

                    con("DIASJ").Cap1 = dias : con("DIASJ").Total = dias

                End If
            End If
        Catch error_Renamed As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & error_Renamed.Message)
        End Try
    End Function


End Class
