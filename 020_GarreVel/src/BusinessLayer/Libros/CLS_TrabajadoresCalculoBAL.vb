' Describes the "Nom_TrabajadoresCalculo" book and reads and saves its records. GetBookStructure
' builds the book from the shared Campos table through ModLibros.Estructura. GetEntityObject and
' Save each create a new CLS_TrabajadoresCalculoDAL, so Campos is the only state the methods
' share.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Nom_TrabajadoresCalculo" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_TrabajadoresCalculoInfo.FieldNames.</summary>
Public Class CLS_TrabajadoresCalculoBAL
    ''' <summary>
    ''' Passed to ModLibros.Estructura with the book name and table names.
    ''' </summary>
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Nom_TrabajadoresCalculo"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        ' The header table is "Nom_TrabajadoresCalculoENC" and the detail table is
        ' "Nom_TrabajadoresCalculoDET". Every row in Campos has section "E".
        Return ModLibros.Estructura(AssemblyName, BookName, "Nom_TrabajadoresCalculoENC", "Nom_TrabajadoresCalculoDET", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Looks a record up by its numeric Id. The overload below looks it up by its Clave text.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_TrabajadoresCalculoInfo
        Return New GarreVel.DataLayer.CLS_TrabajadoresCalculoDAL().GetEntityObject(Id)
    End Function

    Public Function GetEntityObject(ByVal Clave As String) As GarreVel.EntityObjects.CLS_TrabajadoresCalculoInfo
        Return New GarreVel.DataLayer.CLS_TrabajadoresCalculoDAL().GetEntityObject(Clave)
    End Function

    ''' <summary>Id 0 inserta y devuelve el Id nuevo; otro Id actualiza ese registro y lo devuelve.</summary>
    Public Function Save(ByVal EntityObject As GarreVel.EntityObjects.CLS_TrabajadoresCalculoInfo) As Integer
        Dim DAL As New GarreVel.DataLayer.CLS_TrabajadoresCalculoDAL()
        ' Only an Id of exactly 0 inserts. The value returned is whatever DAL.Insert gives back.
        If EntityObject.Id = 0 Then Return DAL.Insert(EntityObject)
        ' Any other Id goes to Update, including a negative one. For example, Id -3 is updated,
        ' not inserted, and -3 is returned.
        DAL.Update(EntityObject)
        Return EntityObject.Id
    End Function

    ''' <summary>
    ''' There are 38 rows, each {name, type, section}. The types are TEXTO, NUMERO or FECHA.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"Clave", "TEXTO", "E"},
        {"ClaveCompania", "TEXTO", "E"},
        {"ClaveSucursal", "TEXTO", "E"},
        {"FechaUltimoMov", "FECHA", "E"},
        {"ClaveTipoNomina", "TEXTO", "E"},
        {"DiasTrabajados", "NUMERO", "E"},
        {"TipoTrabajador", "TEXTO", "E"},
        {"SueldoIntegrado", "NUMERO", "E"},
        {"SueldoDiario", "NUMERO", "E"},
        {"CategoriaFactor", "TEXTO", "E"},
        {"DiasMovimiento", "NUMERO", "E"},
        {"SalarioAnterior", "NUMERO", "E"},
        {"ClaveDepartamento", "TEXTO", "E"},
        {"ClavePuesto", "TEXTO", "E"},
        {"Descanso1", "TEXTO", "E"},
        {"f_pvaca", "NUMERO", "E"},
        {"FechaIngreso", "FECHA", "E"},
        {"FechaAlta", "FECHA", "E"},
        {"f_vaca", "NUMERO", "E"},
        {"Aplica_Uma", "TEXTO", "E"},
        {"FechaIniciaCredito", "FECHA", "E"},
        {"FechaOtorgamiento", "FECHA", "E"},
        {"ValorCredito", "NUMERO", "E"},
        {"TipoFactor", "TEXTO", "E"},
        {"MovimientoEnPeriodoActual", "NUMERO", "E"},
        {"DIASF", "NUMERO", "E"},
        {"DPXP", "NUMERO", "E"},
        {"DINCAP", "NUMERO", "E"},
        {"DIASM", "NUMERO", "E"},
        {"DIAST", "NUMERO", "E"},
        {"DIASO", "NUMERO", "E"},
        {"DIASP", "NUMERO", "E"},
        {"DIASR", "NUMERO", "E"},
        {"DIASS", "NUMERO", "E"},
        {"DIASC", "NUMERO", "E"},
        {"DDESC", "NUMERO", "E"},
        {"DIASX", "NUMERO", "E"},
        {"DVAC", "NUMERO", "E"}}
End Class
End Namespace
