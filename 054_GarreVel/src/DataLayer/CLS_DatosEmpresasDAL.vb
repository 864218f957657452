' Maps one company record between the header table of an electronic book and a
' CLS_DatosEmpresasInfo entity, and also returns a list of name/key pairs. Each read first
' resolves the header table name from BookName, then runs a query, then hands the resulting
' DataTable to GetEntity. GetEntity turns the first row into an entity, or gives Nothing when
' there are no rows. Writes go the other way: Insert and Update flatten the entity into a list of
' field/value pairs and pass it, with BookName, to the book library's InsertinBook routine. Every
' method uses the one connection string set by the constructors.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Namespace DataLayer
''' <summary>
''' Holds no state besides the connection string, and each method issues its own query, so one
''' instance can serve many calls in sequence.
''' </summary>
Public Class CLS_DatosEmpresasDAL
    'Header
    Public Const BookName As String = "Datos de Empresas"
    Public Const SubSetName As String = "SubSet-Datos de Empresas"
    'Header
    Public Const HeaderTableName As String = "dbENC102"
    'Detail
    Public Const DetailTableName As String = "dbDET102"

#Region "<Properties>"
    ''' <summary>
    ''' Backing field for ConnectionString. FindBy and GetKeyBusiness read it directly while the
    ''' other methods go through the property, which returns the same value.
    ''' </summary>
    Private m_ConnectionString As String
    ''' <summary>
    ''' Set by the constructors; assigning it later sends every subsequent call, including the
    ''' table-name lookup, to the new database.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' A Nothing, empty or whitespace-only argument falls back to CONFIG.SystemConnectionString, so
    ''' passing "   " behaves exactly like calling the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        If String.IsNullOrWhiteSpace(ConnectionString) Then
            Me.ConnectionString = CONFIG.SystemConnectionString
        Else
            m_ConnectionString = ConnectionString
        End If
    End Sub

    ''' <summary>
    ''' The backing field is still Nothing when this runs, so the test always succeeds and this
    ''' constructor always takes CONFIG.SystemConnectionString.
    ''' </summary>
    Public Sub New()
        If String.IsNullOrWhiteSpace(ConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
    End Sub

    ''' <summary>
    ''' Converts the first row of dt into a new entity, reading each column by name. Rows after the
    ''' first are ignored. A Nothing or empty table yields Nothing, which GetEntityObject and FindBy
    ''' return to their callers unchanged.
    ''' </summary>
    Public Function GetEntity(dt As DataTable) As CLS_DatosEmpresasInfo
        Dim result As CLS_DatosEmpresasInfo = Nothing
        Try
            Dim appEntity As CLS_DatosEmpresasInfo = Nothing
            ' The count check keeps dt.Rows(0) from being read on an empty result set, where there
            ' is no row to index.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                appEntity = New CLS_DatosEmpresasInfo
                ' A DBNull cell becomes an empty string before assignment, and any other value is
                ' assigned as read. For example, a Num_Doc of 17 gives Id 17 and a NULL txt204
                ' gives Nombre "". IIf evaluates both branches, which is harmless here because
                ' reading a DBNull cell by name does not throw.
                appEntity.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                appEntity.Nombre = IIf(IsDBNull(dt.Rows(0).Item("txt204")), "", dt.Rows(0).Item("txt204"))
                appEntity.RFC = IIf(IsDBNull(dt.Rows(0).Item("txt205")), "", dt.Rows(0).Item("txt205"))
                appEntity.Clave = IIf(IsDBNull(dt.Rows(0).Item("cve153")), "", dt.Rows(0).Item("cve153"))
                appEntity.Calle = IIf(IsDBNull(dt.Rows(0).Item("txt206")), "", dt.Rows(0).Item("txt206"))
                appEntity.Colonia = IIf(IsDBNull(dt.Rows(0).Item("txt207")), "", dt.Rows(0).Item("txt207"))
                appEntity.Poblacion = IIf(IsDBNull(dt.Rows(0).Item("txt208")), "", dt.Rows(0).Item("txt208"))
                appEntity.Municipio = IIf(IsDBNull(dt.Rows(0).Item("txt209")), "", dt.Rows(0).Item("txt209"))
                appEntity.Estado = IIf(IsDBNull(dt.Rows(0).Item("txt210")), "", dt.Rows(0).Item("txt210"))
                appEntity.CP = IIf(IsDBNull(dt.Rows(0).Item("txt211")), "", dt.Rows(0).Item("txt211"))
                appEntity.Telefono = IIf(IsDBNull(dt.Rows(0).Item("txt212")), "", dt.Rows(0).Item("txt212"))
                appEntity.Telefono2 = IIf(IsDBNull(dt.Rows(0).Item("txt213")), "", dt.Rows(0).Item("txt213"))
                appEntity.Telefono3 = IIf(IsDBNull(dt.Rows(0).Item("txt214")), "", dt.Rows(0).Item("txt214"))

                appEntity.RegistroFonacot = IIf(IsDBNull(dt.Rows(0).Item("txt215")), "", dt.Rows(0).Item("txt215"))
                appEntity.RegistroInfonavit = IIf(IsDBNull(dt.Rows(0).Item("txt216")), "", dt.Rows(0).Item("txt216"))
                appEntity.RegistroSIEM = IIf(IsDBNull(dt.Rows(0).Item("txt217")), "", dt.Rows(0).Item("txt217"))
                appEntity.RegistroEstatal = IIf(IsDBNull(dt.Rows(0).Item("txt218")), "", dt.Rows(0).Item("txt218"))
                appEntity.Descripcion = IIf(IsDBNull(dt.Rows(0).Item("txt219")), "", dt.Rows(0).Item("txt219"))

                ' From here the columns are read by their own names rather than txt/cve codes. The
                ' same names appear as FieldKeys members in Insert and Update, so a column added
                ' here needs a matching entry in both lists to be written back.
                appEntity.REPRESENTANTE = IIf(IsDBNull(dt.Rows(0).Item("REPRESENTANTE")), "", dt.Rows(0).Item("REPRESENTANTE"))
                appEntity.OCUPACION = IIf(IsDBNull(dt.Rows(0).Item("OCUPACION")), "", dt.Rows(0).Item("OCUPACION"))
                appEntity.Refunica = IIf(IsDBNull(dt.Rows(0).Item("refunica")), "", dt.Rows(0).Item("refunica"))
                appEntity.ClavePerfil = IIf(IsDBNull(dt.Rows(0).Item("clave_perfil")), "", dt.Rows(0).Item("clave_perfil"))
                appEntity.Banco = IIf(IsDBNull(dt.Rows(0).Item("banco")), "", dt.Rows(0).Item("banco"))
                appEntity.ClaveGrupo = IIf(IsDBNull(dt.Rows(0).Item("clave_grupo")), "", dt.Rows(0).Item("clave_grupo"))
                appEntity.ClaveBanco = IIf(IsDBNull(dt.Rows(0).Item("clave_banco")), "", dt.Rows(0).Item("clave_banco"))
                appEntity.ClaveSucursal = IIf(IsDBNull(dt.Rows(0).Item("clave_sucursal")), "", dt.Rows(0).Item("clave_sucursal"))
                appEntity.NumeroContrato = IIf(IsDBNull(dt.Rows(0).Item("numero_contrato")), "", dt.Rows(0).Item("numero_contrato"))
                appEntity.NumeroCliente = IIf(IsDBNull(dt.Rows(0).Item("numero_cliente")), "", dt.Rows(0).Item("numero_cliente"))
                appEntity.CuentaCargo = IIf(IsDBNull(dt.Rows(0).Item("cuenta_cargo")), "", dt.Rows(0).Item("cuenta_cargo"))
                appEntity.ClaveGestora = IIf(IsDBNull(dt.Rows(0).Item("clave_gestora")), "", dt.Rows(0).Item("clave_gestora"))
                appEntity.ClaveProdVales = IIf(IsDBNull(dt.Rows(0).Item("clave_prod_vales")), "", dt.Rows(0).Item("clave_prod_vales"))
                appEntity.ClaveProdNomina = IIf(IsDBNull(dt.Rows(0).Item("clave_prod_nomina")), "", dt.Rows(0).Item("clave_prod_nomina"))
                appEntity.SucursalKit = IIf(IsDBNull(dt.Rows(0).Item("sucursal_kit")), "", dt.Rows(0).Item("sucursal_kit"))
                appEntity.Preferencia = IIf(IsDBNull(dt.Rows(0).Item("preferencia")), "", dt.Rows(0).Item("preferencia"))

                appEntity.CuentaConcentradora = IIf(IsDBNull(dt.Rows(0).Item("CUENTA_CONCENTRADORA")), "", dt.Rows(0).Item("CUENTA_CONCENTRADORA"))
                appEntity.CuentaIva = IIf(IsDBNull(dt.Rows(0).Item("CUENTA_IVA")), "", dt.Rows(0).Item("CUENTA_IVA"))
                appEntity.Iva = IIf(IsDBNull(dt.Rows(0).Item("IVA")), "", dt.Rows(0).Item("IVA"))
                appEntity.BancoFA = IIf(IsDBNull(dt.Rows(0).Item("BANCO_FA")), "", dt.Rows(0).Item("BANCO_FA"))
                appEntity.ContratoFA = IIf(IsDBNull(dt.Rows(0).Item("CONTRATO_FA")), "", dt.Rows(0).Item("CONTRATO_FA"))
                appEntity.SubcontratoFA = IIf(IsDBNull(dt.Rows(0).Item("SUBCONTRATO_FA")), "", dt.Rows(0).Item("SUBCONTRATO_FA"))
                appEntity.NombreCorto = IIf(IsDBNull(dt.Rows(0).Item("NOMBRE_CORTO")), "", dt.Rows(0).Item("NOMBRE_CORTO"))
                appEntity.Prefijo = IIf(IsDBNull(dt.Rows(0).Item("PREFIJO")), "", dt.Rows(0).Item("PREFIJO"))
                appEntity.ReplicaCAT = IIf(IsDBNull(dt.Rows(0).Item("REPLICA_CAT")), "", dt.Rows(0).Item("REPLICA_CAT"))

                ' Insert and Update tag the ten CC_ flag columns as Numerica and
                ' CC_HORAINI/CC_HORAFIN as FechaSQL. Here they are read like every other column,
                ' with DBNull mapped to "".
                appEntity.CCAplica = IIf(IsDBNull(dt.Rows(0).Item("CC_APLICA")), "", dt.Rows(0).Item("CC_APLICA"))
                appEntity.CCAplicaDiaSIG = IIf(IsDBNull(dt.Rows(0).Item("CC_APLICADIASIG")), "", dt.Rows(0).Item("CC_APLICADIASIG"))
                appEntity.CCAplicaFinSEM = IIf(IsDBNull(dt.Rows(0).Item("CC_APLICAFINSEM")), "", dt.Rows(0).Item("CC_APLICAFINSEM"))
                appEntity.CCLun = IIf(IsDBNull(dt.Rows(0).Item("CC_LUN")), "", dt.Rows(0).Item("CC_LUN"))
                appEntity.CCMar = IIf(IsDBNull(dt.Rows(0).Item("CC_MAR")), "", dt.Rows(0).Item("CC_MAR"))
                appEntity.CCMie = IIf(IsDBNull(dt.Rows(0).Item("CC_MIE")), "", dt.Rows(0).Item("CC_MIE"))
                appEntity.CCJue = IIf(IsDBNull(dt.Rows(0).Item("CC_JUE")), "", dt.Rows(0).Item("CC_JUE"))
                appEntity.CCVie = IIf(IsDBNull(dt.Rows(0).Item("CC_VIE")), "", dt.Rows(0).Item("CC_VIE"))
                appEntity.CCSab = IIf(IsDBNull(dt.Rows(0).Item("CC_SAB")), "", dt.Rows(0).Item("CC_SAB"))
                appEntity.CCDom = IIf(IsDBNull(dt.Rows(0).Item("CC_DOM")), "", dt.Rows(0).Item("CC_DOM"))
                appEntity.CCHoraINI = IIf(IsDBNull(dt.Rows(0).Item("CC_HORAINI")), "", dt.Rows(0).Item("CC_HORAINI"))
                appEntity.CCHoraFIN = IIf(IsDBNull(dt.Rows(0).Item("CC_HORAFIN")), "", dt.Rows(0).Item("CC_HORAFIN"))
                appEntity.ClaveAutomatica = IIf(IsDBNull(dt.Rows(0).Item("CLAVE_AUTOMATICA")), "", dt.Rows(0).Item("CLAVE_AUTOMATICA"))
                appEntity.Actividad = IIf(IsDBNull(dt.Rows(0).Item("ACTIVIDAD")), "", dt.Rows(0).Item("ACTIVIDAD"))
                appEntity.OrigenRecurso = IIf(IsDBNull(dt.Rows(0).Item("ORIGEN_RECURSO")), "", dt.Rows(0).Item("ORIGEN_RECURSO"))

                ' GetEntity, Insert and Update list the fields in the same order, apart from Id,
                ' which only GetEntity reads. Keeping that order makes a side-by-side check easy
                ' when a column is added.
                appEntity.RegimenSAT = IIf(IsDBNull(dt.Rows(0).Item("REGIMEN_SAT")), "", dt.Rows(0).Item("REGIMEN_SAT"))
                appEntity.AplicaCRP = IIf(IsDBNull(dt.Rows(0).Item("APLICA_CRP")), "", dt.Rows(0).Item("APLICA_CRP"))
                appEntity.PSFiscal = IIf(IsDBNull(dt.Rows(0).Item("PS_FISCAL")), "", dt.Rows(0).Item("PS_FISCAL"))
                appEntity.AplicaUMA = IIf(IsDBNull(dt.Rows(0).Item("APLICA_UMA")), "", dt.Rows(0).Item("APLICA_UMA"))
            End If
            ' result stays Nothing until this assignment, so it is Nothing whenever the table had
            ' no rows.
            result = appEntity
        Catch ex As System.Exception
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Looks up the company whose num_doc equals Id, resolving the header table name from BookName
    ''' on each call. Id is an Integer, so it is formatted straight into the SQL text as digits: for
    ''' Id 42 the query ends "where num_doc = 42". No matching row gives Nothing through GetEntity.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_DatosEmpresasInfo
        Dim appEntity As CLS_DatosEmpresasInfo
        Dim dt As DataTable
        Dim HeaderTableName As String
        Dim sqlQuery As String
        'Obtiene el nombre de la tabla.
        Try

            ' The local HeaderTableName shadows the class constant, so the table queried is the
            ' one returned for BookName, not the fixed constant.
            HeaderTableName = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, ConnectionString)
            sqlQuery = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            dt = SqlHelper.ExecuteDatatable(sqlQuery, ConnectionString)
            appEntity = GetEntity(dt)
        Catch ex As System.Exception
            ' Any failure, whether from table resolution, the query or mapping, is written to the
            ' console and rethrown as a new exception. Its message is this prefix plus the
            ' original message, e.g. "CLS_DatosEmpresasDAL.GetEntityObject: " followed by the
            ' server's error text.
            Dim msg As String = $"CLS_DatosEmpresasDAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try
        Return appEntity
    End Function

    Public Function GetEntityObject(Id As String) As CLS_DatosEmpresasInfo
        Dim appEntity As CLS_DatosEmpresasInfo
        Dim dt As DataTable
        Dim HeaderTableName As String
        Dim sqlQuery As String
        'Obtiene el nombre de la tabla.
        Try
            HeaderTableName = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, ConnectionString)
            sqlQuery = String.Format("Select * from {0} where {1} = @Clave", HeaderTableName, FieldKeys.cve153)
            ' The Using blocks dispose the connection, command and adapter even when Fill throws.
            ' Fill opens the closed connection itself and closes it when done, so no explicit Open
            ' is needed.
            Using cn As New SqlConnection(ConnectionString)
                Using cmd As New SqlCommand(sqlQuery, cn)
                    ' A Nothing Id is sent as DBNull. Under standard SQL NULL comparison, "= NULL"
                    ' matches no row, so the table stays empty and GetEntity returns Nothing. The
                    ' value is compared as given, untrimmed, whereas FindBy trims its text values.
                    cmd.Parameters.AddWithValue("@Clave", If(CObj(Id), DBNull.Value))
                    Using da As New SqlDataAdapter(cmd)
                        dt = New DataTable()
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            ' dt is assigned only inside the innermost Using, so reaching this line means Fill
            ' completed.
            appEntity = GetEntity(dt)
        Catch ex As System.Exception
            Dim msg As String = $"CLS_DatosEmpresasDAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(msg)
            Throw New System.Exception(msg)
        End Try
        Return appEntity
    End Function

    ''' <summary>
    ''' Searches by whichever of Clave, Id, RFC and Nombre are filled in on Empresa, combining them
    ''' with AND as equality tests. It returns the first matching row as an entity. A Nothing
    ''' Empresa fails on the first property read and surfaces as the wrapped exception from the
    ''' catch below.
    ''' </summary>
    Public Function FindBy(Empresa As CLS_DatosEmpresasInfo) As CLS_DatosEmpresasInfo
        Dim appEntity As CLS_DatosEmpresasInfo
        Dim dt As DataTable
        Dim HeaderTableName As String


        'Obtiene el nombre de la tabla.
        Try
            HeaderTableName = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, ConnectionString)
            Dim sqlQuery As StringBuilder = New StringBuilder()
            ' "where 1=1" lets every optional filter start with "AND " whether or not an earlier
            ' filter was added. With no filter set, the query returns the whole table and
            ' GetEntity takes its first row.
            sqlQuery.AppendFormat("Select * from {0} where 1=1 ", HeaderTableName)

            If Not String.IsNullOrEmpty(Empresa.Clave) Then
                ' Text values are trimmed and their single quotes doubled before being placed
                ' between quotes, so a Clave of " a'b " becomes the literal 'a''b'.
                sqlQuery.AppendFormat("AND {0} ='{1}' ", FieldKeys.cve153, Empresa.Clave.Trim.Replace("'", "''"))
            End If

            ' The Id filter is added only when Id is non-empty and greater than zero, so an Id of
            ' 0 leaves the search to the other fields. Unlike the text filters, it is written
            ' without quotes.
            If Not String.IsNullOrEmpty(Empresa.Id) AndAlso Empresa.Id > 0 Then
                sqlQuery.AppendFormat("AND {0} ={1} ", FieldKeys.Num_Doc, Empresa.Id)
            End If

            If Not String.IsNullOrEmpty(Empresa.RFC) Then
                ' RFC and Nombre are compared with "=", not with a pattern, so a partial name or
                ' RFC finds nothing.
                sqlQuery.AppendFormat("AND {0} ='{1}' ", FieldKeys.txt205.ToString, Empresa.RFC.Trim.Replace("'", "''"))
            End If

            If Not String.IsNullOrEmpty(Empresa.Nombre) Then
                sqlQuery.AppendFormat("AND {0} ='{1}' ", FieldKeys.txt204.ToString, Empresa.Nombre.Trim.Replace("'", "''"))
            End If


            ' For example, Clave "A1", RFC "X", Id 0 and an empty Nombre append two conditions:
            ' "where 1=1 AND <cve153 column> ='A1' AND <txt205 column> ='X' ".
            dt = SqlHelper.ExecuteDatatable(sqlQuery.ToString, m_ConnectionString)
            appEntity = Me.GetEntity(dt)
        Catch ex As System.Exception
            ' Failures are logged to the console and rethrown with the prefix built here, the same
            ' handling as the lookups above.
            Dim Mensaje As String = String.Format("CLS_DatosEmpresasDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Mensaje)
            Throw New System.Exception(Mensaje)
        End Try
        Return appEntity
    End Function

    ''' <summary>
    ''' Builds one field/value entry per entity field and returns the integer that InsertinBook
    ''' gives back. Id is not among the values passed, so the entity's record number plays no part
    ''' in the write.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_DatosEmpresasInfo) As Integer
        Dim Reg As Integer
        Dim arrValues As List(Of CLS_FieldValues)
        Try
            ' A Nothing entity throws inside the Try, so the caller sees it rewrapped as
            ' "CLS_DatosEmpresasDAL.Insert: No recibí el parámetro de DatosEmpresas."
            If EntityObject IsNot Nothing Then
                arrValues = New List(Of CLS_FieldValues)()
                With EntityObject
                    ' Each CLS_FieldValues pairs a FieldKeys column with an entity value. Entries
                    ' built with two arguments carry no explicit FieldType, while the others are
                    ' tagged CadenaSQL, ImporteSQL, Numerica or FechaSQL.
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt204, .Nombre))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt205, .RFC))
                    ' Clave is tagged CadenaSQL; GetEntityObject(String) and FindBy search on this
                    ' same cve153 column, so what is stored here is what those lookups compare
                    ' against.
                    arrValues.Add(New CLS_FieldValues(FieldKeys.cve153, .Clave, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt206, .Calle))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt207, .Colonia))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt208, .Poblacion))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt209, .Municipio))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt210, .Estado))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt211, .CP))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt212, .Telefono))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt213, .Telefono2))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt214, .Telefono3))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt215, .RegistroFonacot))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt216, .RegistroInfonavit))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt217, .RegistroSIEM))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt218, .RegistroEstatal))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt219, .Descripcion))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.REPRESENTANTE, .REPRESENTANTE))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.OCUPACION, .OCUPACION))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.refunica, .Refunica, ModEnums.FieldType.ImporteSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_perfil, .ClavePerfil, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.banco, .Banco))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_grupo, .ClaveGrupo, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_banco, .ClaveBanco, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_sucursal, .ClaveSucursal, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.numero_contrato, .NumeroContrato))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.numero_cliente, .NumeroCliente))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.cuenta_cargo, .CuentaCargo))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_gestora, .ClaveGestora, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_prod_vales, .ClaveProdVales, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_prod_nomina, .ClaveProdNomina, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.sucursal_kit, .SucursalKit))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.preferencia, .Preferencia))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.CUENTA_CONCENTRADORA, .CuentaConcentradora))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CUENTA_IVA, .CuentaIva))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.IVA, .Iva, ModEnums.FieldType.ImporteSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.BANCO_FA, .BancoFA))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CONTRATO_FA, .ContratoFA))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.SUBCONTRATO_FA, .SubcontratoFA))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.NOMBRE_CORTO, .NombreCorto))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.PREFIJO, .Prefijo))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.REPLICA_CAT, .ReplicaCAT))

                    ' All ten CC_ flag columns are tagged Numerica, and the two CC_HORA columns
                    ' below them are tagged FechaSQL.
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_APLICA, .CCAplica, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_APLICADIASIG, .CCAplicaDiaSIG, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_APLICAFINSEM, .CCAplicaFinSEM, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_LUN, .CCLun, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_MAR, .CCMar, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_MIE, .CCMie, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_JUE, .CCJue, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_VIE, .CCVie, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_SAB, .CCSab, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_DOM, .CCDom, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_HORAINI, .CCHoraINI, ModEnums.FieldType.FechaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_HORAFIN, .CCHoraFIN, ModEnums.FieldType.FechaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CLAVE_AUTOMATICA, .ClaveAutomatica, ModEnums.FieldType.ImporteSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.ACTIVIDAD, .Actividad))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.ORIGEN_RECURSO, .OrigenRecurso))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.REGIMEN_SAT, .RegimenSAT))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.APLICA_CRP, .AplicaCRP))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.PS_FISCAL, .PSFiscal))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.APLICA_UMA, .AplicaUMA))
                End With
                'Guarda información en libro electrónico.
                Reg = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, arrValues, Nothing, ConnectionString)
            Else
                Throw New System.Exception("No recibí el parámetro de DatosEmpresas.")
            End If
        Catch ex As System.Exception
            ' As with the reads, the message is written to the console before being rethrown with
            ' the method prefix.
            Dim Mensaje As String = String.Format("CLS_DatosEmpresasDAL.Insert: {0}", ex.Message)
            Console.WriteLine(Mensaje)
            Throw New System.Exception(Mensaje)
        End Try
        Return Reg
    End Function

    ''' <summary>
    ''' Builds the same field list as Insert, field for field and with the same FieldType tags, then
    ''' hands it with BookName to the book library. As in Insert, Id is not among the values.
    ''' </summary>
    Public Function Update(EntityObject As CLS_DatosEmpresasInfo) As Integer
        Dim Reg As Integer
        Dim arrValues As List(Of CLS_FieldValues)
        Try
            ' A Nothing entity is thrown inside the Try and rewrapped by the catch below, as in
            ' Insert.
            If EntityObject IsNot Nothing Then
                arrValues = New List(Of CLS_FieldValues)()
                With EntityObject
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt204, .Nombre))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt205, .RFC))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.cve153, .Clave, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt206, .Calle))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt207, .Colonia))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt208, .Poblacion))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt209, .Municipio))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt210, .Estado))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt211, .CP))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt212, .Telefono))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt213, .Telefono2))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt214, .Telefono3))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt215, .RegistroFonacot))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt216, .RegistroInfonavit))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt217, .RegistroSIEM))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt218, .RegistroEstatal))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.txt219, .Descripcion))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.REPRESENTANTE, .REPRESENTANTE))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.OCUPACION, .OCUPACION))

                    ' Keep this list in step with Insert's: both must name the same FieldKeys with
                    ' the same FieldType for a field to be stored the same way by either method.
                    arrValues.Add(New CLS_FieldValues(FieldKeys.refunica, .Refunica, ModEnums.FieldType.ImporteSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_perfil, .ClavePerfil, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.banco, .Banco))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_grupo, .ClaveGrupo, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_banco, .ClaveBanco, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_sucursal, .ClaveSucursal, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.numero_contrato, .NumeroContrato))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.numero_cliente, .NumeroCliente))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.cuenta_cargo, .CuentaCargo))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_gestora, .ClaveGestora, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_prod_vales, .ClaveProdVales, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.clave_prod_nomina, .ClaveProdNomina, ModEnums.FieldType.CadenaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.sucursal_kit, .SucursalKit))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.preferencia, .Preferencia))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.CUENTA_CONCENTRADORA, .CuentaConcentradora))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CUENTA_IVA, .CuentaIva))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.IVA, .Iva, ModEnums.FieldType.ImporteSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.BANCO_FA, .BancoFA))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CONTRATO_FA, .ContratoFA))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.SUBCONTRATO_FA, .SubcontratoFA))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.NOMBRE_CORTO, .NombreCorto))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.PREFIJO, .Prefijo))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.REPLICA_CAT, .ReplicaCAT))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_APLICA, .CCAplica, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_APLICADIASIG, .CCAplicaDiaSIG, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_APLICAFINSEM, .CCAplicaFinSEM, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_LUN, .CCLun, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_MAR, .CCMar, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_MIE, .CCMie, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_JUE, .CCJue, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_VIE, .CCVie, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_SAB, .CCSab, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_DOM, .CCDom, ModEnums.FieldType.Numerica))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_HORAINI, .CCHoraINI, ModEnums.FieldType.FechaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CC_HORAFIN, .CCHoraFIN, ModEnums.FieldType.FechaSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.CLAVE_AUTOMATICA, .ClaveAutomatica, ModEnums.FieldType.ImporteSQL))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.ACTIVIDAD, .Actividad))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.ORIGEN_RECURSO, .OrigenRecurso))

                    arrValues.Add(New CLS_FieldValues(FieldKeys.REGIMEN_SAT, .RegimenSAT))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.APLICA_CRP, .AplicaCRP))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.PS_FISCAL, .PSFiscal))
                    arrValues.Add(New CLS_FieldValues(FieldKeys.APLICA_UMA, .AplicaUMA))
                End With
                'Guarda información en libro electrónico.
                Reg = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, arrValues, Nothing, ConnectionString)
            Else
                Throw New System.Exception("No recibí el parámetro de DatosEmpresas.")
            End If
        Catch ex As System.Exception
            Dim Mensaje As String = String.Format("CLS_DatosEmpresasDAL.Insert: {0}", ex.Message)
            Console.WriteLine(Mensaje)
            Throw New System.Exception(Mensaje)
        End Try
        Return Reg
    End Function

    ''' <summary>
    ''' Returns a DataTable of the distinct Nombre/Clave pairs, the txt204 and cve153 columns, found
    ''' in the header table.
    ''' </summary>
    Public Function GetKeyBusiness() As DataTable
        Dim dt As DataTable
        Try
            Dim strEmpresas As StringBuilder = New StringBuilder()
            ' AppendLine puts a line break after SELECT, which SQL treats as ordinary whitespace
            ' between keywords.
            strEmpresas.AppendLine("SELECT ")
            strEmpresas.AppendFormat(" {0}, ", FieldKeys.txt204)
            strEmpresas.AppendFormat("{0} ", FieldKeys.cve153)
            ' Here HeaderTableName is the class constant, since this method declares no local of
            ' that name; the other reads resolve the table through GetHeaderTableName instead.
            strEmpresas.AppendFormat("FROM {0} ", HeaderTableName)
            ' GROUP BY over both columns collapses duplicates. Two rows with Clave "A1" and the
            ' same name give one row, while Clave "A1" with two different names gives two rows. No
            ' ORDER BY is given, so row order is whatever the server returns.
            strEmpresas.AppendFormat("GROUP BY {0}, {1}", FieldKeys.cve153, FieldKeys.txt204)
            dt = SqlHelper.ExecuteDatatable(strEmpresas.ToString, m_ConnectionString)
        Catch ex As Exception
            ' Unlike the other methods, this one writes nothing to the console; the failure
            ' message is only prefixed with "GetKeyBusiness:" and rethrown.
            Throw New Exception(String.Format("GetKeyBusiness:{0}", ex.Message))
        End Try
        Return dt
    End Function
End Class
End Namespace
