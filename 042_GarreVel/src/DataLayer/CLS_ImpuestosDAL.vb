' Computes tax amounts for a taxable base from bracket tables. One group asks a stored procedure,
' through GetTablaImpuestosSegunTabla, for the tax ('I') or subsidy ('S') bracket that matches the
' base, then returns either an amount or the bracket itself. The CalculoReglamento* methods fetch
' their brackets through CLS_TABLAS_IMPUESTOS and apply the same marginal formula. They leave
' their results only in private fields read through the read-only properties, so a caller must run
' one of them before reading ImpuestoCausado, CreditoAlSalario or ISPT on the same instance. Each
' catch shows a MessageBox, and only CalculoImpuestoSegunTabla rethrows.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Windows.Forms
Namespace DataLayer
Public Class CLS_ImpuestosDAL

#Region "Calculo Impuestos"


    ''' <summary>
    ''' These fields hold the results of the most recent CalculoReglamento* call. Each variant
    ''' overwrites only the fields it assigns, so anything it leaves alone still carries the
    ''' previous call's value.
    ''' </summary>
    Private _ImpuestoCausado As Double = 0
    Private _SubAcreditable As Double = 0
    Private _SubNoAcreditable As Double = 0
    Private _CreditoAlSalario As Double = 0
    Private _SubsidioAlEmpleo As Double = 0
    Private _ISPT As Double = 0
    Private _ImpuestoFavor As Double = 0

    Public ReadOnly Property ImpuestoCausado As Double
        Get
            Return _ImpuestoCausado
        End Get
    End Property
    Public ReadOnly Property SubcidioAcreditable As Double
        Get
            Return _SubAcreditable
        End Get
    End Property
    Public ReadOnly Property SubcidioNoAcreditable As Double
        Get
            Return _SubNoAcreditable
        End Get
    End Property
    Public ReadOnly Property CreditoAlSalario As Double
        Get

            Return _CreditoAlSalario
        End Get
    End Property
    Public ReadOnly Property SubsidioAlEmpleo As Double
        Get

            Return _SubsidioAlEmpleo
        End Get
    End Property
    ''' <summary>
    ''' For most variants this is ImpuestoCausado minus CreditoAlSalario, so it turns negative when
    ''' the credit exceeds the tax.
    ''' </summary>
    Public ReadOnly Property ISPT As Double
        Get

            Return _ISPT
        End Get
    End Property
    Public ReadOnly Property ImpuestoFavor As Double
        Get

            Return _ImpuestoFavor
        End Get
    End Property

    ''' <summary>
    ''' The tax is the marginal part above the bracket's lower limit plus the bracket's fixed fee.
    ''' For example, base 10000, limit 8000, excedente 10.88 and cuota fija 500 give 2000 × 0.1088 +
    ''' 500 = 717.6.
    ''' </summary>
    Function CalculoImpuestoSegunTabla(TablaIspt As String, BaseGravable As Double) As Double
        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = GetTablaImpuestosSegunTabla("I", TablaIspt.Trim, BaseGravable)

            Dim limite_inferior As Double = tabla_impuestos.LimiteInferior
            ' Excedente is held as a percentage, so 10.88 becomes the rate 0.1088.
            Dim excedente As Double = tabla_impuestos.Excedente / 100
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija
            Dim impuesto As Double = (BaseGravable - limite_inferior) * excedente + cuota_fija
            Return impuesto
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoImpuestoSegunTabla : " & ex.Message)
            ' Rethrows after the dialog so the caller sees the failure; a failed lookup surfaces
            ' here as an error on the first property read.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks up the same 'I' bracket but hands back the bracket row itself, so the caller can see
    ''' the limits; on failure it shows the dialog and returns Nothing.
    ''' </summary>
    Function CalculoImpuestoSegunTabla2(TablaIspt As String, BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = GetTablaImpuestosSegunTabla("I", TablaIspt.Trim, BaseGravable)

            Dim limite_inferior As Double = tabla_impuestos.LimiteInferior
            Dim excedente As Double = tabla_impuestos.Excedente / 100
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija
            Return tabla_impuestos

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoImpuestoSegunTabla2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The subsidy is the cuota fija of the matching 'S' bracket, with no marginal part; on failure
    ''' the dialog is shown and 0 is returned.
    ''' </summary>
    Function CalculoSubsidioSegunTabla(TablaIspt As String, BaseGravable As Double) As Double
        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = GetTablaImpuestosSegunTabla("S", TablaIspt.Trim, BaseGravable)
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija

            Return cuota_fija
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoSubsidioSegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the matching 'S' bracket row instead of its amount, and returns Nothing after the
    ''' dialog on failure.
    ''' </summary>
    Function CalculoSubsidioSegunTabla2(TablaIspt As String, BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = GetTablaImpuestosSegunTabla("S", TablaIspt.Trim, BaseGravable)
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija

            Return tabla_impuestos
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoSubsidioSegunTabla2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Asks the stored procedure for the bracket matching the type ('I' or 'S'), the trimmed table
    ''' name and the base; only the first returned row is read.
    ''' </summary>
    Function GetTablaImpuestosSegunTabla(Tipo As String, TablaIspt As String, BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim dt As New DataTable
        Dim impuestos_dr As DataRow
        Dim tabla_impuestos As New CLS_TABLAS_IMPUESTOS
        Try
            Dim params As New Hashtable
            params.Add("@tipo", Tipo.Trim)
            params.Add("@tabla", TablaIspt.Trim)
            params.Add("@base_gravable", BaseGravable)

            dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetCalculoImpuestos_", params, CONFIG.SystemConnectionString, 9999)
            ' When no row matches, the new CLS_TABLAS_IMPUESTOS is returned with no property
            ' assigned, so callers compute from whatever defaults that class has.
            If dt.Rows.Count > 0 Then
                impuestos_dr = dt.Rows(0)
                ' A NULL column becomes 0, so a NULL excedente reduces the tax to the cuota fija
                ' alone.
                tabla_impuestos.LimiteInferior = IIf(Not IsDBNull(impuestos_dr("limite_inferior")), impuestos_dr("limite_inferior"), 0)
                tabla_impuestos.LimiteSuperior = IIf(Not IsDBNull(impuestos_dr("limite_superior")), impuestos_dr("limite_superior"), 0)
                tabla_impuestos.CuotaFija = IIf(Not IsDBNull(impuestos_dr("cuota_fija")), impuestos_dr("cuota_fija"), 0)
                tabla_impuestos.Excedente = IIf(Not IsDBNull(impuestos_dr("excedente")), impuestos_dr("excedente"), 0)
            End If
            Return tabla_impuestos
        Catch ex As Exception
            ' After the dialog, execution leaves the function without a Return, so it yields
            ' Nothing. Callers then fail on their first property read and report through their own
            ' handlers.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestosSegunTabla : " & ex.Message)
        Finally
            ' This runs on success as well, disposing the DataTable only after the bracket values
            ' have been copied into the returned object.
            dt.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Takes the tax from the 113 bracket and the credit from the 115 bracket's cuota fija, then
    ''' sets ISPT to their difference. _SubNoAcreditable is not reset, so it keeps its earlier
    ''' value.
    ''' </summary>
    Function CalculoReglamento113_(BaseGravable As Double) As Double
        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim tabla_impuestos_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)

            Dim limite_inferior As Double = tabla_impuestos.LimiteInferior
            Dim excedente As Double = tabla_impuestos.Excedente / 100
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija
            Dim impuesto As Double = (BaseGravable - limite_inferior) * excedente + cuota_fija

            Dim cre_salario As Double = tabla_impuestos_115.CuotaFija

            Dim sub_acreditable As Double = 0
            Dim sub_noacred As Double = 0

            _ImpuestoCausado = impuesto
            _SubAcreditable = 0
            _CreditoAlSalario = cre_salario
            _ISPT = _ImpuestoCausado - _CreditoAlSalario
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento113_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the same tax as CalculoReglamento113_ but subtracts no credit, so ISPT equals
    ''' ImpuestoCausado. The credit and subsidy fields stay as the previous call left them, so read
    ''' only these two afterwards.
    ''' </summary>
    Function CalculoReglamento113SinSubsEmp_(BaseGravable As Double) As Double
        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim tabla_impuestos_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)

            Dim limite_inferior As Double = tabla_impuestos.LimiteInferior
            Dim excedente As Double = tabla_impuestos.Excedente / 100
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija
            Dim impuesto As Double = (BaseGravable - limite_inferior) * excedente + cuota_fija


            _ImpuestoCausado = impuesto
            _ISPT = _ImpuestoCausado
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento113SinSubsEmp_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Forces the credit to zero, so ISPT equals ImpuestoCausado. Unlike the SinSubsEmp_ variant,
    ''' it also resets _SubAcreditable and _CreditoAlSalario, while _SubNoAcreditable is left
    ''' untouched.
    ''' </summary>
    Function CalculoReglamento113_ESPECIAL_(BaseGravable As Double) As Double
        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim tabla_impuestos_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)

            Dim limite_inferior As Double = tabla_impuestos.LimiteInferior
            Dim excedente As Double = tabla_impuestos.Excedente / 100
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija
            Dim impuesto As Double = (BaseGravable - limite_inferior) * excedente + cuota_fija

            Dim cre_salario As Double = 0

            Dim sub_acreditable As Double = 0
            Dim sub_noacred As Double = 0

            _ImpuestoCausado = impuesto
            _SubAcreditable = 0
            _CreditoAlSalario = 0
            _ISPT = _ImpuestoCausado - _SubAcreditable - _CreditoAlSalario
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento113_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets both subsidy fields before storing the results, so no earlier call leaks through. For
    ''' example, base 5000, limit 4000, rate 6.4 and fee 200 give a tax of 264; a credit of 300 then
    ''' makes ISPT −36.
    ''' </summary>
    Function CalculoReglamento113(BaseGravable As Double) As Double

        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim tabla_subsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravable)
            Dim tabla_impuestos_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)

            Dim limite_inferior As Double = tabla_impuestos.LimiteInferior
            Dim excedente As Double = tabla_impuestos.Excedente / 100
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija
            Dim impuesto As Double = (BaseGravable - limite_inferior) * excedente + cuota_fija

            Dim cre_salario As Double = tabla_impuestos_115.CuotaFija

            Dim sub_acreditable As Double = 0
            Dim sub_noacred As Double = 0

            _ImpuestoCausado = impuesto
            _SubAcreditable = 0
            _SubNoAcreditable = 0
            _CreditoAlSalario = cre_salario
            _ISPT = _ImpuestoCausado - _CreditoAlSalario

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento113 : " & ex.Message)
        End Try
    End Function

    Function CalculoReglamento141(BaseGravable As Double) As Double

        Try
            ' Names its tables by string, '177' for the tax brackets and '115a' for the credit,
            ' rather than using the 113/115 lookups. Apart from that, the arithmetic and field
            ' updates match CalculoReglamento113.
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("177", BaseGravable)
            Dim tabla_subsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("114a", BaseGravable)
            Dim tabla_impuestos_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("115a", BaseGravable)

            Dim limite_inferior As Double = tabla_impuestos.LimiteInferior
            Dim excedente As Double = tabla_impuestos.Excedente / 100
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija
            Dim impuesto As Double = (BaseGravable - limite_inferior) * excedente + cuota_fija

            Dim cre_salario As Double = tabla_impuestos_115.CuotaFija

            Dim sub_acreditable As Double = 0
            Dim sub_noacred As Double = 0

            _ImpuestoCausado = impuesto
            _SubAcreditable = 0
            _SubNoAcreditable = 0
            _CreditoAlSalario = cre_salario
            _ISPT = _ImpuestoCausado - _CreditoAlSalario

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento141 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the fields from the base exactly as CalculoReglamento141 does. CLS_ImpuestosBAL calls
    ''' this method and then reads ISPT from the same instance.
    ''' </summary>
    Function CalculoReglamento141AplicaCRED(BaseGravable As Double, AplicaCred As String, ImporteCRED As Double) As Double

        Try
            Dim tabla_impuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("177", BaseGravable)
            Dim tabla_subsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("114a", BaseGravable)
            Dim tabla_impuestos_115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("115a", BaseGravable)

            Dim limite_inferior As Double = tabla_impuestos.LimiteInferior
            Dim excedente As Double = tabla_impuestos.Excedente / 100
            Dim cuota_fija As Double = tabla_impuestos.CuotaFija
            Dim impuesto As Double = (BaseGravable - limite_inferior) * excedente + cuota_fija

            Dim cre_salario As Double = tabla_impuestos_115.CuotaFija

            Dim sub_acreditable As Double = 0
            Dim sub_noacred As Double = 0

            _ImpuestoCausado = impuesto
            _SubAcreditable = 0
            _SubNoAcreditable = 0
            _CreditoAlSalario = cre_salario
            _ISPT = _ImpuestoCausado - _CreditoAlSalario

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento141 : " & ex.Message)
        End Try
    End Function
#End Region
End Class
End Namespace
