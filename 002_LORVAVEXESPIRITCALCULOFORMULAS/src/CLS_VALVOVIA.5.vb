' Works out payroll earnings concepts for punctuality and attendance bonuses, a savings fund and
' its interest, fuel vouchers, and savings-fund refunds and settlements, inside one part of a
' partial class. Every method finds its entries by string code in a concept collection and writes
' Total, and in most cases Exento and Gravado, back onto those entries. A value captured by hand
' always overrides the formula. When none is captured, the result is built from day counts and
' amounts that other concepts must already hold, using rates from gPARAMS02, so these methods have
' to run after those concepts. Each "_R_" variant does the same work over codes with an "R"
' suffix, and any error is shown in a message box and then swallowed.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.DatosGenerales
Imports System.Data.SqlClient
Imports System.Data.SqlDbType


Partial Public Class CLS_VALVOVIA : Implements I_FORMULARIO

#Region "**** PERCEPCIONES ****"

    'Premio Puntualidad
    ''FORMULA
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Punctuality bonus for code "40": the captured amount if there is one, otherwise daily
        ' wage times days worked times a rate picked by the worker's category.
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim SalMin As Double
        Dim SueldoBase As Double
        Try
            '---Variables Globales
            SalMin = gPARAMS02.SalarioMinimoDf
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("40")
            '--- 
            If mCONCEPTO.Capturado Then
                ' Captured values take precedence in order Cap1, Cap2, Cap3, and the first nonzero
                ' one wins. For example, Cap1 = 0 and Cap2 = 500 gives Total 500, and all three
                ' zero gives Total 0.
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
                ' Days are "DVIG" minus "DAUS", which those concepts must already hold. For
                ' example, a daily wage of 200 with 15 days and 2 absences gives 200 × 13 = 2600.
                ' Nothing clamps this value, so more absences than days gives a negative base.
                SueldoBase = mTRABAJADOR.SueldoDiario * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                ' Only a trimmed category exactly equal to "C" selects the Cp rate. Any other
                ' value, blank included, falls to the Sp rate.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTO.Total = (SueldoBase * gPARAMS02.PremioPuntualidadCp)
                Else
                    mCONCEPTO.Total = (SueldoBase * gPARAMS02.PremioPuntualidadSp)
                End If
            End If
            '-------------------------------------------------------------------
            mCONCEPTO.Exento = 0
            ' Exento is forced to zero, so Gravado always equals Total and the whole bonus is
            ' taxable.
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            '-------------------------------------------------------------------
        Catch ex As Exception
            ' The exception is swallowed after the message, so the concept keeps whatever values
            ' were written before the failure and the calling run carries on.
            System.Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function


    ''''''     1.8.1     'NOMINA REGULAR
    ''FORMULA
    Public Function p_40_R_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same rule as the "40" punctuality bonus, applied to "40R" with days taken from "DVIGR"
        ' and "DAUSR".
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim SalMin As Double
        Dim SueldoBase As Double
        Try
            '---Variables Globales
            SalMin = gPARAMS02.SalarioMinimoDf
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("40R")
            '--- 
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
                SueldoBase = mTRABAJADOR.SueldoDiario * (mCONCEPTOS("DVIGR").Total - mCONCEPTOS("DAUSR").Total)
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTO.Total = (SueldoBase * gPARAMS02.PremioPuntualidadCp)
                Else
                    mCONCEPTO.Total = (SueldoBase * gPARAMS02.PremioPuntualidadSp)
                End If
            End If
            '-------------------------------------------------------------------
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40_R_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    'Premio de Asistencia
    ''FORMULA
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Attendance bonus for code "41". It follows the same capture-then-formula pattern as
        ' "40", but uses the PremioAsistencia rates.
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim SalMin As Double
        Dim SueldoBase As Double
        Try
            '---Variables Globales
            SalMin = gPARAMS02.SalarioMinimoDf
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("41")
            '--- 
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
                ' Base is daily wage × ("DVIG" − "DAUS"). With wage 150, 14 days and 1 absence it
                ' is 150 × 13 = 1950, which is then multiplied by the Cp or Sp rate.
                SueldoBase = mTRABAJADOR.SueldoDiario * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTO.Total = (SueldoBase * gPARAMS02.PremioAsistenciaCp)
                Else
                    mCONCEPTO.Total = (SueldoBase * gPARAMS02.PremioAsistenciaSp)
                End If
            End If
            '-------------------------------------------------------------------
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''''''     1.8.4     'NOMINA REGULAR
    ''FORMULA
    Public Function p_41_R_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Attendance bonus for "41R", using the "DVIGR" and "DAUSR" day counts. It is otherwise
        ' the same as the "41" version.
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim SalMin As Double
        Dim SueldoBase As Double
        Try
            '---Variables Globales
            SalMin = gPARAMS02.SalarioMinimoDf
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("41R")
            '--- 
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
                ' The base is not clamped, so a negative day difference gives a negative bonus.
                SueldoBase = mTRABAJADOR.SueldoDiario * (mCONCEPTOS("DVIGR").Total - mCONCEPTOS("DAUSR").Total)
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTO.Total = (SueldoBase * gPARAMS02.PremioAsistenciaCp)
                Else
                    mCONCEPTO.Total = (SueldoBase * gPARAMS02.PremioAsistenciaSp)
                End If
            End If
            '-------------------------------------------------------------------
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41_R_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    'FONDO DE AHORRO
    ''FORMULA
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        ' Savings-fund contribution for "42". The amount is either captured or derived from paid
        ' days, and then capped at a ceiling built from the minimum wage. The whole result is
        ' exempt, and it is added into "EX42" and the running "EXEN" total. When MOD_CALCULO is
        ' "F", an entry not flagged IsFiniquito is reset to zero.
        Dim mCONCEPTOs_ As CLS_COLLECTION_CONCEPTOS
        Dim SalMin As Double
        Dim SueldoBase As Double
        Dim DiasContables As Integer
        Dim DiasPagados As Double = 0
        Dim DiasAusencias As Double = 0
        Dim Total_ As Double
        Dim k_ahorro As Double
        Dim Impuesto As Double
        Dim mPeriodo_ As CLS_PERIODO
        Dim mTrabajador_ As CLS_TRABAJADORc
        Dim MOD_MES As String, MOD_ANNO As String

        Try
            mPeriodo_ = mPERIODO
            mTrabajador_ = mTRABAJADOR
            mCONCEPTOs_ = mCONCEPTOS
            '---Variables Globales
            SalMin = GetSalarioMinimo_(mTrabajador_, mPeriodo_)
            ' Ceiling = SalMin × 30.4166 × 10 × 0.13 / 2. For example, SalMin 100 gives 3041.66 ×
            ' 10 = 30416.6, then × 0.13 = 3954.158, then / 2 = 1977.079. Any contribution above
            ' that is cut down to it further on.
            Impuesto = (SalMin * 30.4166) * 10 * 0.13  '----> 1/2 (Impuesto)
            Impuesto = Impuesto / 2  '---> mitad de impuesto
            DiasContables = mPeriodo_.Dias
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            If mCONCEPTOS("42").Capturado Then
                ' Unlike the bonus methods, only Cap1 is read here, and Cap2 and Cap3 are ignored.
                ' A zero Cap1 gives a zero base even when the entry is marked captured.
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    SueldoBase = mCONCEPTOS("42").Total
                Else
                    SueldoBase = 0
                    mCONCEPTOS("42").Total = SueldoBase
                End If
                ' In mode "F", an entry that is not flagged IsFiniquito has all three captures and
                ' Total zeroed and its captured flag cleared. The base then becomes 0, so the
                ' capped value written below is also 0. Because VB's And does not short-circuit,
                ' both conditions are always evaluated.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    SueldoBase = 0
                    mCONCEPTOS("42").Cap1 = SueldoBase
                    mCONCEPTOS("42").Cap2 = SueldoBase
                    mCONCEPTOS("42").Cap3 = SueldoBase
                    mCONCEPTOS("42").Total = SueldoBase
                    mCONCEPTOS("42").Capturado = False
                End If
                ' These Exento and Gravado values are set again after the ceiling is applied, so
                ' only the later assignment counts.
                mCONCEPTOs_("42").Exento = SueldoBase
                mCONCEPTOs_("42").Gravado = mCONCEPTOs_("42").Total - mCONCEPTOs_("42").Exento
            Else

                Total_ = (mCONCEPTOs_("DVIG").Total + mCONCEPTOs_("DVAC").Total + mCONCEPTOs_("SEPD").Total)
                ' Paid days add vacation, "DIASC", pending, rest and "SEPD" days. All of these
                ' must already be filled in for the current worker.
                DiasPagados = mCONCEPTOs_("DVAC").Total + mCONCEPTOs_("DIASC").Total + mCONCEPTOs_("DPEND").Total + mCONCEPTOs_("DDESC").Total + mCONCEPTOs_("SEPD").Total
                DiasAusencias = mCONCEPTOs_("DAUS").Total
                ' Effective days = "DNOM" + paid days − absences. For example, DNOM 15, DPEND 1
                ' and DAUS 2 with the rest zero gives 15 + 1 − 2 = 14.
                Total_ = (mCONCEPTOs_("DNOM").Total + DiasPagados - DiasAusencias)

                ' A negative day count is floored at zero, so heavy absences can never produce a
                ' negative contribution.
                If Total_ <= 0 Then Total_ = 0
                'CALCULANDO FONDO DE AHORRO
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    k_ahorro = gPARAMS02.FondoAhorroSp
                Else
                    k_ahorro = gPARAMS02.FondoAhorroCp
                End If

                ' Contribution = (daily wage × days + concept "14" total) × rate. For example,
                ' with wage 200, 14 days, "14" = 300 and a rate of 0.13 it is (2800 + 300) × 0.13
                ' = 403. This figure is then checked against the ceiling.
                SueldoBase = ((mTrabajador_.SueldoDiario * Total_) + mCONCEPTOs_("14").Total) * k_ahorro

                ' Cap1 stores the day count, not money. The monetary result goes only into Total.
                mCONCEPTOs_("42").Cap1 = Total_
                mCONCEPTOs_("42").Total = SueldoBase

                ' The same "F" reset as in the captured branch, applied after the formula. It
                ' zeroes the computed amount and the stored day count.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    SueldoBase = 0
                    mCONCEPTOS("42").Cap1 = SueldoBase
                    mCONCEPTOS("42").Cap2 = SueldoBase
                    mCONCEPTOS("42").Cap3 = SueldoBase
                    mCONCEPTOS("42").Total = SueldoBase
                    mCONCEPTOS("42").Capturado = False
                End If

            End If
            '-------------------------------------------------------------------
            If SueldoBase > Impuesto Then SueldoBase = Impuesto
            ' Total and "EX42" both receive the capped amount, and "EXEN" accumulates it. "EXEN"
            ' is a running sum, so calling this method twice in one run adds the contribution
            ' twice.
            mCONCEPTOs_("42").Total = SueldoBase
            mCONCEPTOs_("EX42").Total = SueldoBase
            mCONCEPTOs_("EXEN").Total = mCONCEPTOs_("EXEN").Total + mCONCEPTOs_("EX42").Total
            '-------------------------------------------------------------------
            mCONCEPTOs_("42").Exento = SueldoBase  '** No Paga Impuestos
            mCONCEPTOs_("42").Gravado = mCONCEPTOs_("42").Total - mCONCEPTOs_("42").Exento
            '-------------------------------------------------------------------
        Catch ex As Exception
            ' The message text names the method differently from its declared name, which matters
            ' when searching for it.
            System.Windows.Forms.MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''''''     2.7.1     'NOMINA REGULAR
    ''FORMULA
    Public Function p_42_R_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        ' Savings-fund contribution for "42R", over R-suffixed day counts and concept "14R". It
        ' has the same ceiling and "F" reset as the "42" version.
        Dim mCONCEPTOs_ As CLS_COLLECTION_CONCEPTOS
        Dim SalMin As Double
        Dim SueldoBase As Double
        Dim DiasContables As Integer
        Dim DiasPagados As Double = 0
        Dim DiasAusencias As Double = 0
        Dim Total_ As Double
        Dim k_ahorro As Double
        Dim Impuesto As Double
        Dim mPeriodo_ As CLS_PERIODO
        Dim mTrabajador_ As CLS_TRABAJADORc
        Dim MOD_MES As String, MOD_ANNO As String

        Try
            mPeriodo_ = mPERIODO
            mTrabajador_ = mTRABAJADOR
            mCONCEPTOs_ = mCONCEPTOS
            '---Variables Globales
            SalMin = GetSalarioMinimo_(mTrabajador_, mPeriodo_)
            ' Same ceiling as the "42" contribution, namely SalMin × 30.4166 × 10 × 0.13 halved,
            ' taken from the minimum wage that GetSalarioMinimo_ returns for this worker and
            ' period.
            Impuesto = (SalMin * 30.4166) * 10 * 0.13
            Impuesto = Impuesto / 2
            DiasContables = mPeriodo_.Dias
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            If mCONCEPTOS("42R").Capturado Then
                If mCONCEPTOS("42R").Cap1 <> 0 Then
                    mCONCEPTOS("42R").Total = mCONCEPTOS("42R").Cap1
                    SueldoBase = mCONCEPTOS("42R").Total
                Else
                    SueldoBase = 0
                    mCONCEPTOS("42R").Total = SueldoBase
                End If
                If MOD_CALCULO = "F" And mCONCEPTOS("42R").IsFiniquito = False Then
                    SueldoBase = 0
                    mCONCEPTOS("42R").Cap1 = SueldoBase
                    mCONCEPTOS("42R").Cap2 = SueldoBase
                    mCONCEPTOS("42R").Cap3 = SueldoBase
                    mCONCEPTOS("42R").Total = SueldoBase
                    mCONCEPTOS("42R").Capturado = False
                End If
                mCONCEPTOs_("42R").Exento = SueldoBase
                mCONCEPTOs_("42R").Gravado = mCONCEPTOs_("42R").Total - mCONCEPTOs_("42R").Exento
            Else

                Total_ = (mCONCEPTOs_("DVIGR").Total + mCONCEPTOs_("DVACR").Total + mCONCEPTOs_("SEPDR").Total)
                DiasPagados = mCONCEPTOs_("DVACR").Total + mCONCEPTOs_("DIASCR").Total + mCONCEPTOs_("DPENDR").Total + mCONCEPTOs_("DDESCR").Total + mCONCEPTOs_("SEPDR").Total
                DiasAusencias = mCONCEPTOs_("DAUSR").Total
                ' Effective days = "DNOMR" + paid R days − "DAUSR", floored at zero just below.
                ' The same worked example as for "42" applies.
                Total_ = (mCONCEPTOs_("DNOMR").Total + DiasPagados - DiasAusencias)

                If Total_ <= 0 Then Total_ = 0
                'CALCULANDO FONDO DE AHORRO
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    k_ahorro = gPARAMS02.FondoAhorroSp
                Else
                    k_ahorro = gPARAMS02.FondoAhorroCp
                End If

                ' Base is (daily wage × days + "14R" total) × the rate chosen by the first letter
                ' of the worker type.
                SueldoBase = ((mTrabajador_.SueldoDiario * Total_) + mCONCEPTOs_("14R").Total) * k_ahorro

                mCONCEPTOs_("42R").Cap1 = Total_
                mCONCEPTOs_("42R").Total = SueldoBase

                If MOD_CALCULO = "F" And mCONCEPTOS("42R").IsFiniquito = False Then
                    SueldoBase = 0
                    mCONCEPTOS("42R").Cap1 = SueldoBase
                    mCONCEPTOS("42R").Cap2 = SueldoBase
                    mCONCEPTOS("42R").Cap3 = SueldoBase
                    mCONCEPTOS("42R").Total = SueldoBase
                    mCONCEPTOS("42R").Capturado = False
                End If

            End If
            '-------------------------------------------------------------------
            If SueldoBase > Impuesto Then SueldoBase = Impuesto
            ' Unlike the "42" version, this one writes nothing to "EX42" or "EXEN". Only the "42R"
            ' entry itself is updated, with Total and Exento equal and Gravado zero.
            mCONCEPTOs_("42R").Total = SueldoBase
            mCONCEPTOs_("42R").Exento = SueldoBase  '** No Paga Impuestos
            mCONCEPTOs_("42R").Gravado = mCONCEPTOs_("42R").Total - mCONCEPTOs_("42R").Exento
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_42_R_FondoAhorro : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------------------------------
    'INTERESES DE FONDOS DE AHORRO
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Savings-fund interest for "42A", taken only from captured values. With no capture, Total
        ' keeps whatever value it already had.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("42A")
            '-------------------------------------------------------------------
            '--- 
            If mCONCEPTO.Capturado Then
                ' The first nonzero of Cap1, Cap2 and Cap3 becomes Total, and all three zero gives
                ' 0.
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            End If
            '-------------------------------------------------------------------
            mCONCEPTO.Exento = 0
            ' Gravado is set to zero directly rather than as Total − Exento, so this concept never
            ' shows a taxable part whatever its Total.
            mCONCEPTO.Gravado = 0
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    'Vales de GAsolina
    ''FORMULA
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fuel vouchers for "43". The captured flag is not checked, so any nonzero capture is
        ' used. The amount is then added into the "PGR1" running total.
        Dim mCONCEPTOs_ As CLS_COLLECTION_CONCEPTOS
        Try
            '----------------------------------------------------------------
            mCONCEPTOs_ = mCONCEPTOS
            ' If all three captures are zero there is no Else branch, so Total keeps its previous
            ' value rather than being reset.
            If mCONCEPTOs_("43").Cap1 <> 0 Then
                mCONCEPTOs_("43").Total = mCONCEPTOs_("43").Cap1
            ElseIf mCONCEPTOs_("43").Cap2 <> 0 Then
                mCONCEPTOs_("43").Total = mCONCEPTOs_("43").Cap2
            ElseIf mCONCEPTOs_("43").Cap3 <> 0 Then
                mCONCEPTOs_("43").Total = mCONCEPTOs_("43").Cap3
            End If
            ' "PGR1" is cumulative. Each call adds the current "43" total again, so the method
            ' must run once per calculation.
            mCONCEPTOs_("PGR1").Total = mCONCEPTOs_("PGR1").Total + mCONCEPTOs_("43").Total
            '----------------------------------------------------------------
            mCONCEPTOs_("43").Exento = 0
            ' Exento is zero, so the full voucher amount is taxable.
            mCONCEPTOs_("43").Gravado = mCONCEPTOs_("43").Total - mCONCEPTOs_("43").Exento
            '----------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''''''     10.6     'NOMINA REGULAR
    ''FORMULA
    Public Function p_43_R_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fuel vouchers for "43R", using the same first-nonzero capture rule. Unlike the "43"
        ' version, nothing is added to "PGR1".
        Dim mCONCEPTOs_ As CLS_COLLECTION_CONCEPTOS
        Try
            '----------------------------------------------------------------
            mCONCEPTOs_ = mCONCEPTOS
            If mCONCEPTOs_("43R").Cap1 <> 0 Then
                mCONCEPTOs_("43R").Total = mCONCEPTOs_("43R").Cap1
            ElseIf mCONCEPTOs_("43R").Cap2 <> 0 Then
                mCONCEPTOs_("43R").Total = mCONCEPTOs_("43R").Cap2
            ElseIf mCONCEPTOs_("43R").Cap3 <> 0 Then
                mCONCEPTOs_("43R").Total = mCONCEPTOs_("43R").Cap3
            End If
            '----------------------------------------------------------------
            mCONCEPTOs_("43R").Exento = 0
            ' Gravado equals Total because Exento is zero.
            mCONCEPTOs_("43R").Gravado = mCONCEPTOs_("43R").Total - mCONCEPTOs_("43R").Exento
            '----------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43_R_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Worker savings-fund refund for "44". A captured amount wins, and otherwise Total is
        ' taken from the balance stored under "54".
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCONCEPTOs_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOs_ = mANUALES
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("44")
            '-------------------------------------------------------------------
            '--- 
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
                '-----------------------------------------------------------------
                If Not mSALDOS("54") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54").Saldo
                End If
            End If
            '-------------------------------------------------------------------
            mCONCEPTO.Exento = 0
            ' Both Exento and Gravado are set to zero whatever the Total.
            mCONCEPTO.Gravado = 0
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Company savings-fund refund for "44A". It mirrors the "44" refund but reads the "54A"
        ' balance.
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCONCEPTOs_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOs_ = mANUALES
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("44A")
            '-------------------------------------------------------------------
            '--- 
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
                '-----------------------------------------------------------------
                If Not mSALDOS("54A") Is Nothing Then
                    mCONCEPTO.Total = mSALDOS("54A").Saldo
                End If
            End If
            '-------------------------------------------------------------------
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Settlement of the worker's savings fund, written into code "43", the same entry the
        ' fuel-voucher method fills. When not captured, Total = annual "54" accumulation − half
        ' the "71" total, because division binds before subtraction. For example, 10000 − 3000 / 2
        ' = 8500. Exento and Gravado are not touched here.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("43")
            '-------------------------------------------------------------------
            '--- 
            If mCONCEPTO.Capturado Then
                ' The first nonzero capture wins, and all three zero gives Total 0.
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
                '-----------------------------------------------------------------
                mCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Company savings-fund settlement for "43A". Its non-captured formula reads the same "54"
        ' annual accumulation and "71" total as the "43" settlement, so both yield the same figure
        ' when neither is captured.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            '-------------------------------------------------------------------
            '--- Captura del Concepto
            mCONCEPTO = mCONCEPTOS("43A")
            '-------------------------------------------------------------------
            '--- 
            If mCONCEPTO.Capturado Then
                ' Same Cap1, Cap2, Cap3 precedence, and all zero sets Total to 0.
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
                '-----------------------------------------------------------------
                mCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
            End If
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Combined savings-fund payout for "44Z". It must run after the "44" and "44A" refunds and
        ' after "28" is filled, because it sums their totals and then clears them.
        Dim mCONCEPTOs_ As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOs_ = mCONCEPTOS
            ' When captured, the first nonzero capture is used. If all three are zero, Total keeps
            ' its prior value because there is no Else branch.
            If mCONCEPTOs_("44Z").Capturado Then
                If mCONCEPTOs_("44Z").Cap1 <> 0 Then
                    mCONCEPTOs_("44Z").Total = mCONCEPTOs_("44Z").Cap1
                ElseIf mCONCEPTOs_("44Z").Cap2 <> 0 Then
                    mCONCEPTOs_("44Z").Total = mCONCEPTOs_("44Z").Cap2
                ElseIf mCONCEPTOs_("44Z").Cap3 <> 0 Then
                    mCONCEPTOs_("44Z").Total = mCONCEPTOs_("44Z").Cap3
                End If
            Else
                ' Uncaptured total = "44" + "44A" + "28". For example, 5000 + 5000 + 250 = 10250.
                mCONCEPTOs_("44Z").Total = mCONCEPTOs_("44").Total + mCONCEPTOs_("44A").Total + mCONCEPTOs_("28").Total
            End If

            ' Source totals are zeroed so these amounts appear only once, through "44Z". A second
            ' uncaptured call would therefore find zero sources and overwrite "44Z" with 0.
            mCONCEPTOs_("44").Total = 0
            mCONCEPTOs_("44A").Total = 0
            mCONCEPTOs_("28").Total = 0


            '-------------------------------------------------------------------
            mCONCEPTOs_("44Z").Exento = 0
            mCONCEPTOs_("44Z").Gravado = 0
            '-------------------------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
