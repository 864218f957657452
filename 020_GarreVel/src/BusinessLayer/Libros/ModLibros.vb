Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Arma la estructura de un libro desde su lista de campos {nombre, tipo, sección} (CLS_BookStructure.Create de MINETRA)
''' y lee los catálogos que viajan como recurso.
''' </summary>
Friend Module ModLibros

    Friend Function Estructura(AssemblyName As String, BookName As String, HeaderTableName As String, DetailTableName As String,
                               TemplateVersion As String, Campos(,) As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return CoreFoundation.eBook.BusinessLayer.CLS_BookStructure.Create(AssemblyName, BookName, HeaderTableName, DetailTableName, TemplateVersion, Campos)
    End Function

    Friend Function CamposLibro(Campos(,) As String) As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        Return CoreFoundation.eBook.BusinessLayer.CLS_BookStructure.Fields(Campos)
    End Function

    ''' <summary>
    ''' Primera hoja de un catálogo que viaja como recurso (Byte() de un .xls/.xlsx): lo escribe en el directorio de
    ''' trabajo con el nombre dado, lo lee con CLS_Excel.GetExcelData y borra el archivo, como GetData de
    ''' CLS_ReglasConceptos_Espirit_BAL. Si Archivo trae la ruta de un libro existente, se lee ese en su lugar.
    ''' </summary>
    Friend Function LeeCatalogo(NombreArchivo As String, Recurso As Byte(), Optional Archivo As String = "") As DataTable
        If Not String.IsNullOrWhiteSpace(Archivo) AndAlso IO.File.Exists(Archivo) Then
            Return LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(Archivo).Tables(0)
        End If
        Dim Ruta As String = IO.Path.Combine(Environment.CurrentDirectory, NombreArchivo)
        LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(Ruta, Recurso)
        Try
            Return LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(Ruta).Tables(0)
        Finally
            If IO.File.Exists(Ruta) Then IO.File.Delete(Ruta)
        End Try
    End Function

    ''' <summary>Texto de la celda (vacío si la columna no está o la celda es nula).</summary>
    Friend Function Celda(Renglon As DataRow, Columna As String) As String
        If Not Renglon.Table.Columns.Contains(Columna) OrElse IsDBNull(Renglon(Columna)) Then Return String.Empty
        Return Renglon(Columna).ToString().Trim()
    End Function

End Module
End Namespace
