' Computes payroll withholding tax from bracket rows stored in the database: each row supplies a
' lower limit, a fixed fee and a percentage on the excess, and the tax is (base − lower limit) ×
' percent / 100 + fixed fee. The shared functions fetch one row through
' GetTablaImpuestosSegunTabla and return either the computed amount or the row itself. The
' instance CalculoReglamento methods fetch rows through CLS_TABLAS_IMPUESTOS and store their
' results in private fields, which the read-only properties expose. A caller therefore runs one of
' those methods first and then reads ImpuestoCausado, CreditoAlSalario or ISPT. Errors are shown
' in a message box instead of being thrown.
Imports System.DateTime
Imports System.Data.SqlClient

Namespace ESPIRIT
Public Class CLS_IMPUESTOS

    ''' <summary>
    ''' Results of the last CalculoReglamento call on this instance; they start at 0 and each method
    ''' overwrites only the fields it assigns, so values from an earlier call can remain in the
    ''' others.
    ''' </summary>
    Private _ImpuestoCausado As Double = 0
    Private _SubAcreditable As Double = 0
    Private _SubNoAcreditable As Double = 0
    Private _CreditoAlSalario As Double = 0
    Private _SubsidioAlEmpleo As Double = 0
    Private _ISPT As Double = 0
    Private _ImpuestoFavor As Double = 0

    Public ReadOnly Property ImpuestoCausado() As Double
        Get
            Return Me._ImpuestoCausado
        End Get
    End Property
    Public ReadOnly Property SubcidioAcreditable() As Double
        Get
            Return Me._SubAcreditable
        End Get
    End Property
    Public ReadOnly Property SubcidioNoAcreditable() As Double
        Get
            Return Me._SubNoAcreditable
        End Get
    End Property
    Public ReadOnly Property CreditoAlSalario() As Double
        Get
            Return Me._CreditoAlSalario
        End Get
    End Property
    Public ReadOnly Property SubsidioAlEmpleo() As Double
        Get
            Return Me._SubsidioAlEmpleo
        End Get
    End Property
    Public ReadOnly Property ISPT() As Double
        Get
            Return Me._ISPT
        End Get
    End Property
    Public ReadOnly Property ImpuestoFavor() As Double
        Get
            Return Me._ImpuestoFavor
        End Get
    End Property

    ''' <summary>
    ''' Returns the tax for BaseGravable from the row of table TablaIspt fetched with tipo "I".
    ''' Example: base 5000 on a row with lower limit 4000, excedente 10 and cuota fija 200 gives
    ''' (5000 − 4000) × 0.10 + 200 = 300. If anything throws, the message box is shown and the
    ''' function returns 0.
    ''' </summary>
    Shared Function CalculoImpuestoSegunTabla(ByVal TablaIspt As String, ByVal BaseGravable As Double) As Double
        Try

            Dim mTablaImpuestoFinSem As CLS_TABLAS_IMPUESTOS = GetTablaImpuestosSegunTabla("I", TablaIspt.Trim, BaseGravable)
            Dim mImpuestoCausado As Double = (BaseGravable - mTablaImpuestoFinSem.LimiteInferior) * (mTablaImpuestoFinSem.Excedente / 100) + mTablaImpuestoFinSem.CuotaFija
            Return mImpuestoCausado

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoImpuestoSegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fetches the same tipo "I" row as CalculoImpuestoSegunTabla but returns the row itself, so
    ''' callers can read its limits and rates; on an exception it shows the message and returns
    ''' Nothing.
    ''' </summary>
    Shared Function CalculoImpuestoSegunTabla2(ByVal TablaIspt As String, ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Try

            Dim mTablaImpuestoFinSem As CLS_TABLAS_IMPUESTOS = GetTablaImpuestosSegunTabla("I", TablaIspt.Trim, BaseGravable)
            Dim mImpuestoCausado As Double = (BaseGravable - mTablaImpuestoFinSem.LimiteInferior) * (mTablaImpuestoFinSem.Excedente / 100) + mTablaImpuestoFinSem.CuotaFija
            Return mTablaImpuestoFinSem

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoImpuestoSegunTabla2 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The subsidy is the cuota fija of the row fetched with tipo "S" alone; the base only selects
    ''' the row and does not enter the amount, so any base that falls in the same row gives the same
    ''' subsidy.
    ''' </summary>
    Shared Function CalculoSubsidioSegunTabla(ByVal TablaIspt As String, ByVal BaseGravable As Double) As Double
        Try

            Dim mTablaImpuestoSubsidio As CLS_TABLAS_IMPUESTOS = GetTablaImpuestosSegunTabla("S", TablaIspt.Trim, BaseGravable)
            Dim mSubsidio As Double = mTablaImpuestoSubsidio.CuotaFija
            Return mSubsidio

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoSubsidioSegunTabla : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the tipo "S" row itself, or Nothing after showing the message if an exception
    ''' occurs.
    ''' </summary>
    Shared Function CalculoSubsidioSegunTabla2(ByVal TablaIspt As String, ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Try

            Dim mTablaImpuestoSubsidio As CLS_TABLAS_IMPUESTOS = GetTablaImpuestosSegunTabla("S", TablaIspt.Trim, BaseGravable)
            Dim mSubsidio As Double = mTablaImpuestoSubsidio.CuotaFija
            Return mTablaImpuestoSubsidio

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoSubsidioSegunTabla2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the stored procedure with the type, the trimmed table name and the base, and maps the
    ''' first returned row onto a new CLS_TABLAS_IMPUESTOS; when no row comes back, the object is
    ''' returned with none of its four values set.
    ''' </summary>
    Shared Function GetTablaImpuestosSegunTabla(ByVal Tipo As String, ByVal TablaIspt As String, ByVal BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim mCxn As SqlConnection
        Dim mCmd As SqlCommand
        Dim mDa As SqlDataAdapter
        Dim mDt As New DataTable
        Dim mDr As DataRow
        Dim mTablaImpuestos As New CLS_TABLAS_IMPUESTOS
        Try

            mCxn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            mCxn.Open()

            mCmd = New SqlCommand
            mCmd.Connection = mCxn
            mCmd.CommandTimeout = 30000
            mCmd.CommandType = CommandType.StoredProcedure
            mCmd.CommandText = "sp_CLS_IMPUESTOS_GetCalculoImpuestos_"
            mCmd.Parameters.Add("@tipo", Tipo.Trim)
            mCmd.Parameters.Add("@tabla", TablaIspt.Trim)
            mCmd.Parameters.Add("@base_gravable", BaseGravable)

            mDa = New SqlDataAdapter(mCmd)
            mDa.Fill(mDt)

            If mDt.Rows.Count > 0 Then
                mDr = mDt.Rows(0)
                ' A database NULL in any of the four columns becomes 0, so a NULL excedente yields
                ' a tax equal to the cuota fija alone.
                mTablaImpuestos.LimiteInferior = IIf(Not IsDBNull(mDr.Item("limite_inferior")), mDr.Item("limite_inferior"), 0)
                mTablaImpuestos.LimiteSuperior = IIf(Not IsDBNull(mDr.Item("limite_superior")), mDr.Item("limite_superior"), 0)
                mTablaImpuestos.CuotaFija = IIf(Not IsDBNull(mDr.Item("cuota_fija")), mDr.Item("cuota_fija"), 0)
                mTablaImpuestos.Excedente = IIf(Not IsDBNull(mDr.Item("excedente")), mDr.Item("excedente"), 0)
            End If

            Return mTablaImpuestos

        Catch ex As Exception
            ' On failure the message box is shown and the function returns Nothing, so the shared
            ' callers above then fail on the missing row and show their own message as well.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestosSegunTabla : " & ex.Message)
        Finally
            ' The Finally block runs after the return value is taken and closes and disposes the
            ' connection, command, table and adapter on success and on failure; the null checks
            ' cover a failure that happens before those objects were created.
            If mCxn IsNot Nothing Then mCxn.Close()
            If mCmd IsNot Nothing Then mCmd.Dispose()
            mDt.Dispose()
            If mDa IsNot Nothing Then mDa.Dispose()
            If mCxn IsNot Nothing Then mCxn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax from the row returned by GetTablaImpuestos113, sets the salary credit to
    ''' the cuota fija of the GetTablaImpuestos115 row, and sets ISPT to tax minus credit;
    ''' _SubNoAcreditable is left as it was.
    ''' </summary>
    Function CalculoReglamento113_(ByVal BaseGravable As Double) As Double
        Try
            Dim mTablaImpuestosReg113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim mTablaImpuestosReg115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)
            Me._ImpuestoCausado = (BaseGravable - mTablaImpuestosReg113.LimiteInferior) * (mTablaImpuestosReg113.Excedente / 100) + mTablaImpuestosReg113.CuotaFija
            Me._SubAcreditable = 0
            Me._CreditoAlSalario = mTablaImpuestosReg115.CuotaFija
            ' ISPT is not floored at zero: with a tax of 300 and a credit of 400 it becomes −100.
            Me._ISPT = Me._ImpuestoCausado - Me._CreditoAlSalario
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento113_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets only the tax and ISPT, with no credit subtracted, so ISPT equals ImpuestoCausado and
    ''' the credit and subsidy fields keep the values from earlier calls.
    ''' </summary>
    Function CalculoReglamento113SinSubsEmp_(ByVal BaseGravable As Double) As Double
        Try
            Dim mTablaImpuestosReg113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim mTablaImpuestosReg115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)
            Me._ImpuestoCausado = (BaseGravable - mTablaImpuestosReg113.LimiteInferior) * (mTablaImpuestosReg113.Excedente / 100) + mTablaImpuestosReg113.CuotaFija
            Me._ISPT = Me._ImpuestoCausado
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento113SinSubsEmp_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the same tax as CalculoReglamento113_, but forces both the subsidy and the credit
    ''' to 0, so ISPT ends equal to ImpuestoCausado while the credit field is explicitly cleared.
    ''' </summary>
    Function CalculoReglamento113_ESPECIAL_(ByVal BaseGravable As Double) As Double
        Try
            Dim mTablaImpuestosReg113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim mTablaImpuestosReg115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)
            Me._ImpuestoCausado = (BaseGravable - mTablaImpuestosReg113.LimiteInferior) * (mTablaImpuestosReg113.Excedente / 100) + mTablaImpuestosReg113.CuotaFija
            Me._SubAcreditable = 0
            Me._CreditoAlSalario = 0
            Me._ISPT = Me._ImpuestoCausado - Me._SubAcreditable - Me._CreditoAlSalario
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento113_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like CalculoReglamento113_, but it also resets _SubNoAcreditable to 0, so afterwards every
    ''' field except _SubsidioAlEmpleo and _ImpuestoFavor reflects this base.
    ''' </summary>
    Function CalculoReglamento113(ByVal BaseGravable As Double) As Double
        Try
            Dim mTablaImpuestosReg113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
            Dim mTablaImpuestosReg114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravable)
            Dim mTablaImpuestosReg115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)

            Me._ImpuestoCausado = (BaseGravable - mTablaImpuestosReg113.LimiteInferior) * (mTablaImpuestosReg113.Excedente / 100) + mTablaImpuestosReg113.CuotaFija
            Me._SubAcreditable = 0
            Me._SubNoAcreditable = 0
            Me._CreditoAlSalario = mTablaImpuestosReg115.CuotaFija
            Me._ISPT = Me._ImpuestoCausado - Me._CreditoAlSalario

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento113 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the table keyed "177" for the tax and the cuota fija of table "115a" for the credit;
    ''' ISPT is their difference, and both subsidy fields are reset to 0.
    ''' </summary>
    Function CalculoReglamento141(ByVal BaseGravable As Double) As Double
        Try
            Dim mTablaImpuestosRegGral As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("177", BaseGravable)
            Dim mTablaImpuestosRegSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("114a", BaseGravable)
            Dim mTablaImpuestosRegCRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("115a", BaseGravable)

            Me._ImpuestoCausado = (BaseGravable - mTablaImpuestosRegGral.LimiteInferior) * (mTablaImpuestosRegGral.Excedente / 100) + mTablaImpuestosRegGral.CuotaFija
            Me._SubAcreditable = 0
            Me._SubNoAcreditable = 0
            Me._CreditoAlSalario = mTablaImpuestosRegCRED.CuotaFija
            Me._ISPT = Me._ImpuestoCausado - Me._CreditoAlSalario

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento141 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the tax, credit and ISPT the same way as CalculoReglamento141, from the "177" and
    ''' "115a" rows for the given base.
    ''' </summary>
    Function CalculoReglamento141AplicaCRED(ByVal BaseGravable As Double, ByVal AplicaCred As String, ByVal ImporteCRED As Double) As Double
        Try
            Dim mTablaImpuestosRegGral As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("177", BaseGravable)
            Dim mTablaImpuestosRegSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("114a", BaseGravable)
            Dim mTablaImpuestosRegCRED As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos("115a", BaseGravable)

            Me._ImpuestoCausado = (BaseGravable - mTablaImpuestosRegGral.LimiteInferior) * (mTablaImpuestosRegGral.Excedente / 100) + mTablaImpuestosRegGral.CuotaFija
            Me._SubAcreditable = 0
            Me._SubNoAcreditable = 0
            Me._CreditoAlSalario = mTablaImpuestosRegCRED.CuotaFija
            Me._ISPT = Me._ImpuestoCausado - Me._CreditoAlSalario

        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.CalculoReglamento141 : " & ex.Message)
        End Try
    End Function
End Class
End Namespace
