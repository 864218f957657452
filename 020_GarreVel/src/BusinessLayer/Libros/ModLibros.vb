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

End Module
End Namespace
