' Reads and writes records for two books kept through the Functions helpers: a file-path settings
' book made of header columns only, and a balances book with a header and detail rows. Each class
' maps entity properties to fixed column names such as txt220 or cve314. It reads a record by
' selecting the header row whose num_doc equals the Id. Saves go through Functions.InsertinBook or
' UpdateinBook as lists of CLS_FieldValues, so the column names here must match in
' GetEntityObject, Insert and Update. Every method catches any exception, writes a message
' prefixed with the class and method name to the console, and throws a new Exception with that
' message.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    ''' <summary>
    ''' Maps CLS_RutaArchivosInfo to five text columns of one header row; no detail rows are read or
    ''' written for this book.
    ''' </summary>
    Public Class CLS_RutaArchivosDAL

        ''' <summary>
        ''' BookName is the key every method passes to Functions, both to look up the real table
        ''' names and to insert or update; changing it sends all three methods to a different book.
        ''' </summary>
        Public Const BookName As String = "Ruta de Archivos"
        Public Const SubSetName As String = "SubSet-Ruta de Archivos"
        ''' <summary>
        ''' GetEntityObject does not read these table names; it asks Functions.GetHeaderTableName
        ''' for the header table using BookName.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC103"
        Public Const DetailTableName As String = "dbDET103"
        ''' <summary>
        ''' Returns a new CLS_RutaArchivosInfo even when no row matches, so callers get an object
        ''' left at its defaults rather than Nothing.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_RutaArchivosInfo
            Try
                Dim headerTable As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so the formatted SQL holds only digits, e.g. Id 7 gives
                ' "Select * from <table> where num_doc = 7"; if several rows match, only Rows(0)
                ' is mapped.
                Dim partidasdt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", headerTable, Id), CONFIG.SystemConnectionString)
                Dim oRutaArchivos As New CLS_RutaArchivosInfo
                If (Not partidasdt Is Nothing AndAlso partidasdt.Rows.Count > 0) Then

                    ' IIf evaluates both of its arguments, so each named column must be present in
                    ' the result or the lookup throws into the catch below; a DBNull value becomes
                    ' "" before it is assigned to the property.
                    oRutaArchivos.Id = IIf(IsDBNull(partidasdt.Rows(0)("Num_Doc")), "", partidasdt.Rows(0)("Num_Doc"))
                    oRutaArchivos.RutadeDatos = IIf(IsDBNull(partidasdt.Rows(0)("txt220")), "", partidasdt.Rows(0)("txt220"))
                    oRutaArchivos.RutadeRespaldos = IIf(IsDBNull(partidasdt.Rows(0)("txt221")), "", partidasdt.Rows(0)("txt221"))
                    oRutaArchivos.RutadeFotografias = IIf(IsDBNull(partidasdt.Rows(0)("txt222")), "", partidasdt.Rows(0)("txt222"))
                    oRutaArchivos.RutadeReportes = IIf(IsDBNull(partidasdt.Rows(0)("txt223")), "", partidasdt.Rows(0)("txt223"))
                    oRutaArchivos.SalidaReportes = IIf(IsDBNull(partidasdt.Rows(0)("txt224")), "", partidasdt.Rows(0)("txt224"))
                End If
                Return oRutaArchivos
            Catch ex As Exception
                ' Only ex.Message goes into the new exception, so callers receive a plain
                ' Exception whose text is prefixed with the class and method name, and the inner
                ' exception is not attached.
                Dim msgErr As String = String.Format("CLS_RutaArchivosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
        End Function

        ''' <summary>
        ''' Sends the same five columns as Update, with Nothing for the detail rows, and returns the
        ''' Integer that InsertinBook gives back.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_RutaArchivosInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    ' Each value is tagged FieldType.cadena; the column-to-property pairs must
                    ' stay identical to those in GetEntityObject and Update, or saved data would
                    ' be read back into the wrong property.
                    Dim fieldValues As New List(Of Common.DataLayer.CLS_FieldValues)
                    With EntityObject
                        ' tabla HEADER
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt220", .RutadeDatos, ModEnums.FieldType.cadena))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt221", .RutadeRespaldos, ModEnums.FieldType.cadena))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt222", .RutadeFotografias, ModEnums.FieldType.cadena))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt223", .RutadeReportes, ModEnums.FieldType.cadena))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt224", .SalidaReportes, ModEnums.FieldType.cadena))

                    End With
                    ' insertar
                    Return Functions.InsertinBook(BookName, fieldValues, Nothing, CONFIG.SystemConnectionString)

                Else
                    ' A Nothing argument is rejected here and then caught below, so the caller
                    ' sees "CLS_RutaArchivosDAL.Insert: No recibí el parámetro de RutaArchivos.".
                    Throw New Exception("No recibí el parámetro de RutaArchivos.")
                End If

            Catch ex As Exception
                Dim msgErr As String = String.Format("CLS_RutaArchivosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
        End Function
        ''' <summary>
        ''' Builds the same field list as Insert and passes EntityObject.Id to UpdateinBook to pick
        ''' the record to change.
        ''' </summary>
        Public Function Update(EntityObject As CLS_RutaArchivosInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    ' Keep this list in step with Insert; Nothing is again passed for the detail
                    ' rows.
                    Dim fieldValues As New List(Of Common.DataLayer.CLS_FieldValues)
                    With EntityObject
                        ' tabla HEADER
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt220", .RutadeDatos, ModEnums.FieldType.cadena))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt221", .RutadeRespaldos, ModEnums.FieldType.cadena))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt222", .RutadeFotografias, ModEnums.FieldType.cadena))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt223", .RutadeReportes, ModEnums.FieldType.cadena))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("txt224", .SalidaReportes, ModEnums.FieldType.cadena))

                    End With
                    ' actualizar
                    Return Functions.UpdateinBook(BookName, fieldValues, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)

                Else
                    Throw New Exception("No recibí el parámetro de RutaArchivos.")
                End If

            Catch ex As Exception
                ' The prefix written here reads CLS_RutaArchivosDAL.Insert, so console text from
                ' this method carries that name.
                Dim msgErr As String = String.Format("CLS_RutaArchivosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
        End Function

    End Class
    ''SALDOS
    Public Class CLS_SaldosDAL
        Public Const BookName As String = "Saldos"
        Public Const SubSetName As String = "SubSet-Saldos"
        Public Const HeaderTableName As String = "dbENC197"
        Public Const DetailTableName As String = "dbDET197"

        ''' <summary>
        ''' Runs two queries: the header row by num_doc, then every detail row with the same
        ''' num_doc. Detail rows are added to Saldos.Detalle even when no header row was found.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_SaldosInfo

            Try


                Dim headerTable As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' The detail table name is looked up by BookName, like the header table.
                Dim DetailTable As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
                Dim partidasdt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", headerTable, Id), CONFIG.SystemConnectionString)
                Dim Saldos As New CLS_SaldosInfo
                If (Not partidasdt Is Nothing AndAlso partidasdt.Rows.Count > 0) Then

                    ' Key columns (cve) and numeric columns (num) both fall back to "" on DBNull,
                    ' which is then converted to each property's type on assignment.
                    Saldos.Id = IIf(IsDBNull(partidasdt.Rows(0)("Num_Doc")), "", partidasdt.Rows(0)("Num_Doc"))
                    Saldos.ClaveEmpleado = IIf(IsDBNull(partidasdt.Rows(0)("cve314")), "", partidasdt.Rows(0)("cve314"))
                    Saldos.ConceptoSaldo = IIf(IsDBNull(partidasdt.Rows(0)("cve315")), "", partidasdt.Rows(0)("cve315"))
                    Saldos.CantaDescontar = IIf(IsDBNull(partidasdt.Rows(0)("num305")), "", partidasdt.Rows(0)("num305"))
                    Saldos.PeriodoInicial = IIf(IsDBNull(partidasdt.Rows(0)("cve316")), "", partidasdt.Rows(0)("cve316"))
                    Saldos.MontoTotal = IIf(IsDBNull(partidasdt.Rows(0)("num306")), "", partidasdt.Rows(0)("num306"))
                    Saldos.Saldo = IIf(IsDBNull(partidasdt.Rows(0)("num307")), "", partidasdt.Rows(0)("num307"))
                    Saldos.CantidaddePeriodos = IIf(IsDBNull(partidasdt.Rows(0)("num308")), "", partidasdt.Rows(0)("num308"))
                    Saldos.HacerDeduccion = IIf(IsDBNull(partidasdt.Rows(0)("cve317")), "", partidasdt.Rows(0)("cve317"))
                    Saldos.CantPendiente = IIf(IsDBNull(partidasdt.Rows(0)("num309")), "", partidasdt.Rows(0)("num309"))

                End If
                '' DETALLE
                partidasdt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTable, Id), CONFIG.SystemConnectionString)
                Dim PartidasList As New List(Of CLS_SaldosDETInfo)

                ' The detail query's (num_doc>0) guard means an Id of 0 or less returns no detail
                ' rows: for Id 0 the filter needs num_doc > 0 and num_doc = 0 at once, which no
                ' row meets.
                If (Not partidasdt Is Nothing AndAlso partidasdt.Rows.Count > 0) Then
                    ' Rows are appended to Saldos.Detalle, which must already be a live list on a
                    ' new CLS_SaldosInfo, in the order the query returns them; the SQL sets no
                    ' ORDER BY.
                    For Each partidaRow As DataRow In partidasdt.Rows
                        Dim Detalle As New CLS_SaldosDETInfo
                        ' A null cve318 becomes 0 and CType turns it into the string "0"; a null
                        ' num310 becomes 0.
                        Detalle.MontoDescontado = CType(IIf(IsDBNull(partidaRow("cve318")), 0, partidaRow("cve318")), String)
                        Detalle.PeriodoDescuento = IIf(IsDBNull(partidaRow("num310")), 0, partidaRow("num310"))
                        Saldos.Detalle.Add(Detalle)
                    Next
                End If
                ' retorno
                Return Saldos
            Catch ex As Exception
                Dim msgErr As String = String.Format("CLS_SaldosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
        End Function

        ''' <summary>
        ''' Header keys are sent as FieldType.clavee and amounts or counts as FieldType.monetario;
        ''' the detail rows go to InsertinBook as a list holding one inner field list per row.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_SaldosInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    Dim fieldValues As New List(Of Common.DataLayer.CLS_FieldValues)
                    With EntityObject
                        ' tabla HEADER
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve314", .ClaveEmpleado, ModEnums.FieldType.clavee))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve315", .ConceptoSaldo, ModEnums.FieldType.clavee))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num305", .CantaDescontar, ModEnums.FieldType.monetario))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve316", .PeriodoInicial, ModEnums.FieldType.clavee))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num306", .MontoTotal, ModEnums.FieldType.monetario))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num307", .Saldo, ModEnums.FieldType.monetario))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num308", .CantidaddePeriodos, ModEnums.FieldType.monetario))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve317", .HacerDeduccion, ModEnums.FieldType.clavee))
                        fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num309", .CantPendiente, ModEnums.FieldType.monetario))
                        ' detallefieldValues
                        Dim detailFieldValues As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                        ' Each Detalle item yields an inner list of exactly two fields, cve318
                        ' then num310. An empty Detalle yields an empty outer list rather than
                        ' Nothing, which is what the path-settings class passes.
                        For Each detalle As CLS_SaldosDETInfo In EntityObject.Detalle
                            Dim detail As New List(Of Common.DataLayer.CLS_FieldValues)
                            With detalle
                                detail.Add(New Common.DataLayer.CLS_FieldValues("cve318", .MontoDescontado, ModEnums.FieldType.clavee))
                                detail.Add(New Common.DataLayer.CLS_FieldValues("num310", .PeriodoDescuento, ModEnums.FieldType.monetario))
                            End With
                            ' The outer list keeps the order of EntityObject.Detalle, so detail
                            ' rows reach InsertinBook in the same order as the entity's items.
                            detailFieldValues.Add(detail)
                        Next
                        ' insertar
                        Return Functions.InsertinBook(BookName, fieldValues, detailFieldValues, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' A Nothing argument is rejected here; the catch then wraps it as
                    ' "CLS_SaldosDAL.Insert: No recibí un parámetro valido para Saldos.".
                    Throw New Exception("No recibí un parámetro valido para Saldos.")
                End If

            Catch ex As Exception
                Dim msgErr As String = String.Format("CLS_SaldosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same header and detail lists as Insert, inside two nested With blocks on the
        ''' same object, and passes them to UpdateinBook with EntityObject.Id.
        ''' </summary>
        Public Function Update(EntityObject As CLS_SaldosInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    With EntityObject
                        '   fieldValues
                        Dim fieldValues As New List(Of Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            ' tabla HEADER
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve314", .ClaveEmpleado, ModEnums.FieldType.clavee))
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve315", .ConceptoSaldo, ModEnums.FieldType.clavee))
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num305", .CantaDescontar, ModEnums.FieldType.monetario))
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve316", .PeriodoInicial, ModEnums.FieldType.clavee))
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num306", .MontoTotal, ModEnums.FieldType.monetario))
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num307", .Saldo, ModEnums.FieldType.monetario))
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num308", .CantidaddePeriodos, ModEnums.FieldType.monetario))
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve317", .HacerDeduccion, ModEnums.FieldType.clavee))
                            fieldValues.Add(New Common.DataLayer.CLS_FieldValues("num309", .CantPendiente, ModEnums.FieldType.monetario))
                            ' detallefieldValues
                            Dim detailFieldValues As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                            ' The whole current Detalle is sent, in list order, one inner list per
                            ' item; what UpdateinBook does with stored detail rows is left to that
                            ' helper.
                            For Each detalle As CLS_SaldosDETInfo In EntityObject.Detalle
                                Dim detail As New List(Of Common.DataLayer.CLS_FieldValues)
                                With detalle
                                    detail.Add(New Common.DataLayer.CLS_FieldValues("cve318", .MontoDescontado, ModEnums.FieldType.clavee))
                                    detail.Add(New Common.DataLayer.CLS_FieldValues("num310", .PeriodoDescuento, ModEnums.FieldType.monetario))
                                End With
                                detailFieldValues.Add(detail)
                            Next
                            ' The value returned by UpdateinBook goes straight back to the caller
                            ' as the method's Integer result.
                            Return Functions.UpdateinBook(BookName, fieldValues, detailFieldValues, EntityObject.Id, CONFIG.SystemConnectionString)

                        End With
                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para Saldos.")
                End If

            Catch ex As Exception
                ' Errors, including the Nothing check above, reach the caller as
                ' "CLS_SaldosDAL.Update: " followed by the original message.
                Dim msgErr As String = String.Format("CLS_SaldosDAL.Update: {0}", ex.Message)
                Console.WriteLine(msgErr)
                Throw New Exception(msgErr)
            End Try
        End Function

    End Class

End Namespace
