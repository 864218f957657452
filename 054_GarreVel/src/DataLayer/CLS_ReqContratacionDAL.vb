' Maps one header record of the book named by BookName to and from a CLS_ReqContratacionInfo.
' GetEntityObject resolves a table name through GetHeaderTableName, runs a SELECT filtered on
' num_doc and copies the first matching row's columns into the entity. Insert and Update build a
' list of fifteen column name, value and field type entries from the entity and pass it to
' InsertinBook with the shared SystemConnectionString. No state is held between calls.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_ReqContratacionDAL

#Region "Constantes"
    'Constantes
    Public Const BookName As String = "Req de Contratacion"
    ''' <summary>
    ''' Evaluates to "SubSet-Req de Contratacion", with the spaces of BookName kept as they are.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" & BookName
    Public Const HeaderTableName As String = "dbENC81"
    Public Const DetailTableName As String = "dbDET81"
#End Region

#Region "Constructores"
    ''' <summary>
    ''' No fields are initialized because the class has none; each method works only from its
    ''' arguments and the shared connection string.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Metodos Generador"
    ''' <summary>
    ''' Obtiene un objeto(fila) Documento.
    ''' </summary>
    ''' <param name="Id">Id del Documento que se quiere obtener</param>
    ''' <returns></returns>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ReqContratacionInfo
        ' Errors from the name lookup, the query or any column read all end up in the Catch below.
        Try
            'Definimos Nombre del Objeto que tiene los Detalles,es el mismo que el nombre dado al Libro, es  la ultima parte de los arboles
            Dim eObjectName As String = GetHeaderTableName(BookName, SystemConnectionString)
            ' The integer Id is formatted into the WHERE clause as digits; for Id 7 the filter is
            ' num_doc = 7 on the table named by eObjectName.
            Dim mDataTable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", eObjectName, Id), SystemConnectionString)
            ' Created ahead of the row check, so a query with no rows, or a Nothing table, returns
            ' this empty instance instead of Nothing.
            Dim EntityObject As New CLS_ReqContratacionInfo
            ' Only the first row is used even if several rows matched.
            If Not mDataTable Is Nothing AndAlso mDataTable.Rows.Count > 0 Then
                With EntityObject
                    ' Because IIf evaluates both arguments, each line reads the column twice, and
                    ' a DBNull value becomes an empty string that is converted to the property's
                    ' type on assignment.
                    .Id = IIf(IsDBNull(mDataTable.Rows(0).Item("Num_Doc")), "", mDataTable.Rows(0).Item("Num_Doc"))
                    ' cve128 is followed by cve242, not cve129; the fifteen columns are cve128
                    ' plus cve242 through cve255, fourteen in a row, so the names have to be kept
                    ' exactly as written.
                    .ActadeNacimiento = IIf(IsDBNull(mDataTable.Rows(0).Item("cve128")), "", mDataTable.Rows(0).Item("cve128"))
                    .CartillaMilitar = IIf(IsDBNull(mDataTable.Rows(0).Item("cve242")), "", mDataTable.Rows(0).Item("cve242"))
                    .Fotos = IIf(IsDBNull(mDataTable.Rows(0).Item("cve243")), "", mDataTable.Rows(0).Item("cve243"))
                    .Solicitud = IIf(IsDBNull(mDataTable.Rows(0).Item("cve244")), "", mDataTable.Rows(0).Item("cve244"))
                    .CartaRecomenda = IIf(IsDBNull(mDataTable.Rows(0).Item("cve245")), "", mDataTable.Rows(0).Item("cve245"))
                    .CompDomicilio = IIf(IsDBNull(mDataTable.Rows(0).Item("cve246")), "", mDataTable.Rows(0).Item("cve246"))
                    .CompEstudios = IIf(IsDBNull(mDataTable.Rows(0).Item("cve247")), "", mDataTable.Rows(0).Item("cve247"))
                    .AfiliacionIMSS = IIf(IsDBNull(mDataTable.Rows(0).Item("cve248")), "", mDataTable.Rows(0).Item("cve248"))
                    .Identificacion = IIf(IsDBNull(mDataTable.Rows(0).Item("cve249")), "", mDataTable.Rows(0).Item("cve249"))
                    .CuentaAfore = IIf(IsDBNull(mDataTable.Rows(0).Item("cve250")), "", mDataTable.Rows(0).Item("cve250"))
                    .ClaveCURP = IIf(IsDBNull(mDataTable.Rows(0).Item("cve251")), "", mDataTable.Rows(0).Item("cve251"))
                    .ClaveRFC = IIf(IsDBNull(mDataTable.Rows(0).Item("cve252")), "", mDataTable.Rows(0).Item("cve252"))
                    .CartaAntecedentes = IIf(IsDBNull(mDataTable.Rows(0).Item("cve253")), "", mDataTable.Rows(0).Item("cve253"))
                    .LicenciaManejo = IIf(IsDBNull(mDataTable.Rows(0).Item("cve254")), "", mDataTable.Rows(0).Item("cve254"))
                    ' cve255 closes the list; its position matches the last entry in Insert and
                    ' Update.
                    .ConstanciaPerDed = IIf(IsDBNull(mDataTable.Rows(0).Item("cve255")), "", mDataTable.Rows(0).Item("cve255"))

                End With
            End If
            ' Returns either the filled entity or the unfilled one from the empty-result case;
            ' nothing here marks which.
            Return EntityObject
        Catch ex As Exception
            ' Keeps the message text with a method prefix, prints it to the console and rethrows
            ' it as a plain Exception, so the original exception type and stack trace do not reach
            ' the caller.
            Dim strException As String = String.Format("CLS_ReqContratacionDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strException)
            Throw New Exception(strException)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un nuevo Documento.
    ''' </summary>
    ''' <param name="EntityObject">Objeto Documento a insertar</param>
    ''' <returns>Id generado para el nuevo objeto(Documento)</returns>
    Public Function Insert(ByVal EntityObject As CLS_ReqContratacionInfo) As Integer
        Try
            ' A Nothing entity is refused before any entry is built; the exception is rewrapped by
            ' the Catch below.
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de ReqContratacion.")
            ' The entries use the same fifteen column names that GetEntityObject reads, in the
            ' same order, so the two methods need to be changed together.
            Dim FieldValuesList As New List(Of CLS_FieldValues)
            'AgregarParametro
            With EntityObject
                ' Unlike the other book, this one has no text column: all fifteen entries are sent
                ' as Numero.
                FieldValuesList.Add(New CLS_FieldValues("cve128", .ActadeNacimiento, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve242", .CartillaMilitar, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve243", .Fotos, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve244", .Solicitud, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve245", .CartaRecomenda, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve246", .CompDomicilio, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve247", .CompEstudios, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve248", .AfiliacionIMSS, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve249", .Identificacion, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve250", .CuentaAfore, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve251", .ClaveCURP, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve252", .ClaveRFC, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve253", .CartaAntecedentes, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve254", .LicenciaManejo, ModEnums.FieldType.Numero))
                ' With this entry the list holds fifteen items, one for each column read back in
                ' GetEntityObject.
                FieldValuesList.Add(New CLS_FieldValues("cve255", .ConstanciaPerDed, ModEnums.FieldType.Numero))

            End With
            ' Nothing goes as the third argument, and the Integer that InsertinBook returns is
            ' handed straight back to the caller.
            Return InsertinBook(BookName, FieldValuesList, Nothing, SystemConnectionString)
        Catch ex As Exception
            ' Prefixes the method name, prints the text and throws a new Exception carrying only
            ' that message.
            Dim strException As String = String.Format("CLS_ReqContratacionDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strException)
            Throw New Exception(strException)
        End Try
    End Function
    ''' <summary>
    ''' Inserta un nuevo Documento.
    ''' </summary>
    ''' <param name="EntityObject">Objeto Documento a insertar</param>
    ''' <returns>Id generado para el nuevo objeto(Documento)</returns>
    Public Function Update(ByVal EntityObject As CLS_ReqContratacionInfo) As Integer
        Try
            ' Rejects a Nothing entity with the same message as Insert, so the two cannot be told
            ' apart from the text alone.
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de ReqContratacion.")
            ' Filled with the same fifteen entries, types and order as in Insert.
            Dim FieldValuesList As New List(Of CLS_FieldValues)
            'AgregarParametro
            With EntityObject
                FieldValuesList.Add(New CLS_FieldValues("cve128", .ActadeNacimiento, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve242", .CartillaMilitar, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve243", .Fotos, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve244", .Solicitud, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve245", .CartaRecomenda, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve246", .CompDomicilio, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve247", .CompEstudios, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve248", .AfiliacionIMSS, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve249", .Identificacion, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve250", .CuentaAfore, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve251", .ClaveCURP, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve252", .ClaveRFC, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve253", .CartaAntecedentes, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve254", .LicenciaManejo, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve255", .ConstanciaPerDed, ModEnums.FieldType.Numero))

            End With
            Return InsertinBook(BookName, FieldValuesList, Nothing, SystemConnectionString)
        Catch ex As Exception
            Dim strException As String = String.Format("CLS_ReqContratacionDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strException)
            Throw New Exception(strException)
        End Try
    End Function

#End Region

End Class
End Namespace
