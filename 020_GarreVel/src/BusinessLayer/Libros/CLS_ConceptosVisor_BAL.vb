Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libros del visor SAT de nómina para el instalador (GetDefaultBookStruct de CLS_CHKVeltaRixBAL): "ConceptosVisorSat",
''' donde CLS_VISORSATNOMINA_BAL.GetDataExcel escribe los conceptos de cada hoja importada (campos de
''' CLS_ConceptosVISOR_INFO.FieldNames), y su catálogo "ReglasConceptosVisor" (GetConceptosCat de CLS_VisorSatNomina_DAL),
''' que arma ReglasConceptosVisor_BAL. GetConceptos da las reglas con condición para la pantalla xINC200010.
''' </summary>
Public Class CLS_ConceptosVisor_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "ConceptosVisorSat"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>El catálogo de conceptos del visor: el libro de reglas ReglasConceptosVisor.</summary>
    Public Function GetBookStructureCat(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return New ReglasConceptosVisor_BAL().GetBookStructure(AssemblyName)
    End Function

    ''' <summary>Clave, Condicion y Clase de las reglas que tienen condición.</summary>
    Public Function GetConceptos() As DataTable
        Try
            Return New GarreVel.DataLayer.CLS_ConceptosVisor_DAL().GetConceptos()
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosVisor_BAL.GetConceptos: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {"Concepto", "TEXTO", "E"},
        {"Dependecia", "NUMERO", "E"},
        {"RFC", "TEXTO", "E"},
        {"Bitacora", "NUMERO", "E"},
        {"Periodo", "NUMERO", "E"},
        {"Clase", "TEXTO", "E"},
        {"Condicion", "TEXTO", "E"},
        {"Tipo", "TEXTO", "E"},
        {"Importe", "TEXTO", "E"},
        {"Base", "TEXTO", "E"},
        {"TipoRegimen", "TEXTO", "E"},
        {"Clave", "TEXTO", "E"}}
End Class
End Namespace
