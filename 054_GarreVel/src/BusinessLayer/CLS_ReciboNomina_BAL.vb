' Builds the definition of a payroll receipt book and runs its payroll queries through data-layer
' classes. GetBookStructure and GetBookStructureINV each pair a book record, with its header and
' detail table names, with one template, and GetTemplateFieldCollection fills that template with
' 35 header fields in a single vertical column. Three GetOrCreate functions look up a query report
' by name in the report catalog, refresh its SQL and filter prompts, save it when allowed, and
' return its id. The remaining members create a fresh DAL on each call. GetRecibosFecha,
' GetRecibosDuplicados and GetOnlyImpuestos report progress through CLS_BackgroundCallBack events
' keyed by StepCustom strings, and the last two read the shared CallBack field, so it must be set
' before they run.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports GarreVel.DataLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
''' <summary>
''' BalCls
''' </summary>
''' <remarks>
''' Clase de Reglas de negocio
''' </remarks>
Public Class CLS_ReciboNomina_BAL
    ''' <summary>
    ''' Descripcion del Book
    ''' </summary>
    ''' <remarks></remarks>
    Public Const m_BookDescription As String = ""
    ''' <summary>
    ''' Stamped on the template by both GetBookStructure and GetBookStructureINV, so one value
    ''' versions the field layout of both book variants.
    ''' </summary>
    Public Const TemplateVersion As String = "1.0.0.6"
    ''' <summary>
    ''' Nombre del Libro
    ''' </summary>
    ''' <remarks></remarks>
    Public Const BookName As String = "ReciboNomina"

    ''' <summary>
    ''' Names the second book variant; GetBookStructureINV uses it as the header table name and,
    ''' with "_Det" appended, as the detail table name.
    ''' </summary>
    Public Const BookNameNORBERIA As String = "ReciboNomina_INV"
    Public [Type] As String = "TMP"
    ''' <summary>
    ''' Progress sink for GetRecibosDuplicados and GetOnlyImpuestos. GetRecibosFecha ignores it and
    ''' uses the CallBack passed to it. If it is Nothing when those two run, the first FireEvent
    ''' throws, the FireEvent in the Catch block throws again, and a NullReferenceException reaches
    ''' the caller.
    ''' </summary>
    Public CallBack As CLS_BackgroundCallBack

    ''' <summary>
    ''' Describes the main book. AssemblyName becomes both the book's module name and the first
    ''' constructor argument. Any failure is rethrown with a "GetBookStructure:" prefix and the
    ''' original exception kept as InnerException, so the Return Nothing after the Try block is
    ''' never reached.
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
        Try
            Dim Book As New CLS_BookInfo
            Book.Description = BookName
            Book.Name = BookName
            Book.ModuleName = AssemblyName
            Book.HeaderTableName = BookName
            ' With BookName "ReciboNomina", the detail table is "ReciboNominaDet", with no
            ' separator, unlike the "_Det" suffix used by the INV variant.
            Book.DetailTableName = String.Format("{0}Det", BookName)
            Dim _Template As New CLS_Template()
            _Template.Description = BookName
            ' Every call builds a new field collection, so callers never share template field
            ' objects. If GetTemplateFieldCollection fails, it returns Nothing and this template
            ' simply gets no fields rather than raising an error.
            _Template.Fields = GetTemplateFieldCollection()
            _Template.Version = TemplateVersion
            Return New CLS_BookStructure(AssemblyName, Book, "Book para el registro de ABCTrabajadores", _Template)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same construction as GetBookStructure, but the book name, description and both table names
    ''' come from BookNameNORBERIA. Errors are rethrown with the same "GetBookStructure:" prefix, so
    ''' the message alone does not tell which variant failed.
    ''' </summary>
    Public Function GetBookStructureINV(ByVal AssemblyName As String) As CLS_BookStructure
        Try
            Dim Book As New CLS_BookInfo
            Book.Description = BookNameNORBERIA
            Book.Name = BookNameNORBERIA
            Book.ModuleName = AssemblyName
            Book.HeaderTableName = String.Format("{0}", BookNameNORBERIA)
            ' Yields "ReciboNomina_INV_Det" for the detail table, while the header table is
            ' "ReciboNomina_INV", because the format string only copies the constant.
            Book.DetailTableName = String.Format("{0}_Det", BookNameNORBERIA)
            Dim _Template As New CLS_Template()
            ' Description, field list and version match the main book's template exactly, so the
            ' two structures differ only in book name and table names.
            _Template.Description = BookName
            _Template.Fields = GetTemplateFieldCollection()
            _Template.Version = TemplateVersion
            Return New CLS_BookStructure(AssemblyName, Book, "Book para el registro de ABCTrabajadores", _Template)
        Catch ex As Exception
            Throw New Exception(String.Format("GetBookStructure: {0}", ex.Message), ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the 35 header fields in display order. Each field sits at X=5 with width 112, is
    ''' editable and belongs to section 'E'. Each new field is placed Ancho pixels below the
    ''' previous one, and its tab index grows by SumTabindex, so tab order follows vertical order.
    ''' Any exception is swallowed and Nothing is returned instead of a partial list.
    ''' </summary>
    Public Function GetTemplateFieldCollection() As CLS_Template_Field_Collection
        Try
            Dim Coll As New CLS_Template_Field_Collection()
            '-->Template fields - Header
            Dim TempField As CLS_Template_Fields = New CLS_Template_Fields()
            ' Running layout state. Coord_Y starts at 20 and grows by Ancho (20) before each field
            ' after the first. TabIndex starts at 5 and grows by SumTabindex (5), so field n
            ' (counting from 1) gets Y = 20n and tab index 5n.
            Dim Coord_Y As Integer = 20
            Dim Ancho As Integer = 20
            Dim TabIndex As Integer = 5
            Dim SumTabindex As Integer = 5
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Version"
            TempField.FieldName = "Version"
            TempField.FieldType = "TEXTO"
            TempField.Length = 10
            TempField.Read_Only = False
            ' Every field in this collection uses section 'E'; none is placed in a detail section,
            ' even though the book declares a detail table.
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            ' The advance comes before each new field, so the first field keeps the starting
            ' values. Serie gets Y=40 and tab index 10.
            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Serie"
            TempField.FieldName = "Serie"
            TempField.FieldType = "TEXTO"
            TempField.Length = 50
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            ' Third field, so the running values are Y=60 and tab index 15.
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Folio"
            TempField.FieldName = "Folio"
            TempField.FieldType = "TEXTO"
            TempField.Length = 50
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Fecha"
            TempField.FieldName = "Fecha"
            ' Date fields in this template are declared FECHA with Length 500, the same length
            ' used for long text such as SATSello.
            TempField.FieldType = "FECHA"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "UUID"
            TempField.FieldName = "UUID"
            TempField.FieldType = "TEXTO"
            TempField.Length = 50
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "SATSello"
            TempField.FieldName = "SATSello"
            TempField.FieldType = "TEXTO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "NoCertificado"
            TempField.FieldName = "NoCertificado"
            TempField.FieldType = "TEXTO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "FechaTimbrado"
            TempField.FieldName = "FechaTimbrado"
            TempField.FieldType = "FECHA"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Subtotal"
            TempField.FieldName = "Subtotal"
            ' Subtotal, Descuento, Total and TipodeCambio are the only NUMERO fields. Cantidad,
            ' ValorUnitario and Importe below are declared TEXTO.
            TempField.FieldType = "NUMERO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Descuento"
            TempField.FieldName = "Descuento"
            TempField.FieldType = "NUMERO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Total"
            TempField.FieldName = "Total"
            TempField.FieldType = "NUMERO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Moneda"
            TempField.FieldName = "Moneda"
            TempField.FieldType = "TEXTO"
            TempField.Length = 10
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "TipodeCambio"
            TempField.FieldName = "TipodeCambio"
            TempField.FieldType = "NUMERO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "TipoComprobante"
            TempField.FieldName = "TipoComprobante"
            TempField.FieldType = "TEXTO"
            TempField.Length = 10
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "MetodoPago"
            TempField.FieldName = "MetodoPago"
            TempField.FieldType = "TEXTO"
            TempField.Length = 10
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "LugarExpedicion"
            TempField.FieldName = "LugarExpedicion"
            TempField.FieldType = "TEXTO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "TipoRelacion"
            TempField.FieldName = "TipoRelacion"
            TempField.FieldType = "TEXTO"
            TempField.Length = 50
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "CfdiRelacionadoUUID"
            TempField.FieldName = "CfdiRelacionadoUUID"
            TempField.FieldType = "TEXTO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "EmisorRFC"
            TempField.FieldName = "EmisorRFC"
            TempField.FieldType = "TEXTO"
            ' RFC fields, here and for ReceptorRFC, are limited to 20 characters, while names and
            ' descriptions allow 100 to 500.
            TempField.Length = 20
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "EmisorRazonSocial"
            TempField.FieldName = "EmisorRazonSocial"
            TempField.FieldType = "TEXTO"
            TempField.Length = 100
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "RegimenFiscal"
            TempField.FieldName = "RegimenFiscal"
            TempField.FieldType = "TEXTO"
            TempField.Length = 10
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "ReceptorRFC"
            TempField.FieldName = "ReceptorRFC"
            TempField.FieldType = "TEXTO"
            TempField.Length = 20
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Nombre"
            TempField.FieldName = "Nombre"
            TempField.FieldType = "TEXTO"
            TempField.Length = 200
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "SNombre"
            TempField.FieldName = "SNombre"
            TempField.FieldType = "TEXTO"
            TempField.Length = 100
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "ApellidoP"
            TempField.FieldName = "ApellidoP"
            TempField.FieldType = "TEXTO"
            TempField.Length = 100
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "ApellidoM"
            TempField.FieldName = "ApellidoM"
            TempField.FieldType = "TEXTO"
            TempField.Length = 100
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "UsoCFDI"
            TempField.FieldName = "UsoCFDI"
            TempField.FieldType = "TEXTO"
            TempField.Length = 50
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "ClaveProdServ"
            TempField.FieldName = "ClaveProdServ"
            TempField.FieldType = "TEXTO"
            TempField.Length = 25
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Cantidad"
            TempField.FieldName = "Cantidad"
            TempField.FieldType = "TEXTO"
            TempField.Length = 25
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "ClaveUnidad"
            TempField.FieldName = "ClaveUnidad"
            TempField.FieldType = "TEXTO"
            TempField.Length = 25
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Descripcion"
            TempField.FieldName = "Descripcion"
            TempField.FieldType = "TEXTO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "ValorUnitario"
            TempField.FieldName = "ValorUnitario"
            TempField.FieldType = "TEXTO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Importe"
            TempField.FieldName = "Importe"
            TempField.FieldType = "TEXTO"
            TempField.Length = 500
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            TempField.Coord_Y = Coord_Y
            TempField.Description = "Cancelado"
            TempField.FieldName = "Cancelado"
            TempField.FieldType = "TEXTO"
            TempField.Length = 10
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            Coord_Y += Ancho
            TabIndex += SumTabindex
            TempField = New CLS_Template_Fields()
            TempField.Coord_X = 5
            ' FechaCancelacion is the 35th field: Y = 20 + 34×20 = 700 and tab index 5 + 34×5 =
            ' 175. It is declared TEXTO, unlike the FECHA dates above.
            TempField.Coord_Y = Coord_Y
            TempField.Description = "FechaCancelacion"
            TempField.FieldName = "FechaCancelacion"
            TempField.FieldType = "TEXTO"
            TempField.Length = 100
            TempField.Read_Only = False
            TempField.SectionType = "E"c
            TempField.TabIndex = TabIndex
            TempField.Width = 112
            Coll.Add(TempField)

            ' Returns all 35 fields only when every step succeeded.
            Return Coll
        Catch ex As Exception

        End Try
        ' Reached only when something inside the Try block threw; the exception is discarded and
        ' callers receive Nothing.
        Return Nothing
    End Function


    ''' <summary>
    ''' Registers the receipt Excel query report and returns its id. An existing report keeps its id
    ''' and its stored ActualizarPorChk flag, but its name, description, type and SQL text are
    ''' overwritten in memory before any save.
    ''' </summary>
    Public Function GetOrCreateGetGenericGetNominaExcel() As Integer
        Dim wId As Integer = 0

        Dim wMaestra As New CLS_MAESTRA
        ' The SQL text comes from the project's embedded resources, so changing the report query
        ' means changing that resource, not this code.
        Dim wQueryExcel As String = My.Resources.NOMIEXCEL_RECIBOV2
        Dim wBalReport As New CLS_ReportBAL
        Dim wReportName As String = "NOMIEXCELRECIBO"

        ' The catalog lookup is by the exact name "NOMIEXCELRECIBO"; renaming it here would create
        ' a second report instead of updating the first.
        Dim wReportNew As CLS_ReportInfo = wBalReport.GetReport(wReportName)


        ' A missing report, or one whose Id is zero or negative, is replaced by a blank one marked
        ' ActualizarPorChk = True, which guarantees the save below runs for new reports.
        If wReportNew Is Nothing OrElse wReportNew.Id <= 0 Then
            wReportNew = New CLS_ReportInfo
            wReportNew.ActualizarPorChk = True
        End If
        wReportNew.Name = wReportName
        wReportNew.Description = "Nomina Excel Recibo"
        wReportNew.ReportType = CLS_ReportInfo.eReportType.Query
        wReportNew.SQLStatement = wQueryExcel


        Dim wFilterExcel As New List(Of CLS_ReportQuestionInfo)

        Dim wFitlerInfo As New CLS_ReportQuestionInfo
        ' The filter name is written with an @ prefix, in the form of a SQL parameter name. Each
        ' of the three filters uses "=" and is mandatory, so the prompt requires a start date, an
        ' end date and a company RFC.
        wFitlerInfo.FilterName = "@FECHA_I"
        wFitlerInfo.FilterPrompt = "Fecha Inicial"
        wFitlerInfo.FieldType = "FECHA"
        wFitlerInfo.CompareOperator = "="
        wFitlerInfo.Obligatorio = True
        wFilterExcel.Add(wFitlerInfo)

        Dim wFitlerInfo2 As New CLS_ReportQuestionInfo
        wFitlerInfo2.FilterName = "@FECHA_F"
        wFitlerInfo2.FilterPrompt = "Fecha Final"
        wFitlerInfo2.FieldType = "FECHA"
        wFitlerInfo2.CompareOperator = "="
        wFitlerInfo2.Obligatorio = True
        wFilterExcel.Add(wFitlerInfo2)

        Dim wFitlerInfo3 As New CLS_ReportQuestionInfo
        wFitlerInfo3.FilterName = "@RFC"
        wFitlerInfo3.FilterPrompt = "RFC de la empresa"
        wFitlerInfo3.FieldType = "TEXTO"
        wFitlerInfo3.CompareOperator = "="
        wFitlerInfo3.Obligatorio = True
        wFilterExcel.Add(wFitlerInfo3)

        ' Saving depends on the flag. A new report is always saved. An existing report is saved
        ' again only if its own stored ActualizarPorChk is True; otherwise the refreshed SQL and
        ' filters are discarded.
        If wReportNew.ActualizarPorChk Then
            With wBalReport
                wId = .Save(wReportNew, wFilterExcel)
            End With
        End If
        ' A positive Id on the report object overrides Save's return value. An existing report
        ' with Id 42 and its flag off returns 42 without saving. A new report returns whatever
        ' Save returned, unless Save set Id on the object.
        If wReportNew.Id > 0 Then
            wId = wReportNew.Id
        End If

        Return wId

    End Function

    ''' <summary>
    ''' Same register-or-refresh sequence as GetOrCreateGetGenericGetNominaExcel, with the same
    ''' three mandatory filters, but with the SAT variant of the query under its own report name.
    ''' </summary>
    Public Function GetOrCreateGetGenericGetNominaExcelSAT() As Integer
        Dim wId As Integer = 0

        Dim wMaestra As New CLS_MAESTRA
        ' Uses a different embedded query, so the two Excel reports can diverge in SQL while
        ' sharing prompts.
        Dim wQueryExcel As String = My.Resources.NOMIEXCEL_RECIBOV2_SAT
        Dim wBalReport As New CLS_ReportBAL
        ' Looked up separately from "NOMIEXCELRECIBO"; each name maps to its own catalog entry and
        ' id.
        Dim wReportName As String = "NOMIEXCELRECIBOSAT"

        Dim wReportNew As CLS_ReportInfo = wBalReport.GetReport(wReportName)


        If wReportNew Is Nothing OrElse wReportNew.Id <= 0 Then
            wReportNew = New CLS_ReportInfo
            wReportNew.ActualizarPorChk = True
        End If
        wReportNew.Name = wReportName
        ' Carries the same description as the non-SAT report, so only Name distinguishes the two
        ' in the catalog.
        wReportNew.Description = "Nomina Excel Recibo"
        wReportNew.ReportType = CLS_ReportInfo.eReportType.Query
        wReportNew.SQLStatement = wQueryExcel


        Dim wFilterExcel As New List(Of CLS_ReportQuestionInfo)

        Dim wFitlerInfo As New CLS_ReportQuestionInfo
        wFitlerInfo.FilterName = "@FECHA_I"
        wFitlerInfo.FilterPrompt = "Fecha Inicial"
        wFitlerInfo.FieldType = "FECHA"
        wFitlerInfo.CompareOperator = "="
        wFitlerInfo.Obligatorio = True
        wFilterExcel.Add(wFitlerInfo)

        Dim wFitlerInfo2 As New CLS_ReportQuestionInfo
        wFitlerInfo2.FilterName = "@FECHA_F"
        wFitlerInfo2.FilterPrompt = "Fecha Final"
        wFitlerInfo2.FieldType = "FECHA"
        wFitlerInfo2.CompareOperator = "="
        wFitlerInfo2.Obligatorio = True
        wFilterExcel.Add(wFitlerInfo2)

        Dim wFitlerInfo3 As New CLS_ReportQuestionInfo
        wFitlerInfo3.FilterName = "@RFC"
        wFitlerInfo3.FilterPrompt = "RFC de la empresa"
        wFitlerInfo3.FieldType = "TEXTO"
        wFitlerInfo3.CompareOperator = "="
        wFitlerInfo3.Obligatorio = True
        wFilterExcel.Add(wFitlerInfo3)

        ' The same save rule applies: new reports are always saved, and existing ones only when
        ' their stored flag is True.
        If wReportNew.ActualizarPorChk Then
            With wBalReport
                wId = .Save(wReportNew, wFilterExcel)
            End With
        End If
        If wReportNew.Id > 0 Then
            wId = wReportNew.Id
        End If

        Return wId

    End Function

    ''' <summary>
    ''' Registers the report of imported payroll receipts by payment date. It follows the same
    ''' lookup, refresh, save and id rules as the Excel reports, but it prompts for a month and a
    ''' year instead of dates and RFC.
    ''' </summary>
    Public Function GetOrCreateGetNominasImmportadas() As Integer
        ' Used only to supply the help list ids attached to the two numeric filters.
        Dim wdal As New CLS_MesesBAL
        Dim wId As Integer = 0

        Dim wMaestra As New CLS_MAESTRA
        Dim wQuery As String = My.Resources.NOMINASIMPORTADASPORFECHAPAGO
        Dim wBalReport As New CLS_ReportBAL
        Dim wReportName As String = "NOMINASIMPORTADAS"

        Dim wReportNew As CLS_ReportInfo = wBalReport.GetReport(wReportName)


        If wReportNew Is Nothing OrElse wReportNew.Id <= 0 Then
            wReportNew = New CLS_ReportInfo
            wReportNew.ActualizarPorChk = True
        End If
        wReportNew.Name = wReportName
        wReportNew.Description = "RECIBOS DE NOMINA POR FECHA DE PAGO "
        wReportNew.ReportType = CLS_ReportInfo.eReportType.Query
        wReportNew.SQLStatement = wQuery

        Dim wFilter As New List(Of CLS_ReportQuestionInfo)

        Dim wFitlerInfo As New CLS_ReportQuestionInfo
        wFitlerInfo.FilterName = "@MES"
        wFitlerInfo.FilterPrompt = "MES"
        wFitlerInfo.FieldType = "NUMERO"
        wFitlerInfo.CompareOperator = "="
        wFitlerInfo.Obligatorio = True
        ' Links the month prompt to a help list, so the user can pick a month instead of typing
        ' the number. The id is fetched on every call, before the save decision is made.
        wFitlerInfo.HelpId = wdal.GetHelpIdMeses
        wFilter.Add(wFitlerInfo)

        Dim wFitlerInfo2 As New CLS_ReportQuestionInfo
        wFitlerInfo2.FilterName = "@ANIO"
        wFitlerInfo2.FilterPrompt = "AÑO"
        wFitlerInfo2.FieldType = "NUMERO"
        wFitlerInfo2.CompareOperator = "="
        wFitlerInfo2.Obligatorio = True
        ' The year prompt gets its own help list id from the same object. Both filters are NUMERO,
        ' mandatory and compared with "=".
        wFitlerInfo2.HelpId = wdal.GetHelpIdAnio()
        wFilter.Add(wFitlerInfo2)

        If wReportNew.ActualizarPorChk Then
            With wBalReport
                wId = .Save(wReportNew, wFilter)
            End With
        End If
        If wReportNew.Id > 0 Then
            wId = wReportNew.Id
        End If

        Return wId
    End Function

    ''' <summary>
    ''' Runs the receipt query for one month and reports through the CallBack argument, not the
    ''' class field. Listeners see "Load" before the query runs, then either "FINISHED" with the
    ''' resulting table in TableValue or "ERROR" with the exception message. Exceptions raised
    ''' inside the Try block are not rethrown.
    ''' </summary>
    Public Sub GetRecibosFecha(ByVal CallBack As CLS_BackgroundCallBack, ByVal Anio As Integer, ByVal Mes As Integer, ByVal [Type] As Integer, ByVal Business As String, ByVal ShowCancel As Boolean, ByVal Origen As Integer)
        Try
            Dim dal As New CLS_NOMINA_DAL
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "Load"})
            ' All six arguments pass straight to the DAL in the same order, so their meaning,
            ' including the Type code and Origen, is defined there.
            Dim dt = dal.GetRecibosFecha(Anio, Mes, [Type], Business, ShowCancel, Origen)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .TableValue = dt})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored XML of one receipt from the XmlSat column of the first returned row, or
    ''' an empty string when no row matches. Only the message of a failure is kept in the rethrown
    ''' exception, which carries a "GetRecibosFecha:" prefix.
    ''' </summary>
    Public Function GetXMLRecibo(uuID As String, ByVal Origen As Integer) As String
        Try
            Dim dal As New CLS_NOMINA_DAL
            ' Wraps the id in single quotes before handing it to the shared DAL method, so an id
            ' abc is sent as 'abc'. GetXMLRecibos uses the same DAL call without adding quotes.
            Dim XML_sat As DataTable = dal.GetXMLRecibo(String.Format("'{0}'", uuID), Origen)
            If XML_sat.Rows.Count <> 0 Then
                ' Only the first row is read when several match. CStr throws InvalidCastException
                ' on a DBNull column value, which surfaces through the Catch block as the prefixed
                ' exception.
                Return CStr(XML_sat.Rows(0).Item("XmlSat"))
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("GetRecibosFecha:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Batch form of GetXMLRecibo. The uuIDs string reaches the DAL unchanged, so the caller
    ''' supplies it in the form the DAL expects, such as the quoted form GetXMLRecibo builds for one
    ''' id. An empty result comes back as Nothing rather than an empty table.
    ''' </summary>
    Public Function GetXMLRecibos(ByVal uuIDs As String, ByVal Origen As Integer) As DataTable
        Try
            Dim dal As New CLS_NOMINA_DAL
            Dim XML_sat As DataTable = dal.GetXMLRecibo(uuIDs, Origen)
            If XML_sat.Rows.Count <> 0 Then
                Return XML_sat
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("GetRecibosFecha:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns the years on record for an RFC, or Nothing when the DAL finds none. Callers must
    ''' test for Nothing, not for zero rows.
    ''' </summary>
    Public Function GetYearImport(ByVal RFC As String) As DataTable
        Try
            Dim dal As New CLS_NOMINA_DAL
            Dim XML_sat As DataTable = dal.GetYears(RFC)
            If XML_sat.Rows.Count <> 0 Then
                Return XML_sat
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("GetYearImport:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' A call passing only RFC resolves to the one-parameter overload above, so this overload runs
    ''' only when tIPO is given explicitly. It passes tIPO to the DAL's two-argument GetYears and
    ''' uses the same Nothing-on-empty rule.
    ''' </summary>
    Public Function GetYearImport(ByVal RFC As String, Optional ByVal tIPO As Integer = 0) As DataTable
        Try
            Dim dal As New CLS_NOMINA_DAL
            Dim XML_sat As DataTable = dal.GetYears(RFC, tIPO)
            If XML_sat.Rows.Count <> 0 Then
                Return XML_sat
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("GetYearImport:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Sends a status value for one receipt id to the receipt DAL. The function returns Nothing on
    ''' success, so callers learn of a failure only through the exception, which is rethrown with a
    ''' "GetYearImport:" prefix and only the original message.
    ''' </summary>
    Public Function EstatusRecibo(ByVal Estatus As String, ByVal UUID As String) As DataTable
        Try
            Dim dal As New CLS_ReciboNomina_DAL
            dal.EstatusRecibo(Estatus, UUID)
        Catch ex As Exception
            Throw New Exception(String.Format("GetYearImport:{0}", ex.Message))
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds duplicate receipts for one year and business. It uses the CallBack field and follows
    ''' the same Load, then FINISHED or ERROR sequence as GetRecibosFecha. ShowCancel is accepted
    ''' but not passed to the DAL, which receives only year and business.
    ''' </summary>
    Public Sub GetRecibosDuplicados(ByVal Anio As Integer, ByVal Business As String, ByVal ShowCancel As Boolean)
        Try
            Dim dal As New CLS_NOMINA_DAL
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "Load"})
            Dim dt = dal.Duplicadosv2(Anio, Business)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .TableValue = dt})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
        End Try

    End Sub

    ''' <summary>
    ''' Loads only the tax data for a month. Its event sequence differs from the other background
    ''' methods: "INIT" with two progress messages, then "LOADDATA" carrying the table, then
    ''' "FINISHED" with no table. A listener must therefore take the data from LOADDATA. Like
    ''' GetRecibosDuplicados, it depends on the CallBack field being set.
    ''' </summary>
    Public Sub GetOnlyImpuestos(ByVal Anio As Integer, ByVal Mes As Integer, ByVal Business As String)
        Try
            Dim dal As New CLS_NOMINA_DAL
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "INIT", .MssgGral = "Consultando Recibos",
                                                                        .MssgDet = "Calculando Conceptos"})
            ' The DAL takes business first, then year and month, which is a different order from
            ' this method's own parameters, so arguments must not be passed through positionally.
            Dim tblReciboLista As DataTable = dal.GetOnlyImpuestos(Business, Anio, Mes)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADDATA", .TableValue = tblReciboLista})
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})
        Catch ex As Exception
            ' Any failure during loading raises "ERROR" instead of FINISHED, so a listener never
            ' sees FINISHED after ERROR within one call. LOADDATA may already have fired if only
            ' the later FireEvent call failed.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
        End Try

    End Sub

End Class
End Namespace
