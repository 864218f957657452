' Holds a saved template filter, which has a header row plus detail rows that each describe one
' variable. FindBy searches headers by any mix of Id, template and exact description, and returns
' objects whose FilterCollection is left empty. Save always inserts: first the header with a
' freshly reserved Id, then each detail row with its own reserved Id, linked through FILTER_ID.
' The header Id must be assigned before the loop, because every detail row carries it.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace BusinessLayer.InternalBooks

    ''' <summary>
    ''' Filtro guardado de una plantilla (dbTEMPLATE_FILTERS): una selección con variables
    ''' (@ftro1...) que describen sus renglones (dbTEMPLATE_FILTERS_DET).
    ''' </summary>
    Public Class CLS_TemplateFilters

        ''' <summary>
        ''' Key of dbTEMPLATE_FILTERS. Zero or less adds no Id condition in FindBy, and Save
        ''' overwrites it.
        ''' </summary>
        Public Property FilterId As Integer
        ''' <summary>
        ''' Stored in and matched against the CVE_DOC column.
        ''' </summary>
        Public Property TemplateId As Integer
        Public Property FilterDescription As String = ""
        Public Property FilterSelection As String = ""
        ''' <summary>
        ''' Only Save reads this list; FindBy does not fill it.
        ''' </summary>
        Public Property FilterCollection As List(Of CLS_TemplateFilters_Detail) = New List(Of CLS_TemplateFilters_Detail)

        ''' <summary>Filtros con la descripción (y plantilla, si se da) del filtro dado.</summary>
        Public Shared Function FindBy(ByVal Filtro As CLS_TemplateFilters) As List(Of CLS_TemplateFilters)
            ' "1 = 1" keeps the WHERE clause valid when no criterion is set, so an empty filter
            ' returns every filter in Id order.
            Dim Condiciones As New List(Of String) From {"1 = 1"}
            Dim Parametros As New List(Of Object)
            ' Each criterion appends its name and value as a pair, the layout CLS_Conexion
            ' expects. FilterId 0, TemplateId 12 and description "Ventas" give "1 = 1 AND CVE_DOC
            ' = @CVE_DOC AND DESCRIPCION = @DESCRIPCION" with {"@CVE_DOC", 12, "@DESCRIPCION",
            ' "Ventas"}.
            If Filtro.FilterId > 0 Then Condiciones.Add("ID = @ID") : Parametros.AddRange({"@ID", Filtro.FilterId})
            If Filtro.TemplateId > 0 Then Condiciones.Add("CVE_DOC = @CVE_DOC") : Parametros.AddRange({"@CVE_DOC", Filtro.TemplateId})
            ' The description is matched exactly, without trimming or wildcards.
            If Not String.IsNullOrEmpty(Filtro.FilterDescription) Then Condiciones.Add("DESCRIPCION = @DESCRIPCION") : Parametros.AddRange({"@DESCRIPCION", Filtro.FilterDescription})
            ' Only fixed SQL fragments are joined into the text; every value travels as a
            ' parameter.
            Dim dt As DataTable = CLS_Conexion.Tabla(String.Format("SELECT ID, CVE_DOC, DESCRIPCION, SELECCION FROM dbTEMPLATE_FILTERS WHERE {0} ORDER BY ID", String.Join(" AND ", Condiciones)),
                                                     "", Parametros.ToArray())
            Dim Lista As New List(Of CLS_TemplateFilters)
            For Each dr As DataRow In dt.Rows
                Lista.Add(New CLS_TemplateFilters With {.FilterId = CInt(dr("ID")), .TemplateId = CInt(dr("CVE_DOC")),
                                                        .FilterDescription = CLS_Template.Texto(dr("DESCRIPCION")), .FilterSelection = CLS_Template.Texto(dr("SELECCION"))})
            Next
            Return Lista
        End Function

        ''' <summary>Guarda el filtro como nuevo con sus renglones. Regresa su Id.</summary>
        Public Function Save() As Integer
            ' A new Id is taken even if FilterId is already set, so saving the same object twice
            ' creates two filters.
            FilterId = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbTEMPLATE_FILTERS", ""))
            CLS_Conexion.Ejecutar("INSERT INTO dbTEMPLATE_FILTERS (ID, CVE_DOC, DESCRIPCION, SELECCION) VALUES (@ID, @CVE_DOC, @DESCRIPCION, @SELECCION)", "",
                                  "@ID", FilterId, "@CVE_DOC", TemplateId, "@DESCRIPCION", FilterDescription, "@SELECCION", FilterSelection)
            For Each Detalle As CLS_TemplateFilters_Detail In FilterCollection
                ' The next Id is queried again after each insert, so with a highest stored Id of
                ' 40, three details get 41, 42 and 43.
                Dim IdDet As Integer = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbTEMPLATE_FILTERS_DET", ""))
                ' Null optional texts are sent as empty strings and Ask as 1 or 0. A null
                ' VariableName or FieldName reaches the database as NULL through CLS_Conexion.
                CLS_Conexion.Ejecutar("INSERT INTO dbTEMPLATE_FILTERS_DET (ID, FILTER_ID, VARIABLE, CONCATENA, CAMPO, DESCRIPCION, TIPO_BOOK, TIPO_SEC, OPERADOR, DEFVALUE, PREGUNTA, HELP_ID) " &
                                      "VALUES (@ID, @FILTER_ID, @VARIABLE, @CONCATENA, @CAMPO, @DESCRIPCION, @TIPO_BOOK, @TIPO_SEC, @OPERADOR, @DEFVALUE, @PREGUNTA, @HELP_ID)", "",
                                      "@ID", IdDet, "@FILTER_ID", FilterId, "@VARIABLE", Detalle.VariableName, "@CONCATENA", If(Detalle.Concatena, ""),
                                      "@CAMPO", Detalle.FieldName, "@DESCRIPCION", If(Detalle.FieldDescription, ""), "@TIPO_BOOK", If(Detalle.FieldBookType, ""),
                                      "@TIPO_SEC", If(Detalle.SectionType, ""), "@OPERADOR", If(Detalle.Operator, ""), "@DEFVALUE", If(Detalle.DefValue, ""),
                                      "@PREGUNTA", If(Detalle.Ask, 1, 0), "@HELP_ID", Detalle.FieldHelpId)
            Next
            Return FilterId
        End Function

    End Class

    ''' <summary>Un renglón (variable) de un filtro de plantilla.</summary>
    Public Class CLS_TemplateFilters_Detail
        Public Property VariableName As String = ""
        Public Property Concatena As String = ""
        Public Property FieldName As String = ""
        Public Property FieldDescription As String = ""
        Public Property FieldBookType As String = ""
        ''' <summary>
        ''' These defaults are what Save stores when the caller sets no section type or operator.
        ''' </summary>
        Public Property SectionType As String = "E"
        Public Property [Operator] As String = "="
        Public Property DefValue As String = ""
        Public Property Ask As Boolean
        Public Property FieldHelpId As Integer
    End Class

End Namespace
