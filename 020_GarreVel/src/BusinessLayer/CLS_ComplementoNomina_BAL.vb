' Assembles the metadata for a "ComplementoNomina" book: a book info record with its header and
' detail table names, and a template with a version and a fixed list of entry fields, wrapped
' together in a CLS_BookStructure. There are two public builders, GetBookStructure and
' GetBookStructureInv. They share the template text, version and field list, and differ only in
' the names written into the book info. Both call GetTemplateFieldCollection, which lays the
' fields out in one column, moving each field down and giving it the next tab stop. The class
' keeps no mutable state, so the builders can be called in any order and as often as needed.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace BusinessLayer
Public Class CLS_ComplementoNomina_BAL

    Public Const m_BookDescription As String = ""

    ''' <summary>
    ''' Stamped as the Version of the template built by both builders, so a change here changes what
    ''' each variant reports.
    ''' </summary>
    Public Const TemplateVersion As String = "1.0.0.3"



    ''' <summary>
    ''' Used by GetBookStructure for the book's name, description and header table. It is also the
    ''' template Description in both builders, including the _INV variant.
    ''' </summary>
    Public Const BookName As String = "ComplementoNomina"
    ''' <summary>
    ''' Read only by GetBookStructureInv, and only for the book info. The template built there still
    ''' carries BookName.
    ''' </summary>
    Public Const BookNameNORBERIA As String = "ComplementoNomina_INV"


    ''' <summary>
    ''' Builds the second variant of the book. Its names derive from BookNameNORBERIA, giving header
    ''' table "ComplementoNomina_INV" and detail table "ComplementoNomina_INV_Det". The template,
    ''' fields and version match GetBookStructure.
    ''' </summary>
    Public Function GetBookStructureInv(ByVal AssemblyName As String) As CLS_BookStructure

        ' Stays Nothing only if an exception is thrown, and in that case the Catch rethrows. A
        ' normal return therefore always carries a constructed structure.
        Dim m_result As CLS_BookStructure = Nothing
        Try
            Dim m_binfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            Dim m_template As CLS_Template
            With m_binfo
                .Description = BookNameNORBERIA
                .Name = BookNameNORBERIA
                .ModuleName = AssemblyName
                ' A "{0}" format with one argument yields the argument unchanged, so the header
                ' table name equals BookNameNORBERIA.
                .HeaderTableName = String.Format("{0}", BookNameNORBERIA)
                ' The detail table adds "_Det" with an underscore, which differs from the "Det"
                ' suffix without a separator used in GetBookStructure.
                .DetailTableName = String.Format("{0}_Det", BookNameNORBERIA)
            End With

            m_template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
            With m_template
                ' The template description stays BookName, not BookNameNORBERIA. Only the book info
                ' carries the second variant's name.
                .Description = BookName
                ' GetTemplateFieldCollection returns Nothing when building the list fails, because
                ' it swallows the exception. In that case Fields is set to Nothing here without
                ' any error being raised.
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With
            ' The third constructor argument is a fixed display text that is shared word for word
            ' with GetBookStructure.
            m_result = New CLS_BookStructure(AssemblyName, m_binfo, "Book para el registro de ABCTrabajadores", m_template)

        Catch ex As Exception
            ' Wraps any failure, keeping the original as InnerException. The prefix reads
            ' "GetBookStructure" even in this _INV builder, so only the inner exception and stack
            ' show which builder failed.
            Throw New Exception("GetBookStructure: " & ex.Message, ex)
        End Try

        Return m_result

    End Function

    ''' <summary>
    ''' Builds the standard book. The header table is named BookName itself ("ComplementoNomina"),
    ''' and the detail table is "ComplementoNominaDet".
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure

        Dim m_result As CLS_BookStructure = Nothing
        Try
            Dim m_binfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            Dim m_template As CLS_Template
            With m_binfo
                .Description = BookName
                .Name = BookName
                .ModuleName = AssemblyName
                .HeaderTableName = BookName
                ' No separator is used here, so the detail table is "ComplementoNominaDet". The
                ' _INV variant instead produces "..._INV_Det".
                .DetailTableName = String.Format("{0}Det", BookName)
            End With

            m_template = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template
            With m_template
                .Description = BookName
                ' The field list is the same one the _INV builder receives. Each call builds a
                ' fresh collection, so the two structures do not share field objects.
                .Fields = GetTemplateFieldCollection()
                .Version = TemplateVersion
            End With
            m_result = New CLS_BookStructure(AssemblyName, m_binfo, "Book para el registro de ABCTrabajadores", m_template)

        Catch ex As Exception
            ' Same wrapping as in GetBookStructureInv. The original exception is kept as
            ' InnerException, and this method never returns Nothing when it fails.
            Throw New Exception("GetBookStructure: " & ex.Message, ex)
        End Try

        Return m_result

    End Function

    ''' <summary>
    ''' Returns 29 field definitions in display order, or Nothing if anything throws. Every field
    ''' has X = 5, Width 112, Read_Only False and SectionType "E", so all of them sit in one
    ''' editable column of the same section. Only FieldName, Description, FieldType and Length vary.
    ''' FieldName and Description are always equal.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection

        Try
            Dim m_items As New CLS_Template_Field_Collection
            Dim m_fieldItem As New CLS_Template_Fields
            ' Vertical position of the next field. It starts at 15 and grows by m_Y_add after each
            ' field, so field n (counting from 0) sits at 15 + 20n. The 29th field,
            ' CuentaBancaria, lands at 575.
            Dim m_Y As Integer = 15
            Dim m_Y_add As Integer = 20
            ' Tab order of the next field. It starts at 5 and grows by m_tab_add, giving 5 + 5n.
            ' The last field gets 145, so the gaps of 5 leave room to insert a field between
            ' existing ones without renumbering.
            Dim m_tab As Integer = 5
            Dim m_tab_add As Integer = 5

            ' Each field is a new instance. The object created at the declaration above is
            ' replaced here before it is ever filled.
            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "IdReciboNomina"
                .FieldName = "IdReciboNomina"
                ' The first field is the only one typed "CLAVE". The other types used are "TEXTO",
                ' "FECHA" and "NUMERO".
                .FieldType = "CLAVE"
                .Length = 250
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            ' Position and tab are read into the field before the counters advance. Adding first
            ' and then stepping keeps each field on its own row and tab stop.
            m_items.Add(m_fieldItem)
            ' The same two-line step follows every Add except the last. To insert a field, copy a
            ' whole block together with its step, or the later fields will overlap.
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab


            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "Version"
                .FieldName = "Version"
                .FieldType = "TEXTO"
                .Length = 5
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab


            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "TipoNomina"
                .FieldName = "TipoNomina"
                .FieldType = "TEXTO"
                .Length = 5
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "FechaPago"
                .FieldName = "FechaPago"
                ' The pay date and the two period dates that follow are the only fields typed
                ' "FECHA".
                .FieldType = "FECHA"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "FechaInicialPago"
                .FieldName = "FechaInicialPago"
                .FieldType = "FECHA"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "FechaFinalPago"
                .FieldName = "FechaFinalPago"
                .FieldType = "FECHA"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab


            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "NumDiasPagados"
                .FieldName = "NumDiasPagados"
                ' This field and the three totals after it are typed "NUMERO" with Length 500. The
                ' two salary fields further down use the same pair.
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab


            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "TotalPercepciones"
                .FieldName = "TotalPercepciones"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "TotalDeducciones"
                .FieldName = "TotalDeducciones"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab


            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "TotalOtrosPagos"
                .FieldName = "TotalOtrosPagos"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "Curp"
                ' Curp is text with Length 20. Text lengths in this list range from 5 for short
                ' codes to 250 for Departamento and Puesto.
                .FieldName = "Curp"
                .FieldType = "TEXTO"
                .Length = 20
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "TipoContrato"
                .FieldName = "TipoContrato"
                .FieldType = "TEXTO"
                .Length = 5
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "Sindicalizado"
                .FieldName = "Sindicalizado"
                .FieldType = "TEXTO"
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab


            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "TipoJornada"
                .FieldName = "TipoJornada"
                .FieldType = "TEXTO"
                .Length = 5
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "TipoRegimen"
                .FieldName = "TipoRegimen"
                .FieldType = "TEXTO"
                .Length = 10
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "NumEmpleado"
                .FieldName = "NumEmpleado"
                .FieldType = "TEXTO"
                .Length = 20
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "Departamento"
                .FieldName = "Departamento"
                .FieldType = "TEXTO"
                .Length = 250
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "Puesto"
                .FieldName = "Puesto"
                .FieldType = "TEXTO"
                .Length = 250
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "PeriodicidadPago"
                .FieldName = "PeriodicidadPago"
                .FieldType = "TEXTO"
                .Length = 5
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "ClaveEntFed"
                .FieldName = "ClaveEntFed"
                .FieldType = "TEXTO"
                .Length = 5
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "NumSeguridadSocial"
                .FieldName = "NumSeguridadSocial"
                .FieldType = "TEXTO"
                .Length = 20
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "Antiguedad"
                .FieldName = "Antiguedad"
                .FieldType = "TEXTO"
                .Length = 20
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                ' This date-named field is typed "TEXTO" with Length 100, so it is not among the
                ' three "FECHA" fields.
                .Description = "FechaInicioRelLaboral"
                .FieldName = "FechaInicioRelLaboral"
                .FieldType = "TEXTO"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "RiesgoPuesto"
                .FieldName = "RiesgoPuesto"
                .FieldType = "TEXTO"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                ' The salary amounts share the "NUMERO" type and Length 500 used by the totals
                ' near the top of the list.
                .Description = "SalarioBaseCotApor"
                .FieldName = "SalarioBaseCotApor"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "SalarioDiarioIntegrado"
                .FieldName = "SalarioDiarioIntegrado"
                .FieldType = "NUMERO"
                .Length = 500
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "RegistroPatronal"
                .FieldName = "RegistroPatronal"
                .FieldType = "TEXTO"
                ' RegistroPatronal is the only field with Length 25.
                .Length = 25
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "Banco"
                .FieldName = "Banco"
                .FieldType = "TEXTO"
                .Length = 5
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            m_items.Add(m_fieldItem)
            m_Y = m_Y + m_Y_add
            m_tab = m_tab_add + m_tab

            m_fieldItem = New CLS_Template_Fields
            With m_fieldItem
                .Coord_X = 5
                .Coord_Y = m_Y
                .Description = "CuentaBancaria"
                .FieldName = "CuentaBancaria"
                .FieldType = "TEXTO"
                .Length = 100
                .Read_Only = False
                .SectionType = "E"c
                .TabIndex = m_tab
                .Width = 112
            End With
            ' The last field is added without advancing the counters, since no field follows it.
            m_items.Add(m_fieldItem)


            ' A successful build returns all 29 fields. A partial list is never returned, because
            ' any exception skips this line.
            Return m_items
        Catch ex As Exception

        End Try

        Return Nothing

    End Function


End Class
End Namespace
