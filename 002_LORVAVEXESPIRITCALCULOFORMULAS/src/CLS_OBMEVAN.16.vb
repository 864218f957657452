' Computes day-count payroll concepts and one social-welfare perception for one worker and one
' period, such as anticipated vacation days, payroll days, accrued days, seventh day, absences,
' special permits, rest days and disability days. Each method reads and writes the Total and Cap1
' of string-keyed entries in the shared concept collection. When an entry is flagged Capturado,
' its captured value is used; otherwise the value is derived from worker fields, gPARAMS02
' settings and global tables. Methods depend on totals written by others: c_SEPD reads DVIG and
' DVAC, c_DNOM reads DVIG and SEPD, c_SEPVA reads DVAA, and c_49 reads DNOM, so call order
' matters. Several methods add into DIASPA with +=, and any exception is shown in a message box
' after some totals may already have changed.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO


#Region "DIAS"

    '****************************************************************
    Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim iDias As Integer = 0
                        ' A captured DVAA copies Cap1 into Total and skips the DIASPA addition, so
                        ' only computed anticipated days feed DIASPA.
                        If mCONCEPTOS.Item("DVAA").Capturado Then
                            mCONCEPTOS.Item("DVAA").Total = mCONCEPTOS.Item("DVAA").Cap1
                        Else
                            Dim mfilter_vacaciones As String
                            Dim mrowsdias() As DataRow
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date

                            'Determina fechas de vacaciones
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' This filter has no date condition, so every 'V' row for the worker
                            ' in gdtVACACIONESANTI counts as one day, whatever its date.
                            mfilter_vacaciones = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                            mrowsdias = gdtVACACIONESANTI.Select(mfilter_vacaciones)

                            iDias = mrowsdias.Length
                            ' Cap1 is overwritten with the counted value. For example, three
                            ' matching rows give Cap1 = 3 and Total = 3, and add 3 to DIASPA.
                            mCONCEPTOS.Item("DVAA").Cap1 = iDias
                            mCONCEPTOS.Item("DVAA").Total = iDias
                            mCONCEPTOS.Item("DIASPA").Total += mCONCEPTOS.Item("DVAA").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    '****************************************************************
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR0 As CLS_TRABAJADORc
        Dim mPERIODO0 As CLS_PERIODO
        Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS
        Dim nDiasDeFaltas As Double = 0
        Dim nDiasDeAut As Double = 0
        Dim nDiasDeNomina As Double = 0
        Try
            mTRABAJADOR0 = mTRABAJADOR
            mPERIODO0 = mPERIODO
            mCONCEPTOS0 = mCONCEPTOS

            Dim mFechaInicial As Date
            Dim mFechaFinal As Date

            'Determina fechas de vacaciones
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                ' With TipoCorteVacaciones "A", the vacation window uses the period's cut dates;
                ' any other value uses the period's own start and end dates.
                mFechaInicial = mPERIODO.FechaCorteInicial
                mFechaFinal = mPERIODO.FechaCorteFinal
            Else
                mFechaInicial = mPERIODO.FechaInicial
                mFechaFinal = mPERIODO.FechaFinal
            End If

            ' A last-movement date inside the window moves the window start to that date. For
            ' example, with a window of 01/03–15/03 and FechaUltimoMov 08/03, only rows dated
            ' 08/03–15/03 are counted.
            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mFechaFinal) Then
                mFechaInicial = mTRABAJADOR.FechaUltimoMov
            End If


            Dim iDias As Integer = 0
            Dim mfilter_vacaciones As String
            Dim mrowsdias() As DataRow

            ' The dates are written as dd/MM/yyyy text inside quotes, and each 'V' row in
            ' gdtVACACIONESPERANT that passes the filter deducts one day from DNOM further down.
            mfilter_vacaciones = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR0.Clave.Trim & "') and (fecha >= '" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(mFechaFinal, "dd/MM/yyyy") & _
                                 "') and (CLAVE_AUSENTISMO ='V')"

            mrowsdias = gdtVACACIONESPERANT.Select(mfilter_vacaciones)
            iDias = mrowsdias.Length

            With mCONCEPTOS0
                ' A captured DNOM also overwrites DVIG with the same Cap1. DIASPA is not
                ' incremented on this path.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' Under "SI", DNOM is DiasTrabajados minus DVAC.Cap1, plus SEPD, minus the
                        ' vacation rows. For example, 15 − 2 + 0 − 1 = 12.
                        .Item("DNOM").Total = mTRABAJADOR0.DiasTrabajados - mCONCEPTOS0("DVAC").Cap1
                        nDiasDeNomina = .Item("DNOM").Total

                        .Item("DNOM").Total = nDiasDeNomina - (nDiasDeFaltas + nDiasDeAut) + .Item("SEPD").Total
                        .Item("DNOM").Total -= iDias
                    Else
                        ' For categories starting with "S", a DVIG above 6 means the base is 6
                        ' plus SEPD. Otherwise the base is DiasTrabajados plus SEPD, which relies
                        ' on c_SEPD having run first.
                        If (Mid(mPERIODO0.Categoria, 1, 1) = "S") And (.Item("DVIG").Total > 6) Then
                            nDiasDeNomina = 6 + mCONCEPTOS0("SEPD").Total
                        Else
                            nDiasDeNomina = mTRABAJADOR0.DiasTrabajados + mCONCEPTOS0("SEPD").Total
                        End If

                        ' Only captured vacation days and DIASC are subtracted from the base to
                        ' get DNOM on this path.
                        nDiasDeFaltas = mCONCEPTOS0("DVAC").Cap1 + mCONCEPTOS0("DIASC").Total
                        nDiasDeAut = (mCONCEPTOS0("DIASF").Total + mCONCEPTOS0("DINCAP").Total + mCONCEPTOS0("DIASM").Total + _
                                      mCONCEPTOS0("DIAST").Total + mCONCEPTOS0("DIASO").Total + _
                                      mCONCEPTOS0("DIASP").Total + mCONCEPTOS0("DIASR").Total + mCONCEPTOS0("DIASS").Total)

                        ' Example: category "SEMANAL", DVIG 7, SEPD 1, DVAC.Cap1 1 and DIASC 0
                        ' give 6 + 1 − 1 = 6, which then passes the cap of 6 below unchanged.
                        .Item("DNOM").Total = nDiasDeNomina - nDiasDeFaltas

                        If (Mid(mPERIODO0.Categoria, 1, 1) = "S") And (.Item("DNOM").Total > 6) Then
                            .Item("DNOM").Total = 6
                        End If
                        If .Item("DNOM").Total < 0 Then
                            .Item("DNOM").Total = 0
                        End If

                        ' Each authorized-absence total is copied into its Cap1, so the Cap1
                        ' values mirror the current totals. DAUS.Cap1 then sums six of them,
                        ' leaving out DIASM and DIAST.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total
                        .Item("DAUS").Cap1 = (.Item("DIASF").Cap1 +
                                             .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 +
                                                  .Item("DIASS").Cap1 + .Item("DINCAP").Cap1)
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + _
                        .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DINCAP").Total

                        ' This branch is only reached when PagoVigencia is not "SI". When it is
                        ' exactly "NO" and DVIG was captured, DNOM takes DVIG's total and replaces
                        ' the capped value above; the vacation rows are still subtracted
                        ' afterwards.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If .Item("DVIG").Capturado Then
                                .Item("DNOM").Total = .Item("DVIG").Total
                            End If
                        End If
                        .Item("DAUS").Total = (.Item("DIASF").Total + .Item("DINCAP").Total + _
                        .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + _
                                               .Item("DIASR").Total + .Item("DIASS").Total)

                        .Item("DNOM").Total -= iDias
                    End If

                    If .Item("DNOM").Total < 0 Then
                        .Item("DNOM").Total = 0
                    End If

                    ' Only the computed DNOM, after all caps and the zero floor, is added to
                    ' DIASPA.
                    mCONCEPTOS0.Item("DIASPA").Total += .Item("DNOM").Total
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR0.Clave.Trim & "): " & ex.Message)
        End Try
    End Function



