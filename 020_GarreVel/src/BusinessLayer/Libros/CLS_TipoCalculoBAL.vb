Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports GarreVel.EntityObjects

Namespace BusinessLayer
''' <summary>
''' Libro de los tipos de cálculo de nómina (Clave numérica y Descripción; CLS_TipoCalculoInfo), hermano de
''' Nom_ConceptosCalculo y Nom_TrabajadoresCalculo: cada concepto de cálculo lleva en su campo TipoCalculo la Clave de
''' uno de estos. Los instaladores (CLS_CHKVeltaRixBAL, CLS_CHKEspiritBAL) crean el libro, sus registros default (los
''' valores de CLS_TipoCalculoInfo.eTipoCalculo) y su subconjunto; la ayuda (GetHelpId) es la que usan el filtro y el
''' campo TipoCalculo de CLS_ConceptosCalculoBAL; la pantalla de conceptos (ConceptoNewForm) lista los tipos con
''' GetEntityObject.
''' </summary>
Public Class CLS_TipoCalculoBAL
    Public Const BookName As String = "Nom_TipoCalculo"
    Public Const SubSetName As String = "SubSet-Nom_TipoCalculo"
    Public Const HeaderTableName As String = "Nom_TipoCalculoENC"
    Public Const DetailTableName As String = "Nom_TipoCalculoDET"
    Public Const TemplateVersion As String = "1.0.0.1"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
        Try
            Dim BookInfo As New CLS_BookInfo
            With BookInfo
                .Description = "Nomina Tipos de Calculo"
                .HeaderTableName = HeaderTableName
                .DetailTableName = DetailTableName
                .Name = BookName
                .IsForModule = True
                .ModuleName = AssemblyName
            End With
            Dim Template As New CLS_Template
            With Template
                .Description = BookName
                .Fields = ModLibros.CamposLibro(Campos)
                .Version = TemplateVersion
            End With
            Return New CLS_BookStructure(AssemblyName, BookInfo, "Book para el registro de Tipos de Calculo de Nomina", Template)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_TipoCalculoBAL.GetBookStructure: {0}", ex.Message)
            Throw New Exception(msg, ex)
        End Try
    End Function

    ''' <summary>
    ''' Agrega los tipos de CLS_TipoCalculoInfo.eTipoCalculo (Clave = su número) que el libro aún no tiene; los que
    ''' ya están no se tocan.
    ''' </summary>
    Public Sub InsertaRegistrosDefault()
        Try
            Dim Conexion As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim Tabla As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, Conexion)
            Dim Existentes As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                String.Format("SELECT {1} FROM {0} WHERE NUM_DOC > 0", Tabla, CLS_TipoCalculoInfo.FieldNames.Clave), Conexion)
            For Each Tipo As CLS_TipoCalculoInfo.eTipoCalculo In [Enum].GetValues(GetType(CLS_TipoCalculoInfo.eTipoCalculo))
                If Tipo = CLS_TipoCalculoInfo.eTipoCalculo.Nome Then Continue For
                Dim Clave As String = CInt(Tipo).ToString()
                If Existentes.Select(String.Format("{0} = '{1}'", CLS_TipoCalculoInfo.FieldNames.Clave, Clave)).Length > 0 Then Continue For
                Dim Valores As New List(Of CLS_FieldValues)
                Valores.Add(New CLS_FieldValues(CLS_TipoCalculoInfo.FieldNames.Clave, Clave))
                Valores.Add(New CLS_FieldValues(CLS_TipoCalculoInfo.FieldNames.Descripcion, Descripcion(Tipo)))
                LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Valores, Nothing, Conexion)
            Next
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_TipoCalculoBAL.InsertaRegistrosDefault: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>"FondoDeAhorro" da "Fondo De Ahorro": el nombre del valor con un espacio antes de cada mayúscula.</summary>
    Private Shared Function Descripcion(ByVal Tipo As CLS_TipoCalculoInfo.eTipoCalculo) As String
        Dim Nombre As String = Tipo.ToString()
        If Nombre = Nombre.ToUpper() Then Return Nombre
        Dim Texto As New System.Text.StringBuilder
        For Each Letra As Char In Nombre
            If Char.IsUpper(Letra) AndAlso Texto.Length > 0 Then Texto.Append(" "c)
            Texto.Append(Letra)
        Next
        Return Texto.ToString()
    End Function

    ''' <summary>Los tipos de cálculo vigentes, por Clave.</summary>
    Public Function GetEntityObject() As List(Of CLS_TipoCalculoInfo)
        Try
            Dim Conexion As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim Tabla As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, Conexion)
            Dim dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(
                String.Format("SELECT * FROM {0} WHERE NUM_DOC > 0 ORDER BY {1}", Tabla, CLS_TipoCalculoInfo.FieldNames.Clave), Conexion)
            Dim Lista As New List(Of CLS_TipoCalculoInfo)
            For Each Renglon As DataRow In dt.Rows
                Lista.Add(New CLS_TipoCalculoInfo With {
                          .Id = CInt(Renglon(CLS_TipoCalculoInfo.FieldNames.Id)),
                          .Clave = ModLibros.Celda(Renglon, CLS_TipoCalculoInfo.FieldNames.Clave),
                          .Descripcion = ModLibros.Celda(Renglon, CLS_TipoCalculoInfo.FieldNames.Descripcion)})
            Next
            Return Lista
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_TipoCalculoBAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' La ayuda "AYUDA-Nom_TipoCalculo" (Clave y Descripcion sobre la tabla del libro), creada la primera vez, como
    ''' GetHelpId de CLS_ConceptosCalculoBAL; 0 si el libro aún no está registrado.
    ''' </summary>
    Public Function GetHelpId() As Integer
        Try
            Dim Book As New CLS_Book
            Dim LibroInfo As CLS_BookInfo = Book.GetBook(BookName)
            If LibroInfo Is Nothing OrElse LibroInfo.Id <= 0 Then Return 0
            Dim AyudaInfo As New CLS_TabEstInfo
            Dim AyudaBAL As New CLS_HELP
            AyudaInfo.Description = String.Format("AYUDA-{0}", BookName)
            Dim Lista As List(Of CLS_TabEstInfo) = AyudaBAL.FindBy(AyudaInfo)
            If Lista IsNot Nothing AndAlso Lista.Count > 0 Then Return Lista(0).Id
            AyudaInfo.Field1 = CLS_TipoCalculoInfo.FieldNames.Clave
            AyudaInfo.Field2 = CLS_TipoCalculoInfo.FieldNames.Descripcion
            AyudaInfo.Header1 = "Clave"
            AyudaInfo.Header2 = "Descripcion"
            AyudaInfo.TableName = LibroInfo.HeaderTableName
            AyudaInfo.Code = "AF4-" + LibroInfo.Id.ToString
            AyudaInfo.Status = CLS_TabEstInfo.eStatus.Activo
            Return AyudaBAL.Save(AyudaInfo)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_TipoCalculoBAL.GetHelpId: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' El subconjunto default del libro (consulta de los tipos, con Excel y vista previa); lo crea la primera vez y
    ''' Nothing si el libro aún no está registrado.
    ''' </summary>
    Public Function GetOrCreateDefaultSubset() As CLS_SubsetInfo
        Try
            Dim SubsetBAL As New CLS_SubSet
            Dim Existente As CLS_SubsetInfo = SubsetBAL.GetSubSetConfiguration(SubSetName)
            If Existente IsNot Nothing Then Return Existente
            Dim BookId As Integer = New CLS_Book().GetId(BookName)
            If BookId <= 0 Then Return Nothing
            Dim Subset As New CLS_SubsetInfo
            With Subset
                .AllowEdit = False
                .AllowNew = False
                .Code = SubSetName
                .DisplayEmailButton = False
                .DisplayExcelButton = True
                .DisplayPreviewButton = True
                .SourceId = BookId
                .SourceType = CLS_SubsetInfo.eSubSetSourceType.Book
                .Title = "Tipos de Calculo"
            End With
            Subset.Id = SubsetBAL.Save(Subset)
            Return Subset
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_TipoCalculoBAL.GetOrCreateDefaultSubset: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Private Shared ReadOnly Campos(,) As String = {
        {CLS_TipoCalculoInfo.FieldNames.Clave, "TEXTO", "E"},
        {CLS_TipoCalculoInfo.FieldNames.Descripcion, "TEXTO", "E"}}
End Class
End Namespace
