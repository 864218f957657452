' Reads, inserts, updates, deactivates and deletes rows of the dbREQFINIQUITOS table by building
' SQL text and running it through SqlHelper with the connection string taken from the global
' configuration. The constructor must succeed first: it picks up that connection string and checks
' that the table exists. Every read path ends in the DataRow overload of GetEntityObjects, which
' fills an entity and then asks CLS_RequisicionResFiniquitoDAL for the child records tied to the
' row's ID. Insert and Update write the parent row first and only then save each child, linking it
' to the parent's ID.
Imports System.Text

Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Data
    ''' <summary>
    ''' Maps dbREQFINIQUITOS rows to CLS_RequisicionFiniquitoInfo objects and writes them back,
    ''' together with their zReqResFiniquito child collection.
    ''' </summary>
    Public Class CLS_RequisicionFiniquitoDAL
        ''' <summary>
        ''' The table name is used only by the constructor check, the SELECT queries and
        ''' SetFiniquitoInactive. The insert, update and delete scripts spell "dbREQFINIQUITOS" out
        ''' literally, so renaming the table means editing those strings as well.
        ''' </summary>
        Public Const BookName As String = "dbREQFINIQUITOS"

        ''' <summary>
        ''' Set by the constructor from the global configuration. The public setter can replace it
        ''' later, but the table-existence check has already run against the configured value.
        ''' </summary>
        Private m_ConnectionString As String
        Public Property ConnectionString As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

#Region " Constructor "
        ''' <summary>
        ''' Throws if the configured connection string is null or empty, and throws if the table is
        ''' missing. Creating an instance therefore always touches the database, and
        ''' CLS_RequisicionResFiniquitoDAL is constructed in the same way for every row mapped
        ''' below.
        ''' </summary>
        Public Sub New()
            If Not String.IsNullOrEmpty(PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST) Then
                ' A fresh instance still has its field at Nothing here, so the configured string
                ' is always copied in.
                If String.IsNullOrEmpty(m_ConnectionString) Then
                    m_ConnectionString = PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST
                End If
            Else
                Throw New Exception("No recibí la información de la base de datos")
            End If

            ' The existence check uses the property, which by now holds the configured connection
            ' string.
            If Not SqlHelper.TableExists(BookName, ConnectionString) Then
                Throw New Exception("No existe la tabla dbREQFINIQUITOS, favor de contactar a su proveedor.")
            End If

        End Sub
#End Region

#Region " Metodos de Consulta "
        ''' <summary>
        ''' Copies every column that is not DBNull onto a new entity. A DBNull column leaves the
        ''' entity's property at its default value. Each column name must exist in the row, so a
        ''' query that selects fewer columns than SELECT * makes Row(...) throw.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_RequisicionFiniquitoInfo
            Try

                Dim lobj_ReqFiniquito As New CLS_RequisicionFiniquitoInfo
                With lobj_ReqFiniquito
                    ' The assignments rely on implicit conversion from the column's Object value
                    ' to each property's type.
                    If Not IsDBNull(Row("ACTIVO")) Then .ACTIVO = Row("ACTIVO")
                    If Not IsDBNull(Row("CALCULADO")) Then .CALCULADO = Row("CALCULADO")
                    If Not IsDBNull(Row("CHEQUE")) Then .CHEQUE = Row("CHEQUE")
                    If Not IsDBNull(Row("CLAVE_CAUSA")) Then .CLAVE_CAUSA = Row("CLAVE_CAUSA")
                    If Not IsDBNull(Row("CLAVE_CENTRO")) Then .CLAVE_CENTRO = Row("CLAVE_CENTRO")
                    If Not IsDBNull(Row("CLAVE_COMPANIA")) Then .CLAVE_COMPANIA = Row("CLAVE_COMPANIA")
                    If Not IsDBNull(Row("CLAVE_DEPTO")) Then .CLAVE_DEPTO = Row("CLAVE_DEPTO")
                    If Not IsDBNull(Row("CLAVE_FINIQUITO")) Then .CLAVE_FINIQUITO = Row("CLAVE_FINIQUITO")
                    If Not IsDBNull(Row("CLAVE_PUESTO")) Then .CLAVE_PUESTO = Row("CLAVE_PUESTO")
                    If Not IsDBNull(Row("CLAVE_SUCURSAL")) Then .CLAVE_SUCURSAL = Row("CLAVE_SUCURSAL")
                    If Not IsDBNull(Row("CLAVE_TRABAJADOR")) Then .CLAVE_TRABAJADOR = Row("CLAVE_TRABAJADOR")
                    If Not IsDBNull(Row("CONSIDERA_NOMINA")) Then .CONSIDERA_NOMINA = Row("CONSIDERA_NOMINA")
                    If Not IsDBNull(Row("FACTOR_INTEGRACION")) Then .FACTOR_INTEGRACION = Row("FACTOR_INTEGRACION")
                    If Not IsDBNull(Row("FECHA_APLICACION")) Then .FECHA_APLICACION = Row("FECHA_APLICACION")
                    If Not IsDBNull(Row("FECHA_BAJA")) Then .FECHA_BAJA = Row("FECHA_BAJA")
                    If Not IsDBNull(Row("FECHA_INGRESO")) Then .FECHA_INGRESO = Row("FECHA_INGRESO")
                    If Not IsDBNull(Row("HISTORIAL_VIG")) Then .HISTORIAL_VIG = Row("HISTORIAL_VIG")
                    If Not IsDBNull(Row("ID")) Then .ID = Row("ID")
                    If Not IsDBNull(Row("ISPT_MES")) Then .ISPT_MES = Row("ISPT_MES")
                    If Not IsDBNull(Row("LIQUIDA_SALDOS")) Then .LIQUIDA_SALDOS = Row("LIQUIDA_SALDOS")
                    If Not IsDBNull(Row("MODO")) Then .MODO = Row("MODO")
                    If Not IsDBNull(Row("NOMBRE")) Then .NOMBRE = Row("NOMBRE")
                    If Not IsDBNull(Row("OPERACION")) Then .OPERACION = Row("OPERACION")
                    If Not IsDBNull(Row("PERCEPCION_MES")) Then .PERCEPCION_MES = Row("PERCEPCION_MES")
                    If Not IsDBNull(Row("RFC")) Then .RFC = Row("RFC")
                    If Not IsDBNull(Row("SALARIO_DIARIO")) Then .SALARIO_DIARIO = Row("SALARIO_DIARIO")
                    If Not IsDBNull(Row("SALARIO_INTEGRADO")) Then .SALARIO_INTEGRADO = Row("SALARIO_INTEGRADO")
                    If Not IsDBNull(Row("SUELDO_VAR")) Then .SUELDO_VAR = Row("SUELDO_VAR")
                    If Not IsDBNull(Row("TIPO_FACTOR")) Then .TIPO_FACTOR = Row("TIPO_FACTOR")

                    ' Loads the children with the row's ID. This runs once per mapped row, so a
                    ' list query of N rows makes N separate child lookups.
                    .zReqResFiniquito = New CLS_RequisicionResFiniquitoDAL().GetEntityObjects(Row("ID"))
                End With

                Return lobj_ReqFiniquito
            Catch ex As Exception
                ' Re-raises as a plain Exception carrying only the message, so callers cannot
                ' catch by the original exception type.
                Throw New Exception(ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Returns the first matching row's entity, or Nothing when no active row has this ID.
        ''' Inactive records are not found by ID here.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Id As Integer) As CLS_RequisicionFiniquitoInfo
            Try
                ' String.Format renders the Boolean as the text "True", so the filter compares
                ' activo with the literal 'True'. The same holds for 'False' in the queries below.
                Dim qryQuery As String = String.Format("SELECT * FROM {0} WHERE ID = '{1}' and activo = '{2}'", BookName, Id, True)
                Dim dtt_result As DataTable = SqlHelper.ExecuteDatatable(qryQuery, ConnectionString)
                If Not dtt_result Is Nothing AndAlso dtt_result.Rows.Count > 0 Then
                    Return GetEntityObjects(dtt_result.Rows.Item(0))
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns every active record of one company. It returns Nothing rather than an empty list
        ''' when none match.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Clave_Compania As String) As List(Of CLS_RequisicionFiniquitoInfo)
            Try
                ' The key is trimmed and each single quote is doubled so the value stays inside
                ' the SQL string literal. For example, O'Neil becomes 'O''Neil'. A Nothing
                ' argument makes Trim throw, and the catch below re-raises that failure.
                Dim qryQuery As String = String.Format("SELECT * FROM {0} WHERE {1} = '{2}' and activo = '{3}' ", BookName, "CLAVE_COMPANIA", Replace(Clave_Compania.Trim, "'", "''"), True)
                Dim dtt_result As DataTable = SqlHelper.ExecuteDatatable(qryQuery, ConnectionString)
                If Not dtt_result Is Nothing AndAlso dtt_result.Rows.Count > 0 Then
                    Dim ldc_simulaciones As New List(Of CLS_RequisicionFiniquitoInfo)
                    For Each ldtr_row As DataRow In dtt_result.Rows
                        ldc_simulaciones.Add(GetEntityObjects(ldtr_row))
                    Next

                    Return ldc_simulaciones
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns all active records, or Nothing when the table has none.
        ''' </summary>
        Public Function GetEntityObjects() As List(Of CLS_RequisicionFiniquitoInfo)
            Try
                Dim qryQuery As String = String.Format("SELECT * FROM {0} where activo = '{1}'", BookName, True)
                Dim dtt_result As DataTable = SqlHelper.ExecuteDatatable(qryQuery, ConnectionString)
                If Not dtt_result Is Nothing AndAlso dtt_result.Rows.Count > 0 Then
                    Dim ldc_simulaciones As New List(Of CLS_RequisicionFiniquitoInfo)
                    For Each ldtr_row As DataRow In dtt_result.Rows
                        ldc_simulaciones.Add(GetEntityObjects(ldtr_row))
                    Next

                    Return ldc_simulaciones
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Same company filter as the active overload, but it selects rows whose activo is 'False'.
        ''' </summary>
        Public Function GetEntityObjects_NoActivo(ByVal Clave_Compania As String) As List(Of CLS_RequisicionFiniquitoInfo)
            Try
                Dim qryQuery As String = String.Format("SELECT * FROM {0} WHERE {1} = '{2}' and activo = '{3}' ", BookName, "CLAVE_COMPANIA", Replace(Clave_Compania.Trim, "'", "''"), False)
                Dim dtt_result As DataTable = SqlHelper.ExecuteDatatable(qryQuery, ConnectionString)
                If Not dtt_result Is Nothing AndAlso dtt_result.Rows.Count > 0 Then
                    Dim ldc_simulaciones As New List(Of CLS_RequisicionFiniquitoInfo)
                    For Each ldtr_row As DataRow In dtt_result.Rows
                        ldc_simulaciones.Add(GetEntityObjects(ldtr_row))
                    Next

                    Return ldc_simulaciones
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns every inactive record, or Nothing when none exist.
        ''' </summary>
        Public Function GetEntityObjects_NoActivo() As List(Of CLS_RequisicionFiniquitoInfo)
            Try
                Dim qryQuery As String = String.Format("SELECT * FROM {0} where activo = '{1}'", BookName, False)
                Dim dtt_result As DataTable = SqlHelper.ExecuteDatatable(qryQuery, ConnectionString)
                If Not dtt_result Is Nothing AndAlso dtt_result.Rows.Count > 0 Then
                    Dim ldc_simulaciones As New List(Of CLS_RequisicionFiniquitoInfo)
                    For Each ldtr_row As DataRow In dtt_result.Rows
                        ldc_simulaciones.Add(GetEntityObjects(ldtr_row))
                    Next

                    Return ldc_simulaciones
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function
#End Region

