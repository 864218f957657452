' Writes payroll data into the database named by the connection string that every method receives.
' The data comes either from a parsed stamped receipt (a comprobanteInfo plus one Recibo line) or
' from a worker DataRow, and the class keeps no state of its own. Most catalog imports first run a
' SELECT for an existing row and return early; otherwise they fill a Hashtable of @-named
' parameters and call an sp_XML_ procedure through SqlHelper. Parent keys are recomputed through
' the Get lookups rather than passed in. A lookup returns the stored key, or MAX plus one padded
' by FormatoClave, so parents must be stored before children for the keys to match. Methods
' wrapped in Try show exceptions in a MessageBox and swallow them.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity
Imports LORVAVEX.EVRERA.DataAccess

Namespace ESPIRIT.DataLayer
''' <summary>
''' Has no fields besides the constant, so one instance can serve several target databases in turn;
''' each call is independent apart from the rows earlier calls left in the database.
''' </summary>
Public Class CLS_ImportarXMLEspiritDAL
    Public Const BookName As String = "Clase"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal built with
    ''' String.Format, e.g. ABC'D becomes ABC''D. Nothing is passed through unchanged, and
    ''' String.Format renders a Nothing argument as an empty string.
    ''' </summary>
    Private Shared Function ValorSql(ByVal valor As String) As String
        If valor Is Nothing Then Return valor
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Seeds the group catalog once. If a group with key XML001 exists it returns at once;
    ''' otherwise it inserts that group with today's date as six yyMMdd digits and then empties
    ''' dbENC49, the table the concept imports fill and GetExisteConcepto reads. The truncation
    ''' therefore runs only on the call that creates XML001. A database that already has the group
    ''' keeps its concepts.
    ''' </summary>
    Public Function ImportarCatGrupoEmpresarialXML(ByVal ConnexionEspirit As String) As Integer

        Try

            Dim query As String

            query = String.Format("SELECT * FROM dbCAT_GRUPOS WHERE (CLAVE = 'XML001')")
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            ' Only presence matters: any row with key XML001 ends the method before both the
            ' insert and the truncation.
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            ' Positional INSERT with no column list, so the four values must match the column
            ' order of dbCAT_GRUPOS. GetClaveGrupo later returns a stored CLAVE and falls back to
            ' this same XML001 key when the table is empty.
            query = String.Format("INSERT INTO dbCAT_GRUPOS VALUES('XML001','GRUPO UNICO','LORVAVEX','" & Format(Now.Date, "yyMMdd") & "')")
            SqlHelper.ExecuteNonQuery(query, ConnexionEspirit)

            ' Runs only after the insert succeeds; a failing insert jumps to the Catch and leaves
            ' dbENC49 untouched.
            query = String.Format("TRUNCATE TABLE dbENC49")
            SqlHelper.ExecuteNonQuery(query, ConnexionEspirit)

            Return 0

        Catch ex As Exception
            ' The error is only displayed. Control leaves the Try and the function ends with the
            ' Integer default 0, the same value the success paths return, so the result never
            ' signals failure.
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatGrupoEmpresarialXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Registers the issuing company of a receipt, identified solely by its upper-cased, trimmed
    ''' RFC in dbENC102.txt205. When the RFC is found nothing is updated. Otherwise GetClaveEmpresa
    ''' repeats the lookup, finds no row, and returns the next free three-digit key. That key is
    ''' stored with the group key, both profile values and the issuer's address.
    ''' </summary>
    Public Function ImportarCatEmpresaXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim query As String

            query = String.Format("SELECT * FROM dbENC102 WHERE (txt205 = '{0}')", ValorSql(comprobanteInfo.EmisorRFC.ToUpper.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            ' Any row with this RFC counts as existing; the stored name and address are left as
            ' they are, not refreshed from the receipt.
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            ' These lookups run only for a new company. GetClavePerfil is called twice because
            ' Tipo C returns the profile key and any other Tipo returns the profile description,
            ' and each call queries dbPERFILES separately.
            Dim ClaveGrupo As String = GetClaveGrupo(ConnexionEspirit)
            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim ClavePerfilC As String = GetClavePerfil(ConnexionEspirit, "C")
            Dim ClavePerfilD As String = GetClavePerfil(ConnexionEspirit, "D")

            Dim hst As New Hashtable

            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@DESCRIPCION", comprobanteInfo.EmisorRazonSocial.ToUpper.Trim)
            hst.Add("@RFC", comprobanteInfo.EmisorRFC.Trim)
            ' Street and exterior number are joined with a single space into one field, and both
            ' @POBLACION and @MUNICIPIO receive the municipality.
            hst.Add("@CALLE", comprobanteInfo.EmisorCalle.Trim & " " & comprobanteInfo.EmisorNoExterior.Trim)
            hst.Add("@COLONIA", comprobanteInfo.EmisorColonia.Trim)
            hst.Add("@POBLACION", comprobanteInfo.EmisorMunicipio.Trim)
            hst.Add("@MUNICIPIO", comprobanteInfo.EmisorMunicipio.Trim)
            hst.Add("@ESTADO", comprobanteInfo.EmisorEstado.Trim)
            hst.Add("@CP", comprobanteInfo.EmisorCodigoPostal.Trim)
            ' Fields with no source in the receipt are sent as empty strings, so the procedure
            ' always receives the full parameter list.
            hst.Add("@TELEFONO1", "")
            hst.Add("@TELEFONO2", "")
            hst.Add("@TELEFONO3", "")
            hst.Add("@REPRESENTANTE", "")
            hst.Add("@OCUPACION", "")
            hst.Add("@REGFONACOT", "")
            hst.Add("@REGINFONAVIT", "")
            hst.Add("@REGSIEM", "")
            hst.Add("@REGESTATAL", "")
            hst.Add("@CVEPERFIL", ClavePerfilC.Trim)
            hst.Add("@DESPERFIL", ClavePerfilD.Trim)
            ' The user and bank code are fixed literals for every company created through this
            ' import.
            hst.Add("@USUARIO", "LORVAVEX")
            hst.Add("@CVEBANCO", "00")
            hst.Add("@CVEGRUPO", ClaveGrupo.Trim)

            ' The procedure's result table is not inspected; 0 is returned whatever it contains.
            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoEmpresas_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatEmpresaXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Row variant of ImportarCatEmpresaXML for worker DataRows. The RFC comes from RFCEmpresa, or
    ''' from CompanyInfo when that cell is DBNull. The name comes from RazonSocial, or from
    ''' CompanyInfo when the cell is DBNull, empty or whitespace. Address fields are blank because
    ''' the row carries none.
    ''' </summary>
    Public Function ImportarCatEmpresaByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            ' IIf evaluates both branches, so CompanyInfo.Rfc is read even when the cell has a
            ' value. The Object result is converted implicitly to String.
            Dim CteRfc As String = IIf(Not IsDBNull(Row.Item("RFCEmpresa")), Row.Item("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)

            Dim query As String = String.Format("SELECT * FROM dbENC102 WHERE (txt205 = '{0}')", ValorSql(CteRfc.ToUpper.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClaveGrupo As String = GetClaveGrupo(ConnexionEspirit)
            ' Two steps: DBNull becomes an empty string, then a blank value after Trim is replaced
            ' by the upper-cased company name. A non-blank cell is kept as written, without
            ' upper-casing.
            Dim RazonSocial As String = IIf(Not IsDBNull(Row.Item("RazonSocial")), Row.Item("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, CteRfc.ToUpper.Trim, ConnexionEspirit)
            Dim ClavePerfilC As String = GetClavePerfil(ConnexionEspirit, "C")
            Dim ClavePerfilD As String = GetClavePerfil(ConnexionEspirit, "D")

            Dim hst As New Hashtable

            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@DESCRIPCION", RazonSocial.Trim)
            hst.Add("@RFC", CteRfc.ToUpper.Trim)
            hst.Add("@CALLE", "")
            hst.Add("@COLONIA", "")
            hst.Add("@POBLACION", "")
            hst.Add("@MUNICIPIO", "")
            hst.Add("@ESTADO", "")
            ' The postal code is sent as the text 0, while the other missing fields are empty
            ' strings.
            hst.Add("@CP", "0")
            hst.Add("@TELEFONO1", "")
            hst.Add("@TELEFONO2", "")
            hst.Add("@TELEFONO3", "")
            hst.Add("@REPRESENTANTE", "")
            hst.Add("@OCUPACION", "")
            hst.Add("@REGFONACOT", "")
            hst.Add("@REGINFONAVIT", "")
            hst.Add("@REGSIEM", "")
            hst.Add("@REGESTATAL", "")
            hst.Add("@CVEPERFIL", ClavePerfilC.Trim)
            hst.Add("@DESPERFIL", ClavePerfilD.Trim)
            hst.Add("@USUARIO", "LORVAVEX")
            hst.Add("@CVEBANCO", "00")
            hst.Add("@CVEGRUPO", ClaveGrupo.Trim)

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoEmpresas_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatEmpresaByTrabajadorXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the receipt's employer registration to dbENC128, keyed by cve13 on the trimmed
    ''' registration exactly as the receipt spells it. Description and address come from the issuer;
    ''' activity, phone and representative fields are blank.
    ''' </summary>
    Public Function ImportarCatRegistroPatronalXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim query As String

            query = String.Format("SELECT * FROM dbENC128 WHERE (cve13 = '{0}')", ValorSql(Recibo.RegistroPatronal.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            ' A matching registration ends the call; its stored data is not updated from this
            ' receipt.
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim hst As New Hashtable

            hst.Add("@CLAVE_REGPAT", Recibo.RegistroPatronal.Trim)
            hst.Add("@DESCRIPCION", comprobanteInfo.EmisorRazonSocial.ToUpper.Trim)
            hst.Add("@ACTIVIDAD", "")
            hst.Add("@CALLE", comprobanteInfo.EmisorCalle.Trim & " " & comprobanteInfo.EmisorNoExterior.Trim)
            hst.Add("@COLONIA", comprobanteInfo.EmisorColonia.Trim)
            hst.Add("@POBLACION", comprobanteInfo.EmisorMunicipio.Trim)
            hst.Add("@MUNICIPIO", comprobanteInfo.EmisorMunicipio.Trim)
            hst.Add("@ESTADO", comprobanteInfo.EmisorEstado.Trim)
            hst.Add("@CP", comprobanteInfo.EmisorCodigoPostal.Trim)
            hst.Add("@TELEFONO1", "")
            hst.Add("@TELEFONO2", "")
            hst.Add("@TELEFONO3", "")
            hst.Add("@REPRESENTANTE", "")
            hst.Add("@OCUPACION", "")
            ' Guide, zone, class and risk are the same fixed literals for every registration
            ' created here; none is derived from the receipt.
            hst.Add("@GUIA", "99999")
            hst.Add("@ZONA", "A")
            hst.Add("@CLASE", "I")
            hst.Add("@RIESGO", "0.12345")
            hst.Add("@USUARIO", "LORVAVEX")

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoRegPatronales_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatRegistroPatronalXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Row variant: a DBNull RegistroPatronal becomes the placeholder RP. The key is upper-cased
    ''' and trimmed for both the lookup and the insert, so every row with a missing registration
    ''' maps to one RP entry.
    ''' </summary>
    Public Function ImportarCatRegistroPatronaByTrabajadorlXML(ByVal Row As DataRow, ByVal CompanyInfo As CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            ' The name falls back to CompanyInfo when the cell is DBNull or blank, as in the
            ' company import, so registration and company get the same description.
            Dim RazonSocial As String = IIf(Not IsDBNull(Row.Item("RazonSocial")), Row.Item("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            Dim RegPat As String = IIf(Not IsDBNull(Row.Item("RegistroPatronal")), Row.Item("RegistroPatronal"), "RP")
            Dim query As String

            query = String.Format("SELECT * FROM dbENC128 WHERE (cve13 = '{0}')", ValorSql(RegPat.ToUpper.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim hst As New Hashtable

            hst.Add("@CLAVE_REGPAT", RegPat.ToUpper.Trim)
            hst.Add("@DESCRIPCION", RazonSocial.Trim)
            hst.Add("@ACTIVIDAD", "")
            hst.Add("@CALLE", "")
            hst.Add("@COLONIA", "")
            hst.Add("@POBLACION", "")
            hst.Add("@MUNICIPIO", "")
            hst.Add("@ESTADO", "")
            hst.Add("@CP", "0")
            hst.Add("@TELEFONO1", "")
            hst.Add("@TELEFONO2", "")
            hst.Add("@TELEFONO3", "")
            hst.Add("@REPRESENTANTE", "")
            hst.Add("@OCUPACION", "")
            hst.Add("@GUIA", "99999")
            hst.Add("@ZONA", "A")
            hst.Add("@CLASE", "I")
            hst.Add("@RIESGO", "0.12345")
            hst.Add("@USUARIO", "LORVAVEX")

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoRegPatronales_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatRegistroPatronaByTrabajadorlXML : " & ex.Message)
        End Try

    End Function

    Public Function ImportarCatSucursalesXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            ' The company key must be resolved first, because both the branch lookup and the
            ' existence check are scoped by it.
            Dim ClaveSucursal As String = GetClaveSucursal(Recibo.RegistroPatronal.Trim, comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim query As String = String.Format("SELECT * FROM dbENC7 WHERE (cve16 = '{0}') AND (cve349 = '{1}')", ValorSql(ClaveSucursal.Trim), ValorSql(ClaveEmpresa.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim hst As New Hashtable

            hst.Add("@REGPAT", Recibo.RegistroPatronal.Trim)
            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
            hst.Add("@DESCRIPCION", comprobanteInfo.EmisorRazonSocial.ToUpper.Trim)
            ' Unlike the company and registration imports, street and number travel as separate
            ' parameters here.
            hst.Add("@CALLE", comprobanteInfo.EmisorCalle.Trim)
            hst.Add("@NUMERO", comprobanteInfo.EmisorNoExterior.Trim)
            hst.Add("@COLONIA", comprobanteInfo.EmisorColonia.Trim)
            hst.Add("@POBLACION", comprobanteInfo.EmisorMunicipio.Trim)
            hst.Add("@MUNICIPIO", comprobanteInfo.EmisorMunicipio.Trim)
            hst.Add("@ESTADO", comprobanteInfo.EmisorEstado.Trim)
            hst.Add("@CP", comprobanteInfo.EmisorCodigoPostal.Trim)
            hst.Add("@TELEFONO1", "")
            hst.Add("@TELEFONO2", "")
            hst.Add("@TELEFONO3", "")
            hst.Add("@NOMCOMERCIAL", "")
            hst.Add("@GERENTE", "")
            hst.Add("@REPRESENTANTE", "")
            hst.Add("@OCUPACION", "")
            hst.Add("@REPRESENTANTE2", "")
            hst.Add("@OCUPACION2", "")
            hst.Add("@CUENTA", "")
            hst.Add("@SUBCLAVE", "")
            hst.Add("@FORMULARIO", "")

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoSucursales_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatSucursalesXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Row variant: company key from the row's name and RFC with CompanyInfo fallbacks, as in
    ''' ImportarCatEmpresaByTrabajadorXML. A DBNull or blank RegistroPatronal becomes RP, so all
    ''' such workers share one branch per company.
    ''' </summary>
    Public Function ImportarCatSucursalesByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim RazonSocial As String = IIf(Not IsDBNull(Row.Item("RazonSocial")), Row.Item("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            Dim EmpresaRfc As String = IIf(Not IsDBNull(Row.Item("RFCEmpresa")), Row.Item("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)
            ' A DBNull cell gives RP here and a blank string gives RP on the next line; any other
            ' value is trimmed.
            Dim RegPat As String = IIf(Not IsDBNull(Row.Item("RegistroPatronal")), Row.Item("RegistroPatronal"), "RP")
            RegPat = IIf(RegPat.Trim = String.Empty, "RP", RegPat.Trim)
            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, EmpresaRfc.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveSucursal As String = GetClaveSucursal(RegPat, RazonSocial, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim query As String = String.Format("SELECT * FROM dbENC7 WHERE (cve16 = '{0}') AND (cve349 = '{1}')", ValorSql(ClaveSucursal.Trim), ValorSql(ClaveEmpresa.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim hst As New Hashtable

            hst.Add("@REGPAT", RegPat.ToUpper.Trim)
            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
            ' The description is the resolved name as it stands, and the missing street number is
            ' sent as the text 0.
            hst.Add("@DESCRIPCION", RazonSocial)
            hst.Add("@CALLE", "")
            hst.Add("@NUMERO", "0")
            hst.Add("@COLONIA", "")
            hst.Add("@POBLACION", "")
            hst.Add("@MUNICIPIO", "")
            hst.Add("@ESTADO", "")
            hst.Add("@CP", "0")
            hst.Add("@TELEFONO1", "")
            hst.Add("@TELEFONO2", "")
            hst.Add("@TELEFONO3", "")
            hst.Add("@NOMCOMERCIAL", "")
            hst.Add("@GERENTE", "")
            hst.Add("@REPRESENTANTE", "")
            hst.Add("@OCUPACION", "")
            hst.Add("@REPRESENTANTE2", "")
            hst.Add("@OCUPACION2", "")
            hst.Add("@CUENTA", "")
            hst.Add("@SUBCLAVE", "")
            hst.Add("@FORMULARIO", "")

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoSucursales_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatSucursalesByTrabajadorXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the receipt's department to dbENC2 under the issuer's company. A blank department name
    ''' becomes DEPARTAMENTO UNICO, so every receipt without one lands in a single department per
    ''' company. Departments are matched by description text and company key only.
    ''' </summary>
    Public Function ImportarCatDepartamentosXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim Departamento As String = Recibo.Departamento.Trim
            If Departamento = String.Empty Then Departamento = "DEPARTAMENTO UNICO"

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim query As String = String.Format("SELECT * FROM dbENC2 WHERE (txt2 = '{0}') AND (clave_empresa = '{1}')", ValorSql(Departamento.Trim), ValorSql(ClaveEmpresa.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            ' Runs only for a new department. GetClaveDepartamento finds no row for this
            ' description and returns the company's highest department key plus one. Cost center
            ' and division are the company's first existing ones, or 001.
            Dim ClaveDepartamento As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim ClaveCC As String = GetClaveCentroCosto(ConnexionEspirit, ClaveEmpresa.Trim)
            Dim ClaveDivision As String = GetClaveDivision(ConnexionEspirit, ClaveEmpresa.Trim)

            Dim hst As New Hashtable

            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            hst.Add("@DESCRIPCION", Departamento.Trim)
            hst.Add("@CUENTA", "")
            hst.Add("@CLAVE_CCOSTO", ClaveCC.Trim)
            hst.Add("@CLAVE_DIVISION", ClaveDivision.Trim)

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoDepartamentos_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatDepartamentosXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Row variant: a DBNull Departamento falls back to DEPARTAMENTO UNICO in the IIf and an empty
    ''' string on the next line. The company key is derived from the row's name and RFC with the
    ''' usual CompanyInfo fallbacks.
    ''' </summary>
    Public Function ImportarCatDepartamentosByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim Departamento As String = IIf(Not IsDBNull(Row.Item("Departamento")), Row.Item("Departamento"), "DEPARTAMENTO UNICO")
            If Departamento = String.Empty Then Departamento = "DEPARTAMENTO UNICO"
            Dim RazonSocial As String = IIf(Not IsDBNull(Row.Item("RazonSocial")), Row.Item("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            Dim EmpresaRfc As String = IIf(Not IsDBNull(Row.Item("RFCEmpresa")), Row.Item("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)
            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, EmpresaRfc.ToUpper.Trim, ConnexionEspirit)
            Dim query As String = String.Format("SELECT * FROM dbENC2 WHERE (txt2 = '{0}') AND (clave_empresa = '{1}')", ValorSql(Departamento.Trim), ValorSql(ClaveEmpresa.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClaveDepartamento As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim ClaveCC As String = GetClaveCentroCosto(ConnexionEspirit, ClaveEmpresa.Trim)
            Dim ClaveDivision As String = GetClaveDivision(ConnexionEspirit, ClaveEmpresa.Trim)

            Dim hst As New Hashtable

            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            hst.Add("@DESCRIPCION", Departamento.Trim)
            hst.Add("@CUENTA", "")
            hst.Add("@CLAVE_CCOSTO", ClaveCC.Trim)
            hst.Add("@CLAVE_DIVISION", ClaveDivision.Trim)

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoDepartamentos_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatDepartamentosByTrabajadorXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the receipt's position under its department and company. The department key is
    ''' recomputed from its description by GetClaveDepartamento, so ImportarCatDepartamentosXML must
    ''' have stored the department first; otherwise the computed key names no stored department.
    ''' Positions are matched by description, company and department.
    ''' </summary>
    Public Function ImportarCatPuestosXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim Departamento As String = Recibo.Departamento.Trim
            If Departamento = String.Empty Then Departamento = "DEPARTAMENTO UNICO"
            Dim Puesto As String = Recibo.Puesto.Trim
            ' A blank position becomes PUESTO UNICO, mirroring the department default, so both
            ' names are nonempty before any lookup.
            If Puesto = String.Empty Then Puesto = "PUESTO UNICO"

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveDepartamento As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim query As String = String.Format("SELECT * FROM dbENC5 WHERE (txt6 = '{0}') AND (clave_empresa = '{1}') AND (clave_depto = '{2}')", ValorSql(Puesto.Trim), ValorSql(ClaveEmpresa.Trim), ValorSql(ClaveDepartamento.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClavePuesto As String = GetClavePuesto(Puesto.Trim, ClaveEmpresa.Trim, ClaveDepartamento.Trim, ConnexionEspirit)
            ' Sindicalizado SI, in any case and trimmed, maps to SA; every other value, including
            ' empty, maps to CA. The result is sent as @CLAVE_FACTOR.
            Dim Sindicalizado As String = IIf(Recibo.Sindicalizado.ToUpper.Trim = "SI", "SA", "CA")
            Dim hst As New Hashtable

            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            hst.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            hst.Add("@DESCRIPCION", Puesto.Trim)
            hst.Add("@CLAVE_FACTOR", Sindicalizado.Trim)
            ' Salary, seats and quota are fixed literals, not taken from the receipt.
            hst.Add("@SUELDO", "200")
            hst.Add("@PLAZAS", "10")
            hst.Add("@CUENTA", "")
            hst.Add("@ACTIVIDAD1", "")
            hst.Add("@ACTIVIDAD2", "")
            hst.Add("@CUOTA", "0")

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoPuestos_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatPuestosXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Row variant: department, position and the union flag come from the row with the same
    ''' fallbacks. A DBNull Sindicalizado becomes an empty string, which the mapping below turns
    ''' into CA.
    ''' </summary>
    Public Function ImportarCatPuestosByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim Departamento As String = IIf(Not IsDBNull(Row.Item("Departamento")), Row.Item("Departamento"), "DEPARTAMENTO UNICO")
            If Departamento = String.Empty Then Departamento = "DEPARTAMENTO UNICO"
            Dim Puesto As String = IIf(Not IsDBNull(Row.Item("Puesto")), Row.Item("Puesto"), "PUESTO UNICO")
            If Puesto = String.Empty Then Puesto = "PUESTO UNICO"
            Dim Sindicalizado As String = IIf(Not IsDBNull(Row.Item("Sindicalizado")), Row.Item("Sindicalizado"), "")
            Dim RazonSocial As String = IIf(Not IsDBNull(Row.Item("RazonSocial")), Row.Item("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            Dim EmpresaRfc As String = IIf(Not IsDBNull(Row.Item("RFCEmpresa")), Row.Item("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)

            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, EmpresaRfc.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveDepartamento As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim query As String = String.Format("SELECT * FROM dbENC5 WHERE (txt6 = '{0}') AND (clave_empresa = '{1}') AND (clave_depto = '{2}')", ValorSql(Puesto.Trim), ValorSql(ClaveEmpresa.Trim), ValorSql(ClaveDepartamento.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim ClavePuesto As String = GetClavePuesto(Puesto.Trim, ClaveEmpresa.Trim, ClaveDepartamento.Trim, ConnexionEspirit)
            Sindicalizado = IIf(Sindicalizado.ToUpper.Trim = "SI", "SA", "CA")
            Dim hst As New Hashtable

            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            hst.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            hst.Add("@DESCRIPCION", Puesto.Trim)
            hst.Add("@CLAVE_FACTOR", Sindicalizado.Trim)
            hst.Add("@SUELDO", "200")
            hst.Add("@PLAZAS", "10")
            hst.Add("@CUENTA", "")
            hst.Add("@ACTIVIDAD1", "")
            hst.Add("@ACTIVIDAD2", "")
            hst.Add("@CUOTA", "0")

            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoPuestos_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_ImportarXMLEspiritDAL.ImportarCatPuestosByTrabajadorXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Ensures a pay period exists for the receipt's payroll type. For version 1.2 the type is the
    ''' receipt's PeriodicidadPago as an integer. Otherwise it is the dbCATEGORIASNOMINA key that
    ''' GetClavePeriodicidadPago finds from the first three letters of that text. A type of 99 is
    ''' replaced by the worker's stored type from GetTipoNomina, and the period key is then prefixed
    ''' with 0.
    ''' </summary>
    Public Function ImportarCatFrecuenciasPagoXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveTrabajador As String = Recibo.NumEmpleado.Trim

            Dim ClaveNomina As Integer
            ' For version 1.2 the assignment converts PeriodicidadPago to Integer implicitly, so
            ' it must be numeric text there.
            If Recibo.Version.Trim = "1.2" Then
                ClaveNomina = Recibo.PeriodicidadPago
            Else
                ClaveNomina = GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit)
            End If
            ' ClaveTipo takes the integer's text form, so a looked-up key of 05 becomes 5 and no
            ' leading zero reaches the period key.
            Dim ClaveTipo As String = ClaveNomina
            ' Example: a 99 for a worker whose stored type is 04 gives ClaveNomina 4 for the
            ' catalog filter and prefix 0 for the period.
            If ClaveNomina = 99 Then
                ClaveNomina = GetTipoNomina(ClaveTrabajador, ClaveEmpresa, ConnexionEspirit)
                ClaveTipo = "0"
            End If

            ' Period key = type prefix, then the pay date as ddMMyy, then the stamping month as
            ' MM. With prefix 5 that is nine characters. ImportarKardexNominaXML and
            ' TraspasaNominaPasoTmpXML build @CLAVE_PERIODO with the same layout.
            Dim Periodo As String = ClaveTipo & Format(Recibo.FechaPago, "ddMMyy") & Format(comprobanteInfo.FechaTimbrado, "MM")
            ' The period is checked through the header-detail join: a dbENC46 header for the
            ' company and payroll type (cve63, the integer embedded as is) that has a dbDET46
            ' detail row whose cve64 equals the period.
            Dim query As String = String.Format("SELECT D.cve64 FROM dbENC46 E INNER JOIN dbDET46 D ON E.NUM_DOC = D.NUM_DOC WHERE (E.clave_empresa = '{0}') AND (E.cve63 = '{1}') AND (D.cve64 = '{2}')", ValorSql(ClaveEmpresa.Trim), ClaveNomina, ValorSql(Periodo.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim hst As New Hashtable

            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@TIPONOMINA", ClaveNomina)
            hst.Add("@PERIODO", Periodo.Trim)
            hst.Add("@FECHA_INICIO", Recibo.FechaInicialPago)
            hst.Add("@FECHA_FINAL", Recibo.FechaFinalPago)
            hst.Add("@FECHA_PAGO", Recibo.FechaPago)
            hst.Add("@TIPO_PERIODO", Recibo.ConceptoPago.Trim)
            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoFrecuenciasPago_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatFrecuenciasPagoXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Row variant: the period key is the type prefix followed by the current year from the clock,
    ''' so one period per company, type and year is created. Prefix 4 with a four-digit year gives
    ''' five characters. The dates and period type sent are fixed literals.
    ''' </summary>
    Public Function ImportarCatFrecuenciasPagoByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim RazonSocial As String = IIf(Not IsDBNull(Row.Item("RazonSocial")), Row.Item("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            Dim EmpresaRfc As String = IIf(Not IsDBNull(Row.Item("RFCEmpresa")), Row.Item("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)
            Dim ClaveEmpresa As String = GetClaveEmpresa(RazonSocial, EmpresaRfc.ToUpper.Trim, ConnexionEspirit)
            ' NumEmpleado is read without a DBNull check, and implicit conversion to String
            ' requires a value.
            Dim ClaveTrabajador As String = Row.Item("NumEmpleado")

            Dim ClaveNomina As Integer
            ' The cell is first converted implicitly to Integer. Non-numeric text makes that
            ' throw, and the Catch treats the text as a description for GetClavePeriodicidadPago.
            Try
                ClaveNomina = Row.Item("PeriodicidadPago")
            Catch ex As Exception
                ClaveNomina = GetClavePeriodicidadPago(Row.Item("PeriodicidadPago"), ConnexionEspirit)
            End Try
            Dim ClaveTipo As String = ClaveNomina
            If ClaveNomina = 99 Then
                ClaveNomina = GetTipoNomina(ClaveTrabajador, ClaveEmpresa, ConnexionEspirit)
                ClaveTipo = "0"
            End If

            Dim Periodo As String = ClaveTipo & Now.Year.ToString
            Dim query As String = String.Format("SELECT D.cve64 FROM dbENC46 E INNER JOIN dbDET46 D ON E.NUM_DOC = D.NUM_DOC WHERE (E.clave_empresa = '{0}') AND (E.cve63 = '{1}') AND (D.cve64 = '{2}')", ValorSql(ClaveEmpresa.Trim), ClaveNomina, ValorSql(Periodo.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            Dim hst As New Hashtable

            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@TIPONOMINA", ClaveNomina)
            hst.Add("@PERIODO", Periodo.Trim)
            hst.Add("@FECHA_INICIO", "01/01/2018")
            hst.Add("@FECHA_FINAL", "01/01/2018")
            hst.Add("@FECHA_PAGO", "01/01/2018")
            hst.Add("@TIPO_PERIODO", "NOMINA")
            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoFrecuenciasPago_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatFrecuenciasPagoByTrabajadorXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Creates a worker from a receipt unless dbENC77 already holds the employee number (cve107) in
    ''' the issuer's company (cve340). Each catalog key the worker points at is recomputed from
    ''' names and the registration through the Get lookups. The company, branch, department and
    ''' position imports must therefore run first for these keys to refer to stored rows.
    ''' </summary>
    Public Function ImportarABCTrabajadoresXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveTrabajador As String = Recibo.NumEmpleado.Trim
            Dim query As String = String.Format("SELECT * FROM dbENC77 WHERE (cve107 = '{0}') AND (cve340 = '{1}')", ValorSql(ClaveTrabajador.Trim), ValorSql(ClaveEmpresa.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            ' The payroll type is resolved before the existence test returns, so the lookup runs
            ' even for existing workers. A 99 is replaced by GetTipoNomina only after the test.
            Dim ClaveNomina As Integer
            If Recibo.Version.Trim = "1.2" Then
                ClaveNomina = Recibo.PeriodicidadPago
            Else
                ClaveNomina = GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit)
            End If
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If

            If ClaveNomina = 99 Then ClaveNomina = GetTipoNomina(ClaveTrabajador, ClaveEmpresa, ConnexionEspirit)
            Dim Departamento As String = Recibo.Departamento.Trim
            If Departamento = String.Empty Then Departamento = "DEPARTAMENTO UNICO"
            Dim Puesto As String = Recibo.Puesto.Trim
            If Puesto = String.Empty Then Puesto = "PUESTO UNICO"
            ' Cost center and shift are the company's first existing ones, or 001; neither is
            ' created here.
            Dim ClaveCC As String = GetClaveCentroCosto(ConnexionEspirit, ClaveEmpresa.Trim)
            Dim ClaveDepartamento As String = GetClaveDepartamento(Departamento.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim ClavePuesto As String = GetClavePuesto(Puesto.Trim, ClaveEmpresa.Trim, ClaveDepartamento.Trim, ConnexionEspirit)
            Dim ClaveTurno As String = GetClaveTurno(ClaveEmpresa.Trim, ConnexionEspirit)
            Dim ClaveSucursal As String = GetClaveSucursal(Recibo.RegistroPatronal.Trim, comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, ClaveEmpresa.Trim, ConnexionEspirit)
            ' Contract type 01 maps to PERMANENTE; any other code, including empty, maps to
            ' EVENTUAL.
            Dim tipo_contrato As String = IIf(Recibo.TipoContrato.Trim = "01", "PERMANENTE", "EVENTUAL")
            ' The receipt's RazonSocial is split by CortaNombre2, which reads it as paternal
            ' surname, maternal surname, then given names. That method describes the results for
            ' two- and one-word names.
            Dim nombre As String = CortaNombre2(Recibo.RazonSocial.Trim, "N")
            Dim paterno As String = CortaNombre2(Recibo.RazonSocial.Trim, "P")
            Dim materno As String = CortaNombre2(Recibo.RazonSocial.Trim, "M")

            ' Version 1.2 receipts take the daily wage from SalarioBaseCotApor. Other versions
            ' reuse SalarioDiarioIntegrado, which also fills the integrated and housing wages
            ' below.
            Dim sueldo_diario As Double = IIf(Recibo.Version.Trim = "1.2", Recibo.SalarioBaseCotApor, Recibo.SalarioDiarioIntegrado)

            Dim numero As Integer
            Dim cp As Integer
            ' IIf evaluates both arguments, so CInt runs even on an empty number and throws. The
            ' Catch turns that, and any non-numeric text such as 12B, into 0. The postal code
            ' below follows the same pattern.
            Try
                numero = IIf(Recibo.NoExterior = "", 0, CInt(Recibo.NoExterior))
            Catch ex As Exception
                numero = 0
            End Try
            Try
                cp = IIf(Recibo.CodigoPostal.Trim = "", 0, CInt(Recibo.CodigoPostal.Trim))
            Catch ex As Exception
                cp = 0
            End Try

            Dim hst As New Hashtable

            hst.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            hst.Add("@nombre", nombre.Trim)
            hst.Add("@paterno", paterno.Trim)
            hst.Add("@materno", materno.Trim)
            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
            hst.Add("@CLAVE_CENTRO", ClaveCC.Trim)
            hst.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            hst.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            hst.Add("@sueldo_diario", sueldo_diario)
            hst.Add("@sueldo_integrado", Recibo.SalarioDiarioIntegrado)
            hst.Add("@sueldo_infonavit", Recibo.SalarioDiarioIntegrado)
            ' Both the hire date and the birth-date parameter receive the start of the working
            ' relationship; the receipt supplies no separate birth date.
            hst.Add("@fecha_ingreso", Recibo.FechaInicioRelLaboral)
            hst.Add("@calle", Recibo.Calle.Trim)
            hst.Add("@numero", numero)
            hst.Add("@colonia", Recibo.Colonia.Trim)
            hst.Add("@cp", cp)
            hst.Add("@poblacion", Recibo.Municipio.Trim)
            hst.Add("@fecha_nacimiento", Recibo.FechaInicioRelLaboral)
            hst.Add("@estado", Recibo.Estado.Trim)
            hst.Add("@lugar_nacimiento", Recibo.Estado.Trim)
            hst.Add("@localidad", Recibo.Localidad.Trim)
            hst.Add("@rfc", Recibo.RFC.Trim)
            hst.Add("@cuenta_banco", Recibo.CuentaBancaria.Trim)
            hst.Add("@CLAVE_TURNO", ClaveTurno.Trim)
            hst.Add("@CLAVE_NOMINA", ClaveNomina)
            hst.Add("@tipo_pago", Recibo.MetodoPago.Trim)
            hst.Add("@BANCO", Recibo.Banco.Trim)
            hst.Add("@CLABE", Recibo.CLABE.Trim)
            hst.Add("@afiliacion", Recibo.NumSeguridadSocial.Trim)
            hst.Add("@curp", Recibo.CURP.Trim)
            hst.Add("@tipo_contrato", tipo_contrato.Trim)
            hst.Add("@correo", Recibo.Email.Trim)
            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoTrabajadores_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarABCTrabajadoresXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Row variant: the company key is read straight from CLAVE_EMPRESA (or 001) instead of being
    ''' looked up, and so are the cost center, department and position keys, each 001 when DBNull.
    ''' Only the shift and branch are looked up. Missing data gets fixed defaults: start date today,
    ''' a fixed postal code and fixed wages when zero or DBNull.
    ''' </summary>
    Public Function ImportarABCTrabajadoresByTrabajadorXML(ByVal Row As DataRow, ByVal CompanyInfo As CLS_CompaniaInfo, ByVal ConnexionEspirit As String) As Integer

        Try

            Dim RazonSocial As String = IIf(Not IsDBNull(Row.Item("RazonSocial")), Row.Item("RazonSocial"), "")
            RazonSocial = IIf(RazonSocial.Trim <> "", RazonSocial, CompanyInfo.RazonSocial.ToUpper.Trim)
            Dim EmpresaRfc As String = IIf(Not IsDBNull(Row.Item("RFCEmpresa")), Row.Item("RFCEmpresa"), CompanyInfo.Rfc.ToUpper.Trim)
            Dim ClaveEmpresa As String = IIf(Not IsDBNull(Row.Item("CLAVE_EMPRESA")), Row.Item("CLAVE_EMPRESA"), "001")
            ' The existence test uses the row's company key directly, so it matches only if
            ' CLAVE_EMPRESA holds the stored key.
            Dim ClaveTrabajador As String = Row.Item("NumEmpleado")
            Dim query As String = String.Format("SELECT * FROM dbENC77 WHERE (cve107 = '{0}') AND (cve340 = '{1}')", ValorSql(ClaveTrabajador.Trim), ValorSql(ClaveEmpresa.Trim))
            Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Return 0
            End If
            Dim Departamento As String = IIf(Not IsDBNull(Row.Item("Departamento")), Row.Item("Departamento"), "DEPARTAMENTO UNICO")
            Dim TipoContrato As String = IIf(Not IsDBNull(Row.Item("TipoContrato")), Row.Item("TipoContrato"), "01")
            Dim ind As Integer = 0
            Dim cp As Integer = 64800

            ' A DBNull start date and a Date.MinValue both become today's date, which also fills
            ' @fecha_nacimiento below.
            Dim FechaInicioRelLaboral As Date = IIf(Not IsDBNull(Row.Item("FechaInicioRelLaboral")), Row.Item("FechaInicioRelLaboral"), Now.Date)
            If FechaInicioRelLaboral.Equals(Date.MinValue) Then FechaInicioRelLaboral = Now.Date
            Dim ClaveNomina As Integer
            ' Same integer-first, description-second resolution as in
            ' ImportarCatFrecuenciasPagoByTrabajadorXML.
            Try
                ClaveNomina = Row.Item("PeriodicidadPago")
            Catch ex As Exception
                ClaveNomina = GetClavePeriodicidadPago(Row.Item("PeriodicidadPago"), ConnexionEspirit)
            End Try
            If ClaveNomina = 99 Then ClaveNomina = GetTipoNomina(ClaveTrabajador, ClaveEmpresa, ConnexionEspirit)
            If Departamento = String.Empty Then Departamento = "DEPARTAMENTO UNICO"
            Dim Puesto As String = IIf(Not IsDBNull(Row.Item("Puesto")), Row.Item("Puesto"), "PUESTO UNICO")
            If Puesto = String.Empty Then Puesto = "PUESTO UNICO"
            Dim ClaveCC As String = IIf(Not IsDBNull(Row.Item("CLAVE_CENTROC")), Row.Item("CLAVE_CENTROC"), "001")
            Dim ClaveDepartamento As String = IIf(Not IsDBNull(Row.Item("CLAVE_DEPARTAMENTO")), Row.Item("CLAVE_DEPARTAMENTO"), "001")
            Dim ClavePuesto As String = IIf(Not IsDBNull(Row.Item("CLAVE_PUESTO")), Row.Item("CLAVE_PUESTO"), "001")
            Dim ClaveTurno As String = GetClaveTurno(ClaveEmpresa.Trim, ConnexionEspirit)
            ' RegistroPatronal becomes RP when DBNull or blank, then GetClaveSucursal translates
            ' it into a branch key. This matches what ImportarCatSucursalesByTrabajadorXML stored
            ' for the same row.
            Dim ClaveSucursal As String = IIf(Not IsDBNull(Row.Item("RegistroPatronal")), Row.Item("RegistroPatronal"), "RP")
            ClaveSucursal = IIf(ClaveSucursal.Trim = String.Empty, "RP", ClaveSucursal.Trim)
            ClaveSucursal = GetClaveSucursal(ClaveSucursal.Trim, RazonSocial, ClaveEmpresa.Trim, ConnexionEspirit)
            Dim tipo_contrato As String = IIf(TipoContrato = "01", "PERMANENTE", "EVENTUAL")
            ' The Nombre cell is split by CortaNombre2 in the paternal, maternal, given-names
            ' order.
            Dim nombre As String = CortaNombre2(Row.Item("Nombre"), "N")
            Dim paterno As String = CortaNombre2(Row.Item("Nombre"), "P")
            Dim materno As String = CortaNombre2(Row.Item("Nombre"), "M")
            Dim Banco As String = IIf(Not IsDBNull(Row.Item("Banco")), Row.Item("Banco"), "")
            ' A zero or DBNull wage is replaced by a fixed amount; any nonzero value is used as
            ' given.
            Dim sueldo_integrado As Double = IIf(Not IsDBNull(Row.Item("SalarioDiarioIntegrado")), Row.Item("SalarioDiarioIntegrado"), 0)
            sueldo_integrado = IIf(sueldo_integrado = 0, 102.68, sueldo_integrado)
            Dim sueldo_diario As Double = IIf(Not IsDBNull(Row.Item("SalarioBaseCotApor")), Row.Item("SalarioBaseCotApor"), 0)
            sueldo_diario = IIf(sueldo_diario = 0, 107.32, sueldo_diario)

            Dim hst As New Hashtable

            hst.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            hst.Add("@nombre", nombre.Trim)
            hst.Add("@paterno", paterno.Trim)
            hst.Add("@materno", materno.Trim)
            hst.Add("@CLAVE_COMPANIA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
            hst.Add("@CLAVE_CENTRO", ClaveCC.Trim)
            hst.Add("@CLAVE_DEPTO", ClaveDepartamento.Trim)
            hst.Add("@CLAVE_PUESTO", ClavePuesto.Trim)
            hst.Add("@sueldo_diario", sueldo_diario)
            hst.Add("@sueldo_integrado", sueldo_integrado)
            hst.Add("@sueldo_infonavit", sueldo_integrado)
            hst.Add("@fecha_ingreso", FechaInicioRelLaboral)
            hst.Add("@calle", "")
            hst.Add("@numero", ind)
            hst.Add("@colonia", "")
            hst.Add("@cp", cp)
            hst.Add("@poblacion", "")
            hst.Add("@fecha_nacimiento", FechaInicioRelLaboral)
            hst.Add("@estado", "")
            hst.Add("@lugar_nacimiento", "")
            hst.Add("@localidad", "")
            ' These cells go to the procedure as raw objects, so a DBNull cell is passed on as
            ' DBNull rather than defaulted.
            hst.Add("@rfc", Row.Item("RFC"))
            hst.Add("@cuenta_banco", Row.Item("CuentaBancaria"))
            hst.Add("@CLAVE_TURNO", ClaveTurno.Trim)
            hst.Add("@CLAVE_NOMINA", ClaveNomina)
            hst.Add("@tipo_pago", "")
            hst.Add("@BANCO", Banco.Trim)
            hst.Add("@CLABE", "")
            hst.Add("@afiliacion", Row.Item("NumSeguridadSocial"))
            hst.Add("@curp", Row.Item("Curp"))
            hst.Add("@tipo_contrato", tipo_contrato.Trim)
            hst.Add("@correo", "")
            tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoTrabajadores_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarABCTrabajadoresByTrabajadorXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds one payroll concept for a receipt line to dbENC49. TipoMigracion 0 keys the concept by
    ''' the receipt's own key and text; any other value keys it by the SAT type code and takes the
    ''' text from dbPERCDEDUSAT. Other-payment lines (TipoMovimiento O) use the OtroPago fields and
    ''' are typed P. GetExisteConcepto may append 0 to the key, and only types P and D are stored.
    ''' </summary>
    Public Function ImportarCatConceptosXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String, ByVal TipoMigracion As Integer) As Integer

        ' Declared outside the Try so the Catch can display the values reached before the failure.
        Dim Clave As String = ""
        Dim ClaveP As String = ""
        Dim Descripcion As String = ""
        Dim Tipo As String = ""

        Try
            If TipoMigracion = 0 Then
                ' Other-payment lines read OtroPagoClave or TipoOtroPago; all other lines read
                ' Clave or TipoPercepcion_Deduccion.
                Clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
            Else
                Clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
            End If
            Tipo = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")
            If TipoMigracion = 0 Then
                Descripcion = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)
            Else
                Descripcion = GetBuscaDescripcionSAT(Clave.Trim, Tipo.Trim, ConnexionEspirit.Trim)
            End If
            ' The description is cut to 45 characters before the concept lookup. Mid returns the
            ' whole text when it is shorter.
            Descripcion = Mid(Descripcion, 1, 45)
            If Clave.Trim = "51A" Then Tipo = "D"
            If Tipo.Trim = "O" Or Tipo.Trim = "H" Or Tipo.Trim = "I" Then Tipo = "P"
            ' Example: key 001 typed D, when dbENC49 holds one 001 row typed P, returns 0010. That
            ' suffixed key is the one checked and inserted below.
            Clave = GetExisteConcepto(Clave.Trim, Descripcion.Trim, Tipo.Trim, ConnexionEspirit)
            If Tipo.Trim = "P" Or Tipo.Trim = "D" Then
                ' The existence test pairs the possibly suffixed key with the type, so the same
                ' code can exist once as P and once as D.
                Dim query As String = String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", ValorSql(Clave.Trim), ValorSql(Tipo.Trim))
                Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
                If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                    Return 0
                Else
                    Dim hst As New Hashtable
                    ' ClaveP always holds the SAT type code, whatever TipoMigracion is, and is
                    ' sent as @TIPOSAT.
                    ClaveP = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
                    ' Other-payment code 002 is sent with type X instead of P, while the existence
                    ' test above used P.
                    If Recibo.TipoMovimiento.Trim = "O" And Recibo.TipoOtroPago.Trim = "002" Then Tipo = "X"
                    Clave = Mid(Clave, 1, 50)
                    Descripcion = Mid(Descripcion, 1, 50)
                    hst.Add("@CLAVE_NOMINA", Clave)
                    hst.Add("@DESCRIPCION", Descripcion)
                    hst.Add("@TIPO", Tipo)
                    hst.Add("@TIPOSAT", ClaveP)
                    hst.Add("@TIPOMIGRACION", TipoMigracion)
                    ' The receipt UUID is passed with the concept, tying each newly created
                    ' concept to the receipt that introduced it.
                    hst.Add("@UUID", comprobanteInfo.UUID.Trim)
                    tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoConceptos_", hst, ConnexionEspirit, 999999)
                    Return 0
                End If
            End If

        Catch ex As Exception
            ' Shows each value reached as its own message box, then the error text, so the failing
            ' line's key, text and types can be read off.
            MessageBox.Show("_clave : " & Clave)
            MessageBox.Show("_concepto : " & Descripcion)
            MessageBox.Show("_TipoMovimiento : " & Tipo)
            MessageBox.Show("_TipoPercepcion_Deduccion : " & ClaveP)
            MessageBox.Show("TipoMigracion : " & TipoMigracion)
            MessageBox.Show("comprobanteInfo.UUID.Trim : " & comprobanteInfo.UUID.Trim)
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatConceptosXML : " & ex.Message)
        End Try

    End Function

    Public Function ImportarCatConceptosExentosXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String, ByVal TipoMigracion As Integer) As Integer

        Try
            If Recibo.ImporteExento > 0 Then
                Dim Clave As String
                If TipoMigracion = 0 Then
                    Clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
                Else
                    Clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
                End If
                ' Other-payment lines count as P here, so they can also produce an exempt concept.
                Dim Tipo As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")

                If Tipo = "P" And Recibo.ImporteExento > 0 Then
                    Dim query As String = String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}')", ValorSql("EX" & Clave.Trim))
                    Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
                    If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                        Return 0
                    Else
                        Dim hst As New Hashtable
                        Dim Descripcion As String
                        If TipoMigracion = 0 Then
                            Descripcion = "EXENTO " & IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)
                        Else
                            ' GetBuscaDescripcionSAT returns Nothing when no SAT row matches; the
                            ' & operator treats that as empty, giving just EXENTO and a space.
                            Descripcion = "EXENTO " & GetBuscaDescripcionSAT(Clave.Trim, Tipo.Trim, ConnexionEspirit.Trim)
                        End If
                        Descripcion = Mid(Descripcion, 1, 45)
                        Dim ClaveP As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
                        Clave = Mid(Clave, 1, 50)
                        Descripcion = Mid(Descripcion, 1, 50)
                        hst.Add("@CLAVE_NOMINA", Clave)
                        hst.Add("@DESCRIPCION", Descripcion)
                        hst.Add("@TIPOMIGRACION", TipoMigracion)
                        tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_CatalogoConceptosExentos_", hst, ConnexionEspirit, 999999)
                        Return 0
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarCatConceptosExentosXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes one kardex line: the amount of one receipt concept for a worker in a period. Worker,
    ''' company, period and concept keys are rebuilt the way the catalog imports built them, so
    ''' those imports must run first. Paso records the last step reached and is appended to the
    ''' error message, so a failure report names the step.
    ''' </summary>
    Public Function ImportarKardexNominaXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String, ByVal TipoMigracion As Integer) As Integer
        Dim Paso As String
        Try
            Paso = "Paso 1"
            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Paso = "Paso 2"
            ' GetClaveTrabajador searches by employee number, then CURP, then RFC, across all
            ' companies, and returns 0000 when nothing matches. In that case the receipt's
            ' employee number is used.
            Dim ClaveTrabajador As String = GetClaveTrabajador(ConnexionEspirit, Recibo.NumEmpleado.Trim, Recibo.CURP.Trim, comprobanteInfo.ReceptorRFC.Trim)
            ClaveTrabajador = IIf(ClaveTrabajador.Trim = "0000", Recibo.NumEmpleado.Trim, ClaveTrabajador.Trim)
            Paso = "Paso 3"
            Dim ClaveNomina As String
            Dim ClaveNomina2 As String
            ' ClaveNomina2 is a String holding the integer, e.g. 5 for a looked-up 05. Comparing
            ' it with 99 below converts it back to a number.
            If Recibo.Version.Trim = "1.2" Then
                ClaveNomina2 = CInt(Recibo.PeriodicidadPago)
            Else
                ClaveNomina2 = CInt(GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit))
            End If
            Paso = "Paso 4"
            ClaveNomina = ClaveNomina2
            If ClaveNomina2 = 99 Then
                ClaveNomina2 = GetTipoNomina(ClaveTrabajador, ClaveEmpresa, ConnexionEspirit)
                ClaveNomina = "0"
            End If
            Paso = "Paso 5"
            ' Same layout as ImportarCatFrecuenciasPagoXML, so the line carries the period key
            ' that method checked and created.
            Dim Periodo As String = ClaveNomina & Format(Recibo.FechaPago, "ddMMyy") & Format(comprobanteInfo.FechaTimbrado, "MM")
            Paso = "Paso 6"
            ' Perception and deduction lines add taxable, exempt and deduction amounts;
            ' other-payment lines use OtroPagoImporte. IIf returns an Object, and the number is
            ' stored as text.
            Dim Importe As String = IIf(Recibo.TipoMovimiento.Trim <> "O", (Recibo.ImporteGravado + Recibo.ImporteExento + Recibo.DeduccionImporte), Recibo.OtroPagoImporte)
            Dim Total As Double = System.Convert.ToDouble(Recibo.Total)
            Dim Tipo As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")
            Paso = "Paso 7"
            Dim Clave As String
            Dim Clave_Origen As String
            If TipoMigracion = 0 Then
                Paso = "Paso 8"
                Clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
                Clave_Origen = Clave
            Else
                Paso = "Paso 9"
                Clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
                ' Clave_Origen keeps the receipt's own key for @CONCEPTO_ORIGINAL, even when the
                ' concept itself is keyed by SAT code.
                Clave_Origen = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
            End If
            Paso = "Paso 10"
            ' Key 51A is recorded as a negative deduction. The text amount converts to a number,
            ' is negated and goes back to text, e.g. 150.5 becomes -150.5.
            If Clave.Trim = "51A" Then
                Importe = Importe * -1
                Tipo = "D"
            End If
            Paso = "Paso 11"
            ' Lines of any other type are skipped and 0 is still returned.
            If Tipo.Trim = "P" Or Tipo.Trim = "D" Or Tipo.Trim = "O" Then
                Dim Descripcion As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)
                ' Resolves the stored key the same way the concept import did, so a code stored as
                ' P and again as D gets the suffixed key for the second type. The description here
                ' is always the receipt's own text.
                Clave = GetExisteConcepto(Clave.Trim, Descripcion.Trim, Tipo.Trim, ConnexionEspirit)
                Paso = "Paso 12"
                Dim hst As New Hashtable
                Paso = "Paso 13"
                hst.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                Paso = "Paso 14"
                hst.Add("@CLAVE_PERIODO", Periodo.Trim)
                Paso = "Paso 15"
                hst.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                Paso = "Paso 16"
                hst.Add("@CLAVE_CONCEPTO", Clave)
                Paso = "Paso 17"
                hst.Add("@TOTAL_CONCEPTO", Importe)
                Paso = "Paso 18"
                hst.Add("@TOTAL_PAGADO", Total)
                Paso = "Paso 19"
                hst.Add("@FOLIO_UUID", comprobanteInfo.UUID.Trim)
                Paso = "Paso20"
                hst.Add("@IMPORTEEXENTO", Recibo.ImporteExento)
                Paso = "Paso 21"
                hst.Add("@FECHA_PAGO", Recibo.FechaPago.Date)
                Paso = "Paso 22"
                hst.Add("@FECHA_TIMBRADO", comprobanteInfo.FechaTimbrado.Date)
                Paso = "Paso 23"
                hst.Add("@VERSION_TIMBRADO", Recibo.Version.Trim)
                Paso = "Paso 24"
                hst.Add("@CONCEPTO_ORIGINAL", Clave_Origen.Trim)
                Paso = "Paso 25"
                Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_ImportarKardexNomina_", hst, ConnexionEspirit, 999999)
            End If

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarKardexNominaXML : " & Paso & " : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Severance variant of ImportarKardexNominaXML with the same worker, company, amount and
    ''' concept resolution but no period key. The start of the relationship and the final pay date
    ''' are sent as hire and termination dates. The function has no Return, so every path yields the
    ''' Integer default 0.
    ''' </summary>
    Public Function ImportarKardexFiniquitoXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String, ByVal TipoMigracion As Integer) As Integer

        Try
            Dim tDatos As DataTable
            ' Resolved before the company key; the order does not matter because
            ' GetClaveTrabajador does not filter by company.
            Dim ClaveTrabajador As String = GetClaveTrabajador(ConnexionEspirit, Recibo.NumEmpleado.Trim, Recibo.CURP.Trim, comprobanteInfo.ReceptorRFC.Trim)
            ClaveTrabajador = IIf(ClaveTrabajador.Trim = "0000", Recibo.NumEmpleado.Trim, ClaveTrabajador.Trim)
            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim Importe As String = IIf(Recibo.TipoMovimiento.Trim <> "O", (Recibo.ImporteGravado + Recibo.ImporteExento + Recibo.DeduccionImporte), Recibo.OtroPagoImporte)
            Dim Total As Double = System.Convert.ToDouble(Recibo.Total)
            Dim Tipo As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")
            Dim Clave As String
            Dim Clave_Origen As String
            If TipoMigracion = 0 Then
                Clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
                Clave_Origen = Clave
            Else
                Clave = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoPercepcion_Deduccion.Trim, Recibo.TipoOtroPago.Trim)
                Clave_Origen = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
            End If
            ' Same 51A handling as the payroll kardex: the amount is negated and the type forced
            ' to D.
            If Clave.Trim = "51A" Then
                Importe = Importe * -1
                Tipo = "D"
            End If
            If Tipo.Trim = "P" Or Tipo.Trim = "D" Or Tipo.Trim = "O" Then

                Dim Descripcion As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)
                Clave = GetExisteConcepto(Clave.Trim, Descripcion.Trim, Tipo.Trim, ConnexionEspirit)
                Dim hst As New Hashtable

                hst.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
                hst.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
                hst.Add("@FECHA_INGRESO", Recibo.FechaInicioRelLaboral)
                hst.Add("@FECHA_BAJA", Recibo.FechaFinalPago)
                hst.Add("@FECHA_PAGO", Recibo.FechaPago)
                hst.Add("@CLAVE_CONCEPTO", Clave.Trim)
                hst.Add("@TOTAL_CONCEPTO", Importe)
                hst.Add("@TOTAL_PAGADO", Total)
                hst.Add("@IMPORTEEXENTO", Recibo.ImporteExento)
                hst.Add("@FECHA_TIMBRADO", comprobanteInfo.FechaTimbrado.Date)
                hst.Add("@FOLIO_UUID", comprobanteInfo.UUID.Trim)
                hst.Add("@VERSION_TIMBRADO", Recibo.Version.Trim)
                hst.Add("@CONCEPTO_ORIGINAL", Clave_Origen.Trim)

                tDatos = SqlHelper.GetTableFromStoredProcedure("sp_XML_ImportarKardexFiniquito_", hst, ConnexionEspirit, 999999)

            End If


        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ImportarKardexFiniquitoXML : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the payroll close procedure with no parameters. There is no Try here, so database
    ''' errors reach the caller, and the function ends with the Integer default 0.
    ''' </summary>
    Public Function ImportarProcesoCierreXML(ByVal ConnexionEspirit As String) As Integer

        Dim hst As New Hashtable
        Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_CierreNomina_", hst, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Runs the accumulation procedure with an empty parameter table. Like the close step, it has
    ''' no error handling of its own and returns 0.
    ''' </summary>
    Public Function ImportarProcesoAcumuladosXML(ByVal ConnexionEspirit As String) As Integer

        Dim hst As New Hashtable
        Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_GeneraAcumulados_", hst, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Calls the procedure that creates worker kardex data, with no parameters; exceptions
    ''' propagate to the caller.
    ''' </summary>
    Public Function CreaKardexNominaTrabajador(ByVal ConnexionEspirit As String) As Integer

        Dim hst As New Hashtable
        Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_CreaKardexNominaTrabajador_", hst, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Calls the procedure that applies the payroll kardex to workers; no parameters, no local
    ''' error handling.
    ''' </summary>
    Public Function AfectaKardexNominaTrabajador(ByVal ConnexionEspirit As String) As Integer
        Dim hst As New Hashtable
        Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_AfectaKardexNominaTrabajador_", hst, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Severance counterpart of the call above, again parameterless and without a Try.
    ''' </summary>
    Public Function AfectaKardexFiniquitoTrabajador(ByVal ConnexionEspirit As String) As Integer
        Dim hst As New Hashtable
        Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_AfectaKardexFiniquitoTrabajador_", hst, ConnexionEspirit, 999999)
    End Function

    Public Function GeneraIndices(ByVal ConnexionEspirit As String, ByVal Operacion As String) As Integer
        Dim hst As New Hashtable
        hst.Add("@OPERACION", Operacion.Trim)
        Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_GeneraIndices_", hst, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Records the receipt header (origin, series, folio, stamping date, issuer and receiver RFC
    ''' and name, upper-cased UUID and total) through one procedure call. There is no outer Try, so
    ''' other failures reach the caller.
    ''' </summary>
    Public Function ImportaComprobantesSAT(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Origen As String, ByVal ConnexionEspirit As String) As Integer

        Dim hst As New Hashtable
        hst.Add("@ORIGEN", Origen.Trim)
        ' Serie and Folio may be missing. If Trim throws, Add was never reached, so the Catch can
        ' add the same key with 0 without a duplicate-key error.
        Try
            hst.Add("@SERIE", comprobanteInfo.Serie.Trim)
        Catch ex As Exception
            hst.Add("@SERIE", "0")
        End Try
        Try
            hst.Add("@FOLIO", comprobanteInfo.Folio.Trim)
        Catch ex As Exception
            hst.Add("@FOLIO", "0")
        End Try
        hst.Add("@FECHA_TIMBRADO", comprobanteInfo.FechaTimbrado)
        hst.Add("@RFC_EMISOR", comprobanteInfo.EmisorRFC.Trim)
        hst.Add("@RAZON_SOCIAL", comprobanteInfo.EmisorRazonSocial.ToUpper.Trim)
        hst.Add("@RFC_RECEPTOR", comprobanteInfo.ReceptorRFC.Trim)
        hst.Add("@RAZON_SOCIAL_RECEPTOR", comprobanteInfo.ReceptorRazonSocial.ToUpper.Trim)
        hst.Add("@UUID", comprobanteInfo.UUID.ToUpper.Trim)
        hst.Add("@TOTAL", comprobanteInfo.Total)
        Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_ImportaComprobantesSAT_", hst, ConnexionEspirit, 999999)
    End Function

    ''' <summary>
    ''' Passes one receipt's payment header (company, period, worker, total, UUID, dates and
    ''' version) to the temp-transfer procedure. The period key is built exactly as in
    ''' ImportarKardexNominaXML. The worker key is the raw employee number, without
    ''' GetClaveTrabajador's CURP and RFC search.
    ''' </summary>
    Public Function TraspasaNominaPasoTmpXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As Integer

        Try
            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveTrabajador As String = Recibo.NumEmpleado.Trim
            Dim ClaveNomina As String
            Dim ClaveNomina2 As String
            If Recibo.Version.Trim = "1.2" Then
                ClaveNomina2 = CInt(Recibo.PeriodicidadPago)
            Else
                ClaveNomina2 = CInt(GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit))
            End If
            ClaveNomina = ClaveNomina2
            If ClaveNomina2 = 99 Then
                ClaveNomina2 = GetTipoNomina(ClaveTrabajador, ClaveEmpresa, ConnexionEspirit)
                ClaveNomina = "0"
            End If
            ' Same prefix, ddMMyy pay date and stamping month layout, so this header lines up with
            ' the kardex lines of the same receipt.
            Dim Periodo As String = ClaveNomina & Format(Recibo.FechaPago, "ddMMyy") & Format(comprobanteInfo.FechaTimbrado, "MM")
            Dim Importe As String = IIf(Recibo.TipoMovimiento.Trim <> "O", (Recibo.ImporteGravado + Recibo.ImporteExento + Recibo.DeduccionImporte), Recibo.OtroPagoImporte)
            Dim Total As Double = System.Convert.ToDouble(Recibo.Total)
            Dim Clave As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Clave.Trim, Recibo.OtroPagoClave.Trim)
            Dim Tipo As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.TipoMovimiento.Trim, "P")
            Dim Descripcion As String = IIf(Recibo.TipoMovimiento.Trim <> "O", Recibo.Concepto.Trim, Recibo.OtroPagoConcepto.Trim)
            Clave = GetExisteConcepto(Clave.Trim, Descripcion.Trim, Tipo.Trim, ConnexionEspirit)
            Dim hst As New Hashtable
            hst.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            hst.Add("@CLAVE_PERIODO", Periodo.Trim)
            hst.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            hst.Add("@TOTAL_PAGADO", Total)
            hst.Add("@FOLIO_UUID", comprobanteInfo.UUID.Trim)
            hst.Add("@FECHA_PAGO", Recibo.FechaPago.Date)
            hst.Add("@FECHA_TIMBRADO", comprobanteInfo.FechaTimbrado.Date)
            hst.Add("@VERSION_TIMBRADO", Recibo.Version.Trim)
            Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_TraspasaNominaPasoTmp_", hst, ConnexionEspirit, 999999)
            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.TraspasaNominaPasoTmpXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Logs an operation with its movement count and returns the DATO column of the first row the
    ''' procedure returns. A missing row or a DBNull DATO yields 1. An exception yields the default
    ''' 0 after the message box.
    ''' </summary>
    Public Function RegistraBitacora(ByVal id As Integer, ByVal Sistema As String, ByVal Operacion As String, ByVal movimientos As Integer, ByVal ConnexionEspirit As String) As Integer

        Try
            Dim hstTabla As New Hashtable
            hstTabla.Add("@ID", id)
            hstTabla.Add("@SISTEMA", Sistema.Trim)
            hstTabla.Add("@OPERACION", Operacion.Trim)
            hstTabla.Add("@MOVIMIENTOS", movimientos)

            Dim DataTable As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_GeneraBitacora_", hstTabla, ConnexionEspirit, 999999)

            Dim Row As DataRow
            Dim elem As Integer

            If DataTable IsNot Nothing AndAlso DataTable.Rows.Count > 0 Then
                Row = DataTable.Rows(0)
                ' The Object from IIf converts implicitly to Integer, so DATO must be numeric.
                elem = IIf(Not IsDBNull(Row.Item("DATO")), Row.Item("DATO"), 1)
            Else
                elem = 1
            End If

            Return elem

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.RegistraBitacora : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes the trimmed database name to the log cleanup procedure. It returns 0 both on success
    ''' and after a displayed error.
    ''' </summary>
    Public Function DepuraLOGOperacion(ByVal BaseDatosEspirit As String, ByVal ConnexionEspirit As String) As Integer

        Try
            Dim hstTabla As New Hashtable
            hstTabla.Add("@BaseDatos", BaseDatosEspirit.Trim)
            Dim DataTable As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_DepuraArchivoLog_", hstTabla, ConnexionEspirit, 999999)

            Return 0

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.DepuraLOGOperacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the CLAVE of one dbCAT_GRUPOS row, or XML001 when the table is empty or the value is
    ''' DBNull. TOP 1 has no ORDER BY, so with several groups SQL does not fix which one is
    ''' returned.
    ''' </summary>
    Public Function GetClaveGrupo(ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT TOP 1 CLAVE FROM dbCAT_GRUPOS")
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim ClaveGrupo As String

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Dim Row As DataRow = tDatos.Rows(0)
            ClaveGrupo = IIf(Not IsDBNull(Row.Item("CLAVE")), Row.Item("CLAVE"), "XML001")
        Else
            ClaveGrupo = "XML001"
        End If

        Return ClaveGrupo

    End Function

    ''' <summary>
    ''' Reads one dbPERFILES row and returns CLAVE for Tipo C or DESCRIPCION for any other Tipo. An
    ''' empty table gives 999 or ADMINISTRADOR respectively.
    ''' </summary>
    Public Function GetClavePerfil(ByVal ConnexionEspirit As String, ByVal Tipo As String) As String

        Dim query As String = String.Format("SELECT TOP 1 CLAVE, DESCRIPCION FROM dbPERFILES")
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim ClavePerfil As String

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Dim Row As DataRow = tDatos.Rows(0)
            ClavePerfil = IIf(Tipo = "C", Row.Item("CLAVE"), Row.Item("DESCRIPCION"))
        Else
            ClavePerfil = IIf(Tipo = "C", "999", "ADMINISTRADOR")
        End If

        Return ClavePerfil

    End Function

    ''' <summary>
    ''' Maps an RFC to a company key. An existing dbENC102 row returns its cve153; otherwise the key
    ''' is the highest cve153 plus one, padded to three digits. Example: highest 012 gives 13 and
    ''' then 013. Nothing is inserted, so repeated calls before the company is stored all return the
    ''' same new key.
    ''' </summary>
    Public Function GetClaveEmpresa(ByVal DescripcionEmpresa As String, ByVal RfcEmpresa As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT * FROM dbENC102 WHERE (txt205 = '{0}')", ValorSql(RfcEmpresa.ToUpper.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClaveEmpresa As String
        Dim newClave As Integer

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClaveEmpresa = IIf(Not IsDBNull(Row.Item("cve153")), Row.Item("cve153"), "001")
        Else
            ' MAX without GROUP BY always returns one row, so an empty table yields DBNull, read
            ' as 0, giving 001. The literal 001 branch below is reached only when the helper
            ' returns no table.
            query = String.Format("SELECT MAX(cve153) AS cve153 FROM dbENC102")
            tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Row = tDatos.Rows(0)
                ClaveEmpresa = IIf(Not IsDBNull(Row.Item("cve153")), Row.Item("cve153"), "0")
                ' CInt needs the stored key to be numeric text; FormatoClave then pads the
                ' incremented number back to three characters.
                newClave = CInt(ClaveEmpresa) + 1
                ClaveEmpresa = FormatoClave(newClave.ToString, 3)
            Else
                ClaveEmpresa = "001"
            End If
        End If

        Return ClaveEmpresa

    End Function

    ''' <summary>
    ''' Finds the branch whose registration (txt163) matches within the company and returns its
    ''' cve16. For a new registration the key is one past the highest cve16 in all of dbENC7, across
    ''' every company, padded to three digits. Example: highest 007 anywhere gives 008.
    ''' </summary>
    Public Function GetClaveSucursal(ByVal RegPat As String, ByVal Descripcion As String, ByVal CveEmpresa As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT * FROM dbENC7 WHERE (txt163 = '{0}') AND (cve349 = '{1}')", ValorSql(RegPat.Trim), ValorSql(CveEmpresa.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClaveSucursal As String
        Dim newClave As Integer

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClaveSucursal = IIf(Not IsDBNull(Row.Item("cve16")), Row.Item("cve16"), "001")
        Else
            query = String.Format("SELECT MAX(cve16) AS cve16 FROM dbENC7")
            tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Row = tDatos.Rows(0)
                ClaveSucursal = IIf(Not IsDBNull(Row.Item("cve16")), Row.Item("cve16"), "0")
                newClave = CInt(ClaveSucursal) + 1
                ClaveSucursal = FormatoClave(newClave.ToString, 3)
            Else
                ClaveSucursal = "001"
            End If
        End If

        Return ClaveSucursal

    End Function

    ''' <summary>
    ''' Department keys are numbered per company. An existing department with the same description
    ''' returns its cve3; otherwise the next key is the company's highest cve3 plus one, so two
    ''' companies can each have 001.
    ''' </summary>
    Public Function GetClaveDepartamento(ByVal Descripcion As String, ByVal CveEmpresa As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT * FROM dbENC2 WHERE (txt2 = '{0}') AND (clave_empresa = '{1}')", ValorSql(Descripcion.Trim), ValorSql(CveEmpresa.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClaveDepto As String
        Dim newClave As Integer

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClaveDepto = IIf(Not IsDBNull(Row.Item("cve3")), Row.Item("cve3"), "001")
        Else
            ' The MAX is filtered by company, so a company with no departments yields DBNull, read
            ' as 0, and gets 001.
            query = String.Format("SELECT MAX(cve3) AS cve3 FROM dbENC2 WHERE (clave_empresa = '{0}')", ValorSql(CveEmpresa.Trim))
            tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Row = tDatos.Rows(0)
                ClaveDepto = IIf(Not IsDBNull(Row.Item("cve3")), Row.Item("cve3"), "0")
                newClave = CInt(ClaveDepto) + 1
                ClaveDepto = FormatoClave(newClave.ToString, 3)
            Else
                ClaveDepto = "001"
            End If
        End If

        Return ClaveDepto

    End Function

    ''' <summary>
    ''' Returns the company's first cost-center key, or 001; it never creates one. With several cost
    ''' centers, TOP 1 without ORDER BY leaves the choice to the database.
    ''' </summary>
    Public Function GetClaveCentroCosto(ByVal ConnexionEspirit As String, ByVal CveEmpresa As String) As String

        Dim query As String = String.Format("SELECT TOP 1 cve1 FROM dbENC1 WHERE (clave_empresa = '{0}')", ValorSql(CveEmpresa.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClaveCC As String

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClaveCC = IIf(Not IsDBNull(Row.Item("cve1")), Row.Item("cve1"), "001")
        Else
            ClaveCC = "001"
        End If

        Return ClaveCC

    End Function

    ''' <summary>
    ''' Returns the company's first division key from dbDIVISIONES, or 001 when the company has none
    ''' or the value is DBNull.
    ''' </summary>
    Public Function GetClaveDivision(ByVal ConnexionEspirit As String, ByVal CveEmpresa As String) As String

        Dim query As String = String.Format("SELECT TOP 1 CLAVE FROM dbDIVISIONES WHERE (CLAVE_EMPRESA = '{0}')", ValorSql(CveEmpresa.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClaveDiv As String

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClaveDiv = IIf(Not IsDBNull(Row.Item("CLAVE")), Row.Item("CLAVE"), "001")
        Else
            ClaveDiv = "001"
        End If

        Return ClaveDiv

    End Function

    ''' <summary>
    ''' Position keys are numbered per company and department pair. An existing position with the
    ''' same description returns its cve10; otherwise the highest cve10 for that pair plus one,
    ''' padded. A department with no positions yet gets 001.
    ''' </summary>
    Public Function GetClavePuesto(ByVal Descripcion As String, ByVal CveEmpresa As String, ByVal CveDepto As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT * FROM dbENC5 WHERE (txt6 = '{0}') AND (clave_empresa = '{1}') AND (clave_depto = '{2}')", ValorSql(Descripcion.Trim), ValorSql(CveEmpresa.Trim), ValorSql(CveDepto.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClavePuesto As String
        Dim newClave As Integer

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClavePuesto = IIf(Not IsDBNull(Row.Item("cve10")), Row.Item("cve10"), "001")
        Else
            query = String.Format("SELECT MAX(cve10) AS cve10 FROM dbENC5 WHERE (clave_empresa = '{0}') AND (clave_depto = '{1}')", ValorSql(CveEmpresa.Trim), ValorSql(CveDepto.Trim))
            tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Row = tDatos.Rows(0)
                ClavePuesto = IIf(Not IsDBNull(Row.Item("cve10")), Row.Item("cve10"), "0")
                newClave = CInt(ClavePuesto) + 1
                ClavePuesto = FormatoClave(newClave.ToString, 3)
            Else
                ClavePuesto = "001"
            End If
        End If

        Return ClavePuesto

    End Function

    ''' <summary>
    ''' Returns the first schedule key recorded for the company in dbHORARIO, or 001 when there is
    ''' none; used as the worker's shift.
    ''' </summary>
    Public Function GetClaveTurno(ByVal CveEmpresa As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT TOP 1 CLAVE_HORARIO FROM dbHORARIO WHERE (CLAVE_EMPRESA = '{0}')", ValorSql(CveEmpresa.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClaveTurno As String

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClaveTurno = IIf(Not IsDBNull(Row.Item("CLAVE_HORARIO")), Row.Item("CLAVE_HORARIO"), "001")
        Else
            ClaveTurno = "001"
        End If

        Return ClaveTurno

    End Function

    ''' <summary>
    ''' Matches a periodicity text against dbCATEGORIASNOMINA by its first three characters as a
    ''' prefix: QUINCENAL becomes the pattern QUI%. UPPER applies only to the pattern, so case
    ''' matching on DESCRIPCION follows the column's collation. The first match's CLAVE is returned,
    ''' or 05 when none matches. Callers pass the result through CInt.
    ''' </summary>
    Public Function GetClavePeriodicidadPago(ByVal Descripcion As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT CLAVE FROM dbCATEGORIASNOMINA WHERE (DESCRIPCION LIKE UPPER('{0}%'))", ValorSql(Mid(Descripcion.Trim, 1, 3)))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClavePerPag As String

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClavePerPag = IIf(Not IsDBNull(Row.Item("CLAVE")), Row.Item("CLAVE"), "05")
        Else
            ClavePerPag = "05"
        End If

        Return ClavePerPag

    End Function

    ''' <summary>
    ''' Reads the worker's payroll type from dbENC73.cve116 through the worker's num75 link, scoped
    ''' by worker and company keys. An unknown worker or a DBNull type gives 04. Callers use this to
    ''' replace a periodicity of 99.
    ''' </summary>
    Public Function GetTipoNomina(ByVal CveTrab As String, ByVal CveEmp As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT N.cve116 AS TIPONOM FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (T.cve107 = '{0}') AND (T.cve340 = '{1}')", ValorSql(CveTrab.Trim), ValorSql(CveEmp.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow
        Dim ClaveTipNom As String

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            ClaveTipNom = IIf(Not IsDBNull(Row.Item("TIPONOM")), Row.Item("TIPONOM"), "04")
        Else
            ClaveTipNom = "04"
        End If

        Return ClaveTipNom

    End Function

    ''' <summary>
    ''' Returns the text SI or NO, not a Boolean, depending on whether the worker key exists within
    ''' the company.
    ''' </summary>
    Public Function GetExisteTrabajador(ByVal CveTrab As String, ByVal CveEmp As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT cve107 FROM dbENC77 WHERE (cve107 = '{0}') AND (cve340 = '{1}')", ValorSql(CveTrab.Trim), ValorSql(CveEmp.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Return "SI"
        Else
            Return "NO"
        End If

    End Function

    ''' <summary>
    ''' Detects a worker-key clash. If the key exists in the company for a record whose CURP
    ''' (dbENC70.txt107 via num74) differs from the given one, it returns the key with 0 appended,
    ''' e.g. 123 becomes 1230; otherwise the trimmed key. A worker with no joined dbENC70 row drops
    ''' out of the inner join and counts as no clash.
    ''' </summary>
    Public Function BuscaTrabajador(ByVal CveTrab As String, ByVal CveEmp As String, ByVal ConnexionEspirit As String, ByVal Curp As String) As String

        Dim query As String = String.Format("SELECT T.cve107 FROM dbENC77 T INNER JOIN dbENC70 SS ON T.num74 = SS.NUM_DOC WHERE (T.cve107 = '{0}') AND (T.cve340 = '{1}') AND (SS.txt107 <> '{2}')", ValorSql(CveTrab.Trim), ValorSql(CveEmp.Trim), ValorSql(Curp.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Return CveTrab.Trim & "0"
        Else
            Return CveTrab.Trim
        End If
    End Function

    ''' <summary>
    ''' Chooses the key to use for a concept code and type, keeping a P and a D concept that share a
    ''' code apart by appending 0. With one stored row, the key is kept if its cve94 type matches
    ''' (DBNull counts as P) and becomes key plus 0 otherwise. With two rows, it prefers the row of
    ''' the same type, then the suffixed key stored with the opposite type, then the key.
    ''' </summary>
    Public Function GetExisteConcepto(ByVal CveCon As String, ByVal DesCon As String, ByVal Tipo As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}')", ValorSql(CveCon.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
        Dim Row As DataRow
        Dim ClaveConco As String

        Dim tipo2 As String
        ' Set before the branches, so any row count not handled below, including none or three or
        ' more, returns the trimmed input key.
        ClaveConco = CveCon.Trim
        If tDatos Is Nothing AndAlso tDatos.Rows.Count = 0 Then
            ClaveConco = CveCon.Trim
        ElseIf tDatos IsNot Nothing AndAlso tDatos.Rows.Count = 1 Then
            Row = tDatos.Rows(0)
            tipo2 = IIf(Not IsDBNull(Row.Item("cve94")), Row.Item("cve94"), "P")
            If tipo2.Trim <> Tipo.Trim Then
                ClaveConco = CveCon.Trim & "0"
            End If
        ElseIf tDatos IsNot Nothing AndAlso tDatos.Rows.Count = 2 Then
            query = String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", ValorSql(CveCon.Trim), ValorSql(Tipo.Trim))
            tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Row = tDatos.Rows(0)
                ClaveConco = IIf(Not IsDBNull(Row.Item("cve93")), Row.Item("cve93"), "")
            Else
                ' Any Tipo other than P takes P as its opposite; e.g. D looks for the key plus 0
                ' typed P.
                tipo2 = IIf(Tipo.Trim = "P", "D", "P")
                query = String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", ValorSql(CveCon.Trim & "0"), ValorSql(tipo2.Trim))
                tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
                If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                    Row = tDatos.Rows(0)
                    ClaveConco = IIf(Not IsDBNull(Row.Item("cve93")), Row.Item("cve93"), "")
                Else
                    ClaveConco = CveCon.Trim
                End If
            End If
        End If

        Return ClaveConco

    End Function

    ''' <summary>
    ''' Looks up a concept by key and type, then by the key with 0 appended and the same type. It
    ''' returns the stored key found, or the trimmed input key when neither exists.
    ''' </summary>
    Public Function GetBuscaConcepto(ByVal CveCon As String, ByVal Tipo As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", ValorSql(CveCon.Trim), ValorSql(Tipo.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
        Dim Row As DataRow

        Dim Clave As String

        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            Clave = IIf(Not IsDBNull(Row.Item("cve93")), Row.Item("cve93"), "")
            Return Clave
        Else
            query = String.Format("SELECT * FROM dbENC49 WHERE (cve93 = '{0}') AND (cve94 = '{1}')", ValorSql(CveCon.Trim & "0"), ValorSql(Tipo.Trim))
            tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Row = tDatos.Rows(0)
                Clave = IIf(Not IsDBNull(Row.Item("cve93")), Row.Item("cve93"), "")
                Return Clave
            Else
                Return CveCon.Trim
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the DESCRIPCION for a key and type in dbPERCDEDUSAT, or an empty string for a DBNull
    ''' description. When no row matches, the function ends without Return and yields Nothing, not
    ''' an empty string.
    ''' </summary>
    Public Function GetBuscaDescripcionSAT(ByVal CveCon As String, ByVal Tipo As String, ByVal ConnexionEspirit As String) As String

        Dim query As String = String.Format("SELECT * FROM dbPERCDEDUSAT WHERE (CLAVE = '{0}') AND (TIPO = '{1}')", ValorSql(CveCon.Trim), ValorSql(Tipo.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)

        Dim Row As DataRow

        Dim Descripcion As String = ""
        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            Row = tDatos.Rows(0)
            Descripcion = IIf(Not IsDBNull(Row.Item("DESCRIPCION")), Row.Item("DESCRIPCION"), "")
            Return Descripcion
        End If


    End Function

    ''' <summary>
    ''' Lists every company as clave_empresa, nombre and rfc, ordered by key.
    ''' </summary>
    Public Function GetEspiritClaveEmpresa(ByVal ConnexionEspirit As String) As DataTable
        Dim query As String = String.Format("select cve153 as clave_empresa, txt204 as nombre, txt205 as rfc from dbENC102 order by cve153")
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
        Return tDatos
    End Function

    ''' <summary>
    ''' Lists branches with their company RFC, ordered by company then branch. The inner join leaves
    ''' out branches whose company key has no dbENC102 row.
    ''' </summary>
    Public Function GetEspiritClaveSucursal(ByVal ConnexionEspirit As String) As DataTable
        Dim query As String = String.Format("select s.cve349 as clave_empresa, e.txt205 as rfc, s.cve16 as clave_sucursal, s.txt12 as nombre from dbENC7 s inner join dbENC102 e on s.cve349 = e.cve153 order by s.cve349, s.cve16")
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
        Return tDatos
    End Function

    ''' <summary>
    ''' Lists positions with department name, cost center and company RFC, ordered by company,
    ''' department and position key.
    ''' </summary>
    Public Function GetEspiritClaveDeptoPuesto(ByVal ConnexionEspirit As String) As DataTable
        Dim query As String = String.Format("select d.clave_empresa, e.txt205 as rfc, p.clave_depto, d.txt2 as nom_depto, p.cve10 as cve_pue, p.txt6 as nom_pue, d.cve4 as clave_centroc from dbENC5 p inner join dbENC2 d on p.clave_depto = d.cve3 inner join dbENC102 e on e.cve153 = d.clave_empresa order by d.clave_empresa, p.clave_depto, p.cve10")
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
        Return tDatos
    End Function

    ''' <summary>
    ''' Resolves a worker key in three stages: the employee number in dbENC77 (any company), then a
    ''' worker whose dbENC70 txt107 equals the CURP, then one whose dbENC73 txt123 equals the RFC.
    ''' The first match's cve107 is returned; 0000 means none, which callers replace by the employee
    ''' number.
    ''' </summary>
    Public Function GetClaveTrabajador(ByVal ConnexionEspirit As String, ByVal CveTrab As String, ByVal Curp As String, ByVal Rfc As String) As String
        Dim ClaveTrab As String = "0000"
        Dim query As String = String.Format("SELECT cve107 FROM dbENC77 WHERE (cve107 = '{0}')", ValorSql(CveTrab.Trim))
        Dim tDatos As DataTable = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
        If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
            ClaveTrab = tDatos.Rows(0)("cve107")
        Else
            query = String.Format("SELECT T.cve107 FROM dbENC77 T INNER JOIN dbENC70 S ON T.num74 = S.NUM_DOC WHERE (S.txt107 = '{0}')", ValorSql(Curp.Trim))
            tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                ClaveTrab = tDatos.Rows(0)("cve107")
            Else
                query = String.Format("SELECT T.cve107 FROM dbENC77 T INNER JOIN dbENC73 N ON T.num75 = N.NUM_DOC WHERE (n.txt123 = '{0}')", ValorSql(Rfc.Trim))
                tDatos = SqlHelper.ExecuteDatatable(query, ConnexionEspirit)
                If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                    ClaveTrab = tDatos.Rows(0)("cve107")
                End If
            End If
        End If
        Return ClaveTrab
    End Function

    ''' <summary>
    ''' Asks the validation procedure to classify the receipt from company, payroll type and pay
    ''' dates. It returns the TIPO of the first row, or N when no row comes back. After a displayed
    ''' exception it returns Nothing.
    ''' </summary>
    Public Function ValidaTipoComprobanteXML(ByVal comprobanteInfo As CLS_gComprobanteInfo, ByVal Recibo As CLS_ReciboInfo, ByVal ConnexionEspirit As String) As String

        Try

            Dim ClaveEmpresa As String = GetClaveEmpresa(comprobanteInfo.EmisorRazonSocial.ToUpper.Trim, comprobanteInfo.EmisorRFC.ToUpper.Trim, ConnexionEspirit)
            Dim ClaveNomina As String

            Dim Respuesta As String = "N"
            If Recibo.Version.Trim = "1.2" Then
                ' ClaveNomina is the text of the integer, e.g. 5 for a looked-up 05, and is
                ' trimmed again when added.
                ClaveNomina = CInt(Recibo.PeriodicidadPago)
            Else
                ClaveNomina = CInt(GetClavePeriodicidadPago(Recibo.PeriodicidadPago, ConnexionEspirit))
            End If

            Dim hst As New Hashtable

            hst.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            hst.Add("@TIPO_NOMINA", ClaveNomina.Trim)
            hst.Add("@FECHA_PAGO", Recibo.FechaPago.Date)
            hst.Add("@FECHA_INIPAGO", Recibo.FechaInicialPago.Date)
            hst.Add("@FECHA_FINPAGO", Recibo.FechaFinalPago.Date)


            Dim tDatos As DataTable = SqlHelper.GetTableFromStoredProcedure("sp_XML_ValidaTipoComprobanteXML_", hst, ConnexionEspirit, 999999)

            If tDatos IsNot Nothing AndAlso tDatos.Rows.Count > 0 Then
                Respuesta = tDatos.Rows(0)("TIPO")
            End If

            Return Respuesta

        Catch ex As Exception
            MessageBox.Show("Biblioteca.CLS_ImportarXMLEspiritDAL.ValidaTipoComprobanteXML : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Left-pads a number with zeros to Digitos characters by prefixing ten zeros and keeping the
    ''' rightmost Digitos characters. Example: 7 with 3 digits gives 00000000007 (11 characters),
    ''' and Mid from position 9 returns 007. Input longer than Digitos keeps only its last Digitos
    ''' characters, e.g. 1234 gives 234.
    ''' </summary>
    Public Function FormatoClave(ByVal Cadena As String, ByVal Digitos As Integer) As String

        Dim str_ceros As String = "0000000000"
        Dim str As String

        str = str_ceros & Cadena.Trim
        str = Mid(str, Len(str) - (Digitos - 1), Digitos)
        Return str

    End Function

    ''' <summary>
    ''' Splits a full name written as given names, paternal surname, maternal surname. Scanning from
    ''' the right, the last space is marked % and the space before it $, so AAA BBB CCC becomes
    ''' AAA$BBB%CCC. N is the text before $, P the text between $ and %, M the text after %. Extra
    ''' given names stay in N because only two spaces are marked.
    ''' </summary>
    Public Function CortaNombre(ByVal Cadena As String, ByVal Parte As String) As String

        Dim i As Integer
        Dim ln As Integer
        ln = Len(Cadena.Trim)

        Dim b1 As Boolean
        Dim b2 As Boolean

        b1 = False
        b2 = False

        For i = ln To 1 Step -1

            ' Insert places the marker before the space and Replace then removes that space, so
            ' the length never changes and the descending index stays valid.
            If Cadena(i - 1) = " " And b1 = False And b2 = False Then
                Cadena = Cadena.Insert(i - 1, "%")
                Cadena = Cadena.Replace("% ", "%")
                b2 = True
            ElseIf Cadena(i - 1) = " " And b1 = False And b2 = True Then
                Cadena = Cadena.Insert(i - 1, "$")
                Cadena = Cadena.Replace("$ ", "$")
                b1 = True
            End If

        Next i

        Dim Resultado As String

        Try
            ' A missing marker makes InStr return 0. For N that gives Mid a negative length, which
            ' throws and is caught. So a two-word AAA BBB (only % set) yields N empty, P AAA and M
            ' BBB.
            Select Case Parte
                Case "N"
                    Resultado = Mid(Cadena, 1, InStr(Cadena, "$") - 1)
                Case "P"
                    Resultado = Mid(Cadena, InStr(Cadena, "$") + 1, InStr(Cadena, "%") - (InStr(Cadena, "$") + 1))
                Case "M"
                    Resultado = Mid(Cadena, InStr(Cadena, "%") + 1, Len(Cadena) - InStr(Cadena, "%") + 1)
            End Select
        Catch ex As Exception
            Resultado = ""
        End Try

        Return Resultado

    End Function

    ''' <summary>
    ''' Splits a name written as paternal surname, maternal surname, given names, the order the
    ''' worker imports pass in. Scanning from the left, the first space becomes % and the second $,
    ''' so AAA BBB CCC DDD becomes AAA%BBB$CCC DDD. P is the text before %, M the text between % and
    ''' $, N everything after $.
    ''' </summary>
    Public Function CortaNombre2(ByVal Cadena As String, ByVal Parte As String) As String

        Dim Resultado As String
        Dim i As Integer
        Dim ln As Integer = Len(Cadena.Trim)
        Dim b1, b2, b3, b4 As Boolean

        b1 = False
        b2 = False
        b3 = False
        b4 = False

        For i = 1 To ln - 1
            ' Insert then Replace keeps the length unchanged, so ln, taken from the trimmed input,
            ' still bounds the scan.
            If Cadena(i) = " " And b1 = False And b2 = False Then
                Cadena = Cadena.Insert(i, "%")
                Cadena = Cadena.Replace("% ", "%")
                b1 = True
            ElseIf Cadena(i) = " " And b1 = True And b2 = False Then
                Cadena = Cadena.Insert(i, "$")
                Cadena = Cadena.Replace("$ ", "$")
                b2 = True
            End If
            ' Setting i to ln makes Next step past the loop's end after the second marker, so
            ' later spaces stay inside the given names.
            If b1 = True And b2 = True Then
                i = ln
            End If
        Next

        For i = 1 To ln - 1
            If Cadena(i) = "%" Then
                b3 = True
            End If
            If Cadena(i) = "$" Then
                b4 = True
            End If
        Next

        ' With fewer than two spaces there is no $, and appending $X gives N the text X. Example:
        ' AAA BBB yields P AAA, M BBB and N X.
        If b4 = False Then
            Cadena = Cadena.Trim & "$X"
            ln = Len(Cadena.Trim)
        End If

        Try
            ' For a one-word name there is no % either. AAA becomes AAA$X, P gets a negative Mid
            ' length and the caught exception returns empty, M returns AAA and N returns X.
            Select Case Parte
                Case "N"
                    Resultado = Mid(Cadena, (InStr(Cadena, "$")) + 1, ln)
                Case "P"
                    Resultado = Mid(Cadena, 1, InStr(Cadena, "%") - 1)
                Case "M"
                    Resultado = Mid(Cadena, InStr(Cadena, "%") + 1, InStr(Cadena, "$") - InStr(Cadena, "%") - 1)
            End Select
        Catch ex As Exception
            Resultado = ""
        End Try

        Return Resultado

    End Function

End Class
End Namespace
