' Manages the "ReglasConceptosVisor" book, whose name comes from CLS_ConceptosVisor_DAL, through
' the single m_EntityObjectDAL instance. UpDateCatConceptVisorSAt reads a catalog with
' ModLibros.LeeCatalogo, truncates the book and inserts one row per catalog line with a Clave.
' GetEntity, All and SAve read and write single rules. The names in Campos link three things: the
' spreadsheet headers, the book's structure and the insert field names. Each public method writes
' any failure to the console, then throws a new Exception whose message is prefixed with the class
' and method name.
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects

Namespace BusinessLayer
''' <summary>
''' Libro "ReglasConceptosVisor": las reglas con que el visor SAT clasifica cada concepto (campos de
''' ReglasConceptosVisor_INFO.FieldNames.Header; la propiedad Branch va en la columna Padre). El instalador lo carga
''' con UpDateCatConceptVisorSAt desde el catálogo CatConceptosVisorSat de los recursos; la pantalla xINC330010 edita
''' una regla (GetEntity, All, SAve). Los datos pasan por CLS_ConceptosVisor_DAL.
''' </summary>
Public Class ReglasConceptosVisor_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = GarreVel.DataLayer.CLS_ConceptosVisor_DAL.BookName

    ''' <summary>
    ''' Created once per instance and shared by all the methods below.
    ''' </summary>
    Private m_EntityObjectDAL As New GarreVel.DataLayer.CLS_ConceptosVisor_DAL

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        ' The book name doubles as the header table name; the detail table is BookName & "Det".
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Reemplaza las reglas con las del catálogo: el libro de Archivo si se da uno que exista, si no el recurso
    ''' CatConceptosVisorSat. Un catálogo sin renglones deja las reglas como estaban.
    ''' </summary>
    Public Sub UpDateCatConceptVisorSAt(ByVal Archivo As String)
        Try
            Dim Catalogo As DataTable = ModLibros.LeeCatalogo("CatConceptosVisorSat.xlsx", My.Resources.CatConceptosVisorSat, Archivo)
            ' Returning before TruncateTable means an empty catalog keeps the current rules. A
            ' read error also throws before anything is deleted.
            If Catalogo Is Nothing OrElse Catalogo.Rows.Count = 0 Then Return
            m_EntityObjectDAL.TruncateTable(BookName)
            For Each Renglon As DataRow In Catalogo.Rows
                ' Rows with no Clave are skipped, such as blank trailing lines in the spreadsheet.
                If String.IsNullOrEmpty(ModLibros.Celda(Renglon, "Clave")) Then Continue For
                Dim Valores As New List(Of CLS_FieldValues)
                For i As Integer = 0 To Campos.GetUpperBound(0)
                    ' Campos(i, 0) is used as the spreadsheet header. Celda returns empty for a
                    ' missing column, so a sheet without a "Condicion" column leaves that field
                    ' out of every row. Branch must come under the header "Padre".
                    Dim Valor As String = ModLibros.Celda(Renglon, Campos(i, 0))
                    ' Un campo vacío queda nulo (las consultas del visor preguntan "NOT Condicion IS NULL").
                    If Valor <> String.Empty Then Valores.Add(New CLS_FieldValues(Campos(i, 0), Valor))
                Next
                ' The value returned by InsertinBook is ignored here; rows are written one at a
                ' time on the system connection.
                CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Valores, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Next
        Catch ex As Exception
            ' The new exception carries only the message text, e.g.
            ' "ReglasConceptosVisor_BAL.UpDateCatConceptVisorSAt: <original message>".
            Dim msg As String = String.Format("ReglasConceptosVisor_BAL.UpDateCatConceptVisorSAt: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>La regla de la clave dada; Nothing si no existe.</summary>
    Public Function GetEntity(ByVal Clave As String) As ReglasConceptosVisor_INFO
        Try
            ' Searches with an INFO object that has only Clave set. If several rows match, the
            ' first is used.
            Dim Tabla As DataTable = m_EntityObjectDAL.FindBy(New ReglasConceptosVisor_INFO With {.Clave = Clave})
            If Tabla Is Nothing OrElse Tabla.Rows.Count = 0 Then Return Nothing
            Dim Renglon As DataRow = Tabla.Rows(0)
            Dim Info As New ReglasConceptosVisor_INFO
            With Info
                ' Unlike the fields read with Celda, Id is converted with CInt, so a missing or
                ' null Id column throws. The error is caught and rethrown with the prefix.
                .Id = CInt(Renglon(ReglasConceptosVisor_INFO.FieldNames.Header.Id))
                .Clave = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Clave)
                .Concepto = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Concepto)
                .Branch = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Branch)
                .Clase = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Clase)
                .Tipo = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Tipo)
                .Importe = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Importe)
                .Activo = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Activo)
                .TipoRegimen = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.TipoRegimen)
                .Condicion = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Condicion)
                .Titulo = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Titulo)
                .Periodo = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.Periodo)
                .DEPENDENCIAIMPORTE = ModLibros.Celda(Renglon, ReglasConceptosVisor_INFO.FieldNames.Header.DEPENDENCIAIMPORTE)
            End With
            Return Info
        Catch ex As Exception
            Dim msg As String = String.Format("ReglasConceptosVisor_BAL.GetEntity: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>Todas las reglas vigentes (NUM_DOC &gt; 0).</summary>
    Public Function All() As DataTable
        Try
            Return m_EntityObjectDAL.GetALL()
        Catch ex As Exception
            Dim msg As String = String.Format("ReglasConceptosVisor_BAL.All: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>Id 0 agrega la regla y devuelve su NUM_DOC; otro Id la actualiza y lo devuelve.</summary>
    Public Function SAve(ByVal EntityObject As ReglasConceptosVisor_INFO) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
            ' Any Id above 0 updates. Id 0 or a negative Id falls through to insert.
            If EntityObject.Id > 0 Then
                m_EntityObjectDAL.UpdateEn(EntityObject)
                Return EntityObject.Id
            End If
            ' All 12 fields are passed, empty or not. The catalog load, by contrast, leaves empty
            ' values out.
            Dim Valores As New List(Of CLS_FieldValues)
            With EntityObject
                Valores.Add(New CLS_FieldValues("Clave", .Clave))
                Valores.Add(New CLS_FieldValues("Concepto", .Concepto))
                ' Branch is stored under "Padre", matching the Campos row that GetEntity reads
                ' back through FieldNames.Header.Branch.
                Valores.Add(New CLS_FieldValues("Padre", .Branch))
                Valores.Add(New CLS_FieldValues("Clase", .Clase))
                Valores.Add(New CLS_FieldValues("Tipo", .Tipo))
                Valores.Add(New CLS_FieldValues("Importe", .Importe))
                Valores.Add(New CLS_FieldValues("Activo", .Activo))
                Valores.Add(New CLS_FieldValues("TipoRegimen", .TipoRegimen))
                Valores.Add(New CLS_FieldValues("Condicion", .Condicion))
                Valores.Add(New CLS_FieldValues("Titulo", .Titulo))
                Valores.Add(New CLS_FieldValues("Periodo", .Periodo))
                Valores.Add(New CLS_FieldValues("DEPENDENCIAIMPORTE", .DEPENDENCIAIMPORTE))
            End With
            ' Returns whatever InsertinBook gives back for the new rule.
            Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Valores, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format("ReglasConceptosVisor_BAL.SAve: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' There are 12 TEXTO fields, all in section "E". They are in the same order as the values
    ''' built in SAve.
    ''' </summary>
    Private Shared ReadOnly Campos(,) As String = {
        {"Clave", "TEXTO", "E"},
        {"Concepto", "TEXTO", "E"},
        {"Padre", "TEXTO", "E"},
        {"Clase", "TEXTO", "E"},
        {"Tipo", "TEXTO", "E"},
        {"Importe", "TEXTO", "E"},
        {"Activo", "TEXTO", "E"},
        {"TipoRegimen", "TEXTO", "E"},
        {"Condicion", "TEXTO", "E"},
        {"Titulo", "TEXTO", "E"},
        {"Periodo", "TEXTO", "E"},
        {"DEPENDENCIAIMPORTE", "TEXTO", "E"}}
End Class
End Namespace