#Region " Inactive Function "
        ''' <summary>
        ''' Soft delete: it sets ACTIVO to False instead of removing the row, so the record
        ''' disappears from the active queries but shows up in the _NoActivo ones. Child records are
        ''' not touched.
        ''' </summary>
        Public Function SetFiniquitoInactive(ByVal Id As Integer) As Boolean
            Try
                Dim lobj_str_update As New StringBuilder

                With lobj_str_update
                    .AppendLine(String.Format("Update {0}", BookName)) '0
                    .AppendLine(String.Format("Set {0} = '{1}'", "ACTIVO", False)) '1
                    ' The trailing SELECT @@RowCount reports how many rows the UPDATE changed, and
                    ' that count is the scalar read back. The result is True for one or more rows
                    ' and False when no row has this Id.
                    .AppendLine(String.Format("Where Id = '{0}'; Select @@RowCount", Id)) '2
                End With

                Dim lint_Filas As Integer = SqlHelper.ExecuteScalar(lobj_str_update.ToString, ConnectionString)
                If lint_Filas > 0 Then
                    Return True
                End If

                Return False
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
#End Region

#Region " InsertFiniquito "
        ''' <summary>
        ''' Saves a new parent record and then its children, returning the new parent ID. Nothing is
        ''' written when the entity is Nothing or has no children; in those cases the Integer result
        ''' is 0, because Return Nothing yields 0 for an Integer.
        ''' </summary>
        Public Function Insert(ByVal ReqFiniquito As CLS_RequisicionFiniquitoInfo) As Integer
            Try
                If Not ReqFiniquito Is Nothing Then
                    If Not ReqFiniquito.zReqResFiniquito Is Nothing AndAlso ReqFiniquito.zReqResFiniquito.Count > 0 Then
                        ' The script ends in SELECT @@IDENTITY, so the scalar is the identity
                        ' value the INSERT generated.
                        Dim lint_novoReg As Integer = SqlHelper.ExecuteScalar(GetInsertScript(ReqFiniquito), ConnectionString)

                        If lint_novoReg > 0 Then
                            Dim lobj_reqResFin As New CLS_RequisicionResFiniquitoDAL
                            ' Every child is pointed at the new parent ID. Children with ID 0 are
                            ' inserted and the rest are updated. Example: new ID 57 with children
                            ' whose IDs are 0, 0 and 12 gives two inserts and one update, all with
                            ' ID_FINIQUITO = 57.
                            For Each lobj_resFiniquito As CLS_RequisicionResFiniquitoInfo In ReqFiniquito.zReqResFiniquito
                                lobj_resFiniquito.ID_FINIQUITO = lint_novoReg
                                If lobj_resFiniquito.ID = 0 Then
                                    lobj_reqResFin.Insert(lobj_resFiniquito)
                                Else
                                    lobj_reqResFin.Update(lobj_resFiniquito)
                                End If

                            Next
                            Return lint_novoReg
                        End If

                    End If
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            ' Reached when nothing was saved, and returns 0.
            Return Nothing
        End Function

        ''' <summary>
        ''' The 28 column names and the 28 value lines must stay in the same order, because the
        ''' values are matched to the columns by position.
        ''' </summary>
        Private Function GetInsertScript(ByVal ReqFiniquito As CLS_RequisicionFiniquitoInfo) As String
            Dim lobj_str_Insert As New StringBuilder

            ' Changes the caller's entity: any date earlier than 1 January 1900 is raised to
            ' 1900-01-01. For example, an unset Date (0001-01-01) becomes 1900-01-01 both in the
            ' database and on the object.
            If ReqFiniquito.FECHA_APLICACION < New Date(1900, 1, 1) Then
                ReqFiniquito.FECHA_APLICACION = New Date(1900, 1, 1)
            End If

            If ReqFiniquito.FECHA_BAJA < New Date(1900, 1, 1) Then
                ReqFiniquito.FECHA_BAJA = New Date(1900, 1, 1)
            End If

            If ReqFiniquito.FECHA_INGRESO < New Date(1900, 1, 1) Then
                ReqFiniquito.FECHA_INGRESO = New Date(1900, 1, 1)
            End If

            With lobj_str_Insert
                .AppendLine("INSERT INTO dbREQFINIQUITOS")
                .AppendLine("([CLAVE_TRABAJADOR],[nombre],[rfc],[CLAVE_COMPANIA],[CLAVE_SUCURSAL],[CLAVE_CENTRO]")
                .AppendLine(",[CLAVE_DEPTO],[CLAVE_PUESTO],[tipo_factor],[factor_integracion],[salario_diario]")
                .AppendLine(",[salario_integrado],[percepcion_mes],[ispt_mes],[fecha_ingreso],[fecha_baja]")
                .AppendLine(",[fecha_aplicacion],[CLAVE_FINIQUITO],[CLAVE_CAUSA],[cheque],[considera_nomina]")
                .AppendLine(",[activo],[LIQUIDA_SALDOS],[CALCULADO],[historial_vig],[operacion],[MODO],[sueldo_var])")
                .AppendLine("VALUES")
                ' Text values have single quotes doubled. Numbers, Booleans and dates are inserted
                ' as quoted text produced by String.Format.
                .AppendLine(String.Format("( '{0}'", Replace(ReqFiniquito.CLAVE_TRABAJADOR, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.NOMBRE, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.RFC, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.CLAVE_COMPANIA, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.CLAVE_SUCURSAL, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.CLAVE_CENTRO, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.CLAVE_DEPTO, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.CLAVE_PUESTO, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.TIPO_FACTOR, "'", "''")))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.FACTOR_INTEGRACION))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.SALARIO_DIARIO))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.SALARIO_INTEGRADO))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.PERCEPCION_MES))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.ISPT_MES))
                ' In the custom format "yyyy/MM/dd", '/' is the current culture's date separator,
                ' so the exact text depends on the thread culture.
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.FECHA_INGRESO.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.FECHA_BAJA.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.FECHA_APLICACION.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.CLAVE_FINIQUITO, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.CLAVE_CAUSA, "'", "''")))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.CHEQUE))
                .AppendLine(String.Format(", '{0}'", ReqFiniquito.CONSIDERA_NOMINA))
                ' ACTIVO is always written as True, whatever the entity holds.
                .AppendLine(String.Format(", '{0}'", True))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.LIQUIDA_SALDOS, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.CALCULADO, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.HISTORIAL_VIG, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.OPERACION, "'", "''")))
                .AppendLine(String.Format(", '{0}'", Replace(ReqFiniquito.MODO, "'", "''")))
                ' The statement is closed here and the identity query is appended, which gives
                ' Insert its return value.
                .AppendLine(String.Format(", '{0}'); SELECT @@IDENTITY", ReqFiniquito.SUELDO_VAR))
            End With
            Return lobj_str_Insert.ToString
        End Function
