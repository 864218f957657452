Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Arma la estructura de un libro (CLS_BookStructure) desde su lista de campos {nombre, tipo, sección},
''' como lo hacen a mano los BAL de libro de GarreVel: campos en orden, Y de 20 en 20 y TabIndex de 5 en 5.
''' </summary>
Friend Module ModLibros

    Friend Function Estructura(AssemblyName As String, BookName As String, HeaderTableName As String, DetailTableName As String,
                               TemplateVersion As String, Campos(,) As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Try
            Dim mBookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            With mBookInfo
                .Description = BookName
                .Name = BookName
                .ModuleName = AssemblyName
                .HeaderTableName = HeaderTableName
                .DetailTableName = DetailTableName
            End With
            Dim mTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template
            With mTemplate
                .Description = BookName
                .Fields = CamposLibro(Campos)
                .Version = TemplateVersion
            End With
            Return New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, mBookInfo, "Book para el registro de " & BookName, mTemplate)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
        End Try
    End Function

    Friend Function CamposLibro(Campos(,) As String) As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        Dim mTemp_FieldCollection As New CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        For i As Integer = 0 To Campos.GetUpperBound(0)
            Dim mTemp_Field As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = 20 + i * 20
                .Description = Campos(i, 0)
                .FieldName = Campos(i, 0)
                .FieldType = Campos(i, 1)
                .Length = If(Campos(i, 1) = "TEXTO", 250, 20)
                .Read_Only = False
                .SectionType = Campos(i, 2).Chars(0)
                .TabIndex = 5 + i * 5
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
        Next
        Return mTemp_FieldCollection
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
