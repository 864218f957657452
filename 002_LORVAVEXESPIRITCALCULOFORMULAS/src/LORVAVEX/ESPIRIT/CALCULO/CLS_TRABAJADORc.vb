' Builds the worker objects that payroll and severance calculations run on, and hosts the
' data-access helpers they use. GetTrabajadoresToCalculo walks gdtTRABAJADORES and calls
' GetTrabajadorToCalculo for each row. That method copies master data, pulls nomina, Infonavit,
' extras and previous-period values from other global tables, then derives days worked from A, R
' and B movements, absences and incapacities through CalcDiasTrabajados or
' CalcDiasUltimoMovimiento. GetTrabajadorToFiniquito runs a similar derivation on a worker the
' caller already filled. The global tables, gPARAMS02 and the gCONFIG connection strings are
' shared state that must be loaded first, and most failures end in a message box and a default
' return.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
''' <summary>
''' Worker record for the payroll run. It adds previous-period, salary-move and previous-concept
''' fields to CLS_TRABAJADOR and holds the shared loaders and day calculators that fill them.
''' </summary>
Public NotInheritable Class CLS_TRABAJADORc : Inherits CLS_TRABAJADOR

    ' Tipo de crédito INFONAVIT (TipoCredito) con el nombre que usan algunas fórmulas: 1 y 4 son porcentaje
    ' del salario, 2 cuota fija y 3 veces el salario mínimo, como las fórmulas que lo comparan con literales.
    Public Enum eTIPO_CREDITO_INFONAVIT
        ''' <summary>
        ''' GetTrabajadorToCalculo tests TipoCredito against the literals 1 to 4, so any of these
        ''' four values switches Infonavit on; the 0 that a null tipocreditoinfo produces matches
        ''' none of them.
        ''' </summary>
        SOLO_UMA = 1
        FIJO = 2
        SUBSIDIO = 3
        UMA = 4
    End Enum
    ''' <summary>
    ''' Holds the previous-period "total" for this worker as found in gdtPERcNOMINaANTERIOR. Both
    ''' loaders reset it to 0 when the worker has no row there.
    ''' </summary>
    Private _PERC_periodo_ant As Double
    ''' <summary>
    ''' Only assigned when the worker has a row in gdtPERcNOMINaANTERIOR, so it keeps its previous
    ''' value, Nothing on a fresh object, when there is none.
    ''' </summary>
    Private _clave_periodo_ant As String
    ''' <summary>
    ''' Start and end of the previous period. They come from the first row of gdtPERcNOMINaANTERIOR,
    ''' which is shared by every worker, or from a fallback when that table is empty.
    ''' </summary>
    Private _fecha_inicial_periodo_ant As Date
    Private _fecha_final_periodo_ant As Date
    ''' <summary>
    ''' Inclusive count of days from a salary move to the end of the period, written by
    ''' MovimientoEnPeriodoActual. Example: a move on the 10th with a period ending on the 15th
    ''' gives 6.
    ''' </summary>
    Private _dias_movimiento As Integer
    ''' <summary>
    ''' Daily, integrated and variable salary taken from the movement row that
    ''' MovimientoEnPeriodoActual picks as the state before the move. They are compared with the
    ''' current SueldoDiario and SueldoIntegrado.
    ''' </summary>
    Private _salario_anterior As Double
    Private _integrado_anterior As Double
    Private _variable_anterior As Double
    ''' <summary>
    ''' Date of the salary move found inside the period, set only when MovimientoEnPeriodoActual
    ''' finds one.
    ''' </summary>
    Private _fecha_modificacion As Date
    ''' <summary>
    ''' Filled by GetDatosAnterioresCalculo2 from gdtDATOsANTERIORES2, under the concepts SUPE,
    ''' DAUS, DINC and DICG. They keep their previous value when the worker has no row for that
    ''' concept.
    ''' </summary>
    Private _SUPE_anterior As Double
    Private _DAUS_anterior As Double
    Private _DINC_anterior As Double
    Private _DICG_anterior As Double
    ' PERIODO CORRECTO ANTERIOR
    Private _SUPE_anterior2 As Double
    ''' <summary>
    ''' The ...anterior2 group is filled by GetDatosAnterioresCalculo from gdtDATOsANTERIORES. The
    ''' pairing of table and property names is crossed, so keep it in mind when changing either
    ''' loader.
    ''' </summary>
    Private _DAUS_anterior2 As Double
    Private _DINC_anterior2 As Double
    Private _DICG_anterior2 As Double

    Public Property PercPeriodoAnt As Double
        Get
            Return _PERC_periodo_ant
        End Get
        Set(value As Double)
            Me._PERC_periodo_ant = value
        End Set
    End Property

    Public Property ClavePeriodoAnt As String
        Get
            Return _clave_periodo_ant
        End Get
        Set(value As String)
            Me._clave_periodo_ant = value
        End Set
    End Property

    Public Property FechaInicialPeriodoAnt As Date
        Get
            Return _fecha_inicial_periodo_ant
        End Get
        Set(value As Date)
            Me._fecha_inicial_periodo_ant = value
        End Set
    End Property

    Public Property FechaFinalPeriodoAnt As Date
        Get
            Return _fecha_final_periodo_ant
        End Get
        Set(value As Date)
            Me._fecha_final_periodo_ant = value
        End Set
    End Property

    ''' <summary>
    ''' Meaningful only after MovimientoEnPeriodoActual has found a move strictly after the period
    ''' start and on or before its end; otherwise the last value written stays.
    ''' </summary>
    Public Property DiasMovimiento As Integer
        Get
            Return _dias_movimiento
        End Get
        Set(value As Integer)
            Me._dias_movimiento = value
        End Set
    End Property

    ''' <summary>
    ''' Salary snapshot from before the move, read by callers after MovimientoEnPeriodoActual
    ''' returns True.
    ''' </summary>
    Public Property SalarioAnterior As Double
        Get
            Return _salario_anterior
        End Get
        Set(value As Double)
            Me._salario_anterior = value
        End Set
    End Property

    Public Property SalarioIntegradoAnterior As Double
        Get
            Return _integrado_anterior
        End Get
        Set(value As Double)
            Me._integrado_anterior = value
        End Set
    End Property

    Public Property SalarioVariableAnterior As Double
        Get
            Return _variable_anterior
        End Get
        Set(value As Double)
            Me._variable_anterior = value
        End Set
    End Property
    ''' <summary>
    ''' Date of the move detected by MovimientoEnPeriodoActual, left untouched when no move falls
    ''' inside the period.
    ''' </summary>
    Public Property FechaModificacion As Date
        Get
            Return _fecha_modificacion
        End Get
        Set(value As Date)
            Me._fecha_modificacion = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the SUPE value of the previous-period set that GetDatosAnterioresCalculo2 loads.
    ''' </summary>
    Public Property SUPE_anterior As Double
        Get
            Return _SUPE_anterior
        End Get
        Set(value As Double)
            Me._SUPE_anterior = value
        End Set
    End Property
    ''' <summary>
    ''' Zeroed by the constructor and overwritten only when gdtDATOsANTERIORES2 has a DAUS row for
    ''' the worker.
    ''' </summary>
    Public Property DAUS_anterior As Double
        Get
            Return _DAUS_anterior
        End Get
        Set(value As Double)
            Me._DAUS_anterior = value
        End Set
    End Property
    Public Property DINC_anterior As Double
        Get
            Return _DINC_anterior
        End Get
        Set(value As Double)
            Me._DINC_anterior = value
        End Set
    End Property
    Public Property DICG_anterior As Double
        Get
            Return _DICG_anterior
        End Get
        Set(value As Double)
            Me._DICG_anterior = value
        End Set
    End Property

    ' PERIODO CORRECTO ANTERIOR
    Public Property SUPE_anterior2 As Double
        Get
            Return _SUPE_anterior2
        End Get
        Set(value As Double)
            Me._SUPE_anterior2 = value
        End Set
    End Property
    ''' <summary>
    ''' Loaded by GetDatosAnterioresCalculo from the DAUS row of gdtDATOsANTERIORES; it stays at 0
    ''' when that table has no such row.
    ''' </summary>
    Public Property DAUS_anterior2 As Double
        Get
            Return _DAUS_anterior2
        End Get
        Set(value As Double)
            Me._DAUS_anterior2 = value
        End Set
    End Property
    Public Property DINC_anterior2 As Double
        Get
            Return _DINC_anterior2
        End Get
        Set(value As Double)
            Me._DINC_anterior2 = value
        End Set
    End Property
    Public Property DICG_anterior2 As Double
        Get
            Return _DICG_anterior2
        End Get
        Set(value As Double)
            Me._DICG_anterior2 = value
        End Set
    End Property

    ''' <summary>
    ''' The previous-period loaders assign a concept only when they find its row. Zeroing here
    ''' guarantees 0, not a leftover value, for concepts a worker never had.
    ''' </summary>
    Public Sub New()
        ISR_anterior = 0
        PGR1_anterior = 0
        DVIG_anterior = 0
        DIAS_anterior = 0
        DPEND_anterior = 0
        DAUS_anterior = 0
        DINC_anterior = 0
        IMP1_anterior = 0
        SUBS_anterior = 0
        SUBN_anterior = 0
        AJUSTE_anterior = 0
        CRED_anterior = 0
    End Sub

    ''' <summary>
    ''' Runs a text query against the BOOK connection with the given parameters and returns the
    ''' filled table. It has no Catch, so any SQL error reaches the caller's own handler.
    ''' </summary>
    Private Shared Function ConsultaBook(ByVal CadSql As String, ByVal ParamArray Parametros() As SqlParameter) As DataTable
        Dim dt As DataTable = New DataTable
        ' The stored-procedure helpers below use CONN_STRING_SIST, while every ad hoc query in
        ' this class goes through this BOOK connection.
        Using cn As New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            Using cmd As New SqlCommand(CadSql, cn)
                ' A SqlParameter can belong to only one collection, so callers build new parameter
                ' objects for each call instead of reusing them.
                cmd.Parameters.AddRange(Parametros)
                Using da As New SqlDataAdapter(cmd)
                    ' SqlDataAdapter.Fill opens and closes the connection itself when it finds it
                    ' closed, so no explicit Open is needed here.
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Reads one worker's special factor for a nomina through a stored procedure. Tipo picks the
    ''' column: "T" gives FA_TRA, "E" gives FA_EMP and "S" gives SUMA. Any other Tipo, no row or a
    ''' null cell yields 0.
    ''' </summary>
    Public Shared Function GetFAEspecial(ByVal CveTra As String, ByVal CveNom As String, ByVal Tipo As String) As Double
        Dim objConnection As SqlConnection
        Dim objCommand As SqlCommand
        Dim objDataView As DataView
        Dim objAdapter As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim FA As Double
        Dim FAEsp As Double
        FA = 0
        Try

            objConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            objConnection.Open()

            objCommand = New SqlCommand
            objCommand.Connection = objConnection
            ' CommandTimeout is in seconds, so 30000 allows a little over eight hours before the
            ' command is cut off. The same value appears in every stored-procedure helper here.
            objCommand.CommandTimeout = 30000
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "sp_GetFAEspecial_"

            objCommand.Parameters.Add("@CLAVE_TRABAJADOR", CveTra.Trim())
            objCommand.Parameters.Add("@CLAVE_NOMINA", CveNom.Trim())

            objAdapter = New SqlDataAdapter(objCommand)
            objAdapter.Fill(dt)

            ' Only the first row the procedure returns is read; further rows are ignored.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                If Tipo = "T" Then
                    FA = IIf(IsDBNull(dt.Rows(0).Item("FA_TRA")), 0, dt.Rows(0).Item("FA_TRA"))
                ElseIf Tipo = "E" Then
                    FA = IIf(IsDBNull(dt.Rows(0).Item("FA_EMP")), 0, dt.Rows(0).Item("FA_EMP"))
                ElseIf Tipo = "S" Then
                    FA = IIf(IsDBNull(dt.Rows(0).Item("SUMA")), 0, dt.Rows(0).Item("SUMA"))
                End If
            End If

            ' FAEsp stays 0 when an exception skips this line, because the value after the Try
            ' block is the Double default.
            FAEsp = FA

        Catch ex As Exception
            MessageBox.Show("GetFAEspecial : " & ex.Message)
        Finally
            ' The Nothing checks cover the case where opening or building the command failed
            ' before the object was assigned. Close then Dispose on the connection are both
            ' allowed.
            If Not objConnection Is Nothing Then objConnection.Close()
            If Not objCommand Is Nothing Then objCommand.Dispose()
            dt.Dispose()
            If Not objAdapter Is Nothing Then objAdapter.Dispose()
            If Not objConnection Is Nothing Then objConnection.Dispose()
        End Try
        Return FAEsp
    End Function
    ''' <summary>
    ''' Asks the database whether an operation is blocked for a company. A row gives its BLOQUEO
    ''' flag, no row gives False, and any failure gives True.
    ''' </summary>
    Public Shared Function ValidaBloqueo(ByVal Operacion As String, ByVal CveEmp As String) As Boolean
        Dim objConnection As SqlConnection
        Dim objCommand As SqlCommand
        Dim objDataView As DataView
        Dim objAdapter As SqlDataAdapter
        Dim dtProv As DataTable = New DataTable
        Dim valida As Boolean
        Try

            objConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            objConnection.Open()

            objCommand = New SqlCommand
            objCommand.Connection = objConnection
            objCommand.CommandTimeout = 30000
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "sp_CAL_GetBloqueoOperacion_"

            objCommand.Parameters.Add("@OPERACION", Operacion.Trim())
            objCommand.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())

            objAdapter = New SqlDataAdapter(objCommand)
            objAdapter.Fill(dtProv)

            If Not dtProv Is Nothing AndAlso dtProv.Rows.Count > 0 Then
                ' BLOQUEO is converted to Boolean implicitly. A null cell raises an
                ' InvalidCastException, which the Catch turns into True.
                valida = dtProv.Rows(0).Item("BLOQUEO")
                Return valida
            Else
                ' Returning Nothing from a Boolean function yields False, so a company with no
                ' blocking row reads as not blocked.
                Return Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("ValidaBloqueo : " & ex.Message)
            ' Setting True here makes the Return after the Finally report a failure as blocked.
            ' Only this path reaches that final Return, because the other paths return inside the
            ' Try.
            valida = True
        Finally
            If Not objConnection Is Nothing Then objConnection.Close()
            If Not objCommand Is Nothing Then objCommand.Dispose()
            dtProv.Dispose()
            If Not objAdapter Is Nothing Then objAdapter.Dispose()
            If Not objConnection Is Nothing Then objConnection.Dispose()
        End Try
        Return valida
    End Function
    ''' <summary>
    ''' Sends a block or unblock request through a stored procedure: Tipo, operation and company go
    ''' in as trimmed strings. It returns 0 on success and -1 after showing the error.
    ''' </summary>
    Public Shared Function BloqueaOperacion(ByVal Tipo As String, ByVal Operacion As String, ByVal CveEmp As String) As Integer
        Dim objConnection As SqlConnection
        Dim objCommand As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim dtwk As DataTable = New DataTable

        Try
            objConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            objConnection.Open()

            objCommand = New SqlCommand
            objCommand.Connection = objConnection
            objCommand.CommandTimeout = 30000
            objCommand.CommandType = CommandType.StoredProcedure
            objCommand.CommandText = "sp_CAL_BloqueaOperacion_"

            objCommand.Parameters.Add("@TIPO", Tipo.Trim())
            objCommand.Parameters.Add("@OPERACION", Operacion.Trim())
            objCommand.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim())

            objAdapter = New SqlDataAdapter(objCommand)
            ' Fill is used only to execute the procedure; any rows it returns are discarded with
            ' dtwk in the Finally.
            objAdapter.Fill(dtwk)

            Return 0

        Catch ex As Exception
            MessageBox.Show("BloqueaOperacion : " & ex.Message)
            Return -1
        Finally
            If Not objConnection Is Nothing Then objConnection.Close()
            If Not objCommand Is Nothing Then objCommand.Dispose()
            dtwk.Dispose()
            If Not objAdapter Is Nothing Then objAdapter.Dispose()
            If Not objConnection Is Nothing Then objConnection.Dispose()
        End Try
    End Function
    ' truncar decimales
    Public Shared Function TruncaDecimalesDos(ByVal valor As Double, ByVal Decimales As Integer) As Double
        ' Truncates by cutting the number's text rather than by arithmetic, so the result moves
        ' toward zero. Example: 12.3456 with Decimales 2 gives "12.34", and -1.239 gives -1.23.
        Try
            Dim cad As String = valor.ToString.Trim()

            ' Only a "." is searched for. A whole number, or any text form without a dot, comes
            ' back unchanged.
            If InStr(cad, ".") > 0 Then
                ' Mid keeps everything up to and including the dot plus Decimales more characters.
                ' Example: "12.3456" has the dot at 3, so characters 1 to 5 are kept. With
                ' Decimales 0 the text "12." still parses to 12.
                cad = Mid(cad, 1, InStr(cad, ".") + Decimales)
            End If
            ' If CDbl fails, the message is shown and the function ends without a Return, giving
            ' 0.
            Dim meval As Double = CDbl(cad)
            Return meval
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.TruncaDecimalesDos  : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the workers already calculated for a company, nomina type, period and worker key,
    ''' with Operacion passed through as an integer. Strings are trimmed before they are bound.
    ''' After a failure the message is shown and Nothing comes back.
    ''' </summary>
    Public Shared Function EmpCalc(CveEmpresa As String, TipoNomina As String, Periodo As String, CveTrab As String, Operacion As Integer) As DataTable
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CALCULO_EmpleadosCalculados_"

            ' Parameters are bound by name to a stored procedure, so their order here does not
            ' matter to the call.
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@CVEPERIODO", Periodo.Trim)
            cmd.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
            cmd.Parameters.Add("@OPERACION", Operacion)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.EmpCalc  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Checks the parameter setup for a company and branch filter through a stored procedure and
    ''' returns its rows as they come back. Nothing is returned after a failure.
    ''' </summary>
    Public Shared Function ValidaParametros(filEmpresa As String, ByVal filSucursal As String) As DataTable
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_ValidaParametros_"

            cmd.Parameters.Add("@FILTRO_EMPRESA", filEmpresa.Trim)
            cmd.Parameters.Add("@FILTRO_SUCURSAL", filSucursal.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.ValidaParametros  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the capture-validation rows for a company, nomina key and branch filter. The caller
    ''' reads the table's content; Nothing means the call failed.
    ''' </summary>
    Public Shared Function ValidaCapturas45(filEmpresa As String, ByVal CveNomina As String, ByVal FilSuc As String) As DataTable
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_ValidaCapturas45A_"

            cmd.Parameters.Add("@CVEEMP", filEmpresa.Trim)
            cmd.Parameters.Add("@CVENOMINA", CveNomina.Trim)
            cmd.Parameters.Add("@FILSUC", FilSuc.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.ValidaCapturas45  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Loads the fixed captures of the current nomina for one worker, filtered by company, nomina
    ''' and branch. Every key is trimmed, so a Nothing argument raises an error and the function
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function CargaCapturasFijasNomiAct(filEmpresa As String, ByVal CveNomina As String, ByVal FilSuc As String, ByVal CveTrab As String) As DataTable
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CargaCapturasNomiAc_"

            cmd.Parameters.Add("@CVEEMP", filEmpresa.Trim)
            cmd.Parameters.Add("@CVENOMINA", CveNomina.Trim)
            cmd.Parameters.Add("@FILSUC", FilSuc.Trim)
            cmd.Parameters.Add("@CVETRAB", CveTrab.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.CargaCapturasFijasNomiAct  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Loads the fixed captures linked to one severance record by its numeric id. A failed call
    ''' shows the message and returns Nothing.
    ''' </summary>
    Public Shared Function CargaCapturasFijasFiniquitos(ByVal id_finiquito As Integer) As DataTable
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CargaCapturasFiniquitos_"

            ' The id is bound as an integer, not trimmed like the string keys of the other
            ' helpers.
            cmd.Parameters.Add("@ID_FINIQUITO", id_finiquito)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.CargaCapturasFijasFiniquitos  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the rows the procedure flags for a company, nomina, branch and period, which callers
    ''' can inspect before continuing. Nothing is returned after a failure.
    ''' </summary>
    Public Shared Function ValidaCalEmpleadosNegativos(filEmpresa As String, ByVal CveNomina As String, ByVal FilSuc As String, ByVal CvePer As String) As DataTable
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_ValidaCalEmpleadosNegativos_"

            cmd.Parameters.Add("@CVEEMP", filEmpresa.Trim)
            cmd.Parameters.Add("@CVENOMINA", CveNomina.Trim)
            cmd.Parameters.Add("@CVEPERIODO", CvePer.Trim)
            cmd.Parameters.Add("@FILSUC", FilSuc.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("ValidaCalEmpleadosNegativos  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs the procedure that clears the nomina calculation for one worker ahead of a severance.
    ''' Fill only executes it, and the rows are dropped.
    ''' </summary>
    Public Shared Function FiniquitoBorraCalculoNomina(ByVal Clave_Trabajador As String) As Double
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_FIN_FiniquitoBorraCalculoNomina_"

            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Clave_Trabajador.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            ' The Double result is 0 after the procedure completes.
            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.FiniquitoBorraCalculoNomina  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Reads the vacation-day balance for a worker. A missing row, a null SALDO_DIAS or a value of
    ''' zero or less all give 0.
    ''' </summary>
    Public Shared Function GetSaldoDiasVacaciones(ByVal Clave_Trabajador As String) As Double
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0
        Dim dias As Integer
        Dim diasDisponibles As Double

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_FINIQUITO_GetSaldoDiasVacaciones_"

            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Clave_Trabajador.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("SALDO_DIAS")) Then
                    ' dias is an Integer, so a fractional balance is rounded when stored. Example:
                    ' 7.6 becomes 8.
                    dias = dt.Rows(0)("SALDO_DIAS")

                    ' A negative balance is reported as 0 available days, never as a debt.
                    If dias > 0 Then
                        diasDisponibles = dias
                    Else
                        diasDisponibles = 0
                    End If
                End If
            End If

            Return diasDisponibles

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetSaldoDiasVacaciones  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Reads a worker's day count for the period before CvePeriodo in a given year and nomina type,
    ''' with the same clamping as GetSaldoDiasVacaciones: a missing row, null or non-positive value
    ''' gives 0.
    ''' </summary>
    Public Shared Function GetDiasPeriodoAnterior(ByVal CveTrabajador As String, ByVal TipoNomina As String, ByVal CvePeriodo As Integer, ByVal Ejercicio As Integer) As Double
        Dim dt As DataTable
        dt = New DataTable
        Dim cont As Integer = 0
        Dim dias As Integer
        Dim diasDisponibles As Double

        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_PERIODO_GetDiasPeriodoAnterior_"

            cmd.Parameters.Add("@CVETRABAJADOR", CveTrabajador.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            cmd.Parameters.Add("@CVEPERIODO", CvePeriodo)
            cmd.Parameters.Add("@EJERCICIO", Ejercicio)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("dias")) Then
                    ' The "dias" value is stored in an Integer first, so fractions are rounded
                    ' before the positive check.
                    dias = dt.Rows(0)("dias")

                    If dias > 0 Then
                        diasDisponibles = dias
                    Else
                        diasDisponibles = 0
                    End If
                End If
            End If

            Return diasDisponibles

        Catch ex As Exception
            MessageBox.Show("CLS_FINIQUITO.GetSaldoDiasVacaciones  : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns one concept's amount for a worker from a table chosen by Operacion. "PAC" reads the
    ''' current nomina, "PAN" a per-period nomina table, "A" the annual total, "B" a bimonthly
    ''' column and "M" a month column. Results of zero or less, nulls and missing rows all give 0.
    ''' </summary>
    Public Shared Function GetConceptoConsulta(ByVal CveTrabajador As String, ByVal CveConcepto As String, ByVal Operacion As String, ByVal Periodo As Integer, ByVal Ejercicio As Integer) As Double
        Dim cantidad As Double = 0
        Dim valor As Double = 0
        Dim CadSql As String
        Dim mes As String

        Try
            If Operacion.Trim.ToUpper = "PAC" Then
                ' Worker and concept go in as SQL parameters; only the table or column part and
                ' the year are built into the text.
                CadSql = "select total as valor from dbTRABNOMI_ACT where (clave_trabajador = @CLAVE_TRABAJADOR) and (clave_concepto = @CLAVE_CONCEPTO)"
            ElseIf Operacion.Trim.ToUpper = "PAN" Then
                ' The table name is built from Periodo. Example: Periodo 7 reads from dt7NOMI.
                CadSql = "select total as valor from dt" & Periodo.ToString.Trim & "NOMI where (clave_trabajador = @CLAVE_TRABAJADOR) and (clave_concepto = @CLAVE_CONCEPTO)"
            ElseIf Operacion.Trim.ToUpper = "A" Then
                ' Ejercicio is written into the SQL text as a number; it is an Integer, so only
                ' digits can appear there.
                CadSql = "select anual as valor from dbTRABACUM_A where (clave_trabajador = @CLAVE_TRABAJADOR) and (anio = " & Ejercicio.ToString & ") and (clave_concepto = @CLAVE_CONCEPTO)"
            ElseIf Operacion.Trim.ToUpper = "B" Then
                ' Periodo names the column. Example: Periodo 3 reads bimestre_3 of the year given
                ' by Ejercicio.
                CadSql = "select bimestre_" & Periodo.ToString.Trim & " as valor from dbTRABACUM_B where (clave_trabajador = @CLAVE_TRABAJADOR) and (anio = " & Ejercicio.ToString & ") and (clave_concepto = @CLAVE_CONCEPTO)"
            ElseIf Operacion.Trim.ToUpper = "M" Then
                ' Periodo 1 to 12 maps to a Spanish month-name column. Any other value leaves mes
                ' as Nothing, the SQL has no column, the query fails and the function returns 0.
                If Periodo = 1 Then
                    mes = "enero"
                ElseIf Periodo = 2 Then
                    mes = "febrero"
                ElseIf Periodo = 3 Then
                    mes = "marzo"
                ElseIf Periodo = 4 Then
                    mes = "abril"
                ElseIf Periodo = 5 Then
                    mes = "mayo"
                ElseIf Periodo = 6 Then
                    mes = "junio"
                ElseIf Periodo = 7 Then
                    mes = "julio"
                ElseIf Periodo = 8 Then
                    mes = "agosto"
                ElseIf Periodo = 9 Then
                    mes = "septiembre"
                ElseIf Periodo = 10 Then
                    mes = "octubre"
                ElseIf Periodo = 11 Then
                    mes = "noviembre"
                ElseIf Periodo = 12 Then
                    mes = "diciembre"
                End If
                CadSql = "select " & mes & " as valor from dbTRABACUM_M where (clave_trabajador = @CLAVE_TRABAJADOR) and (anio = " & Ejercicio.ToString & ") and (clave_concepto = @CLAVE_CONCEPTO)"
            End If

            ' An Operacion other than the five codes leaves CadSql as Nothing. ConsultaBook then
            ' fails, the message is shown and 0 comes back.
            Dim dtP As DataTable = ConsultaBook(CadSql, New SqlParameter("@CLAVE_TRABAJADOR", CveTrabajador.Trim), New SqlParameter("@CLAVE_CONCEPTO", CveConcepto.Trim))

            cantidad = 0
            ' Only the first matching row is used, even if the table holds several rows for the
            ' same worker and concept.
            If dtP.Rows.Count > 0 Then
                If Not IsDBNull(dtP.Rows(0)("valor")) Then
                    ' valor is a Double, so a fractional amount is kept when stored. Example:
                    ' 10.6 stays 10.6.
                    valor = dtP.Rows(0)("valor")
                    If valor > 0 Then
                        cantidad = valor
                    End If
                End If
            End If
            Return cantidad

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetConceptoConsulta : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts a worker's days in force for the month before MesAcumula. It adds DVIG, DVAC and SEPD
    ''' for that month, subtracts DAUS and never goes below 0.
    ''' </summary>
    Public Shared Function GetTrabajadorVigenteMesAnterior(ByVal ClaveTrabajador As String, ByVal Ejercicio As Integer, ByVal MesAcumula As Integer) As Double
        Dim cantidad As Double = 0
        Dim Suma As Integer = 0
        Dim CadSql As String
        Dim mes As String

        Try
            ' Steps back one month and wraps the year. Example: MesAcumula 1 in year Y reads the
            ' diciembre column of year Y-1.
            MesAcumula = MesAcumula - 1
            If MesAcumula <= 0 Then
                MesAcumula = 12
                Ejercicio = Ejercicio - 1
            End If

            If MesAcumula = 1 Then
                mes = "enero"
            ElseIf MesAcumula = 2 Then
                mes = "febrero"
            ElseIf MesAcumula = 3 Then
                mes = "marzo"
            ElseIf MesAcumula = 4 Then
                mes = "abril"
            ElseIf MesAcumula = 5 Then
                mes = "mayo"
            ElseIf MesAcumula = 6 Then
                mes = "junio"
            ElseIf MesAcumula = 7 Then
                mes = "julio"
            ElseIf MesAcumula = 8 Then
                mes = "agosto"
            ElseIf MesAcumula = 9 Then
                mes = "septiembre"
            ElseIf MesAcumula = 10 Then
                mes = "octubre"
            ElseIf MesAcumula = 11 Then
                mes = "noviembre"
            ElseIf MesAcumula = 12 Then
                mes = "diciembre"
            End If

            ' SUM over the three concepts gives one row. Its value is null when the worker has
            ' none of them, and that null leaves cantidad at 0.
            CadSql = "select SUM(" & mes.Trim & ") as valor from dbTRABACUM_M where (anio = " & Ejercicio & ") and (clave_concepto IN ('DVIG','DVAC','SEPD')) and (clave_trabajador = @CLAVE_TRABAJADOR)"
            Dim dtP As DataTable = ConsultaBook(CadSql, New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim))

            cantidad = 0
            If dtP.Rows.Count > 0 Then
                If Not IsDBNull(dtP.Rows(0)("valor")) Then
                    ' Suma is an Integer, so a fractional sum is rounded before use. Example: 15.6
                    ' becomes 16.
                    Suma = dtP.Rows(0)("valor")
                    If Suma > 0 Then
                        cantidad = Suma
                    End If
                End If
            End If

            CadSql = "select SUM(" & mes.Trim & ") as valor from dbTRABACUM_M where (anio = " & Ejercicio & ") and (clave_concepto IN ('DAUS')) and (clave_trabajador = @CLAVE_TRABAJADOR)"
            dtP = ConsultaBook(CadSql, New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim))

            If dtP.Rows.Count > 0 Then
                If Not IsDBNull(dtP.Rows(0)("valor")) Then
                    Suma = dtP.Rows(0)("valor")
                    If Suma > 0 Then
                        ' DAUS is subtracted from the days in force. Example: 30 days in force and
                        ' 4 DAUS give 26.
                        cantidad = cantidad - Suma
                    End If
                End If
            End If
            ' The floor keeps the result at 0 when DAUS exceeds the days in force. Example: 10 in
            ' force and 12 DAUS give 0, not -2.
            If cantidad < 0 Then cantidad = 0

            Return cantidad

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same sum as GetTrabajadorVigenteMesAnterior, but for MesAcumula itself and without
    ''' subtracting DAUS.
    ''' </summary>
    Public Shared Function GetTrabajadorVigenteMesActual(ByVal ClaveTrabajador As String, ByVal Ejercicio As Integer, ByVal MesAcumula As Integer) As Double
        Dim cantidad As Double = 0
        Dim Suma As Integer = 0
        Dim CadSql As String
        Dim mes As String

        ' The month is mapped before the Try. An out-of-range MesAcumula leaves mes as Nothing,
        ' mes.Trim then fails inside the Try, and the function returns 0.
        If MesAcumula = 1 Then
            mes = "enero"
        ElseIf MesAcumula = 2 Then
            mes = "febrero"
        ElseIf MesAcumula = 3 Then
            mes = "marzo"
        ElseIf MesAcumula = 4 Then
            mes = "abril"
        ElseIf MesAcumula = 5 Then
            mes = "mayo"
        ElseIf MesAcumula = 6 Then
            mes = "junio"
        ElseIf MesAcumula = 7 Then
            mes = "julio"
        ElseIf MesAcumula = 8 Then
            mes = "agosto"
        ElseIf MesAcumula = 9 Then
            mes = "septiembre"
        ElseIf MesAcumula = 10 Then
            mes = "octubre"
        ElseIf MesAcumula = 11 Then
            mes = "noviembre"
        ElseIf MesAcumula = 12 Then
            mes = "diciembre"
        End If

        Try
            CadSql = "select SUM(" & mes.Trim & ") as valor from dbTRABACUM_M where (anio = " & Ejercicio & ") and (clave_concepto IN ('DVIG','DVAC','SEPD')) and (clave_trabajador = @CLAVE_TRABAJADOR)"
            Dim dtP As DataTable = ConsultaBook(CadSql, New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim))

            cantidad = 0
            If dtP.Rows.Count > 0 Then
                If Not IsDBNull(dtP.Rows(0)("valor")) Then
                    ' As in the previous-month version, the sum passes through an Integer and is
                    ' rounded.
                    Suma = dtP.Rows(0)("valor")
                    If Suma > 0 Then
                        cantidad = Suma
                    End If
                End If
            End If

            Return cantidad

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadorVigenteMesActual : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds the collection of workers for a calculation run from every row of gdtTRABAJADORES,
    ''' updating the label and progress bar as it goes. An empty table returns Nothing rather than
    ''' an empty collection.
    ''' </summary>
    Public Shared Function GetTrabajadoresToCalculo(ByVal lProceso As Label, ByVal pBar As ProgressBar, ByVal CveEmpresa As String) As CLS_COLLECTION_TRABAJADORES
        Dim dt As System.Data.DataTable
        Dim trabajador As CLS_TRABAJADORc
        Dim collection As CLS_COLLECTION_TRABAJADORES
        Dim row As DataRow
        Try
            dt = gdtTRABAJADORES
            If dt.Rows.Count > 0 Then
                collection = New CLS_COLLECTION_TRABAJADORES
                pBar.Value = 0
                ' The bar's maximum is the row count, and each row advances it by the bar's Step
                ' whether or not the worker was added.
                pBar.Maximum = dt.Rows.Count
                ' DoEvents lets the form repaint between workers, because the whole loop runs on
                ' the UI thread.
                Application.DoEvents()

                For Each row In dt.Rows
                    ' Each row is loaded in full by GetTrabajadorToCalculo, which queries the
                    ' database and reloads gPARAMS02 for that worker, so the run's cost grows with
                    ' the row count.
                    trabajador = GetTrabajadorToCalculo(CType(row("CLAVE_TRABAJADOR"), String).Trim, CveEmpresa.Trim)

                    ' Nothing comes back when the worker was not found or its load failed; such
                    ' workers are left out of the collection silently.
                    If Not trabajador Is Nothing Then
                        lProceso.Text = "Obteniendo datos del trabajador: (" & trabajador.Clave.Trim & ")"
                        Application.DoEvents()
                        collection.Add(trabajador)
                    End If

                    pBar.PerformStep()
                    Application.DoEvents()
                Next
            End If
            Return collection
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadoresToCalculo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Loads one worker for payroll. It copies master data from gdtTRABAJADORES, fills nomina,
    ''' Infonavit, extras and previous values, derives DiasTrabajados for the current period from
    ''' movements, absences and incapacities, sets the Infonavit proportional fields and finally
    ''' decides CalcularNomina. It returns Nothing when the key is absent from gdtTRABAJADORES or
    ''' when any step throws.
    ''' </summary>
    Public Shared Function GetTrabajadorToCalculo(ByVal ClaveTrabajador As String, ByVal CveEmpresa As String) As CLS_TRABAJADORc
        Dim row As DataRow
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim filterFA As String
        Dim dtAnt As DataTable
        Dim MesInicioCreditoInfonavit As Integer
        Dim AnoInicioCreditoInfonavit As Integer
        Dim filter() As DataRow
        Dim filterFaltas() As DataRow
        Dim filterPeriodoAnterior() As DataRow
        Dim filterFechaBaja() As DataRow
        Try
            ' The key is quoted into a DataTable filter expression; only the first match is used.
            filter = gdtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador & "'")
            If filter.Length > 0 Then
                trabajador = New CLS_TRABAJADORc
                row = filter(0)
                ' Each column is read through IIf with a default. IIf evaluates both branches,
                ' which is harmless here because reading a DBNull cell does not throw.
                trabajador.Clave = CType(IIf(IsDBNull(row("CLAVE_TRABAJADOR")), "", row("CLAVE_TRABAJADOR")), String)
                trabajador.Nombre = CType(IIf(IsDBNull(row("nombre")), "", row("nombre")), String)
                trabajador.Paterno = CType(IIf(IsDBNull(row("paterno")), "", row("paterno")), String)
                trabajador.Materno = CType(IIf(IsDBNull(row("materno")), "", row("materno")), String)
                ' A null fechaing falls back to the current moment, which makes the
                ' ingreso-in-period test below true for the current period.
                trabajador.FechaIngreso = CType(IIf(IsDBNull(row("fechaing")), Date.Now, row("fechaing")), Date)
                ' Round-tripping through the short date string removes the time of day, so the
                ' whole-day comparisons with the period bounds behave as expected.
                trabajador.FechaIngreso = trabajador.FechaIngreso.ToShortDateString()
                trabajador.ClaveSucursal = CType(IIf(IsDBNull(row("CLAVE_SUCURSAL")), "", row("CLAVE_SUCURSAL")), String)
                trabajador.ClaveDepartamento = CType(IIf(IsDBNull(row("CLAVE_DEPTO")), "", row("CLAVE_DEPTO")), String)
                trabajador.ClavePuesto = CType(IIf(IsDBNull(row("CLAVE_PUESTO")), "", row("CLAVE_PUESTO")), String)
                ' TipoTrabajador and TipoFactor are both taken from TIPO_FACTOR. TipoTrabajador is
                ' what later goes to the day calculators as their TipoFactor argument.
                trabajador.TipoTrabajador = CType(IIf(IsDBNull(row("TIPO_FACTOR")), "", row("TIPO_FACTOR")), String)
                trabajador.TipoFactor = CType(IIf(IsDBNull(row("TIPO_FACTOR")), "", row("TIPO_FACTOR")), String)

                ' Null amounts become 0, so a worker without a daily salary still loads and
                ' calculates with zero pay.
                trabajador.SueldoDiario = CType(IIf(IsDBNull(row("sd")), 0, row("sd")), Double)
                trabajador.SueldoIntegrado = CType(IIf(IsDBNull(row("sdi")), 0, row("sdi")), Double)
                trabajador.SueldoMensual = CType(IIf(IsDBNull(row("sueldo_mensual")), 0, row("sueldo_mensual")), Double)
                trabajador.CuotaSindPuesto = CType(IIf(IsDBNull(row("CuotaSindPuesto")), 0, row("CuotaSindPuesto")), Double)
                trabajador.Antiguedad = CType(IIf(IsDBNull(row("antiguedad")), 0, row("antiguedad")), Double)
                trabajador.Dias_AntiguedadVig = 0
                trabajador.FACTOR_SD = CType(IIf(IsDBNull(row("FACTOR_SD")), 0, row("FACTOR_SD")), Double)
                ' Null relation flags are read as 0 and converted to False.
                trabajador.Rel_permitir_checar = CType(IIf(IsDBNull(row("Rel_permitir_checar")), 0, row("Rel_permitir_checar")), Boolean)
                trabajador.Rel_horas_extras = CType(IIf(IsDBNull(row("rel_horas_extras")), 0, row("rel_horas_extras")), Boolean)
                trabajador.Rel_horario_flexible = CType(IIf(IsDBNull(row("rel_horario_flexible")), 0, row("rel_horario_flexible")), Boolean)
                trabajador.Rel_prima_dominical = CType(IIf(IsDBNull(row("rel_prima_dominical")), 0, row("rel_prima_dominical")), Boolean)
                trabajador.Rel_festivos_trabajados = CType(IIf(IsDBNull(row("rel_festivos_trabajados")), 0, row("rel_festivos_trabajados")), Boolean)
                ' A null supervisor key becomes the text "0" through CType, not an empty string.
                trabajador.Rel_clave_supervisor = CType(IIf(IsDBNull(row("rel_clave_supervisor")), 0, row("rel_clave_supervisor")), String)
                ' The day logic below reads gPARAMS02 (PagoVigencia, PagoConfianza, DiasAplica,
                ' TipoTrabajador, PagoSindical and FechaFaltaFinal), so this load must happen
                ' before any of those reads.
                gPARAMS02.LoadParametrosByTrabajador(trabajador.Clave.Trim, CveEmpresa.Trim)

                ' The four factors are reset so that a worker with no antiquity row ends with 0
                ' rather than an earlier value.
                trabajador.AntFactor = 0
                trabajador.f_agui = 0
                trabajador.f_vaca = 0
                trabajador.f_pvaca = 0
                'Obtener la categoria (con puesto)
                trabajador.CategoriaFactor = LoadCategoriaPuesto(trabajador.ClavePuesto.Trim, CveEmpresa.Trim, trabajador.ClaveDepartamento.Trim)

                ' The procedure already receives the key, but the result is filtered again by
                ' CLAVE_TRABAJADOR and only the first match is used. If the load failed and
                ' returned Nothing, Select throws and the whole worker returns Nothing.
                dtAnt = LoadAntiguedadTrabajador(trabajador.Clave.Trim)
                filter = dtAnt.Select("CLAVE_TRABAJADOR='" & trabajador.Clave & "'")
                If filter.Length > 0 Then
                    ' The four cells are assigned without a null check, so a null there throws and
                    ' ends the load of this worker.
                    trabajador.AntFactor = filter(0)("ANTIGUEDAD")
                    trabajador.f_agui = filter(0)("D_AGUINALDO")
                    trabajador.f_vaca = filter(0)("D_VACACIONES")
                    trabajador.f_pvaca = filter(0)("D_PORVAC")
                End If

                ' A null pension start date becomes the current moment, and a null type, treatment
                ' or value becomes 0.
                trabajador.FechaInicioPension = CType(IIf(IsDBNull(row("fecha_inicio_pension")), Date.Now, row("fecha_inicio_pension")), Date)
                trabajador.TipoPension = CType(IIf(IsDBNull(row("tipo_pension")), 0, row("tipo_pension")), Integer)
                trabajador.TratamientoPension = CType(IIf(IsDBNull(row("tratamiento_pension")), 0, row("tratamiento_pension")), Integer)

                trabajador.ValorPension = CType(IIf(IsDBNull(row("valor_pension")), 0, row("valor_pension")), Double)

                ' Missing flags default to the text "NO", the same literal family used by the "SI"
                ' checks elsewhere.
                trabajador.Aplica_PsFiscal = CType(IIf(IsDBNull(row("APLICA_PS_FISCAL")), "NO", row("APLICA_PS_FISCAL")), String)

                trabajador.Aplica_Uma = CType(IIf(IsDBNull(row("APLICA_UMA")), "NO", row("APLICA_UMA")), String)

                ' GetDatosNominaCalculo must run before the period lookup, because it sets
                ' ClaveTipoNomina, which selects the period.
                GetDatosNominaCalculo(trabajador)
                GetDatosInfonavitCalculo(trabajador)
                GetDatosExtrasCalculo(trabajador)

                ' Every date window below (moves, baja, ingreso, Infonavit) is measured against
                ' this period's FechaInicial and FechaFinal.
                periodo = CLS_PERIODO.GetPeriodoByTipoNominaByCveEmpresa(trabajador.ClaveTipoNomina, CveEmpresa.Trim)


                '\\ Llenando datos anteriores
                GetDatosAnterioresCalculo(trabajador)
                ' GetDatosAnterioresCalculo fills the ...anterior2 properties from
                ' gdtDATOsANTERIORES, and GetDatosAnterioresCalculo2 fills the ...anterior
                ' properties from gdtDATOsANTERIORES2.
                GetDatosAnterioresCalculo2(trabajador)


                ' AltaEnPeriodo becomes True only when an 'A' move falls inside the period;
                ' without gdtMOVIMIENTOS it stays False.
                trabajador.AltaEnPeriodo = False
                ' When gdtMOVIMIENTOS is Nothing, the last-move and baja fields keep their
                ' defaults, and the branches below then see no move and no baja.
                If Not IsNothing(gdtMOVIMIENTOS) Then
                    filter = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & trabajador.Clave & "' and fecha >= '" & periodo.FechaInicial & "' and fecha <= '" & periodo.FechaFinal & "' and (mov_tipo = 'A')", "fecha DESC")
                    If filter.Length > 0 Then
                        trabajador.AltaEnPeriodo = True
                    End If


                    ' Sorting by fecha DESC makes filter(0) the latest A or R move on or before
                    ' period end. UltimoMovimiento can therefore only be set to "A" or "R" here.
                    filter = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & trabajador.Clave & "' and fecha<='" & periodo.FechaFinal & "' and (mov_tipo = 'R' OR mov_tipo = 'A')", "fecha DESC")
                    If filter.Length > 0 Then
                        trabajador.FechaUltimoMov = CType(filter(0)("fecha"), Date)
                        trabajador.UltimoMovimiento = CType(IIf(IsDBNull(filter(0)("mov_tipo")), Nothing, filter(0)("mov_tipo").trim), String)
                    End If

                    ' The baja window runs from the period start up to the worker's FechaBaja. A
                    ' match records the latest 'B' date and sets BajaEnPeriodo.
                    filterFechaBaja = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & trabajador.Clave & "' and fecha>='" & periodo.FechaInicial & "' AND fecha<='" & trabajador.FechaBaja & "' and mov_tipo = 'B'", "fecha DESC")

                    If filterFechaBaja.Length > 0 Then
                        trabajador.FechaUltimoMovBaja = CType(filterFechaBaja(0)("fecha"), Date)
                        trabajador.BajaEnPeriodo = True
                    End If
                End If

                ' Vacation and rest days are counted as matching rows, one row per day.
                If Not IsNothing(gdtVACACIONES) Then
                    filter = gdtVACACIONES.Select("CLAVE_TRABAJADOR ='" & trabajador.Clave & "'")
                    trabajador.DiasVacaciones = filter.Length
                End If

                If Not IsNothing(gdtDESCANSOS) Then
                    filter = gdtDESCANSOS.Select("CLAVE_TRABAJADOR ='" & trabajador.Clave & "'")
                    trabajador.DiasDescanso = filter.Length
                End If

                ' Absences are counted per row of gdtFALTAS keyed by cve146. Rows of tipo 'X' are
                ' counted a second time as DiasDescansoVacaciones.
                If Not IsNothing(gdtFALTAS) Then
                    filter = gdtFALTAS.Select("cve146 = '" & ClaveTrabajador & "'")
                    trabajador.DiasAusentismo = filter.Length

                    filter = gdtFALTAS.Select("cve146 = '" & ClaveTrabajador & "' AND (tipo='X')")
                    trabajador.DiasDescansoVacaciones = filter.Length
                End If

                ' Incapacity days combine the rows of gdtINCAPACIDADES with the DINCAP capture of
                ' the current nomina; see GetIncapacidadesCalculo.
                trabajador.DiasIncapacidad = GetIncapacidadesCalculo(trabajador.Clave)
                trabajador.TipoIncapacidad = MOD_FUNCIONES.TiposDeIncapacidades_(trabajador.Clave)
                ' In this path permission days are the gdtAUSENTISMOSc rows of Tipo 'C'. The
                ' severance path counts gdtFALTAS rows of Tipo 'P' instead.
                If Not IsNothing(gdtAUSENTISMOSc) Then
                    filter = gdtAUSENTISMOSc.Select("cve146 = '" & ClaveTrabajador & "' AND Tipo = 'C'")
                    trabajador.DiasPermiso = filter.Length
                End If


                'obtener fecha inicial y fecha final
                If Not IsNothing(gdtPERcNOMINaANTERIOR) Then
                    ' Dates come from the first row of the shared table, so every worker gets the
                    ' same previous-period bounds.
                    If gdtPERcNOMINaANTERIOR.Rows.Count > 0 Then
                        trabajador.FechaInicialPeriodoAnt = CType(gdtPERcNOMINaANTERIOR.Rows(0)("fecha_inicial"), Date)
                        trabajador.FechaFinalPeriodoAnt = CType(gdtPERcNOMINaANTERIOR.Rows(0)("fecha_final"), Date)
                    Else
                        ' With an empty previous-period table, the current period's cut dates
                        ' stand in as the previous period's bounds.
                        trabajador.FechaInicialPeriodoAnt = periodo.FechaCorteInicial
                        trabajador.FechaFinalPeriodoAnt = periodo.FechaCorteFinal
                    End If
                    ' The total is looked up per worker. PercPeriodoAnt is reset to 0 when absent,
                    ' while ClavePeriodoAnt is left as it was.
                    filterPeriodoAnterior = gdtPERcNOMINaANTERIOR.Select("CLAVE_TRABAJADOR='" & trabajador.Clave & "'")
                    If filterPeriodoAnterior.Length > 0 Then
                        trabajador.PercPeriodoAnt = CType(filterPeriodoAnterior(0)("total"), Double)
                        trabajador.ClavePeriodoAnt = CType(filterPeriodoAnterior(0)("CLAVE_PERIODO"), String)
                    Else
                        trabajador.PercPeriodoAnt = 0
                    End If
                End If

                'Sección de cálculo..
                Dim Status As String = CStr(IIf(trabajador.AltaEnPeriodo = True, "A", "R"))
                ' First case: the last move is an A or R and a baja was found in the period. VB
                ' And does not short-circuit, so every comparison is evaluated.
                If ((trabajador.UltimoMovimiento = "A") Or (trabajador.UltimoMovimiento = "R")) And _
                   (trabajador.BajaEnPeriodo = True) Then
                    'Si alta y ultimo movimiento estan en el (mismo) periodo, es decir entre las fechas del periodo..
                    If trabajador.FechaUltimoMov >= periodo.FechaInicial And trabajador.FechaUltimoMov <= periodo.FechaFinal And _
                        trabajador.FechaUltimoMovBaja >= periodo.FechaInicial And trabajador.FechaUltimoMovBaja <= periodo.FechaFinal And _
                        trabajador.FechaUltimoMovBaja >= trabajador.FechaUltimoMov Then
                        ' Alta and baja both fall inside the period. Example: alta on the 3rd and
                        ' baja on the 10th give 8 days.
                        trabajador.DiasTrabajados = DateDiff(DateInterval.Day, trabajador.FechaUltimoMov, trabajador.FechaUltimoMovBaja) + 1
                        trabajador.BajaEnPeriodo = True 'Agregado... 13 de diciembre 2016
                        '//Si alta esta en el periodo anterior, y bajita (ultimo movimiento entre las fechas del periodo actual)..
                    ElseIf trabajador.FechaUltimoMov < periodo.FechaInicial And trabajador.FechaUltimoMovBaja >= periodo.FechaInicial And _
                        trabajador.FechaUltimoMovBaja <= periodo.FechaFinal And trabajador.FechaUltimoMovBaja >= trabajador.FechaUltimoMov Then
                        ' Alta before the period, baja inside it. Example: a period starting on
                        ' the 1st with baja on the 10th gives 10 days.
                        trabajador.DiasTrabajados = DateDiff(DateInterval.Day, periodo.FechaInicial, trabajador.FechaUltimoMovBaja) + 1
                        trabajador.BajaEnPeriodo = True 'Agregado... 13 de diciembre 2016
                        '//Si alta esta en el periodo actual, y baja en el periodo posterior.
                    Else
                        ' Any other combination counts from the last move to period end and clears
                        ' BajaEnPeriodo, so the worker is calculated as active.
                        trabajador.DiasTrabajados = DateDiff(DateInterval.Day, trabajador.FechaUltimoMov, periodo.FechaFinal) + 1
                        trabajador.BajaEnPeriodo = False 'Agregado... 13 de diciembre 2016
                    End If
                ElseIf trabajador.FechaIngreso >= periodo.FechaInicial And trabajador.FechaIngreso <= periodo.FechaFinal Then
                    ' Absences are recounted from gdtFALTAsREINGRESO between the last move and
                    ' gPARAMS02.FechaFaltaFinal, replacing the gdtFALTAS count taken above.
                    filterFA = "cve146 = '" & ClaveTrabajador & "' and fha194 >='" & Format(CType(trabajador.FechaUltimoMov, Date), "dd/MM/yyyy") & "' and fha194 <='" & Format(CType(gPARAMS02.FechaFaltaFinal, Date), "dd/MM/yyyy") & "'"
                    filterFaltas = gdtFALTAsREINGRESO.Select(filterFA)
                    trabajador.DiasAusentismo = filterFaltas.Length
                    ' Only incapacities dated on or after the hire date count here.
                    trabajador.DiasIncapacidad = GetIncapacidadesCalculo(trabajador.Clave, trabajador.FechaIngreso)

                    ' Both PagoVigencia branches give the inclusive span. Absences and
                    ' incapacities are not subtracted in this case.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        trabajador.DiasTrabajados = (DateDiff(DateInterval.Day, trabajador.FechaIngreso, periodo.FechaFinal) + 1)
                    Else
                        trabajador.DiasTrabajados = (DateDiff(DateInterval.Day, trabajador.FechaIngreso, periodo.FechaFinal) + 1)
                    End If

                    ' A weekly period is capped at 6 paid days. Example: ingreso on the period's
                    ' first day gives 7, which becomes 6; ingreso on the third day gives 5.
                    If periodo.Categoria.Trim = "SEMANAL" And trabajador.DiasTrabajados > 6 Then
                        trabajador.DiasTrabajados = 6
                    End If
                    trabajador.BajaEnPeriodo = False 'Agregado... 13 de diciembre 2016
                Else 'Cuándo alta ya se encuentra de manera permanente en un periodo anterior.
                    ' Third case: hired before the period. If the last A or R move falls inside
                    ' the period, days run from that move to period end.
                    If trabajador.FechaUltimoMov >= periodo.FechaInicial And trabajador.FechaUltimoMov <= periodo.FechaFinal Then
                        filterFA = "cve146 = '" & ClaveTrabajador & "' and fha194 >='" & Format(CType(trabajador.FechaUltimoMov, Date), "dd/MM/yyyy") & "' and fha194 <='" & Format(CType(gPARAMS02.FechaFaltaFinal, Date), "dd/MM/yyyy") & "'"
                        filterFaltas = gdtFALTAsREINGRESO.Select(filterFA)
                        trabajador.DiasAusentismo = filterFaltas.Length
                        trabajador.DiasIncapacidad = GetIncapacidadesCalculo(trabajador.Clave, trabajador.FechaUltimoMov)

                        'Para que el calculo de dias lo haga correctamente en febrero.
                        If gPARAMS02.PagoVigencia = "SI" Then
                            ' Inclusive span from the move. Example: a move on the 12th of a
                            ' period ending on the 15th gives 4.
                            trabajador.DiasTrabajados = (DateDiff(DateInterval.Day, trabajador.FechaUltimoMov, periodo.FechaFinal) + 1)
                        Else
                            trabajador.DiasTrabajados = (DateDiff(DateInterval.Day, trabajador.FechaUltimoMov, periodo.FechaFinal) + 1)
                        End If

                        trabajador.BajaEnPeriodo = False 'Agregado... 13 de diciembre 2016
                    Else
                        ' No move inside the period but a baja was found: whether the days count
                        ' depends on the period's Incluye_Bajas flag.
                        If trabajador.BajaEnPeriodo = True Then
                            If periodo.Incluye_Bajas = "SI" Then
                                ' Example: a period starting on the 16th and a baja on the 20th
                                ' give 5 days.
                                trabajador.DiasTrabajados = (DateDiff(DateInterval.Day, periodo.FechaInicial, trabajador.FechaUltimoMovBaja) + 1)
                            Else
                                ' With bajas excluded, the worker gets 0 days, and the final block
                                ' also sets CalcularNomina to False.
                                trabajador.DiasTrabajados = 0
                            End If
                        Else
                            ' Here periodo.Dias fills the period-length slot and
                            ' gPARAMS02.DiasAplica fills the DAplica slot, as in the severance
                            ' path.
                            trabajador.DiasTrabajados = CalcDiasTrabajados(periodo.Dias, _
                                                                           periodo.IsMesFin, _
                                                                           trabajador.DiasAusentismo, _
                                                                           trabajador.DiasIncapacidad, _
                                                                           trabajador.CategoriaFactor, _
                                                                           gPARAMS02.PagoConfianza, _
                                                                           gPARAMS02.DiasAplica, _
                                                                           gPARAMS02.TipoTrabajador, _
                                                                           trabajador.TipoTrabajador, _
                                                                           gPARAMS02.PagoVigencia.Trim, _
                                                                           periodo.FechaInicial, _
                                                                           gPARAMS02.PagoSindical, _
                                                                           periodo.Categoria)

                            If trabajador.DiasTrabajados < 0 Then
                                trabajador.DiasTrabajados = 0
                            End If

                            'ENERO 2020, CORRECTOS LOS CALCULOS DE DIAS, OCURREN PROBLEMAS CON QUINCENALES
                            If Not trabajador.UltimoMovimiento Is Nothing AndAlso trabajador.UltimoMovimiento.ToUpper = "B" Then
                                ' When UltimoMovimiento is "B", the days are recomputed up to the
                                ' baja date. A last move inside the period is passed with status
                                ' "S", and one before the period with status "".
                                If Not trabajador.FechaUltimoMov < periodo.FechaInicial Then 'Si el ultimo movimiento fue en el periodo actual
                                    If gPARAMS02.PagoVigencia = "SI" Then
                                        ' With PagoVigencia "SI", the inclusive span from the last
                                        ' move to the baja, less absences and incapacities,
                                        ' becomes Dp for CalcDiasUltimoMovimiento.
                                        trabajador.DiasTrabajados = DateDiff(DateInterval.Day, trabajador.FechaUltimoMov, trabajador.FechaUltimoMovBaja) + 1 - trabajador.DiasAusentismo - trabajador.DiasIncapacidad
                                        trabajador.DiasTrabajados = CalcDiasUltimoMovimiento(trabajador.DiasTrabajados, _
                                                                                             periodo.IsMesFin, _
                                                                                             trabajador.DiasAusentismo, _
                                                                                             trabajador.DiasIncapacidad, _
                                                                                             trabajador.CategoriaFactor, _
                                                                                             gPARAMS02.PagoConfianza, _
                                                                                             gPARAMS02.DiasAplica, _
                                                                                             gPARAMS02.TipoTrabajador, _
                                                                                             trabajador.TipoTrabajador, _
                                                                                             gPARAMS02.PagoVigencia.Trim, _
                                                                                             "S", _
                                                                                             periodo.Dias, _
                                                                                             periodo.Categoria, _
                                                                                             periodo.FechaInicial, _
                                                                                             gPARAMS02.PagoSindical, _
                                                                                             periodo.IsBisiesto)
                                    Else
                                        ' Without PagoVigencia "SI", the raw span is passed with
                                        ' zeros for absences and incapacities;
                                        ' CalcDiasUltimoMovimiento subtracts them only under "SI"
                                        ' anyway.
                                        trabajador.DiasTrabajados = DateDiff(DateInterval.Day, trabajador.FechaUltimoMov, trabajador.FechaUltimoMovBaja) + 1
                                        trabajador.DiasTrabajados = CalcDiasUltimoMovimiento(trabajador.DiasTrabajados, _
                                                                                             periodo.IsMesFin, _
                                                                                             0, _
                                                                                             0, _
                                                                                             trabajador.CategoriaFactor, _
                                                                                             gPARAMS02.PagoConfianza, _
                                                                                             gPARAMS02.DiasAplica, _
                                                                                             gPARAMS02.TipoTrabajador, _
                                                                                             trabajador.TipoTrabajador, _
                                                                                             gPARAMS02.PagoVigencia.Trim, _
                                                                                             "S", _
                                                                                             periodo.Dias, _
                                                                                             periodo.Categoria, _
                                                                                             periodo.FechaInicial, _
                                                                                             gPARAMS02.PagoSindical, _
                                                                                             periodo.IsBisiesto)
                                    End If
                                    ' BajaEnPeriodo is cleared so the final block calculates this
                                    ' worker with the adjusted days.
                                    trabajador.BajaEnPeriodo = False
                                Else
                                    ' The last move is before the period start, so the span begins
                                    ' at FechaInicial. Example: a period starting on the 1st with
                                    ' baja on the 9th gives 9 before adjustment.
                                    If gPARAMS02.PagoVigencia = "SI" Then
                                        trabajador.DiasTrabajados = DateDiff(DateInterval.Day, periodo.FechaInicial, trabajador.FechaUltimoMovBaja) + 1
                                        trabajador.DiasTrabajados = CalcDiasUltimoMovimiento(trabajador.DiasTrabajados, _
                                                                                             periodo.IsMesFin, _
                                                                                             trabajador.DiasAusentismo, _
                                                                                             trabajador.DiasIncapacidad, _
                                                                                             trabajador.CategoriaFactor, _
                                                                                             gPARAMS02.PagoConfianza, _
                                                                                             gPARAMS02.DiasAplica, _
                                                                                             gPARAMS02.TipoTrabajador, _
                                                                                             trabajador.TipoTrabajador, _
                                                                                             gPARAMS02.PagoVigencia.Trim, _
                                                                                             "", _
                                                                                             periodo.Dias, _
                                                                                             periodo.Categoria, _
                                                                                             periodo.FechaInicial, _
                                                                                             gPARAMS02.PagoSindical, _
                                                                                             periodo.IsBisiesto)
                                    Else
                                        trabajador.DiasTrabajados = DateDiff(DateInterval.Day, periodo.FechaInicial, trabajador.FechaUltimoMovBaja) + 1
                                        trabajador.DiasTrabajados = CalcDiasUltimoMovimiento(trabajador.DiasTrabajados, _
                                                                                             periodo.IsMesFin, _
                                                                                             0, _
                                                                                             0, _
                                                                                             trabajador.CategoriaFactor, _
                                                                                             gPARAMS02.PagoConfianza, _
                                                                                             gPARAMS02.DiasAplica, _
                                                                                             gPARAMS02.TipoTrabajador, _
                                                                                             trabajador.TipoTrabajador, _
                                                                                             gPARAMS02.PagoVigencia.Trim, _
                                                                                             "", _
                                                                                             periodo.Dias, _
                                                                                             periodo.Categoria, _
                                                                                             periodo.FechaInicial, _
                                                                                             gPARAMS02.PagoSindical, _
                                                                                             periodo.IsBisiesto)
                                    End If

                                    trabajador.BajaEnPeriodo = False 'Agregado... 13 de diciembre 2016
                                End If
                            End If
                        End If
                    End If
                End If

                'Proporcionales infonavit
                trabajador.AplicaInfonavit = False
                ' The Infonavit fields are reset for every worker, with a 30-day cap, before the
                ' credit type is checked.
                trabajador.InfonavitProporcional = False
                trabajador.DiasTopeInfonavit = 30
                trabajador.DiasCalculoInfonavit = 0
                trabajador.DiasConfianzaInfonavit = 0
                ' Any credit type from 1 to 4 turns Infonavit on; 0 or any other value leaves all
                ' Infonavit fields at their reset values.
                If trabajador.TipoCredito = 1 Or trabajador.TipoCredito = 2 Or trabajador.TipoCredito = 3 Or trabajador.TipoCredito = 4 Then
                    ' Confianza pay in a month-end fortnight of a 31-day month adds one Infonavit
                    ' confianza day. Example: a period from the 16th to the 31st qualifies, but
                    ' the same half of a 30-day month does not.
                    If periodo.Categoria = "QUINCENAL" And periodo.IsMesFin = True And Date.DaysInMonth(periodo.FechaInicial.Year, periodo.FechaInicial.Month) = 31 And gPARAMS02.PagoConfianza Then
                        trabajador.DiasConfianzaInfonavit = 1
                    End If
                    trabajador.AplicaInfonavit = True
                    ' A credit that starts inside the period is charged proportionally. Example: a
                    ' period from the 16th to the 31st with a credit starting on the 20th gives 12
                    ' days.
                    If trabajador.FechaIniciaCredito >= periodo.FechaInicial And trabajador.FechaIniciaCredito <= periodo.FechaFinal Then
                        trabajador.DiasCalculoInfonavit = DateDiff(DateInterval.Day, trabajador.FechaIniciaCredito, periodo.FechaFinal) + 1
                        trabajador.InfonavitProporcional = True
                    End If

                    'Para que coincida con el mes y año

                    MesInicioCreditoInfonavit = Month(trabajador.FechaIniciaCredito)
                    ' A credit that starts in the period's accumulation month and year lowers the
                    ' monthly cap. Example: a start on the 10th gives a cap of 20.
                    AnoInicioCreditoInfonavit = Year(trabajador.FechaIniciaCredito)
                    If MesInicioCreditoInfonavit = periodo.MesAcumula And AnoInicioCreditoInfonavit = periodo.Ejercicio Then
                        trabajador.DiasTopeInfonavit = 30 - trabajador.FechaIniciaCredito.Day
                    End If

                End If


                ' Confianza workers in a 16-day month-end period lose one Infonavit day. Example:
                ' a credit that started on the period's first day gives 16, which becomes 15.
                If gPARAMS02.PagoConfianza = True And trabajador.CategoriaFactor = "C" And periodo.IsMesFin = True And periodo.Dias = 16 Then
                    trabajador.DiasCalculoInfonavit -= 1
                End If

                ' In ordinary periods a worker with a baja is calculated only when the period
                ' includes bajas; both PagoVigencia branches apply the same rule.
                If periodo.IsEspecial = False And periodo.IsEspecial2 = False Then
                    If gPARAMS02.PagoVigencia = "SI" Then
                        If trabajador.BajaEnPeriodo = True Then
                            trabajador.CalcularNomina = CType(IIf(periodo.Incluye_Bajas = "SI", True, False), Boolean)
                            Return trabajador
                        Else
                            trabajador.CalcularNomina = True
                            Return trabajador
                        End If
                    Else
                        If trabajador.BajaEnPeriodo = True Then
                            trabajador.CalcularNomina = CType(IIf(periodo.Incluye_Bajas = "SI", True, False), Boolean)
                            Return trabajador
                        Else
                            trabajador.CalcularNomina = True
                            Return trabajador
                        End If
                    End If
                Else
                    ' Special periods calculate every loaded worker, including those with a baja
                    ' in the period.
                    trabajador.CalcularNomina = True
                    Return trabajador
                End If
            End If

        Catch ex As Exception
            ' After any exception the function ends without a Return, giving Nothing, and
            ' GetTrabajadoresToCalculo then skips the worker.
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadorToCalculo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Completes a worker the caller has already loaded, for a severance in mPERIODO, and returns
    ''' the same object after changing it in place. It needs ClaveCompania, ClavePuesto and
    ''' ClaveDepartamento set, and the global tables loaded. CalcularNomina ends False for a baja or
    ''' for zero days.
    ''' </summary>
    Public Shared Function GetTrabajadorToFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO) As CLS_TRABAJADORc
        Dim ClaveTrabajador As String
        Dim dtAnt As DataTable
        Dim filter() As DataRow
        Dim filterANT() As DataRow
        Dim row1 As DataRow
        Dim filterMovs() As DataRow
        Dim filterFaltas() As DataRow
        Dim filterAusentismo() As DataRow
        Dim filterPermiso() As DataRow
        Dim filterPeriodoAnterior() As DataRow
        Dim filterFechaBaja() As DataRow
        Dim filterDescanso() As DataRow
        Dim filterFechaFaltas As String

        Try

            ' Nothing is built here; the passed object is read and changed in place, so the caller
            ' sees every change even if an exception stops the load partway.
            ClaveTrabajador = mTRABAJADOR.Clave

            filter = gdtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador & "'")
            If filter.Length > 0 Then
                row1 = filter(0)

                ' A Nothing ClaveCompania fails later on Trim, which ends the load with a message
                ' and a Nothing result.
                gPARAMS02.LoadParametrosByTrabajador(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveCompania)
                ' Only these fields are refreshed from gdtTRABAJADORES. Name, salary and dates are
                ' whatever the caller put in the object.
                mTRABAJADOR.TipoTrabajador = CType(IIf(IsDBNull(row1("TIPO_FACTOR")), "", row1("TIPO_FACTOR")), String)
                mTRABAJADOR.CuotaSindPuesto = CType(IIf(IsDBNull(row1("CuotaSindPuesto")), 0, row1("CuotaSindPuesto")), Double)
                mTRABAJADOR.FACTOR_SD = CType(IIf(IsDBNull(row1("FACTOR_SD")), 0, row1("FACTOR_SD")), Double)

                mTRABAJADOR.AntFactor = 0
                mTRABAJADOR.f_agui = 0
                mTRABAJADOR.f_vaca = 0
                mTRABAJADOR.f_pvaca = 0
                mTRABAJADOR.CategoriaFactor = LoadCategoriaPuesto(mTRABAJADOR.ClavePuesto.Trim, mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.ClaveDepartamento.Trim)

                dtAnt = LoadAntiguedadTrabajador(mTRABAJADOR.Clave.Trim)
                filterANT = dtAnt.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If filterANT.Length > 0 Then
                    mTRABAJADOR.AntFactor = filterANT(0)("ANTIGUEDAD")
                    mTRABAJADOR.f_agui = filterANT(0)("D_AGUINALDO")
                    mTRABAJADOR.f_vaca = filterANT(0)("D_VACACIONES")
                    mTRABAJADOR.f_pvaca = filterANT(0)("D_PORVAC")
                End If

                mTRABAJADOR.FechaInicioPension = CType(IIf(IsDBNull(row1("fecha_inicio_pension")), Date.Now, row1("fecha_inicio_pension")), Date)
                mTRABAJADOR.TipoPension = CType(IIf(IsDBNull(row1("tipo_pension")), 0, row1("tipo_pension")), Integer)
                mTRABAJADOR.TratamientoPension = CType(IIf(IsDBNull(row1("tratamiento_pension")), 0, row1("tratamiento_pension")), Integer)
                mTRABAJADOR.ValorPension = CType(IIf(IsDBNull(row1("valor_pension")), 0, row1("valor_pension")), Double)

                ' Only GetDatosAnterioresCalculo runs here, so just the ...anterior2 set is
                ' refreshed from gdtDATOsANTERIORES.
                GetDatosAnterioresCalculo(mTRABAJADOR)

                ' Unlike the payroll path, the global tables are used without a Nothing check. A
                ' missing table throws, and the worker comes back as Nothing.
                filterMovs = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and fecha<='" & mPERIODO.FechaFinal & "' and (mov_tipo = 'R' OR mov_tipo = 'A')", "fecha DESC")
                If filterMovs.Length > 0 Then
                    mTRABAJADOR.FechaUltimoMov = CType(filterMovs(0)("fecha"), Date)
                    mTRABAJADOR.UltimoMovimiento = CType(IIf(IsDBNull(filterMovs(0)("mov_tipo")), Nothing, filterMovs(0)("mov_tipo").trim), String)
                End If

                ' Any 'B' move up to period end counts, with no lower bound. An old baja therefore
                ' also sets BajaEnPeriodo, unless a branch below clears it.
                filterFechaBaja = gdtMOVIMIENTOS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' AND fecha<='" & mPERIODO.FechaFinal & "' and mov_tipo = 'B'", "fecha DESC")
                If filterFechaBaja.Length > 0 Then
                    mTRABAJADOR.FechaUltimoMovBaja = CType(filterFechaBaja(0)("fecha"), Date)
                    mTRABAJADOR.BajaEnPeriodo = True
                End If

                ' One variable is reused for the vacation, rest and tipo 'X' counts; each count is
                ' taken from Length right away.
                filterDescanso = gdtVACACIONES.Select("CLAVE_TRABAJADOR ='" & mTRABAJADOR.Clave & "'")
                mTRABAJADOR.DiasVacaciones = filterDescanso.Length

                filterDescanso = gdtDESCANSOS.Select("CLAVE_TRABAJADOR ='" & mTRABAJADOR.Clave & "'")
                mTRABAJADOR.DiasDescanso = filterDescanso.Length

                filterAusentismo = gdtFALTAS.Select("cve146 = '" & ClaveTrabajador & "'")
                mTRABAJADOR.DiasAusentismo = filterAusentismo.Length

                filterDescanso = gdtFALTAS.Select("cve146 = '" & ClaveTrabajador & "' AND (tipo='X')")
                mTRABAJADOR.DiasDescansoVacaciones = filterDescanso.Length

                mTRABAJADOR.DiasIncapacidad = GetIncapacidadesCalculo(mTRABAJADOR.Clave)
                mTRABAJADOR.TipoIncapacidad = MOD_FUNCIONES.TiposDeIncapacidades_(mTRABAJADOR.Clave)
                ' Permission days here are the gdtFALTAS rows of Tipo 'P'.
                filterPermiso = gdtFALTAS.Select("cve146 = '" & ClaveTrabajador & "' AND Tipo = 'P'")
                mTRABAJADOR.DiasPermiso = filterPermiso.Length

                ' Without previous-period rows, both bounds are set to the day before the
                ' severance period's end.
                If gdtPERcNOMINaANTERIOR.Rows.Count > 0 Then
                    mTRABAJADOR.FechaInicialPeriodoAnt = CType(gdtPERcNOMINaANTERIOR.Rows(0)("fecha_inicial"), Date)
                    mTRABAJADOR.FechaFinalPeriodoAnt = CType(gdtPERcNOMINaANTERIOR.Rows(0)("fecha_final"), Date)
                Else
                    mTRABAJADOR.FechaInicialPeriodoAnt = mPERIODO.FechaFinal.AddDays(-1)
                    mTRABAJADOR.FechaFinalPeriodoAnt = mPERIODO.FechaFinal.AddDays(-1)
                End If
                filterPeriodoAnterior = gdtPERcNOMINaANTERIOR.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If filterPeriodoAnterior.Length > 0 Then
                    mTRABAJADOR.PercPeriodoAnt = CType(filterPeriodoAnterior(0)("total"), Double)
                    mTRABAJADOR.ClavePeriodoAnt = CType(filterPeriodoAnterior(0)("CLAVE_PERIODO"), String)
                Else
                    mTRABAJADOR.PercPeriodoAnt = 0
                End If

                ' Hired inside the period: absences are recounted from gdtFALTAsREINGRESO,
                ' starting at the last A or R move.
                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                    ' When the baja falls after ingreso and inside the period, absences stop at
                    ' the baja date; otherwise they stop at gPARAMS02.FechaFaltaFinal.
                    If (mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaUltimoMovBaja) And (mTRABAJADOR.FechaUltimoMovBaja >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaUltimoMovBaja <= mPERIODO.FechaFinal) Then

                        filterFechaFaltas = "cve146 = '" & ClaveTrabajador & "' and fha194 >='" & Format(CType(mTRABAJADOR.FechaUltimoMov, Date), "dd/MM/yyyy") & "' and fha194 <='" & Format(CType(mTRABAJADOR.FechaUltimoMovBaja, Date), "dd/MM/yyyy") & "'"

                    Else
                        filterFechaFaltas = "cve146 = '" & ClaveTrabajador & "' and fha194 >='" & Format(CType(mTRABAJADOR.FechaUltimoMov, Date), "dd/MM/yyyy") & "' and fha194 <='" & Format(CType(gPARAMS02.FechaFaltaFinal, Date), "dd/MM/yyyy") & "'"
                    End If

                    filterFaltas = gdtFALTAsREINGRESO.Select(filterFechaFaltas)

                    mTRABAJADOR.DiasAusentismo = filterFaltas.Length
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' Example: ingreso on the 5th of a period ending on the 15th gives 11
                        ' days, or 8 with 2 absences and 1 incapacity under PagoVigencia "SI".
                        mTRABAJADOR.DiasTrabajados = (DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1) - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                    Else
                        mTRABAJADOR.DiasTrabajados = (DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
                    End If
                    mTRABAJADOR.BajaEnPeriodo = False 'Agregado... 13 de diciembre 2016
                Else


                    'Cuando alta esta en el periodo anterior, y bajita en el periodo actual (El dttrabacum ACTUAL tiene la fecha de baja del periodo anterior)
                    If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                        ' Last A or R move inside the period: days run from that move to period
                        ' end, less absences and incapacities only under PagoVigencia "SI".
                        If gPARAMS02.PagoVigencia = "SI" Then
                            mTRABAJADOR.DiasTrabajados = (DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1) - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                        Else
                            mTRABAJADOR.DiasTrabajados = (DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1)
                        End If
                        mTRABAJADOR.BajaEnPeriodo = False 'Agregado... 13 de diciembre 2016
                    Else
                        'Cuándo rol y sueldo actual sea diferente, este metodo es el que hara el calculo completo
                        mTRABAJADOR.DiasTrabajados = CalcDiasTrabajados(mPERIODO.Dias, _
                                                                        mPERIODO.IsMesFin, _
                                                                        mTRABAJADOR.DiasAusentismo, _
                                                                        mTRABAJADOR.DiasIncapacidad, _
                                                                        mTRABAJADOR.CategoriaFactor, _
                                                                        gPARAMS02.PagoConfianza, _
                                                                        gPARAMS02.DiasAplica, _
                                                                        gPARAMS02.TipoTrabajador, _
                                                                        mTRABAJADOR.TipoTrabajador, _
                                                                        gPARAMS02.PagoVigencia.Trim, _
                                                                        mPERIODO.FechaInicial, _
                                                                        gPARAMS02.PagoSindical, _
                                                                        mPERIODO.Categoria)

                        ' Negative day counts are floored at 0 before the final test, where 0 days
                        ' switches the calculation off.
                        If mTRABAJADOR.DiasTrabajados < 0 Then mTRABAJADOR.DiasTrabajados = 0
                    End If

                End If

                ' A "B" last move overrides the days found above, counting up to the baja date
                ' from the later of the last move and the period start.
                If Not mTRABAJADOR.UltimoMovimiento Is Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "B" Then

                    If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial Then
                        If gPARAMS02.PagoVigencia = "SI" Then
                            mTRABAJADOR.DiasTrabajados = (DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaUltimoMovBaja) + 1) - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                        Else
                            mTRABAJADOR.DiasTrabajados = (DateDiff(DateInterval.Day, mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaUltimoMovBaja) + 1)
                        End If
                        ' BajaEnPeriodo is cleared in both sub-branches, so a "B" last move leaves
                        ' CalcularNomina to depend only on whether any days remain.
                        mTRABAJADOR.BajaEnPeriodo = False
                    Else
                        If gPARAMS02.PagoVigencia = "SI" Then
                            mTRABAJADOR.DiasTrabajados = (DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaUltimoMovBaja) + 1) - mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasIncapacidad
                        Else
                            mTRABAJADOR.DiasTrabajados = (DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaUltimoMovBaja) + 1)
                        End If
                        mTRABAJADOR.BajaEnPeriodo = False
                    End If
                End If
                ' Example: a baja found above and not cleared gives CalcularNomina False even with
                ' days left; without a baja, 0 days also gives False.
                If mTRABAJADOR.BajaEnPeriodo = True Or mTRABAJADOR.DiasTrabajados = 0 Then
                    mTRABAJADOR.CalcularNomina = False
                    Return mTRABAJADOR
                Else
                    mTRABAJADOR.CalcularNomina = True
                    Return mTRABAJADOR
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetTrabajadorToFiniquito : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the first gdtDATOsNOMINA row for the worker into the nomina fields. Without the table
    ''' or a matching row, the fields are left untouched.
    ''' </summary>
    Public Shared Sub GetDatosNominaCalculo(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Dim rows() As DataRow
        Dim rowNOMINA As DataRow
        Try
            If Not IsNothing(gdtDATOsNOMINA) Then
                rows = gdtDATOsNOMINA.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If rows.Length > 0 Then
                    rowNOMINA = rows(0)
                    With mTRABAJADOR
                        .RFC = CType(IIf(IsDBNull(rowNOMINA("rfc")), "", rowNOMINA("rfc")), String)
                        ' Null tipo de nomina and turno keys become "0" through CType. That "0" is
                        ' what the period lookup in GetTrabajadorToCalculo then receives.
                        .ClaveTipoNomina = CType(IIf(IsDBNull(rowNOMINA("CLAVE_TIPO_NOMINA")), 0, rowNOMINA("CLAVE_TIPO_NOMINA")), String)
                        .ClaveTurno = CType(IIf(IsDBNull(rowNOMINA("CLAVE_TURNO")), 0, rowNOMINA("CLAVE_TURNO")), String)
                        .TipoPago = CType(IIf(IsDBNull(rowNOMINA("tipo_pago")), "", rowNOMINA("tipo_pago")), String)
                        .PTU = CType(IIf(IsDBNull(rowNOMINA("ptu")), "", rowNOMINA("ptu")), String)
                        ' Null comisiones default to the text "0", not to an empty string.
                        .Comisiones = CType(IIf(Not IsDBNull(rowNOMINA("comisiones")), rowNOMINA("comisiones"), "0"), String)
                        .Descanso1 = CType(IIf(IsDBNull(rowNOMINA("descanso1")), "", rowNOMINA("descanso1")), String)
                        .Descanso2 = CType(IIf(IsDBNull(rowNOMINA("descanso2")), "", rowNOMINA("descanso2")), String)
                        If Not IsDBNull(rowNOMINA("cuota_sindical")) Then
                            ' Only a trimmed "1" turns CuotaSindical on; any other value and null
                            ' both set it to False.
                            If Trim(UCase(rowNOMINA("cuota_sindical"))) = "1" Then
                                .CuotaSindical = True
                            Else
                                'Agregado febrero 2019 -> Para que corrija el error con cuota sindical
                                .CuotaSindical = False
                            End If
                        Else
                            .CuotaSindical = False
                        End If
                    End With
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetDatosNominaCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the worker's first gdtDATOsINFONAVIT row into the credit fields. A worker without a
    ''' row keeps the previous values.
    ''' </summary>
    Public Shared Sub GetDatosInfonavitCalculo(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Dim rows() As DataRow
        Dim rowINFO As DataRow
        Try
            If Not IsNothing(gdtDATOsINFONAVIT) Then
                rows = gdtDATOsINFONAVIT.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If rows.Length > 0 Then
                    rowINFO = rows(0)
                    With mTRABAJADOR
                        .FolioCredito = CType(IIf(IsDBNull(rowINFO("num_cred_info")), "", rowINFO("num_cred_info")), String)
                        ' Null dates are replaced by a fixed far-future date, so range checks such
                        ' as the credit-start test in GetTrabajadorToCalculo never match them.
                        .FechaOtorgamiento = CType(IIf(IsDBNull(rowINFO("fechaotorgainfo")), "01/01/2900", rowINFO("fechaotorgainfo")), Date)
                        .FechaIniciaCredito = CType(IIf(IsDBNull(rowINFO("fecha_i_cred")), "01/01/2900", rowINFO("fecha_i_cred")), Date)
                        .ValorCredito = CType(IIf(IsDBNull(rowINFO("porc_cred_info")), 0, rowINFO("porc_cred_info")), Double)
                        .ValorBimestral = CType(IIf(IsDBNull(rowINFO("porc_cred_bim")), 0, rowINFO("porc_cred_bim")), Double)
                        ' A null credit type becomes 0, which the 1-to-4 test in
                        ' GetTrabajadorToCalculo treats as no credit.
                        .TipoCredito = CType(IIf(IsDBNull(rowINFO("tipocreditoinfo")), 0, rowINFO("tipocreditoinfo")), Integer)
                        .Tipo_mov_infonavit = CType(IIf(IsDBNull(rowINFO("tipo_mov_inf")), 0, rowINFO("tipo_mov_inf")), Integer)
                        .Fecha_mov_infonavit = CType(IIf(IsDBNull(rowINFO("fecha_mov_inf")), "01/01/2900", rowINFO("fecha_mov_inf")), Date)
                    End With
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.GetDatosInfonavitCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the calculation flag and reference from the worker's first gdtDATOsEXTRAS row.
    ''' </summary>
    Public Shared Sub GetDatosExtrasCalculo(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Dim rows() As DataRow
        Dim rowEXTRAS As DataRow
        Try
            If Not IsNothing(gdtDATOsEXTRAS) Then
                rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "'")
                If rows.Length > 0 Then
                    rowEXTRAS = rows(0)
                    With mTRABAJADOR
                        If Not IsDBNull(rowEXTRAS("calcular_nomina")) Then
                            ' Only a trimmed "SI" sets CalcularNomina; "si" or any other text
                            ' gives False.
                            .CalcularNomina = CType(IIf(Trim(rowEXTRAS("calcular_nomina")) = "SI", True, False), Boolean)
                        Else
                            .CalcularNomina = False
                        End If
                        .Referencia = CType(IIf(IsDBNull(rowEXTRAS("referencia")), "", rowEXTRAS("referencia")), String)
                    End With
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.GetDatosExtrasCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the TOTAL of each previous concept from gdtDATOsANTERIORES into the matching
    ''' ...anterior2 property, using the first row per concept. Concepts without a row keep their
    ''' value.
    ''' </summary>
    Public Shared Sub GetDatosAnterioresCalculo(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Dim rows() As DataRow
        Try
            If Not gdtDATOsANTERIORES Is Nothing AndAlso gdtDATOsANTERIORES.Rows.Count > 0 Then
                ' Concept '51' feeds ISR_anterior2 and 'AJUS' feeds AJUSTE_anterior2; the other
                ' property names repeat their concept code.
                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = '51'")
                If rows.Length > 0 Then
                    ' CType on a null TOTAL throws InvalidCastException. The Catch then skips all
                    ' the concepts that follow, which keep their earlier values.
                    mTRABAJADOR.ISR_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'PGR1'")
                If rows.Length > 0 Then
                    mTRABAJADOR.PGR1_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DVIG'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DVIG_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DIAS'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DIAS_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DVAC'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DVAC_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DPEND'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DPEND_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DAUS'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DAUS_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DINC'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DINC_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DICG'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DICG_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'IMP1'")
                If rows.Length > 0 Then
                    mTRABAJADOR.IMP1_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUBS'")
                If rows.Length > 0 Then
                    mTRABAJADOR.SUBS_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUBN'")
                If rows.Length > 0 Then
                    mTRABAJADOR.SUBN_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'AJUS'")
                If rows.Length > 0 Then
                    mTRABAJADOR.AJUSTE_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'CRED'")
                If rows.Length > 0 Then
                    mTRABAJADOR.CRED_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUPE'")
                If rows.Length > 0 Then
                    mTRABAJADOR.SUPE_anterior2 = CType(rows(0)("TOTAL"), Double)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetDatosAnterioresCalculo : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same lookups as GetDatosAnterioresCalculo, reading gdtDATOsANTERIORES2 into the ...anterior
    ''' properties. Its error message repeats the other method's name.
    ''' </summary>
    Public Shared Sub GetDatosAnterioresCalculo2(ByVal mTRABAJADOR As CLS_TRABAJADORc)
        Dim rows() As DataRow
        Try
            If Not gdtDATOsANTERIORES2 Is Nothing AndAlso gdtDATOsANTERIORES2.Rows.Count > 0 Then
                ' The concept order matters only on failure: a null TOTAL stops the loop at that
                ' concept and leaves the later ones unchanged.
                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = '51'")
                If rows.Length > 0 Then
                    mTRABAJADOR.ISR_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'PGR1'")
                If rows.Length > 0 Then
                    mTRABAJADOR.PGR1_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DVIG'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DVIG_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DIAS'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DIAS_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DVAC'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DVAC_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DPEND'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DPEND_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DAUS'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DAUS_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DINC'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DINC_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'DICG'")
                If rows.Length > 0 Then
                    mTRABAJADOR.DICG_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'IMP1'")
                If rows.Length > 0 Then
                    mTRABAJADOR.IMP1_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUBS'")
                If rows.Length > 0 Then
                    mTRABAJADOR.SUBS_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUBN'")
                If rows.Length > 0 Then
                    mTRABAJADOR.SUBN_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'AJUS'")
                If rows.Length > 0 Then
                    mTRABAJADOR.AJUSTE_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'CRED'")
                If rows.Length > 0 Then
                    mTRABAJADOR.CRED_anterior = CType(rows(0)("TOTAL"), Double)
                End If

                rows = gdtDATOsANTERIORES2.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "' AND CLAVE_CONCEPTO = 'SUPE'")
                If rows.Length > 0 Then
                    mTRABAJADOR.SUPE_anterior = CType(rows(0)("TOTAL"), Double)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetDatosAnterioresCalculo : " & ex.Message)
        End Try
    End Sub

    'Obtener incapacidades a descontar del periodo actual
    Public Shared Function GetIncapacidadesCalculo(ByVal ClaveTrabajador As String) As Integer
        ' Incapacity days are the worker's rows in gdtINCAPACIDADES plus the cap1 value of the
        ' DINCAP concept in the current nomina. Example: 2 rows and cap1 3 give 5.
        Dim dias As Integer = 0
        Dim cadSql As String
        Dim incapacidades() As DataRow
        Dim dtIncapacidades As System.Data.DataTable
        Try
            ' If gdtINCAPACIDADES is Nothing, the database is not queried and the result is 0,
            ' even if a DINCAP capture exists.
            If Not IsNothing(gdtINCAPACIDADES) Then
                incapacidades = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador.Trim & "'")
                ' The worker key is sent untrimmed here, while the row filter above uses the
                ' trimmed key.
                cadSql = "SELECT cap1 FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR AND CLAVE_CONCEPTO='DINCAP'"
                dtIncapacidades = ConsultaBook(cadSql, New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
                If dtIncapacidades.Rows.Count > 0 Then
                    If Not IsDBNull(dtIncapacidades.Rows(0)("cap1")) Then
                        ' CInt rounds to the nearest even number on .5. Example: a cap1 of 2.5
                        ' counts as 2, and 3.5 as 4.
                        dias = CInt(dtIncapacidades.Rows(0)("cap1"))
                    End If
                End If
                dias = dias + incapacidades.Length
            End If
            Return dias
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetIncapacidadesCalculo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same total as the one-argument overload, but only rows dated on or after FechaInicial are
    ''' counted. The DINCAP capture is always added in full.
    ''' </summary>
    Public Shared Function GetIncapacidadesCalculo(ByVal ClaveTrabajador As String, ByVal FechaInicial As Date) As Integer
        Dim dias As Integer = 0
        Dim cadSql As String
        Dim incapacidades() As DataRow
        Dim dtIncapacidades As System.Data.DataTable
        Try
            ' There is no Nothing check on gdtINCAPACIDADES here; a missing table throws, and the
            ' result is 0 after the message.
            incapacidades = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & ClaveTrabajador & "' AND fecha >='" & Format(FechaInicial, "dd/MM/yyyy") & "'")
            cadSql = "SELECT cap1 FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR AND CLAVE_CONCEPTO='DINCAP'"
            dtIncapacidades = ConsultaBook(cadSql, New SqlParameter("@CLAVE_TRABAJADOR", ClaveTrabajador))
            If dtIncapacidades.Rows.Count > 0 Then
                If Not IsDBNull(dtIncapacidades.Rows(0)("cap1")) Then
                    dias = CInt(dtIncapacidades.Rows(0)("cap1"))
                End If
            End If
            dias = dias + incapacidades.Length
            Return dias
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.GetIncapacidadesCalculo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Detects a salary move inside the period and stores the earlier salary in this instance's
    ''' fields. Lookups and the comparison use mTRABAJADOR, while the results go to Me. It returns
    ''' True only when the current daily or integrated salary differs from the earlier one.
    ''' </summary>
    Public Function MovimientoEnPeriodoActual(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As Boolean
        Try
            Dim update As Date
            Dim Alta As DataRow
            Dim selOptimo As DataRow
            Dim selAlta As DataRow
            Dim selReactada As DataRow
            Dim movimiento As DataRow
            With mTRABAJADOR
                ' The "M" row that GetUltimoMovimiento returns for the period end date is the move
                ' examined.
                movimiento = .GetUltimoMovimiento(FechaFinal, "M")
                If movimiento IsNot Nothing Then
                    update = movimiento("fecha_movimiento")
                    ' The lower bound is strict, so a move dated on the period's first day is not
                    ' treated as a change within the period.
                    If update > FechaInicial And update <= FechaFinal Then
                        _fecha_modificacion = update
                        ' DateDiff with DayOfYear counts days like Day. The +1 makes the count
                        ' inclusive of both the move date and the period end.
                        _dias_movimiento = DateDiff(DateInterval.DayOfYear, update, FechaFinal) + 1

                        ' Candidates for the earlier state: an "M" as of the day before the move,
                        ' plus the "R" and "A" as of the move date. The move itself is excluded by
                        ' the day shift.
                        selAlta = .GetUltimoMovimiento(update.AddDays(-1), "M")
                        selReactada = .GetUltimoMovimiento(update, "R")
                        Alta = .GetUltimoMovimiento(update, "A")

                        ' A missing alta is replaced first by the "R" row, then by the earlier "M"
                        ' row.
                        If Alta Is Nothing Then
                            If Not selReactada Is Nothing Then
                                Alta = selReactada
                            Else
                                If Not selAlta Is Nothing Then
                                    Alta = selAlta
                                End If
                            End If
                        End If

                        ' Missing candidates are filled with Alta so that all three can be
                        ' compared below. If all three are still Nothing, selOptimo stays Nothing,
                        ' reading it throws, and the method returns False.
                        If selAlta Is Nothing Then
                            selAlta = Alta
                        End If
                        If selReactada Is Nothing Then
                            selReactada = Alta
                        End If

                        ' The candidate with the latest fecha_movimiento wins. On a tie the
                        ' earlier "M" is preferred, then "R", then the alta.
                        If Not Alta Is Nothing And Not selReactada Is Nothing And Not selAlta Is Nothing Then
                            If selAlta("fecha_movimiento") >= selReactada("fecha_movimiento") AndAlso selAlta("fecha_movimiento") >= Alta("fecha_movimiento") Then
                                selOptimo = selAlta
                            ElseIf selReactada("fecha_movimiento") >= selAlta("fecha_movimiento") AndAlso selReactada("fecha_movimiento") >= Alta("fecha_movimiento") Then
                                selOptimo = selReactada
                            ElseIf Alta("fecha_movimiento") >= selAlta("fecha_movimiento") AndAlso Alta("fecha_movimiento") >= selReactada("fecha_movimiento") Then
                                selOptimo = Alta
                            End If
                        End If
                        ' The three salaries are read from the chosen row; a null cell throws and
                        ' the method returns False after the message.
                        _salario_anterior = CType(selOptimo("salario_diario"), Double)
                        _integrado_anterior = CType(selOptimo("salario_integrado"), Double)
                        _variable_anterior = CType(selOptimo("salario_variable"), Double)

                        ' Example: a current SueldoDiario of 300 against 280 before the move
                        ' returns True, even if the integrated salary is unchanged.
                        If .SueldoIntegrado <> _integrado_anterior Or .SueldoDiario <> _salario_anterior Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.MovimientoEnPeriodoActual: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the salary validity values for this worker's company and nomina type into this
    ''' instance's _vig fields. It returns True when GetVigenciasSueldoDiario gives a row.
    ''' </summary>
    Public Function MovimientoEnPeriodoActualVigenciasSueldoDiario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal TipoNomina As String) As Boolean
        Dim Row As DataRow
        Try
            With mTRABAJADOR
                'VIGENCIA DE SUELDO DIARIO
                _vig_sueldo_diario = 0
                ' Only the daily, integrated and seventh-day values are reset. The two Prom values
                ' keep whatever they held when no row is found.
                _vig_sueldo_integrado = 0
                _vig_septimo_dia = 0
                ' The company key comes from mTRABAJADOR, but the lookup itself runs as that
                ' object's method.
                Row = .GetVigenciasSueldoDiario(.ClaveCompania.Trim, TipoNomina.Trim)
                If Row IsNot Nothing Then
                    _vig_sueldo_diario = CType(Row("SUELDO_D"), Double)
                    _vig_sueldo_integrado = CType(Row("SUELDO_I"), Double)
                    _vig_septimo_dia = CType(Row("SEP_DIA"), Double)
                    ' The averaged daily and integrated salaries are stored alongside the plain
                    ' ones; all five cells must be non-null, or the cast throws and the method
                    ' returns False.
                    _vig_sueldo_diario_Prom = CType(Row("SD_PROM"), Double)
                    _vig_sueldo_integrado_Prom = CType(Row("SI_PROM"), Double)
                    Return True
                Else
                    Return False
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc.MovimientoEnPeriodoActualVigenciasSueldoDiario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the category of a position within a company and department. Callers compare it with
    ''' "C" and "S".
    ''' </summary>
    Public Shared Function LoadCategoriaPuesto(ByVal Puesto As String, ByVal Empresa As String, ByVal Depto As String) As String

        Dim categoria As String
        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable
        Dim row As DataRow
        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            categoria = ""
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorPuestoCategoria_"

            cmd.Parameters.Add("@CLAVE_PUESTO", Puesto.Trim)
            cmd.Parameters.Add("@CLAVE_EMPRESA", Empresa.Trim)
            cmd.Parameters.Add("@CLAVE_DEPTO", Depto.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    row = dt.Rows(0)
                    ' A null category becomes a single space and an empty result gives "". Neither
                    ' matches "C" or "S", so both fall outside the confianza and sindicalizado
                    ' rules.
                    categoria = IIf(Not IsDBNull(row("categoria")), row("categoria"), " ")
                End If
            End If

            ' After a failure the function returns Nothing; the comparisons with "C" in the
            ' payroll path then fail.
            Return categoria

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORC LoadCategoriaPuesto : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the antiquity factors (ANTIGUEDAD, D_AGUINALDO, D_VACACIONES, D_PORVAC) for a
    ''' worker's position. It returns Nothing on failure, which makes the callers' Select throw.
    ''' </summary>
    Public Shared Function LoadAntiguedadTrabajador(ByVal Trabajador As String) As DataTable
        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter
        Dim dt As DataTable = New DataTable

        Try

            cn = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadorPuestoAntiguedad_"

            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Trabajador.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORC LoadAntiguedadTrabajador : " & ex.Message)
        Finally
            If Not cn Is Nothing Then cn.Close()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not cn Is Nothing Then cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the paid days for a full period. Dp is the period length, Fm marks month-end, Da and
    ''' Di are absences and incapacities, Cp is the category, Pc and Ps are the confianza and
    ''' sindical pay flags, and DAplica replaces Dp for types in Tipostrabajador.
    ''' </summary>
    Public Shared Function CalcDiasTrabajados(ByVal Dp As Integer, _
                                              ByVal Fm As Boolean, _
                                              ByVal Da As Integer, _
                                              ByVal Di As Integer, _
                                              ByVal Cp As String, _
                                              ByVal Pc As Boolean, _
                                              ByVal DAplica As Integer, _
                                              ByVal Tipostrabajador As String, _
                                              ByVal TipoFactor As String, _
                                              ByVal PagoVigencia As String, _
                                              ByVal InicioPeriodo As Date, _
                                              ByVal Ps As Boolean, _
                                              ByVal Cat As String) As Integer

        Try
            Dim DiasP As Integer
            ' DiasP starts as the period length and is only adjusted below for confianza or
            ' sindicalizado categories in fortnightly month-end periods.
            DiasP = Dp

            'Ejemplo: 31/01/2016
            '12/seemana completa 2016-01-01
            '15/semana completa q 2016-01-01
            '30/semana completa

            'Ejemplo: 15/02/2016
            '16/ 2016-02-01
            '0/ 2016-02-15

            If InStr(Tipostrabajador, TipoFactor.Trim) = 0 Then
                ' InStr searches the type list for the trimmed TipoFactor, and a match uses
                ' DAplica. An empty TipoFactor is found in any non-empty list, so it also takes
                ' DAplica.
                If Cp = "C" Then
                    ' Confianza with month-end pay in a 16-day fortnight is paid 15. Example: the
                    ' 16th to the 31st gives 15. Cat is tested only on its first letter "Q".
                    If Fm = True And DiasP = 16 And Pc = True And Mid(Cat.Trim, 1, 1) = "Q" Then
                        DiasP = 15
                    End If

                    ' A February month-end fortnight of 13 or 14 days is raised to 15 for
                    ' confianza pay. Example: the 16th to the 28th is 13 days and becomes 15.
                    If Fm = True And InicioPeriodo.Month = 2 And (DiasP = 13 Or DiasP = 14) And Pc = True And Mid(Cat.Trim, 1, 1) = "Q" Then
                        DiasP = 15
                    End If

                ElseIf Cp = "S" Then
                    ' Sindicalizado without PagoSindical in a 16-day month-end fortnight loses a
                    ' day, giving 15. Every other sindicalizado case keeps Dp.
                    If Fm = True And DiasP = 16 And Ps = False And Mid(Cat.Trim, 1, 1) = "Q" Then
                        DiasP = DiasP - 1
                    Else
                        DiasP = Dp
                    End If
                End If
            Else
                ' Types in the parameter list take DAplica instead of the period length; absences
                ' are still subtracted after this.
                DiasP = DAplica
            End If
            ' Only under PagoVigencia "SI" are absences and incapacities taken off. Example: 15
            ' days with 2 absences and 1 incapacity gives 12.
            If PagoVigencia = "SI" Then
                DiasP = (DiasP - (Da + Di))
            End If
            ' The floor keeps heavy absence from giving negative pay days.
            If DiasP < 0 Then
                DiasP = 0
            End If
            Return DiasP
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADORc CalcDiasTrabajados : " & ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Adjusts a partial day count Dp that ends or starts at a move. DiasP is the period length,
    ''' Status the move kind ("S", "", "A" or "R"), Cat the full category name, and Bisiesto the
    ''' period's leap flag. Each ElseIf chain applies only its first matching rule.
    ''' </summary>
    Public Shared Function CalcDiasUltimoMovimiento(ByVal Dp As Integer, _
                                                     ByVal Fm As Boolean, _
                                                     ByVal Da As Integer, _
                                                     ByVal Di As Integer, _
                                                     ByVal Cp As String, _
                                                     ByVal Pc As Boolean, _
                                                     ByVal DAplica As Integer, _
                                                     ByVal Tipostrabajador As String, _
                                                     ByVal TipoFactor As String, _
                                                     ByVal PagoVigencia As String, _
                                                     ByVal Status As String, _
                                                     ByVal DiasP As Integer, _
                                                     ByVal Cat As String, _
                                                     ByVal InicioPeriodo As Date, _
                                                     ByVal Ps As Boolean, _
                                                     ByVal Bisiesto As Boolean) As Integer
        Try
            Dim Dias As Integer
            ' Dias starts as the partial count that the caller already computed from the move
            ' dates.
            Dias = Dp

            'Ejemplo: 31/01/2016
            '12/2016-01-02 con falta ausentismo
            '15/2016-01-02 sin falta ausentismo

            'Ejemplo: 15/02/2016
            '15/2016-02-11 / 2016-02-15 con falta ausentismo
            '16/2016-02-12 / 2016-02-15 sin falta ausentismo

            'Ejemplo: 16/02/2016
            '16/2016-02-11 , 2016-02-16 con falta ausentismo
            '15/2016-02-12, 2016-02-16 sin falta ausentismo


            If InStr(Tipostrabajador, TipoFactor.Trim) = 0 Then
                ' The confianza rules compare Cat against full names such as "QUINCENAL", while
                ' CalcDiasTrabajados tests only the first letter.
                If Cp.ToUpper.Trim = "C" Then
                    'Cuando el movimiento es anterior a la fecha fin
                    If Fm = True And InicioPeriodo.Month = 2 And (Dias = 13 Or Dias = 14) And Pc = True And Cat = "QUINCENAL" Then
                        ' A February month-end fortnight of 13 or 14 days is raised to 15 under
                        ' confianza pay.
                        Dias = 15

                    ElseIf Fm = True And InicioPeriodo.Month = 2 And Dias < 15 And Pc = False And Cat = "QUINCENAL" And Bisiesto = True Then
                        ' Without confianza pay in a Bisiesto February, a month-end count under 15
                        ' gains a day. Example: 12 becomes 13.
                        Dias = Dias + 1

                    ElseIf Fm = True And Pc = True And Status = "" And Cat = "QUINCENAL" Then
                        ' Status "" with confianza month-end: a 16-day period loses a day, and any
                        ' other period length gains one. Example: 10 becomes 9 with DiasP 16 and
                        ' 11 with DiasP 15.
                        If DiasP = 16 Then
                            Dias = Dias - 1
                        Else
                            Dias = Dias + 1
                        End If

                    ElseIf Pc = True And Dias >= 30 And Cat = "MENSUAL" Then
                        ' Monthly confianza pay is capped at 30. Example: a 31-day count becomes
                        ' 30.
                        Dias = 30

                        'Cuando el movimiento es posterior a la fecha fin
                    ElseIf Fm = False And Pc = True And Status = "S" And Cat = "QUINCENAL" Then
                        ' Example: Status "S" with confianza pay and a fortnight that is not
                        ' month-end turns 7 days into 8.
                        Dias = Dias + 1
                    ElseIf Fm = False And Pc = True And (Status = "A" Or Status = "R") And Cat = "QUINCENAL" And Dias < 15 Then
                        Dias = Dias + 1
                    ElseIf Fm = False And Pc = False And (Status = "A" Or Status = "R") And Cat = "QUINCENAL" And Dias < 15 Then
                        Dias = Dias + 1
                    ElseIf Fm = True And Pc = False And (Status = "S" Or Status = "A" Or Status = "R") And Cat = "QUINCENAL" Then
                        Dias = Dias + 1
                    ElseIf Fm = True And Pc = True And (Status = "S" Or Status = "A" Or Status = "R") And Dias < 15 And Cat = "QUINCENAL" Then
                        ' Month-end confianza with Status "S", "A" or "R" and fewer than 15 days
                        ' gains one. Example: Status "S" with 10 days becomes 11.
                        Dias = Dias + 1
                    ElseIf Fm = True And Pc = True And (Status = "R" Or Status = "A") And Dias > 15 And Cat = "QUINCENAL" Then
                        ' Month-end confianza A or R counts above 15 lose a day. Example: 16
                        ' becomes 15.
                        Dias = Dias - 1
                    End If

                    ' In catorcenal periods, an A or R move with days left gains one day whether
                    ' PagoVigencia is "SI" or "NO".
                    If Dias > 0 And (Status = "R" Or Status = "A") And Cat = "CATORCENAL" And PagoVigencia.Trim = "SI" Then
                        Dias = Dias + 1
                    End If
                    If Dias > 0 And (Status = "R" Or Status = "A") And Cat = "CATORCENAL" And PagoVigencia.Trim = "NO" Then
                        Dias = Dias + 1
                    End If

                ElseIf Cp.ToUpper = "S" Then
                    'Cuando el movimiento es anterior a la fecha fin
                    Dias = Dp
                    ' Sindicalizado: without PagoSindical in a 16-day month-end fortnight, the
                    ' count loses a day. Example: 12 becomes 11.
                    If Fm = True And Ps = False And DiasP = 16 And Cat = "QUINCENAL" Then
                        Dias = Dias - 1
                    ElseIf Fm = True And Ps = False And DiasP = 16 And (Status = "A" Or Status = "R") And Dias < DiasP And Cat = "QUINCENAL" Then
                        Dias = Dias + 0
                    ElseIf Fm = True And Ps = False And DiasP = 15 And (Status = "A" Or Status = "R") And Dias < DiasP And Cat = "QUINCENAL" Then
                        ' Without PagoSindical, a 15-day month-end fortnight with an A or R move
                        ' and fewer days than the period gains one.
                        Dias = Dias + 1
                    ElseIf Fm = True And Ps = True And DiasP = 16 And (Status = "A" Or Status = "R") And Dias < DiasP And Cat = "QUINCENAL" Then
                        ' With PagoSindical, month-end A or R counts below the period length gain
                        ' one, for both 16- and 15-day fortnights.
                        Dias = Dias + 1
                    ElseIf Fm = True And Ps = True And DiasP = 15 And (Status = "A" Or Status = "R") And Dias < DiasP And Cat = "QUINCENAL" Then
                        Dias = Dias + 1
                    ElseIf Fm = True And DiasP = 16 And Dias < DiasP And Cat = "QUINCENAL" Then
                        ' Remaining month-end 16-day fortnights with fewer days than the period
                        ' gain one day.
                        Dias = Dias + 1
                    ElseIf Fm = False And (Status = "" Or Status = "A" Or Status = "R") And Cat = "QUINCENAL" Then
                        ' Fortnights that are not month-end with Status "", "A" or "R" gain a day.
                        ' Example: 9 becomes 10.
                        Dias = Dias + 1
                        'Cuando el movimiento es posterior a la fecha fin
                    ElseIf Fm = False And Status = "S" And Cat = "QUINCENAL" Then
                        Dias = Dias + 1
                    ElseIf Fm = True And Status = "S" And Cat = "QUINCENAL" Then
                        ' Month-end Status "S" cases that reach this rule gain a day.
                        Dias = Dias + 1
                    ElseIf Fm = True And Status = "R" And Dias < DiasP And Cat = "QUINCENAL" Then
                        Dias = Dias + 1
                    ElseIf Fm = True And Status = "R" And Dias = DiasP And Cat = "QUINCENAL" Then
                        ' A month-end R move whose count already equals the period length loses a
                        ' day. Example: 15 of 15 becomes 14.
                        Dias = Dias - 1
                    End If
                End If
            Else
                ' Types in the parameter list use DAplica only for fortnightly periods; for other
                ' categories Dias keeps the caller's count.
                If Cat = "QUINCENAL" Then
                    Dias = DAplica
                End If
            End If

            ' Absences and incapacities are subtracted after the category rules, under
            ' PagoVigencia "SI" only.
            If PagoVigencia = "SI" Then
                Dias = (Dias - (Da + Di))
            End If

            ' The floor guarantees a non-negative count, even when absences exceed the adjusted
            ' days.
            If Dias < 0 Then
                Dias = 0
            End If

            Return Dias

        Catch ex As Exception
            MessageBox.Show("CalcDiasUltimoMovimiento : " & ex.Message)
        Finally
        End Try
    End Function

End Class
End Namespace