#End Region

#Region " UpdateFiniquito "
        ''' <summary>
        ''' Rewrites every column of the row whose ID matches ReqFiniquito.ID, then saves the
        ''' children. As with Insert, nothing runs unless the child collection is non-empty. The
        ''' result is the updated row count, not the record ID, and it is 0 when nothing was saved.
        ''' </summary>
        Public Function Update(ByVal ReqFiniquito As CLS_RequisicionFiniquitoInfo) As Integer
            Try
                If Not ReqFiniquito Is Nothing Then
                    If Not ReqFiniquito.zReqResFiniquito Is Nothing AndAlso ReqFiniquito.zReqResFiniquito.Count > 0 Then
                        ' The scalar comes from the SELECT @@RowCount that ends the update script.
                        Dim lint_novoReg As Integer = SqlHelper.ExecuteScalar(GetupdateScript(ReqFiniquito), ConnectionString)

                        If lint_novoReg > 0 Then
                            Dim lobj_reqResFin As New CLS_RequisicionResFiniquitoDAL
                            For Each lobj_resFiniquito As CLS_RequisicionResFiniquitoInfo In ReqFiniquito.zReqResFiniquito

                                ' Only new children (ID 0) are attached to the parent's ID.
                                ' Existing children are updated with whatever ID_FINIQUITO they
                                ' already carry.
                                If lobj_resFiniquito.ID = 0 Then
                                    lobj_resFiniquito.ID_FINIQUITO = ReqFiniquito.ID
                                    lobj_reqResFin.Insert(lobj_resFiniquito)
                                Else
                                    lobj_reqResFin.Update(lobj_resFiniquito)
                                End If

                            Next
                            Return lint_novoReg
                        End If

                    End If
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a SET for the same 28 columns as the insert script. Unlike GetInsertScript, it
        ''' does not raise dates earlier than 1900-01-01, so they are written as they are.
        ''' </summary>
        Private Function GetupdateScript(ByVal ReqFiniquito As CLS_RequisicionFiniquitoInfo) As String
            Try
                Dim lobj_str_Update As New StringBuilder

                With lobj_str_Update
                    .AppendLine(String.Format("UPDATE dbREQFINIQUITOS"))
                    .AppendLine(String.Format("SET [CLAVE_TRABAJADOR] = '{0}' ", Replace(ReqFiniquito.CLAVE_TRABAJADOR, "'", "''")))
                    .AppendLine(String.Format(",[nombre] = '{0}'", Replace(ReqFiniquito.NOMBRE, "'", "''")))
                    .AppendLine(String.Format(",[rfc] = '{0}'", Replace(ReqFiniquito.RFC, "'", "''")))
                    .AppendLine(String.Format(",[CLAVE_COMPANIA] = '{0}'", Replace(ReqFiniquito.CLAVE_COMPANIA, "'", "''")))
                    .AppendLine(String.Format(",[CLAVE_SUCURSAL] = '{0}'", Replace(ReqFiniquito.CLAVE_SUCURSAL, "'", "''")))
                    .AppendLine(String.Format(",[CLAVE_CENTRO] = '{0}'", Replace(ReqFiniquito.CLAVE_CENTRO, "'", "''")))
                    .AppendLine(String.Format(",[CLAVE_DEPTO] = '{0}'", Replace(ReqFiniquito.CLAVE_DEPTO, "'", "''")))
                    .AppendLine(String.Format(",[CLAVE_PUESTO] = '{0}'", Replace(ReqFiniquito.CLAVE_PUESTO, "'", "''")))
                    .AppendLine(String.Format(",[tipo_factor] = '{0}'", Replace(ReqFiniquito.TIPO_FACTOR, "'", "''")))
                    .AppendLine(String.Format(",[factor_integracion] = '{0}'", ReqFiniquito.FACTOR_INTEGRACION))
                    .AppendLine(String.Format(",[salario_diario] = '{0}'", ReqFiniquito.SALARIO_DIARIO))
                    .AppendLine(String.Format(",[salario_integrado] = '{0}'", ReqFiniquito.SALARIO_INTEGRADO))
                    .AppendLine(String.Format(",[percepcion_mes] = '{0}'", ReqFiniquito.PERCEPCION_MES))
                    .AppendLine(String.Format(",[ispt_mes] = '{0}'", ReqFiniquito.ISPT_MES))
                    .AppendLine(String.Format(",[fecha_ingreso] = '{0}'", ReqFiniquito.FECHA_INGRESO.ToString("yyyy/MM/dd")))
                    .AppendLine(String.Format(",[fecha_baja] = '{0}'", ReqFiniquito.FECHA_BAJA.ToString("yyyy/MM/dd")))
                    .AppendLine(String.Format(",[fecha_aplicacion] = '{0}'", ReqFiniquito.FECHA_APLICACION.ToString("yyyy/MM/dd")))
                    .AppendLine(String.Format(",[CLAVE_FINIQUITO] = '{0}'", Replace(ReqFiniquito.CLAVE_FINIQUITO, "'", "''")))
                    .AppendLine(String.Format(",[CLAVE_CAUSA] = '{0}'", Replace(ReqFiniquito.CLAVE_CAUSA, "'", "''")))
                    .AppendLine(String.Format(",[cheque] = '{0}'", ReqFiniquito.CHEQUE))
                    .AppendLine(String.Format(",[considera_nomina] = '{0}'", ReqFiniquito.CONSIDERA_NOMINA))
                    ' ACTIVO is forced back to True, so updating a record that
                    ' SetFiniquitoInactive deactivated makes it active again.
                    .AppendLine(String.Format(",[activo] = '{0}'", True))
                    .AppendLine(String.Format(",[LIQUIDA_SALDOS] = '{0}'", Replace(ReqFiniquito.LIQUIDA_SALDOS, "'", "''")))
                    .AppendLine(String.Format(",[CALCULADO] = '{0}'", Replace(ReqFiniquito.CALCULADO, "'", "''")))
                    .AppendLine(String.Format(",[historial_vig] = '{0}'", Replace(ReqFiniquito.HISTORIAL_VIG, "'", "''")))
                    .AppendLine(String.Format(",[operacion] = '{0}'", Replace(ReqFiniquito.OPERACION, "'", "''")))
                    .AppendLine(String.Format(",[MODO] = '{0}'", Replace(ReqFiniquito.MODO, "'", "''")))
                    .AppendLine(String.Format(",[sueldo_var] = '{0}'", ReqFiniquito.SUELDO_VAR))
                    ' Matching is by ID alone, regardless of ACTIVO.
                    .AppendLine(String.Format("WHERE ID = '{0}'; Select @@RowCount", ReqFiniquito.ID))
                End With
                Return lobj_str_Update.ToString
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
#End Region

#Region " Metodos de Borrado "
        ''' <summary>
        ''' Physically removes the parent row and returns the number of rows deleted, which is 0
        ''' when the ID does not exist. No call to the child class is made, so child records are
        ''' left as they are.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Try
                Dim lobj_str_delete As New StringBuilder

                With lobj_str_delete
                    .AppendLine(String.Format("DELETE FROM dbREQFINIQUITOS")) '0
                    .AppendLine(String.Format("WHERE ID = '{0}'; Select @@RowCount", Id)) '1
                End With

                Return SqlHelper.ExecuteScalar(lobj_str_delete.ToString, ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
#End Region

    End Class
End Namespace
