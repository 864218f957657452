' Builds the "sucursal" book definition through ModLibros.Estructura. The call receives the
' assembly name, BookName, the literal pair "dbENC7"/"dbDET7", TemplateVersion and the shared
' Campos table.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "sucursal" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_SucursalInfo.FieldNames.</summary>
Public Class CLS_SucursalBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "sucursal"

    ''' <summary>
    ''' AssemblyName is the only input, so two calls with the same name pass identical arguments.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC7", "dbDET7", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Holds thirty-two rows of name, type and "E". The six NUMERO rows are num146, num148 through
    ''' num151 and refunica, and the rest are TEXTO. Being Shared, one array serves every instance,
    ''' and ReadOnly fixes only the reference, not its elements.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt12", "TEXTO", "E"},
        {"txt13", "TEXTO", "E"},
        {"cve16", "TEXTO", "E"},
        {"txt163", "TEXTO", "E"},
        {"num146", "NUMERO", "E"},
        {"num148", "NUMERO", "E"},
        {"num149", "NUMERO", "E"},
        {"num150", "NUMERO", "E"},
        {"num151", "NUMERO", "E"},
        {"txt314", "TEXTO", "E"},
        {"txt315", "TEXTO", "E"},
        {"txt316", "TEXTO", "E"},
        {"txt317", "TEXTO", "E"},
        {"txt318", "TEXTO", "E"},
        {"txt389", "TEXTO", "E"},
        {"txt492", "TEXTO", "E"},
        {"txt493", "TEXTO", "E"},
        {"cve349", "TEXTO", "E"},
        {"txt576", "TEXTO", "E"},
        {"NOMCOMERCIAL", "TEXTO", "E"},
        {"REPRESENTANTE1", "TEXTO", "E"},
        {"OCUPACION1", "TEXTO", "E"},
        {"REPRESENTANTE2", "TEXTO", "E"},
        {"OCUPACION2", "TEXTO", "E"},
        {"refunica", "NUMERO", "E"},
        {"subclave", "TEXTO", "E"},
        {"SERIE_TIMBRADO", "TEXTO", "E"},
        {"ID_RECIBONET", "TEXTO", "E"},
        {"RECIBONET", "TEXTO", "E"},
        {"AUDITANET", "TEXTO", "E"},
        {"GUARDATA", "TEXTO", "E"},
        {"CLAVE_STPS", "TEXTO", "E"}}
End Class
End Namespace