#End Region

#Region "PERCEPCIONES"
    '**********************************************************************************
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR0 As CLS_TRABAJADORc
        Dim mPERIODO0 As CLS_PERIODO
        Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS

        Dim mUMA_diario As Double
        Dim mCantidadUMA As Double
        Dim mDiasTrabajador As Integer
        Dim mConcepto As CLS_CONCEPTO
        Dim mClaveMasComa As String

        Try
            mTRABAJADOR0 = mTRABAJADOR
            mPERIODO0 = mPERIODO
            mCONCEPTOS0 = mCONCEPTOS

            ' CInt rounds half to even, so DNOM + DPEND = 12.5 becomes 12 and 13.5 becomes 14.
            mDiasTrabajador = CInt(mCONCEPTOS0.Item("DNOM").Total + mCONCEPTOS0.Item("DPEND").Total)
            ' The AplicaUma flag on concept 49 chooses between the daily UMA and the daily minimum
            ' wage from gPARAMS02.
            mUMA_diario = IIf(mCONCEPTOS0.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mCantidadUMA = mUMA_diario * mDiasTrabajador

            mCantidadUMA = Decimal.Truncate(CDec(mCantidadUMA))

            For Each mConcepto In mCONCEPTOS
                ' The trailing comma, together with the commas wrapped around the space-stripped
                ' list, makes "01, 05" become ",01,05,". A key of "05" matches as ",05,", while a
                ' key of "5" does not.
                mClaveMasComa = mConcepto.Clave.Trim & ","
                ' Only a whole key listed in ConceptosPrevisionSocial matches. Only concepts of
                ' type "P" are summed.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & mClaveMasComa) And (mConcepto.TipoConcepto.Trim = "P") Then
                    ' Totals are added onto whatever concept 49 already holds. The method does not
                    ' reset it first.
                    mCONCEPTOS0.Item("49").Total += mConcepto.Total
                End If
            Next

            ' EX49 is set equal to the full concept 49 total.
            mCONCEPTOS0.Item("EX49").Total = mCONCEPTOS0.Item("49").Total

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS"
    '****************************************************************
    Overridable Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim iDias As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured DVAC with Cap1 of 0 leaves the existing Total unchanged. On
                        ' the computed path, a DiasVacaciones of zero or less also leaves Total
                        ' unchanged.
                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else
                            iDias = mTRABAJADOR.DiasVacaciones
                            If iDias > 0 Then
                                .Item("DVAC").Total = iDias
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    '*************************************************************************************************
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR0 As CLS_TRABAJADORc
        Dim mPERIODO0 As CLS_PERIODO
        Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS

        Dim dFaltas As Double = 0
        Dim dAutorizadas As Double = 0

        Try
            mTRABAJADOR0 = mTRABAJADOR
            mPERIODO0 = mPERIODO
            mCONCEPTOS0 = mCONCEPTOS

            '·DIAS_TRABAJDOS = Todos los dias del periodo
            '·DIAS_HABILES = Deduccion = Inactividad (Faltas, Incapacidades, Permisos, ...)
            'Calcula los dias devengados (aquellos que recibiran pago por Salario diario)

            With mCONCEPTOS0
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' dFaltas sums the totals of DVAC, DIASC, DPXP, DMAT and DDEF, so those
                    ' concepts must be computed before this method. dAutorizadas is only used for
                    ' the 15-day rule below.
                    dFaltas = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total + _
                              .Item("DMAT").Total + .Item("DDEF").Total

                    dAutorizadas = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + _
                    .Item("DIASR").Total + .Item("DIASS").Total

                    If gPARAMS02.PagoVigencia = "SI" Then '21-06-2018
                        ' Under "SI", DiasAusentismo is deducted only for a worker hired within
                        ' the period; other workers get DiasTrabajados in full. Any other
                        ' PagoVigencia deducts dFaltas instead.
                        If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                            .Item("DVIG").Total = mTRABAJADOR0.DiasTrabajados - mTRABAJADOR0.DiasAusentismo
                        Else
                            .Item("DVIG").Total = mTRABAJADOR0.DiasTrabajados
                        End If
                    Else
                        .Item("DVIG").Total = mTRABAJADOR0.DiasTrabajados - dFaltas
                    End If

                    'Modificacion 20-02-2007
                    If (Mid(mPERIODO0.Categoria, 1, 1) = "S") And (.Item("DVIG").Total > 6) Then
                        ' Categories starting with "S" are capped at 6 before the seventh-day
                        ' adjustment below.
                        .Item("DVIG").Total = 6
                    End If

                    'INICIO 30 DE DICIEMBRE DE 2016
                    If (mPERIODO0.Dias = 7) And (mPERIODO0.Categoria.Trim = "SEMANAL") Then
                        ' A 7-day "SEMANAL" period gets one extra day after the cap, so DVIG can
                        ' reach 7. For example, 7 worked days with no faltas gives 7, capped to 6,
                        ' then 7. In the same case c_SEPD sets SEPD to 0.
                        .Item("DVIG").Total += 1
                    End If
                    'INICIO 30 DE DICIEMBRE DE 2016

                    'Inicio Modificacion: 10-08-2017
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Under "NO", a category starting with "Q" with at least 15 authorized
                        ' days gets exactly 15, whatever the earlier result.
                        If (Mid(mPERIODO0.Categoria, 1, 1) = "Q") And (dAutorizadas >= 15) Then
                            .Item("DVIG").Total = 15
                        End If
                    End If

                    ' The zero floor runs last, after every other adjustment.
                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR0.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR0 As CLS_TRABAJADORc
        Dim mPERIODO0 As CLS_PERIODO
        Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS

        Dim Aux As Object

        Try
            mTRABAJADOR0 = mTRABAJADOR
            mPERIODO0 = mPERIODO
            mCONCEPTOS0 = mCONCEPTOS

            ' Both branches compute the same value: the sum of DVIG, DPXP, DMAT, DDEF and DVAC
            ' divided by 6. For example, DVIG 5 plus DVAC 1 gives 1.0.
            If gPARAMS02.PagoVigencia = "NO" Then
                Aux = (mCONCEPTOS0("DVIG").Total + mCONCEPTOS0("DPXP").Total + mCONCEPTOS0("DMAT").Total + _
                        mCONCEPTOS0("DDEF").Total + mCONCEPTOS0("DVAC").Total) / 6
            Else
                Aux = (mCONCEPTOS0("DVIG").Total + mCONCEPTOS0("DPXP").Total + mCONCEPTOS0("DMAT").Total + _
                        mCONCEPTOS0("DDEF").Total + mCONCEPTOS0("DVAC").Total) / 6
            End If

            'INICIO 30 DE DICIEMBRE DE 2016
            If (mPERIODO0.Dias = 7) And (mPERIODO0.Categoria.Trim = "SEMANAL") Then
                ' A 7-day "SEMANAL" period gets no seventh day, because c_DVIG has already added
                ' one day to DVIG for it.
                mCONCEPTOS0.Item("SEPD").Cap1 = 0
                mCONCEPTOS0.Item("SEPD").Total = 0
            Else
                mCONCEPTOS0.Item("SEPD").Cap1 = CDbl(Aux)
                mCONCEPTOS0.Item("SEPD").Total = CDbl(Aux)
            End If
            'INICIO 30 DE DICIEMBRE DE 2016

            mCONCEPTOS0.Item("DIASPA").Total += mCONCEPTOS0("SEPD").Total

            'INICIO 11 DE ENERO DE 2020
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Under "NO", each of these six totals is scaled by FACTOR_SD when it is at least
                ' 1, and set to 0 otherwise. For example, 2 days with a factor of 1.2 give 2.4,
                ' and 0.5 gives 0. Totals are rescaled in place, so a second call scales them
                ' again.
                mCONCEPTOS0.Item("DIASF").Total = IIf(mCONCEPTOS0.Item("DIASF").Total >= 1, mCONCEPTOS0.Item("DIASF").Total * mTRABAJADOR0.FACTOR_SD, 0)
                mCONCEPTOS0.Item("DIASP").Total = IIf(mCONCEPTOS0.Item("DIASP").Total >= 1, mCONCEPTOS0.Item("DIASP").Total * mTRABAJADOR0.FACTOR_SD, 0)
                mCONCEPTOS0.Item("DIASR").Total = IIf(mCONCEPTOS0.Item("DIASR").Total >= 1, mCONCEPTOS0.Item("DIASR").Total * mTRABAJADOR0.FACTOR_SD, 0)
                mCONCEPTOS0.Item("DIASS").Total = IIf(mCONCEPTOS0.Item("DIASS").Total >= 1, mCONCEPTOS0.Item("DIASS").Total * mTRABAJADOR0.FACTOR_SD, 0)
                mCONCEPTOS0.Item("DIASC").Total = IIf(mCONCEPTOS0.Item("DIASC").Total >= 1, mCONCEPTOS0.Item("DIASC").Total * mTRABAJADOR0.FACTOR_SD, 0)
                mCONCEPTOS0.Item("DIASX").Total = IIf(mCONCEPTOS0.Item("DIASX").Total >= 1, mCONCEPTOS0.Item("DIASX").Total * mTRABAJADOR0.FACTOR_SD, 0)

                ' DINCAP, DIASM, DIAST and DIASO enter this sum unscaled, next to the scaled
                ' DIASF, DIASP, DIASR and DIASS.
                mCONCEPTOS0.Item("DAUS").Total = mCONCEPTOS0.Item("DIASF").Total + mCONCEPTOS0.Item("DINCAP").Total + _
                                                     mCONCEPTOS0.Item("DIASM").Total + mCONCEPTOS0.Item("DIAST").Total + _
                                                     mCONCEPTOS0.Item("DIASO").Total + mCONCEPTOS0.Item("DIASP").Total + _
                                                 mCONCEPTOS0.Item("DIASR").Total + mCONCEPTOS0.Item("DIASS").Total
            End If
            'INICIO 11 DE ENERO DE 2020

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR0.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''*****************************************************************************************
    Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Without a capture, SEPVA is one sixth of DVAA (3 anticipated days give
                        ' 0.5), so c_DVAA must run first. Both paths add SEPVA to DIASPA.
                        If .Item("SEPVA").Capturado Then
                            .Item("SEPVA").Total = .Item("SEPVA").Cap1
                        Else
                            .Item("SEPVA").Total = .Item("DVAA").Total / 6
                        End If
                        .Item("DIASPA").Total += .Item("SEPVA").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The worker's DiasAusentismo is used only when Cap1 is zero and the entry is
                    ' not captured. A captured zero stays zero, and a nonzero Cap1 is used even
                    ' without the Capturado flag.
                    If (.Item("DAUS").Cap1 = 0) And Not .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    Else
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR0 As CLS_TRABAJADORc
        Dim mCONCEPTOS0 As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOXX As CLS_PERIODO

        Dim mTABLAAUSENTISMOS As DataTable
        Dim mrowsPE() As DataRow
        Dim mFiltroPE As String
        Dim DiasPE As Integer

        Try
            mTRABAJADOR0 = mTRABAJADOR
            mCONCEPTOS0 = mCONCEPTOS
            mPERIODOXX = mPERIODO

            ' When GetAusentismos returns Nothing, DiasPE keeps its default of 0 and DPE is set to
            ' 0.
            mTABLAAUSENTISMOS = mTRABAJADOR0.GetAusentismos()
            If Not mTABLAAUSENTISMOS Is Nothing Then
                ' Here the dates use #MM/dd/yyyy# DataTable date literals, and each 'PE' row
                ' inside the period counts as one day.
                mFiltroPE = "(fecha_ausentismo>=#" & Format(mPERIODOXX.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                            Format(mPERIODOXX.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                mrowsPE = mTABLAAUSENTISMOS.Select(mFiltroPE)
                DiasPE = mrowsPE.Length
            End If
            mCONCEPTOS0("DPE").Total = DiasPE
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DDESC is always overwritten from the worker, with no check of the Capturado
                ' flag.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Uses the same rule as DAUS: the worker's DiasIncapacidad applies only when Cap1
                ' is zero and the entry is not captured; otherwise Cap1 becomes the Total.
                If (.Item("DINCAP").Cap1 = 0) And Not .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                Else
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region




End Class
