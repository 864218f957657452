' Pairs the Datos de Empresas book definition with lookups of company records. Each instance
' builds one CLS_DatosEmpresasDAL in its constructor, using either the DAL's default connection or
' a given connection string. GetEntity, FindBy and GetKeyBusiness pass straight through to that
' DAL. GetBookStructure never touches the DAL: it only sends the book name, tables dbENC102 and
' dbDET102, the template version and the field list to ModLibros.Estructura.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Datos de Empresas" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_DatosEmpresasInfo.FieldNames.</summary>
Public Class CLS_DatosEmpresasBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Datos de Empresas"

    ''' <summary>
    ''' Set only by the constructors, so every query made through one instance uses the same DAL
    ''' object and the same connection choice.
    ''' </summary>
    Private m_EntityObjectDAL As GarreVel.DataLayer.CLS_DatosEmpresasDAL

    Public Sub New()
        m_EntityObjectDAL = New GarreVel.DataLayer.CLS_DatosEmpresasDAL()
    End Sub

    ''' <summary>
    ''' Use this overload to query a database other than the DAL's default; the connection string is
    ''' handed to the DAL constructor as given.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        m_EntityObjectDAL = New GarreVel.DataLayer.CLS_DatosEmpresasDAL(ConnectionString)
    End Sub

    ''' <summary>La empresa por su clave (o RFC, como la busca CLS_DatosEmpresasDAL.GetEntityObject).</summary>
    Public Function GetEntity(Clave As String) As GarreVel.EntityObjects.CLS_DatosEmpresasInfo
        Return m_EntityObjectDAL.GetEntityObject(Clave)
    End Function

    ''' <summary>
    ''' Returns whatever the DAL finds for the given company object; how it matches is decided in
    ''' CLS_DatosEmpresasDAL.FindBy. No exception is caught in this class, so DAL errors reach the
    ''' caller as thrown.
    ''' </summary>
    Public Function FindBy(Empresa As GarreVel.EntityObjects.CLS_DatosEmpresasInfo) As GarreVel.EntityObjects.CLS_DatosEmpresasInfo
        Return m_EntityObjectDAL.FindBy(Empresa)
    End Function

    ''' <summary>
    ''' Hands back the DAL's DataTable directly, without filtering or reshaping it here.
    ''' </summary>
    Public Function GetKeyBusiness() As DataTable
        Return m_EntityObjectDAL.GetKeyBusiness()
    End Function

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC102", "dbDET102", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Most fields are TEXTO. refunica, IVA, CLAVE_AUTOMATICA and every CC_ flag and weekday field
    ''' (CC_APLICA through CC_DOM) are NUMERO. CC_HORAINI and CC_HORAFIN are the only FECHA fields.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt204", "TEXTO", "E"},
        {"txt205", "TEXTO", "E"},
        {"txt206", "TEXTO", "E"},
        {"txt207", "TEXTO", "E"},
        {"txt208", "TEXTO", "E"},
        {"txt209", "TEXTO", "E"},
        {"txt210", "TEXTO", "E"},
        {"txt211", "TEXTO", "E"},
        {"txt212", "TEXTO", "E"},
        {"txt213", "TEXTO", "E"},
        {"txt214", "TEXTO", "E"},
        {"txt215", "TEXTO", "E"},
        {"txt216", "TEXTO", "E"},
        {"txt217", "TEXTO", "E"},
        {"txt218", "TEXTO", "E"},
        {"txt219", "TEXTO", "E"},
        {"cve153", "TEXTO", "E"},
        {"REPRESENTANTE", "TEXTO", "E"},
        {"OCUPACION", "TEXTO", "E"},
        {"refunica", "NUMERO", "E"},
        {"clave_perfil", "TEXTO", "E"},
        {"banco", "TEXTO", "E"},
        {"clave_grupo", "TEXTO", "E"},
        {"clave_banco", "TEXTO", "E"},
        {"clave_sucursal", "TEXTO", "E"},
        {"numero_contrato", "TEXTO", "E"},
        {"numero_cliente", "TEXTO", "E"},
        {"cuenta_cargo", "TEXTO", "E"},
        {"clave_gestora", "TEXTO", "E"},
        {"clave_prod_vales", "TEXTO", "E"},
        {"clave_prod_nomina", "TEXTO", "E"},
        {"sucursal_kit", "TEXTO", "E"},
        {"preferencia", "TEXTO", "E"},
        {"CUENTA_CONCENTRADORA", "TEXTO", "E"},
        {"CUENTA_IVA", "TEXTO", "E"},
        {"IVA", "NUMERO", "E"},
        {"BANCO_FA", "TEXTO", "E"},
        {"CONTRATO_FA", "TEXTO", "E"},
        {"SUBCONTRATO_FA", "TEXTO", "E"},
        {"NOMBRE_CORTO", "TEXTO", "E"},
        {"PREFIJO", "TEXTO", "E"},
        {"REPLICA_CAT", "TEXTO", "E"},
        {"CC_APLICA", "NUMERO", "E"},
        {"CC_APLICADIASIG", "NUMERO", "E"},
        {"CC_APLICAFINSEM", "NUMERO", "E"},
        {"CC_LUN", "NUMERO", "E"},
        {"CC_MAR", "NUMERO", "E"},
        {"CC_MIE", "NUMERO", "E"},
        {"CC_JUE", "NUMERO", "E"},
        {"CC_VIE", "NUMERO", "E"},
        {"CC_SAB", "NUMERO", "E"},
        {"CC_DOM", "NUMERO", "E"},
        {"CC_HORAINI", "FECHA", "E"},
        {"CC_HORAFIN", "FECHA", "E"},
        {"CLAVE_AUTOMATICA", "NUMERO", "E"},
        {"ACTIVIDAD", "TEXTO", "E"},
        {"ORIGEN_RECURSO", "TEXTO", "E"},
        {"REGIMEN_SAT", "TEXTO", "E"},
        {"APLICA_CRP", "TEXTO", "E"},
        {"PS_FISCAL", "TEXTO", "E"},
        {"APLICA_UMA", "TEXTO", "E"}}
End Class
End Namespace
