' Looks up rows through named stored procedures and copies the four numeric columns of the first
' row into a CLS_TABLAS_IMPUESTOS instance. Every lookup follows the same path: build a Hashtable
' of parameters, call SqlHelper.GetTableFromStoredProcedure with the system connection string, map
' DBNull to 0, and dispose the table in Finally. Callers can get three results: a filled object,
' an all-zero object when no row comes back, or Nothing after an error has been shown in a
' MessageBox. The methods share no state and can be called in any order.
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA
Namespace DataLayer
''' <summary>
''' Plain holder for one result row. Its Shared functions act as factories that create and fill a
''' new instance on each call.
''' </summary>
Public Class CLS_TABLAS_IMPUESTOS
    ''' <summary>
    ''' All four fields start at 0, so a fresh instance is the same as a lookup that found no row or
    ''' only DBNull values.
    ''' </summary>
    Private _limite_inferior As Double = 0
    Private _limite_superior As Double = 0
    Private _cuota_fija As Double = 0
    Private _excedente As Double = 0

    ''' <summary>
    ''' The properties only wrap their fields. The factory methods fill them through these setters
    ''' from values typed as Object, so the conversion to Double happens at the assignment.
    ''' </summary>
    Public Property LimiteInferior() As Double
        Get
            Return _limite_inferior
        End Get
        Set(ByVal value As Double)
            _limite_inferior = value
        End Set
    End Property

    Public Property LimiteSuperior() As Double
        Get
            Return _limite_superior
        End Get
        Set(ByVal value As Double)
            _limite_superior = value
        End Set
    End Property

    Public Property CuotaFija() As Double
        Get
            Return _cuota_fija
        End Get
        Set(ByVal value As Double)
            _cuota_fija = value
        End Set
    End Property
    Public Property Excedente() As Double
        Get
            Return _excedente
        End Get
        Set(ByVal value As Double)
            _excedente = value
        End Set
    End Property
    Public Shared Function GetTablaImpuestos113(BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            ' Parameter names in the Hashtable must match the procedure's parameter names,
            ' including the @ prefix.
            Dim ht As New Hashtable
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos113_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            ' With zero rows this block is skipped and li_table is still returned with every
            ' property at 0.
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                ' IIf evaluates both branches before choosing one. Here both branches only read
                ' the same column, so that is harmless. For example, limite_inferior = 1000.5
                ' gives 1000.5, and a DBNull gives 0. A missing column throws and goes to the
                ' Catch.
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            ' The Finally disposes li_dt after this Return. That does not affect the result,
            ' because its values have already been copied into Double fields.
            Return li_table
        Catch ex As Exception
            ' After the message, execution leaves the Try without reaching a Return, so the
            ' function returns Nothing. Callers that dereference the result without checking will
            ' fail here, and not on the empty-row path.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos113 : " & ex.Message)
        Finally
            ' Runs on success, on the empty-row path and after the error message alike.
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetTablaImpuestos113, only with a different procedure name.
    ''' </summary>
    Public Shared Function GetTablaImpuestos113Q(BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            Dim ht As New Hashtable
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos113Q_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            Return li_table
        Catch ex As Exception
            ' This label reads GetTablaImpuestos113, not 113Q, so the dialog text alone does not
            ' tell the two methods apart.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos113 : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetTablaImpuestos113, only with a different procedure name.
    ''' </summary>
    Public Shared Function GetTablaImpuestos114(BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            Dim ht As New Hashtable
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos114_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            Return li_table
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos114 : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetTablaImpuestos114, only with a different procedure name.
    ''' </summary>
    Public Shared Function GetTablaImpuestos114Q(BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            Dim ht As New Hashtable
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos114Q_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            Return li_table
        Catch ex As Exception
            ' This label matches the one in GetTablaImpuestos114, so the dialog text cannot tell
            ' which of the two failed.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos114 : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetTablaImpuestos113, only with a different procedure name.
    ''' </summary>
    Public Shared Function GetTablaImpuestos115(BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            Dim ht As New Hashtable
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos115_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            Return li_table
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos115 : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns a single value, not a CLS_TABLAS_IMPUESTOS. The procedure takes no parameters, so
    ''' Nothing is passed in place of the Hashtable.
    ''' </summary>
    Public Shared Function GetTopeCRED() As Double
        Dim li_dt As New DataTable
        Dim li_dr As DataRow

        Try
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTopeCRED_", Nothing, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            ' If no rows come back, control falls past End Try with no Return, so the function
            ' yields the Double default of 0.
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                ' TOPE is DBNull-checked the same way as the table columns. So 0 can mean a stored
                ' zero, a null, no row, or an error (after the message), and callers cannot tell
                ' these apart from the result.
                Return IIf(Not IsDBNull(li_dr("TOPE")), li_dr("TOPE"), 0)
            End If
        Catch ex As Exception
            ' Like the no-row path, this path ends without a Return and yields 0.
            MessageBox.Show("CLS_IMPUESTOS.GetTopeCRED : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as GetTablaImpuestos113, only with a different procedure name.
    ''' </summary>
    Public Shared Function GetTablaImpuestos115Q(BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            Dim ht As New Hashtable
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos115Q_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            Return li_table
        Catch ex As Exception
            ' This label matches the one in GetTablaImpuestos115 and GetTablaImpuestos115DIN's
            ' procedure, so it does not identify the Q variant.
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos115 : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' The general form of the lookups: the caller picks the table by ClaveTabla instead of by
    ''' method name. The mapping, the empty-row zeros and the Nothing-on-error result are all the
    ''' same as in the fixed-name methods.
    ''' </summary>
    Public Shared Function GetTablaImpuestos(ClaveTabla As String, BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            Dim ht As New Hashtable
            ' Both parameters go in the same Hashtable. Their order does not matter to a
            ' Hashtable, so only the names must match the procedure.
            ht.Add("@CLAVE_TABLA", ClaveTabla)
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            Return li_table
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Calls the same procedure as GetTablaImpuestos113 with the same parameter, so its result is
    ''' the same. It differs only in the label of the error message.
    ''' </summary>
    Public Shared Function GetTablaImpuestos113DIN(BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            Dim ht As New Hashtable
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos113_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            Return li_table
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos113DIN : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Calls the same procedure as GetTablaImpuestos115 with the same parameter. Only the error
    ''' label differs, and unlike GetTablaImpuestos115Q this label names the method itself.
    ''' </summary>
    Public Shared Function GetTablaImpuestos115DIN(BaseGravable As Double) As CLS_TABLAS_IMPUESTOS
        Dim li_dt As New DataTable
        Dim li_dr As DataRow
        Dim li_table As New CLS_TABLAS_IMPUESTOS
        Try
            Dim ht As New Hashtable
            ht.Add("@base_gravable", BaseGravable)
            li_dt = SqlHelper.GetTableFromStoredProcedure("sp_CLS_IMPUESTOS_GetTablaImpuestos115_", ht, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            If li_dt.Rows.Count > 0 Then
                li_dr = li_dt.Rows(0)
                li_table.LimiteInferior = IIf(Not IsDBNull(li_dr("limite_inferior")), li_dr("limite_inferior"), 0)
                li_table.LimiteSuperior = IIf(Not IsDBNull(li_dr("limite_superior")), li_dr("limite_superior"), 0)
                li_table.CuotaFija = IIf(Not IsDBNull(li_dr("cuota_fija")), li_dr("cuota_fija"), 0)
                li_table.Excedente = IIf(Not IsDBNull(li_dr("excedente")), li_dr("excedente"), 0)
            End If
            Return li_table
        Catch ex As Exception
            MessageBox.Show("CLS_IMPUESTOS.GetTablaImpuestos115DIN : " & ex.Message)
        Finally
            li_dt.Dispose()
        End Try
    End Function
End Class
End Namespace
