' Maps one record of the "Acumulados" book between its storage columns and a CLS_AcumuladosInfo
' object: per-worker, per-concept, per-year monthly accumulations, six bimester values and an
' annual figure. Reading queries the header table directly by document number. Inserting and
' updating hand a list of column/value/type triples to the shared Functions book helpers. All
' three methods use the same column-to-property mapping and CONFIG.SystemConnectionString, so a
' column change must be made in each of them. Every failure is printed to the console and rethrown
' as a new exception whose message is prefixed with the class and method name.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
''' <summary>
''' Holds no instance state. Each call resolves its table and connection on its own, so one instance
''' can serve any number of calls.
''' </summary>
Public Class CLS_AcumuladosDAL

#Region "Attributes and Consts"

    ''' <summary>
    ''' Key passed to the Functions helpers to locate the book. The header table name that
    ''' GetEntityObject queries is looked up from this name at runtime.
    ''' </summary>
    Public Const BookName As String = "Acumulados"
    Public Const SubSetName As String = "SubSet-Acumulados"
    Public Const HeaderTableName As String = "dbENC152"
    Public Const DetailTableName As String = "dbDET152"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns the header row whose num_doc equals Id. When no row matches, or the query yields no
    ''' table, a fresh CLS_AcumuladosInfo with default property values is returned instead of
    ''' Nothing.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_AcumuladosInfo
        Try
            ' The physical table name is resolved from BookName on every call, so the query text
            ' never holds a fixed table name.
            Dim _TableHeaderName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted straight into the WHERE clause. For Id = 42 the
            ' text becomes "Select * from <header table> where num_doc = 42".
            Dim _DtTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", _TableHeaderName, Id), CONFIG.SystemConnectionString)
            Dim oInfo As New CLS_AcumuladosInfo
            If Not _DtTable Is Nothing Then
                ' Only the first row is read; if several rows shared a num_doc, the rest would be
                ' ignored.
                If _DtTable.Rows.Count > 0 Then
                    ' Each DBNull column is replaced by an empty string before it is assigned to
                    ' the property. IIf evaluates both value arguments before choosing, so the row
                    ' lookup runs even when the column is null.
                    oInfo.Id = IIf(IsDBNull(_DtTable.Rows(0)("Num_Doc")), "", _DtTable.Rows(0)("Num_Doc"))
                    oInfo.ClaveTrabajador = IIf(IsDBNull(_DtTable.Rows(0)("cve189")), "", _DtTable.Rows(0)("cve189"))
                    oInfo.ClaveConcepto = IIf(IsDBNull(_DtTable.Rows(0)("txt354")), "", _DtTable.Rows(0)("txt354"))
                    oInfo.Ano = IIf(IsDBNull(_DtTable.Rows(0)("txt355")), "", _DtTable.Rows(0)("txt355"))
                    ' num162 to num173 hold the twelve months in order, num174 to num179 the six
                    ' bimesters and num180 the annual value. Insert and Update write these same
                    ' columns.
                    oInfo.AcumEnero = IIf(IsDBNull(_DtTable.Rows(0)("num162")), "", _DtTable.Rows(0)("num162"))
                    oInfo.AcumFebreo = IIf(IsDBNull(_DtTable.Rows(0)("num163")), "", _DtTable.Rows(0)("num163"))
                    oInfo.AcumMarzo = IIf(IsDBNull(_DtTable.Rows(0)("num164")), "", _DtTable.Rows(0)("num164"))
                    oInfo.AcumAbril = IIf(IsDBNull(_DtTable.Rows(0)("num165")), "", _DtTable.Rows(0)("num165"))
                    oInfo.AcumMayo = IIf(IsDBNull(_DtTable.Rows(0)("num166")), "", _DtTable.Rows(0)("num166"))
                    oInfo.AcumJunio = IIf(IsDBNull(_DtTable.Rows(0)("num167")), "", _DtTable.Rows(0)("num167"))
                    oInfo.AcumJulio = IIf(IsDBNull(_DtTable.Rows(0)("num168")), "", _DtTable.Rows(0)("num168"))
                    oInfo.AcumAgosto = IIf(IsDBNull(_DtTable.Rows(0)("num169")), "", _DtTable.Rows(0)("num169"))
                    oInfo.AcumSeptiembre = IIf(IsDBNull(_DtTable.Rows(0)("num170")), "", _DtTable.Rows(0)("num170"))
                    oInfo.AcumOctubre = IIf(IsDBNull(_DtTable.Rows(0)("num171")), "", _DtTable.Rows(0)("num171"))
                    oInfo.AcumNoviembre = IIf(IsDBNull(_DtTable.Rows(0)("num172")), "", _DtTable.Rows(0)("num172"))
                    oInfo.AcumDiciembre = IIf(IsDBNull(_DtTable.Rows(0)("num173")), "", _DtTable.Rows(0)("num173"))
                    oInfo.Bimestre1 = IIf(IsDBNull(_DtTable.Rows(0)("num174")), "", _DtTable.Rows(0)("num174"))
                    oInfo.Bimestre2 = IIf(IsDBNull(_DtTable.Rows(0)("num175")), "", _DtTable.Rows(0)("num175"))
                    oInfo.Bimestre3 = IIf(IsDBNull(_DtTable.Rows(0)("num176")), "", _DtTable.Rows(0)("num176"))
                    oInfo.Bimestre4 = IIf(IsDBNull(_DtTable.Rows(0)("num177")), "", _DtTable.Rows(0)("num177"))
                    oInfo.Bimestre5 = IIf(IsDBNull(_DtTable.Rows(0)("num178")), "", _DtTable.Rows(0)("num178"))
                    oInfo.Bimestre6 = IIf(IsDBNull(_DtTable.Rows(0)("num179")), "", _DtTable.Rows(0)("num179"))
                    oInfo.Anual = IIf(IsDBNull(_DtTable.Rows(0)("num180")), "", _DtTable.Rows(0)("num180"))
                End If
            End If

            Return oInfo
        Catch ex As Exception
            ' Only the original exception's message is carried forward, as text inside a new
            ' Exception, so callers see e.g. "CLS_AcumuladosDAL.GetEntityObject: <original
            ' message>".
            Dim _ms = String.Format("CLS_AcumuladosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(_ms)
            Throw New Exception(_ms)
        End Try
    End Function

    ''' <summary>
    ''' Builds the full field list from the entity and lets Functions.InsertinBook write it into the
    ''' book. The Integer that helper returns is passed back unchanged. The entity's Id is not among
    ''' the fields sent.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_AcumuladosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim _Fields As New List(Of CLS_FieldValues)

                With EntityObject
                    ' Field names, order and types here must match Update: cve189 is sent as a
                    ' Clave, the concept and year as Texto, and all nineteen num columns as
                    ' Numerico.
                    _Fields.Add(New CLS_FieldValues("cve189", .ClaveTrabajador, ModEnums.FieldType.Clave))
                    _Fields.Add(New CLS_FieldValues("txt354", .ClaveConcepto, ModEnums.FieldType.Texto))
                    _Fields.Add(New CLS_FieldValues("txt355", .Ano, ModEnums.FieldType.Texto))
                    _Fields.Add(New CLS_FieldValues("num162", .AcumEnero, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num163", .AcumFebreo, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num164", .AcumMarzo, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num165", .AcumAbril, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num166", .AcumMayo, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num167", .AcumJunio, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num168", .AcumJulio, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num169", .AcumAgosto, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num170", .AcumSeptiembre, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num171", .AcumOctubre, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num172", .AcumNoviembre, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num173", .AcumDiciembre, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num174", .Bimestre1, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num175", .Bimestre2, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num176", .Bimestre3, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num177", .Bimestre4, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num178", .Bimestre5, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num179", .Bimestre6, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num180", .Anual, ModEnums.FieldType.Numerico))
                End With

                ' The third argument is passed as Nothing here and in Update, so both calls supply
                ' only the header field list.
                Return Functions.InsertinBook(BookName, _Fields, Nothing, CONFIG.SystemConnectionString)
            Else
                ' This throw is caught by the Catch below, so a Nothing argument reaches the
                ' caller as "CLS_AcumuladosDAL.Insert: No recibí el parámetro de Acumulados."
                Throw New Exception("No recibí el parámetro de Acumulados.")
            End If
        Catch ex As Exception
            Dim _ms = String.Format("CLS_AcumuladosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(_ms)
            Throw New Exception(_ms)
        End Try
    End Function

    ''' <summary>
    ''' Sends the same column list as Insert and uses EntityObject.Id to pick the record to change.
    ''' Id is the value GetEntityObject reads from num_doc, so an entity loaded there can be edited
    ''' and passed back here.
    ''' </summary>
    Public Function Update(EntityObject As CLS_AcumuladosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim _Fields As New List(Of CLS_FieldValues)

                With EntityObject
                    _Fields.Add(New CLS_FieldValues("cve189", .ClaveTrabajador, ModEnums.FieldType.Clave))
                    _Fields.Add(New CLS_FieldValues("txt354", .ClaveConcepto, ModEnums.FieldType.Texto))
                    _Fields.Add(New CLS_FieldValues("txt355", .Ano, ModEnums.FieldType.Texto))
                    _Fields.Add(New CLS_FieldValues("num162", .AcumEnero, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num163", .AcumFebreo, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num164", .AcumMarzo, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num165", .AcumAbril, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num166", .AcumMayo, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num167", .AcumJunio, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num168", .AcumJulio, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num169", .AcumAgosto, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num170", .AcumSeptiembre, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num171", .AcumOctubre, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num172", .AcumNoviembre, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num173", .AcumDiciembre, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num174", .Bimestre1, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num175", .Bimestre2, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num176", .Bimestre3, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num177", .Bimestre4, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num178", .Bimestre5, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num179", .Bimestre6, ModEnums.FieldType.Numerico))
                    _Fields.Add(New CLS_FieldValues("num180", .Anual, ModEnums.FieldType.Numerico))
                End With

                ' The result of Functions.UpdateinBook is returned as is, and every mapped column
                ' is rewritten, not just the ones that changed.
                Return Functions.UpdateinBook(BookName, _Fields, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
            Else
                ' As in Insert, this message reaches the caller prefixed with
                ' "CLS_AcumuladosDAL.Update: ".
                Throw New Exception("No recibí el parámetro de Acumulados.")
            End If
        Catch ex As Exception
            Dim _ms = String.Format("CLS_AcumuladosDAL.Update: {0}", ex.Message)
            Console.WriteLine(_ms)
            Throw New Exception(_ms)
        End Try
    End Function

#End Region


End Class
End Namespace
