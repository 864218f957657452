' Holds one person's record: address parts, three phone numbers, birth details, parents' names,
' schooling and several codes, all as plain auto-properties with no logic. The nested FieldNames
' class gives each property a string constant under the same member name. Code that reads or
' writes these records can therefore refer to each field string through its constant instead of
' repeating the literal.
Namespace EntityObjects
Public Class CLS_DatosRecHumanosInfo
    Public Property Id As Integer
    Public Property Calle As String
    Public Property Numero As String
    Public Property Colonia As String
    Public Property MunicipiooDel As String
    Public Property Estado As String
    Public Property Telefono1 As String
    Public Property Telefono2 As String
    Public Property Telefono3 As String
    Public Property Direccion As String
    Public Property Sexo As String
    Public Property EstadoCivil As String
    Public Property Escolaridad As String
    ''' <summary>
    ''' A Date that is never assigned keeps the type's default, midnight of January 1 of year 1, not
    ''' an empty value, so readers should treat that value as unset.
    ''' </summary>
    Public Property FechaNacimiento As Date
    Public Property LugarNacimiento As String
    Public Property NombrePadre As String
    Public Property NombreMadre As String
    Public Property Nota As String
    ''' <summary>
    ''' Held as Double, so an unset value reads as 0 and a code with leading zeros loses them.
    ''' </summary>
    Public Property CP As Double
    Public Property Nacionalidad As String
    Public Property EntidadFederativa As String
    Public Property Carrera As String
    Public Property Localidad As String
    Public Property ClaveInstituto As String
    Public Property EstadoNivel As Integer

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Calle As String = "txt134"
        Public Const Numero As String = "txt135"
        Public Const Colonia As String = "txt136"
        Public Const MunicipiooDel As String = "txt137"
        Public Const Estado As String = "txt138"
        Public Const Telefono1 As String = "txt139"
        Public Const Telefono2 As String = "txt140"
        Public Const Telefono3 As String = "txt141"
        Public Const Direccion As String = "txt142"
        Public Const Sexo As String = "txt143"
        Public Const EstadoCivil As String = "txt144"
        Public Const Escolaridad As String = "txt145"
        Public Const FechaNacimiento As String = "fha146"
        Public Const LugarNacimiento As String = "txt147"
        Public Const NombrePadre As String = "txt148"
        Public Const NombreMadre As String = "txt149"
        Public Const Nota As String = "txt152"
        Public Const CP As String = "num81"
        Public Const Nacionalidad As String = "txt488"
        Public Const EntidadFederativa As String = "cve271"
        Public Const Carrera As String = "txt586"
        Public Const Localidad As String = "localidad"
        Public Const ClaveInstituto As String = "cve_instituto"
        Public Const EstadoNivel As String = "estadonivel"
    End Class
End Class
End Namespace
