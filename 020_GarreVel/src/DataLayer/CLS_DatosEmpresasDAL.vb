' Maps rows of a company header table to CLS_DatosEmpresasInfo objects, and turns those objects
' back into column/value lists for saving. Each lookup resolves the header table name for
' BookName, builds a SELECT, and runs it with SqlHelper.ExecuteDatatable. It then hands the
' resulting DataTable to GetEntity, which reads only the first row. Insert and Update build the
' same column list and pass it to eBook's InsertinBook. The one piece of shared state is the
' connection string fixed at construction, which every call uses. Public methods rethrow failures
' as a plain Exception whose message is prefixed with a method label.
Imports System.Text
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.EVRERA.DataAccess

Namespace DataLayer
''' <summary>
''' Holds no open connection or cache between calls, so each method runs its own query against
''' ConnectionString and instances can be created per use.
''' </summary>
Public Class CLS_DatosEmpresasDAL

    ''' <summary>
    ''' Key passed to GetHeaderTableName and InsertinBook, so the same book name decides both which
    ''' table the reads query and where the writes land.
    ''' </summary>
    Public Const BookName As String = "Datos de Empresas"
    Public Const SubSetName As String = "SubSet-Datos de Empresas"
    ''' <summary>
    ''' Only GetKeyBusiness uses this literal table name; the other reads resolve the table at run
    ''' time through GetHeaderTableName instead.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC102"
    Public Const DetailTableName As String = "dbDET102"

    ''' <summary>
    ''' Filled by both constructors, either from the argument or from the configured default; the
    ''' setter accepts any value, blank included, and nothing re-applies the default later.
    ''' </summary>
    Private m_ConnectionString As String
    ''' <summary>
    ''' Connection used by the reads and by Insert and Update in this class.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return m_ConnectionString
        End Get
        Set(value As String)
            m_ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' A blank argument (Nothing, "" or only spaces) falls back to the system-wide connection
    ''' string from configuration; anything else is stored exactly as given, without trimming.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        If String.IsNullOrWhiteSpace(ConnectionString) Then
            'Tomar string de Conexcion por default
            Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        Else
            ' Writes the field directly, which has the same effect as the property setter because
            ' that setter only stores the value.
            m_ConnectionString = ConnectionString
        End If
    End Sub
    ''' <summary>
    ''' The field has no initializer, so on a new instance the check below is always true and this
    ''' constructor always uses the configured default connection string.
    ''' </summary>
    Public Sub New()
        If String.IsNullOrWhiteSpace(Me.ConnectionString) Then
            Me.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub

    Public Function GetEntity(dt As DataTable) As CLS_DatosEmpresasInfo
        ' Any exception while reading the row, such as a column named below that the table lacks,
        ' lands in the empty Catch, and the function then returns Nothing. A caller therefore gets
        ' Nothing both for an empty table and for a failed mapping.
        Try
            Dim objEntityObjec As CLS_DatosEmpresasInfo = Nothing

            ' A Nothing or empty table skips the mapping and returns Nothing; when several rows
            ' match, only row 0 is read and the rest are ignored.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Each property takes its column value, or an empty string when the column holds
                ' DBNull, whatever the column's type. Num_Doc becomes Id, cve153 becomes Clave,
                ' and the txt2xx columns become name, RFC, address, phones and registrations in
                ' order. IIf evaluates both branches, which is harmless here because reading the
                ' column twice has no side effect.
                objEntityObjec = New CLS_DatosEmpresasInfo() With
                    {
                            .Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc")),
                            .Nombre = IIf(IsDBNull(dt.Rows(0)("txt204")), "", dt.Rows(0)("txt204")),
                            .RFC = IIf(IsDBNull(dt.Rows(0)("txt205")), "", dt.Rows(0)("txt205")),
                            .Clave = IIf(IsDBNull(dt.Rows(0)("cve153")), "", dt.Rows(0)("cve153")),
                            .Calle = IIf(IsDBNull(dt.Rows(0)("txt206")), "", dt.Rows(0)("txt206")),
                            .Colonia = IIf(IsDBNull(dt.Rows(0)("txt207")), "", dt.Rows(0)("txt207")),
                            .Poblacion = IIf(IsDBNull(dt.Rows(0)("txt208")), "", dt.Rows(0)("txt208")),
                            .Municipio = IIf(IsDBNull(dt.Rows(0)("txt209")), "", dt.Rows(0)("txt209")),
                            .Estado = IIf(IsDBNull(dt.Rows(0)("txt210")), "", dt.Rows(0)("txt210")),
                            .CP = IIf(IsDBNull(dt.Rows(0)("txt211")), "", dt.Rows(0)("txt211")),
                            .Telefono = IIf(IsDBNull(dt.Rows(0)("txt212")), "", dt.Rows(0)("txt212")),
                            .Telefono2 = IIf(IsDBNull(dt.Rows(0)("txt213")), "", dt.Rows(0)("txt213")),
                            .Telefono3 = IIf(IsDBNull(dt.Rows(0)("txt214")), "", dt.Rows(0)("txt214")),
                            .RegistroFonacot = IIf(IsDBNull(dt.Rows(0)("txt215")), "", dt.Rows(0)("txt215")),
                            .RegistroInfonavit = IIf(IsDBNull(dt.Rows(0)("txt216")), "", dt.Rows(0)("txt216")),
                            .RegistroSIEM = IIf(IsDBNull(dt.Rows(0)("txt217")), "", dt.Rows(0)("txt217")),
                            .RegistroEstatal = IIf(IsDBNull(dt.Rows(0)("txt218")), "", dt.Rows(0)("txt218")),
                            .Descripcion = IIf(IsDBNull(dt.Rows(0)("txt219")), "", dt.Rows(0)("txt219")),
                            .REPRESENTANTE = IIf(IsDBNull(dt.Rows(0)("REPRESENTANTE")), "", dt.Rows(0)("REPRESENTANTE")),
                            .OCUPACION = IIf(IsDBNull(dt.Rows(0)("OCUPACION")), "", dt.Rows(0)("OCUPACION")),
                            .Refunica = IIf(IsDBNull(dt.Rows(0)("refunica")), "", dt.Rows(0)("refunica")),
                            .ClavePerfil = IIf(IsDBNull(dt.Rows(0)("clave_perfil")), "", dt.Rows(0)("clave_perfil")),
                            .Banco = IIf(IsDBNull(dt.Rows(0)("banco")), "", dt.Rows(0)("banco")),
                            .ClaveGrupo = IIf(IsDBNull(dt.Rows(0)("clave_grupo")), "", dt.Rows(0)("clave_grupo")),
                            .ClaveBanco = IIf(IsDBNull(dt.Rows(0)("clave_banco")), "", dt.Rows(0)("clave_banco")),
                            .ClaveSucursal = IIf(IsDBNull(dt.Rows(0)("clave_sucursal")), "", dt.Rows(0)("clave_sucursal")),
                            .NumeroContrato = IIf(IsDBNull(dt.Rows(0)("numero_contrato")), "", dt.Rows(0)("numero_contrato")),
                            .NumeroCliente = IIf(IsDBNull(dt.Rows(0)("numero_cliente")), "", dt.Rows(0)("numero_cliente")),
                            .CuentaCargo = IIf(IsDBNull(dt.Rows(0)("cuenta_cargo")), "", dt.Rows(0)("cuenta_cargo")),
                            .ClaveGestora = IIf(IsDBNull(dt.Rows(0)("clave_gestora")), "", dt.Rows(0)("clave_gestora")),
                            .ClaveProdVales = IIf(IsDBNull(dt.Rows(0)("clave_prod_vales")), "", dt.Rows(0)("clave_prod_vales")),
                            .ClaveProdNomina = IIf(IsDBNull(dt.Rows(0)("clave_prod_nomina")), "", dt.Rows(0)("clave_prod_nomina")),
                            .SucursalKit = IIf(IsDBNull(dt.Rows(0)("sucursal_kit")), "", dt.Rows(0)("sucursal_kit")),
                            .Preferencia = IIf(IsDBNull(dt.Rows(0)("preferencia")), "", dt.Rows(0)("preferencia")),
                            .CuentaConcentradora = IIf(IsDBNull(dt.Rows(0)("CUENTA_CONCENTRADORA")), "", dt.Rows(0)("CUENTA_CONCENTRADORA")),
                            .CuentaIva = IIf(IsDBNull(dt.Rows(0)("CUENTA_IVA")), "", dt.Rows(0)("CUENTA_IVA")),
                            .Iva = IIf(IsDBNull(dt.Rows(0)("IVA")), "", dt.Rows(0)("IVA")),
                            .BancoFA = IIf(IsDBNull(dt.Rows(0)("BANCO_FA")), "", dt.Rows(0)("BANCO_FA")),
                            .ContratoFA = IIf(IsDBNull(dt.Rows(0)("CONTRATO_FA")), "", dt.Rows(0)("CONTRATO_FA")),
                            .SubcontratoFA = IIf(IsDBNull(dt.Rows(0)("SUBCONTRATO_FA")), "", dt.Rows(0)("SUBCONTRATO_FA")),
                            .NombreCorto = IIf(IsDBNull(dt.Rows(0)("NOMBRE_CORTO")), "", dt.Rows(0)("NOMBRE_CORTO")),
                            .Prefijo = IIf(IsDBNull(dt.Rows(0)("PREFIJO")), "", dt.Rows(0)("PREFIJO")),
                            .ReplicaCAT = IIf(IsDBNull(dt.Rows(0)("REPLICA_CAT")), "", dt.Rows(0)("REPLICA_CAT")),
                            .CCAplica = IIf(IsDBNull(dt.Rows(0)("CC_APLICA")), "", dt.Rows(0)("CC_APLICA")),
                            .CCAplicaDiaSIG = IIf(IsDBNull(dt.Rows(0)("CC_APLICADIASIG")), "", dt.Rows(0)("CC_APLICADIASIG")),
                            .CCAplicaFinSEM = IIf(IsDBNull(dt.Rows(0)("CC_APLICAFINSEM")), "", dt.Rows(0)("CC_APLICAFINSEM")),
                            .CCLun = IIf(IsDBNull(dt.Rows(0)("CC_LUN")), "", dt.Rows(0)("CC_LUN")),
                            .CCMar = IIf(IsDBNull(dt.Rows(0)("CC_MAR")), "", dt.Rows(0)("CC_MAR")),
                            .CCMie = IIf(IsDBNull(dt.Rows(0)("CC_MIE")), "", dt.Rows(0)("CC_MIE")),
                            .CCJue = IIf(IsDBNull(dt.Rows(0)("CC_JUE")), "", dt.Rows(0)("CC_JUE")),
                            .CCVie = IIf(IsDBNull(dt.Rows(0)("CC_VIE")), "", dt.Rows(0)("CC_VIE")),
                            .CCSab = IIf(IsDBNull(dt.Rows(0)("CC_SAB")), "", dt.Rows(0)("CC_SAB")),
                            .CCDom = IIf(IsDBNull(dt.Rows(0)("CC_DOM")), "", dt.Rows(0)("CC_DOM")),
                            .CCHoraINI = IIf(IsDBNull(dt.Rows(0)("CC_HORAINI")), "", dt.Rows(0)("CC_HORAINI")),
                            .CCHoraFIN = IIf(IsDBNull(dt.Rows(0)("CC_HORAFIN")), "", dt.Rows(0)("CC_HORAFIN")),
                            .ClaveAutomatica = IIf(IsDBNull(dt.Rows(0)("CLAVE_AUTOMATICA")), "", dt.Rows(0)("CLAVE_AUTOMATICA")),
                            .Actividad = IIf(IsDBNull(dt.Rows(0)("ACTIVIDAD")), "", dt.Rows(0)("ACTIVIDAD")),
                            .OrigenRecurso = IIf(IsDBNull(dt.Rows(0)("ORIGEN_RECURSO")), "", dt.Rows(0)("ORIGEN_RECURSO")),
                            .RegimenSAT = IIf(IsDBNull(dt.Rows(0)("REGIMEN_SAT")), "", dt.Rows(0)("REGIMEN_SAT")),
                            .AplicaCRP = IIf(IsDBNull(dt.Rows(0)("APLICA_CRP")), "", dt.Rows(0)("APLICA_CRP")),
                            .PSFiscal = IIf(IsDBNull(dt.Rows(0)("PS_FISCAL")), "", dt.Rows(0)("PS_FISCAL")),
                            .AplicaUMA = IIf(IsDBNull(dt.Rows(0)("APLICA_UMA")), "", dt.Rows(0)("APLICA_UMA"))
                     }

            End If

            ' The value is Nothing unless a row was mapped above.
            Return objEntityObjec
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Looks up one company by its numeric document number in the Num_Doc column.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_DatosEmpresasInfo
        Try
            ' The table name comes from the book registry rather than from HeaderTableName, so
            ' this query follows whatever table GetHeaderTableName reports for the book.
            Dim cHeaderTableName As String = eBook.DataLayer.Functions.GetHeaderTableName(CLS_DatosEmpresasDAL.BookName, Me.ConnectionString)

            ' The integer is formatted straight into the text, so Id 15 gives "Select * from
            ' <table> where num_doc = 15"; no quoting is needed because an Integer can only yield
            ' digits and a sign.
            Dim strSQLEnc As String = String.Format("Select * from {0} where num_doc = {1}", cHeaderTableName, Id)
            Dim dTable As DataTable = SqlHelper.ExecuteDatatable(strSQLEnc, Me.ConnectionString)

            ' A missing document yields an empty table, so this returns Nothing rather than
            ' throwing.
            Return GetEntity(dTable)
        Catch ex As Exception
            ' The new Exception carries only the message text, so the original exception type and
            ' stack trace are not attached; callers see a plain Exception prefixed with the method
            ' label.
            Dim msg = String.Format("CLS_DatosEmpresasDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Looks up a company by its key in the cve153 column rather than by document number.
    ''' </summary>
    Public Function GetEntityObject(Id As String) As CLS_DatosEmpresasInfo
        Try
            Dim cHeaderTableName As String = eBook.DataLayer.Functions.GetHeaderTableName(CLS_DatosEmpresasDAL.BookName, Me.ConnectionString)

            ' Placeholder {2} holds the column and {1} the value. Each single quote is doubled
            ' before the value goes inside quotes, so O'Neil becomes 'O''Neil'. A Nothing Id
            ' throws on Replace, and that exception is caught and rethrown below with the
            ' GetEntityObject prefix.
            Dim strSQLEnc As String = String.Format("Select * from {0} where {2} = '{1}'", cHeaderTableName, Id.Replace("'", "''"), "cve153")
            Dim dTable As DataTable = SqlHelper.ExecuteDatatable(strSQLEnc, Me.ConnectionString)

            Return GetEntity(dTable)
        Catch ex As Exception
            Dim msg = String.Format("CLS_DatosEmpresasDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Builds a query from whichever of Clave, Id, RFC and Nombre are filled in, combining them
    ''' with AND, and returns the first matching row mapped by GetEntity.
    ''' </summary>
    Public Function FindBy(Empresa As CLS_DatosEmpresasInfo) As CLS_DatosEmpresasInfo
        Try
            Dim cHeaderTableName As String = eBook.DataLayer.Functions.GetHeaderTableName(CLS_DatosEmpresasDAL.BookName, Me.ConnectionString)

            Dim sqlQuery As New Text.StringBuilder
            ' The "1=1" lets every optional filter below begin with AND without tracking whether
            ' it is the first one. If no filter is added, the query returns the whole table and
            ' GetEntity maps its first row.
            sqlQuery.AppendFormat("Select * from {0} where 1=1 ", cHeaderTableName)

            ' The emptiness check runs before Trim, so a Clave of only spaces passes it and adds
            ' the filter cve153 ='' after trimming.
            If Not String.IsNullOrEmpty(Empresa.Clave) Then
                sqlQuery.AppendFormat("AND {0} ='{1}' ", "cve153", Empresa.Clave.Trim.Replace("'", "''"))
            End If
            ' Id is tested first as text and then compared numerically, so only a value above zero
            ' adds a Num_Doc filter; "0" or a negative number adds none.
            If Not String.IsNullOrEmpty(Empresa.Id) Then
                If Empresa.Id > 0 Then
                    ' The Id value is appended unquoted, as a number.
                    sqlQuery.AppendFormat("AND {0} ={1} ", "Num_Doc", Empresa.Id)
                End If
            End If
            ' Trimmed and quote-escaped like Clave. For example, Clave "A1 " with RFC "X'Y" gives
            ' "Select * from T where 1=1 AND cve153 ='A1' AND txt205 ='X''Y' ".
            If Not String.IsNullOrEmpty(Empresa.RFC) Then
                sqlQuery.AppendFormat("AND {0} ='{1}' ", "txt205", Empresa.RFC.Trim.Replace("'", "''"))
            End If
            ' Nombre must match txt204 exactly after trimming, because the filter uses equality
            ' and not a partial match.
            If Not String.IsNullOrEmpty(Empresa.Nombre) Then
                sqlQuery.AppendFormat("AND {0} ='{1}' ", "txt204", Empresa.Nombre.Trim.Replace("'", "''"))
            End If

            ' Uses the backing field directly, which holds the same value as the ConnectionString
            ' property used elsewhere.
            Dim dTable As DataTable = SqlHelper.ExecuteDatatable(sqlQuery.ToString, Me.m_ConnectionString)

            Return GetEntity(dTable)
        Catch ex As Exception
            ' The message carries the GetEntityObject label, so log lines from FindBy look the
            ' same as those from the two lookups. A Nothing Empresa also ends here, as a wrapped
            ' NullReferenceException.
            Dim msg = String.Format("CLS_DatosEmpresasDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Sends every company property except Id to InsertinBook and returns whatever Integer that
    ''' call produces; Num_Doc is never in the list.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_DatosEmpresasInfo) As Integer
        Try
            ' A Nothing entity throws inside the Try, so the Catch below rewraps it. The caller
            ' then sees "CLS_DatosEmpresasDAL.Insert: No recibí el parámetro de DatosEmpresas."
            If EntityObject IsNot Nothing Then


                With EntityObject
                    ' Each entry pairs a column name with a property value. Entries built with two
                    ' arguments rely on CLS_FieldValues' own default field type, while the others
                    ' name a type explicitly.
                    Dim FieldsValuesEnc As New List(Of CLS_FieldValues)
                    With EntityObject

                        FieldsValuesEnc.Add(New CLS_FieldValues("txt204", .Nombre))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt205", .RFC))
                        ' Key columns such as cve153, clave_perfil and the bank keys are marked
                        ' Caracter so they are treated as text even when they hold only digits.
                        FieldsValuesEnc.Add(New CLS_FieldValues("cve153", .Clave, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt206", .Calle))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt207", .Colonia))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt208", .Poblacion))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt209", .Municipio))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt210", .Estado))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt211", .CP))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt212", .Telefono))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt213", .Telefono2))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt214", .Telefono3))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt215", .RegistroFonacot))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt216", .RegistroInfonavit))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt217", .RegistroSIEM))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt218", .RegistroEstatal))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt219", .Descripcion))
                        FieldsValuesEnc.Add(New CLS_FieldValues("REPRESENTANTE", .REPRESENTANTE))
                        FieldsValuesEnc.Add(New CLS_FieldValues("OCUPACION", .OCUPACION))
                        ' refunica, IVA and CLAVE_AUTOMATICA are the only columns marked Numero.
                        FieldsValuesEnc.Add(New CLS_FieldValues("refunica", .Refunica, eBook.DataLayer.ModEnums.FieldType.Numero))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_perfil", .ClavePerfil, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("banco", .Banco))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_grupo", .ClaveGrupo, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_banco", .ClaveBanco, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_sucursal", .ClaveSucursal, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("numero_contrato", .NumeroContrato))
                        FieldsValuesEnc.Add(New CLS_FieldValues("numero_cliente", .NumeroCliente))
                        FieldsValuesEnc.Add(New CLS_FieldValues("cuenta_cargo", .CuentaCargo))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_gestora", .ClaveGestora, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_prod_vales", .ClaveProdVales, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_prod_nomina", .ClaveProdNomina, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("sucursal_kit", .SucursalKit))
                        FieldsValuesEnc.Add(New CLS_FieldValues("preferencia", .Preferencia))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CUENTA_CONCENTRADORA", .CuentaConcentradora))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CUENTA_IVA", .CuentaIva))
                        FieldsValuesEnc.Add(New CLS_FieldValues("IVA", .Iva, eBook.DataLayer.ModEnums.FieldType.Numero))
                        FieldsValuesEnc.Add(New CLS_FieldValues("BANCO_FA", .BancoFA))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CONTRATO_FA", .ContratoFA))
                        FieldsValuesEnc.Add(New CLS_FieldValues("SUBCONTRATO_FA", .SubcontratoFA))

                        FieldsValuesEnc.Add(New CLS_FieldValues("NOMBRE_CORTO", .NombreCorto))
                        FieldsValuesEnc.Add(New CLS_FieldValues("PREFIJO", .Prefijo))
                        FieldsValuesEnc.Add(New CLS_FieldValues("REPLICA_CAT", .ReplicaCAT))
                        ' The CC flags, covering apply, next-day and weekend rules plus one flag
                        ' for each weekday, are all marked Logico.
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_APLICA", .CCAplica, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_APLICADIASIG", .CCAplicaDiaSIG, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_APLICAFINSEM", .CCAplicaFinSEM, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_LUN", .CCLun, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_MAR", .CCMar, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_MIE", .CCMie, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_JUE", .CCJue, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_VIE", .CCVie, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_SAB", .CCSab, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_DOM", .CCDom, eBook.DataLayer.ModEnums.FieldType.Logico))

                        ' The two CC hour values are marked Fecha, the only date-typed fields in
                        ' the list.
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_HORAINI", .CCHoraINI, eBook.DataLayer.ModEnums.FieldType.Fecha))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_HORAFIN", .CCHoraFIN, eBook.DataLayer.ModEnums.FieldType.Fecha))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CLAVE_AUTOMATICA", .ClaveAutomatica, eBook.DataLayer.ModEnums.FieldType.Numero))
                        FieldsValuesEnc.Add(New CLS_FieldValues("ACTIVIDAD", .Actividad))
                        FieldsValuesEnc.Add(New CLS_FieldValues("ORIGEN_RECURSO", .OrigenRecurso))

                        FieldsValuesEnc.Add(New CLS_FieldValues("REGIMEN_SAT", .RegimenSAT))
                        FieldsValuesEnc.Add(New CLS_FieldValues("APLICA_CRP", .AplicaCRP))
                        FieldsValuesEnc.Add(New CLS_FieldValues("PS_FISCAL", .PSFiscal))
                        FieldsValuesEnc.Add(New CLS_FieldValues("APLICA_UMA", .AplicaUMA))
                    End With

                    ' The third argument is Nothing, so only the header values in FieldsValuesEnc
                    ' are passed and no second collection goes with them.
                    Return eBook.DataLayer.Functions.InsertinBook(CLS_DatosEmpresasDAL.BookName, FieldsValuesEnc, Nothing, Me.ConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de DatosEmpresas.")
            End If
        Catch ex As Exception
            Dim msg = String.Format("CLS_DatosEmpresasDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Builds the same column list as Insert, field for field and type for type, with Id again left
    ''' out.
    ''' </summary>
    Public Function Update(EntityObject As CLS_DatosEmpresasInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then


                With EntityObject
                    Dim FieldsValuesEnc As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Any column added to or removed from Insert has to be changed here in the
                        ' same way, or the two methods will write different sets of columns.
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt204", .Nombre))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt205", .RFC))
                        FieldsValuesEnc.Add(New CLS_FieldValues("cve153", .Clave, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt206", .Calle))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt207", .Colonia))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt208", .Poblacion))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt209", .Municipio))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt210", .Estado))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt211", .CP))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt212", .Telefono))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt213", .Telefono2))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt214", .Telefono3))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt215", .RegistroFonacot))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt216", .RegistroInfonavit))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt217", .RegistroSIEM))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt218", .RegistroEstatal))
                        FieldsValuesEnc.Add(New CLS_FieldValues("txt219", .Descripcion))
                        FieldsValuesEnc.Add(New CLS_FieldValues("REPRESENTANTE", .REPRESENTANTE))
                        FieldsValuesEnc.Add(New CLS_FieldValues("OCUPACION", .OCUPACION))
                        FieldsValuesEnc.Add(New CLS_FieldValues("refunica", .Refunica, eBook.DataLayer.ModEnums.FieldType.Numero))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_perfil", .ClavePerfil, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("banco", .Banco))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_grupo", .ClaveGrupo, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_banco", .ClaveBanco, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_sucursal", .ClaveSucursal, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("numero_contrato", .NumeroContrato))
                        FieldsValuesEnc.Add(New CLS_FieldValues("numero_cliente", .NumeroCliente))
                        FieldsValuesEnc.Add(New CLS_FieldValues("cuenta_cargo", .CuentaCargo))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_gestora", .ClaveGestora, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_prod_vales", .ClaveProdVales, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("clave_prod_nomina", .ClaveProdNomina, eBook.DataLayer.ModEnums.FieldType.Caracter))
                        FieldsValuesEnc.Add(New CLS_FieldValues("sucursal_kit", .SucursalKit))
                        FieldsValuesEnc.Add(New CLS_FieldValues("preferencia", .Preferencia))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CUENTA_CONCENTRADORA", .CuentaConcentradora))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CUENTA_IVA", .CuentaIva))
                        FieldsValuesEnc.Add(New CLS_FieldValues("IVA", .Iva, eBook.DataLayer.ModEnums.FieldType.Numero))
                        FieldsValuesEnc.Add(New CLS_FieldValues("BANCO_FA", .BancoFA))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CONTRATO_FA", .ContratoFA))
                        FieldsValuesEnc.Add(New CLS_FieldValues("SUBCONTRATO_FA", .SubcontratoFA))

                        FieldsValuesEnc.Add(New CLS_FieldValues("NOMBRE_CORTO", .NombreCorto))
                        FieldsValuesEnc.Add(New CLS_FieldValues("PREFIJO", .Prefijo))
                        FieldsValuesEnc.Add(New CLS_FieldValues("REPLICA_CAT", .ReplicaCAT))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_APLICA", .CCAplica, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_APLICADIASIG", .CCAplicaDiaSIG, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_APLICAFINSEM", .CCAplicaFinSEM, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_LUN", .CCLun, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_MAR", .CCMar, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_MIE", .CCMie, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_JUE", .CCJue, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_VIE", .CCVie, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_SAB", .CCSab, eBook.DataLayer.ModEnums.FieldType.Logico))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_DOM", .CCDom, eBook.DataLayer.ModEnums.FieldType.Logico))

                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_HORAINI", .CCHoraINI, eBook.DataLayer.ModEnums.FieldType.Fecha))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CC_HORAFIN", .CCHoraFIN, eBook.DataLayer.ModEnums.FieldType.Fecha))
                        FieldsValuesEnc.Add(New CLS_FieldValues("CLAVE_AUTOMATICA", .ClaveAutomatica, eBook.DataLayer.ModEnums.FieldType.Numero))
                        FieldsValuesEnc.Add(New CLS_FieldValues("ACTIVIDAD", .Actividad))
                        FieldsValuesEnc.Add(New CLS_FieldValues("ORIGEN_RECURSO", .OrigenRecurso))

                        FieldsValuesEnc.Add(New CLS_FieldValues("REGIMEN_SAT", .RegimenSAT))
                        FieldsValuesEnc.Add(New CLS_FieldValues("APLICA_CRP", .AplicaCRP))
                        FieldsValuesEnc.Add(New CLS_FieldValues("PS_FISCAL", .PSFiscal))
                        FieldsValuesEnc.Add(New CLS_FieldValues("APLICA_UMA", .AplicaUMA))
                    End With

                    ' Makes the same InsertinBook call as Insert, with the same book name, list,
                    ' Nothing third argument and connection string, and returns its Integer
                    ' result.
                    Return eBook.DataLayer.Functions.InsertinBook(CLS_DatosEmpresasDAL.BookName, FieldsValuesEnc, Nothing, Me.ConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de DatosEmpresas.")
            End If
        Catch ex As Exception
            ' Failures here carry the "Insert:" label, so in the console log they cannot be told
            ' apart from failures in Insert.
            Dim msg = String.Format("CLS_DatosEmpresasDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Returns one row for each distinct pair of company name (txt204) and key (cve153), as a
    ''' DataTable rather than entity objects.
    ''' </summary>
    Public Function GetKeyBusiness() As DataTable
        Try
            Dim sqlQuery As New Text.StringBuilder
            sqlQuery.AppendLine("SELECT ")
            sqlQuery.AppendFormat(" {0}, ", "txt204")
            sqlQuery.AppendFormat("{0} ", "cve153")
            ' Uses the fixed table name dbENC102 rather than GetHeaderTableName, so this query
            ' does not follow a book mapped to another table.
            sqlQuery.AppendFormat("FROM {0} ", HeaderTableName)
            ' Grouping by both columns removes duplicate pairs. Two rows with key A1 and name "X"
            ' give one result row, but A1 with names "X" and "Y" give two.
            sqlQuery.AppendFormat("GROUP BY {0}, {1}", "cve153", "txt204")

            ' The finished text reads "SELECT " plus a line break, then " txt204, cve153 FROM
            ' dbENC102 GROUP BY cve153, txt204".
            Return SqlHelper.ExecuteDatatable(sqlQuery.ToString, m_ConnectionString)

        Catch ex As Exception
            ' Unlike the other methods, this one writes nothing to the console; it only rethrows
            ' with the "GetKeyBusiness:" prefix and no space after the colon.
            Throw New Exception(String.Format("GetKeyBusiness:{0}", ex.Message))
        End Try
    End Function
End Class
End Namespace
