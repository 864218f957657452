' Builds the descriptors for the book named by BookName in two variants, GetBookStructure and
' GetBookStructureINV, which differ only in the book name and the header and detail table names.
' Each variant fills a CLS_BookInfo with those names and the caller's assembly name. It then fills
' a CLS_Template whose fields come from GetTemplateFieldCollection, and passes both into a new
' CLS_BookStructure. The field list is fixed, and its layout comes from running vertical-position
' and tab-order counters. No state is shared between calls, so the methods can be called in any
' order.
Imports LORVAVEX.MINETRA

Namespace BusinessLayer
Public Class CLS_PercepcionesNomina_BAL
    Public Const m_BookDescription As String = ""
    Public Const TemplateVersion As String = "1.0.0.1" '1.000.001
    Public Const BookName As String = "PercepcionesNomina"
    ''' <summary>
    ''' Concatenated at compile time to "PercepcionesNomina_INV"; the INV variant uses this value
    ''' for every name it sets.
    ''' </summary>
    Public Const BookNameNORBERIA As String = BookName & "_INV"

    ''' <summary>
    ''' Produces the INV variant: the header table is BookNameNORBERIA and the detail table is
    ''' "PercepcionesNomina_INV_Det", with an underscore before Det, unlike the plain variant. Any
    ''' exception is rethrown with the same "GetBookStructure:" prefix the plain variant uses, so
    ''' the message alone does not show which variant failed.
    ''' </summary>
    Public Function GetBookStructureINV(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure

        Dim m_result As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing

        Try

            Dim mBookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            With mBookInfo
                .Description = BookNameNORBERIA
                .Name = BookNameNORBERIA
                .ModuleName = AssemblyName
                ' Formatting with a lone "{0}" returns the name unchanged, so header table and
                ' book name are the same string.
                .HeaderTableName = String.Format("{0}", BookNameNORBERIA)
                .DetailTableName = String.Format("{0}_Det", BookNameNORBERIA)
            End With

            Dim mTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template
            With mTemplate
                .Description = BookName
                ' Fields can be Nothing here, because GetTemplateFieldCollection returns Nothing
                ' instead of throwing; the template and book structure are still built in that
                ' case.
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With

            ' The description passed to the book structure is the same literal in both variants.
            m_result = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, mBookInfo, "Book para el registro de ABCTrabajadores", mTemplate)

        Catch ex As Exception
            ' The original exception is kept as InnerException, so its stack trace survives the
            ' wrap.
            Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
        End Try

        Return m_result

    End Function

    ''' <summary>
    ''' Produces the plain variant: the header table is BookName itself and the detail table is
    ''' "PercepcionesNominaDet", with no separator. Apart from the names, the construction matches
    ''' GetBookStructureINV.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure

        Dim m_result As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure = Nothing

        Try

            Dim mBookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            With mBookInfo
                .Description = BookName
                .Name = BookName
                .ModuleName = AssemblyName
                .HeaderTableName = BookName
                .DetailTableName = String.Format("{0}Det", BookName)
            End With

            Dim mTemplate As New CoreFoundation.eBook.BusinessLayer.CLS_Template
            With mTemplate
                .Description = BookName
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With

            m_result = New CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, mBookInfo, "Book para el registro de ABCTrabajadores", mTemplate)

        Catch ex As Exception
            Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
        End Try

        Return m_result

    End Function

    ''' <summary>
    ''' Each call builds a new collection of nine fields, so callers never share field instances.
    ''' Every field sits at X=5 with width 112, is editable, and has section type 'E'. Only
    ''' position, tab order, type and length vary.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection

        Try

            Dim mTemp_FieldCollection As New CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
            ' This first instance is never added; it is replaced by the New below before any
            ' property is set.
            Dim mTemp_Field As New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            ' Y starts at 20 and grows by 20 per field, and TabIndex starts at 5 and grows by 5.
            ' The ninth field therefore lands at Y=180 with TabIndex 45, giving an evenly spaced
            ' column whose tab order follows its vertical order.
            Dim meTop As Integer = 20
            Dim meTop_increment As Integer = 20
            Dim meTabIndex As Int32 = 5
            Dim meTabIndex_increment As Int32 = 5

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "IdComplementoNomina"
                .FieldName = "IdComplementoNomina"
                ' Only this first field is typed CLAVE; the remaining fields are TEXTO or NUMERO.
                .FieldType = "CLAVE"
                .Length = 250
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
            ' The counters advance after each Add, so the next field gets Y=40 and TabIndex 10.
            ' Dropping this pair of lines would stack the following field on top of this one with
            ' a duplicate tab index.
            meTop = meTop + meTop_increment
            meTabIndex = meTabIndex_increment + meTabIndex

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "TipoPercepcion"
                .FieldName = "TipoPercepcion"
                .FieldType = "TEXTO"
                ' The text fields carry different lengths: 10 here, 20 for Clave and 250 for
                ' Concepto.
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
            meTop = meTop + meTop_increment
            meTabIndex = meTabIndex_increment + meTabIndex

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "Clave"
                .FieldName = "Clave"
                .FieldType = "TEXTO"
                .Length = 20
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
            meTop = meTop + meTop_increment
            meTabIndex = meTabIndex_increment + meTabIndex

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "Concepto"
                .FieldName = "Concepto"
                .FieldType = "TEXTO"
                .Length = 250
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
            meTop = meTop + meTop_increment
            meTabIndex = meTabIndex_increment + meTabIndex

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "ImporteExento"
                .FieldName = "ImporteExento"
                ' Every NUMERO field in this list uses Length 500.
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
            meTop = meTop + meTop_increment
            meTabIndex = meTabIndex_increment + meTabIndex

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "ImporteGravado"
                .FieldName = "ImporteGravado"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
            meTop = meTop + meTop_increment
            meTabIndex = meTabIndex_increment + meTabIndex

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "TotalSueldos"
                .FieldName = "TotalSueldos"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
            meTop = meTop + meTop_increment
            meTabIndex = meTabIndex_increment + meTabIndex

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "TotalGravado"
                .FieldName = "TotalGravado"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            mTemp_FieldCollection.Add(mTemp_Field)
            meTop = meTop + meTop_increment
            meTabIndex = meTabIndex_increment + meTabIndex

            mTemp_Field = New CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
            With mTemp_Field
                .Coord_X = 5
                .Coord_Y = meTop
                .Description = "TotalExento"
                .FieldName = "TotalExento"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = meTabIndex
                .Width = 112
            End With
            ' No counter update follows the last Add, since no field comes after it.
            mTemp_FieldCollection.Add(mTemp_Field)


            Return mTemp_FieldCollection

        Catch ex As Exception
            ' Any failure while building the list is swallowed and reported only as Nothing, which
            ' both GetBookStructure variants store in the template's Fields without checking.
            Return Nothing
        End Try

    End Function

End Class
End Namespace
