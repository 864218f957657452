' Builds the "puestos" book definition through ModLibros.Estructura from the assembly name,
' BookName, the literal pair "dbENC5"/"dbDET5", TemplateVersion and a shared field table.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "puestos" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_PuestosInfo.FieldNames.</summary>
Public Class CLS_PuestosBAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "puestos"

    ''' <summary>
    ''' "dbENC5" and "dbDET5" are literals and are not derived from BookName, so renaming BookName
    ''' leaves them unchanged.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, "dbENC5", "dbDET5", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' There are twenty-one rows, each a name, a type and "E". Five are NUMERO (num9, num10,
    ''' num275, refunica, cuota_sindical), and the Proy_ fields are TEXTO.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"txt6", "TEXTO", "E"},
        {"txt7", "TEXTO", "E"},
        {"cve10", "TEXTO", "E"},
        {"num9", "NUMERO", "E"},
        {"num10", "NUMERO", "E"},
        {"txt236", "TEXTO", "E"},
        {"txt237", "TEXTO", "E"},
        {"txt238", "TEXTO", "E"},
        {"txt342", "TEXTO", "E"},
        {"num275", "NUMERO", "E"},
        {"txt510", "TEXTO", "E"},
        {"clave_empresa", "TEXTO", "E"},
        {"clave_depto", "TEXTO", "E"},
        {"refunica", "NUMERO", "E"},
        {"cuota_sindical", "NUMERO", "E"},
        {"CVE_STPS_OCUPACION", "TEXTO", "E"},
        {"Proy_Importe", "TEXTO", "E"},
        {"Proy_Dias", "TEXTO", "E"},
        {"Proy_Horas", "TEXTO", "E"},
        {"Proy_PDom", "TEXTO", "E"},
        {"Proy_CExtra", "TEXTO", "E"}}
End Class
End Namespace
