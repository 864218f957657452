' Reads, inserts and updates records of the book named by BookName. Each record has a single
' header key plus detail rows holding lower limit, upper limit, fixed fee and excess percentage.
' GetEntityObject queries the header and detail tables by document number and fills CLS_TablaInfo
' and its Detalle list. Insert and Update turn the object back into one header field list and one
' field list per detail row for the book routines. Each method writes any error, prefixed with its
' class and method name, to the console and rethrows it as a new exception carrying that text.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    Public Class CLS_TablaDAL

#Region " Campos constantes del libro Tabla."

        ''' <summary>
        ''' Every method passes BookName to Functions to find the tables and to insert or update, so
        ''' it ties all three methods to the same book.
        ''' </summary>
        Public Const BookName As String = "Tabla"
        Public Const SubSetName As String = "SubSet-Tabla"
        Public Const HeaderTableName As String = "dbENC93"
        Public Const DetailTableName As String = "dbDET93"

#End Region

#Region " Metodo GetEntityObject "

        ''' <summary>
        ''' When no header row has num_doc equal to Id, the object keeps its defaults, and Detalle
        ''' still collects any matching detail rows.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_TablaInfo

            Try
                Dim strSQLString As String
                Dim htable As DataTable
                Dim eTabla As CLS_TablaInfo
                Dim eDetail As CLS_TablaDETInfo
                Dim eTablaDet As List(Of CLS_TablaDETInfo)

                ' Table names come from the book definition at each call rather than being fixed
                ' in the queries.
                Dim _Header As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim _Detail As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                'Lleno el objeto con los datos del encabezado.
                strSQLString = String.Format("Select * from {0} where num_doc = {1}", _Header, Id)
                ' For Id = 12 the query filters num_doc = 12. Only row 0 of the result is mapped,
                ' so additional header rows with that number are ignored.
                htable = SqlHelper.ExecuteDatatable(strSQLString, CONFIG.SystemConnectionString)

                eTabla = New CLS_TablaInfo
                If Not htable Is Nothing AndAlso htable.Rows.Count > 0 Then

                    ' DBNull in the header becomes an empty string; IIf reads the column value
                    ' before choosing a branch.
                    eTabla.Id = IIf(IsDBNull(htable.Rows(0)("Num_Doc")), "", htable.Rows(0)("Num_Doc"))
                    eTabla.ClaveTabla = IIf(IsDBNull(htable.Rows(0)("cve136")), "", htable.Rows(0)("cve136"))

                End If


                'LLeno el objeto con los datos del Detalle.
                strSQLString = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", _Detail, Id)
                ' num_doc>0 excludes detail rows with a zero or negative document number, so Id
                ' values of 0 or below always give an empty Detalle.
                htable = SqlHelper.ExecuteDatatable(strSQLString, CONFIG.SystemConnectionString)
                eTablaDet = New List(Of CLS_TablaDETInfo)
                If Not htable Is Nothing AndAlso htable.Rows.Count > 0 Then
                    For Each hrow As DataRow In htable.Rows

                        eDetail = New CLS_TablaDETInfo
                        ' Null amounts load as 0, so a stored null and a stored zero look the same
                        ' after reading.
                        eDetail.LimInferior = IIf(IsDBNull(hrow("num88")), 0, hrow("num88"))
                        eDetail.LimSuperior = IIf(IsDBNull(hrow("num89")), 0, hrow("num89"))
                        eDetail.CuotaFija = IIf(IsDBNull(hrow("num90")), 0, hrow("num90"))
                        eDetail.Porc_Exced = IIf(IsDBNull(hrow("num91")), 0, hrow("num91"))
                        eTabla.Detalle.Add(eDetail)

                    Next

                End If

                Return eTabla

            Catch ex As Exception
                Dim strError As String = String.Format("CLS_TablaDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

#End Region

#Region " Metodo Insert "

        ''' <summary>
        ''' A Nothing argument raises an exception inside the Try, and the Catch wraps it again with
        ''' this method's prefix.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_TablaInfo) As Integer

            Try
                If Not EntityObject Is Nothing Then

                    Dim eTabla As CLS_TablaInfo = EntityObject
                    Dim eFields As List(Of CLS_FieldValues)
                    Dim dFieldValues As List(Of CLS_FieldValues)
                    Dim eFieldValues As List(Of List(Of CLS_FieldValues))

                    'creo los valores de los campos para la tabla
                    eFields = New List(Of CLS_FieldValues)             'campos del encabezado
                    With eTabla
                        ' The key is the only header field written; its column name must match the
                        ' one GetEntityObject reads back.
                        eFields.Add(New CLS_FieldValues("cve136", .ClaveTabla, ModEnums.FieldType.Numerico))
                    End With

                    'Creo los valores de los campos para la tabla
                    eFieldValues = New List(Of List(Of CLS_FieldValues))
                    ' Each detail item produces four fields in a fixed order, and one inner list
                    ' is added per item. With no items, only the header reaches InsertinBook.
                    For Each det In EntityObject.Detalle
                        dFieldValues = New List(Of CLS_FieldValues)
                        With det
                            dFieldValues.Add(New CLS_FieldValues("num88", .LimInferior, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num89", .LimSuperior, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num90", .CuotaFija, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num91", .Porc_Exced, ModEnums.FieldType.Moneda))
                        End With
                        eFieldValues.Add(dFieldValues)
                    Next

                    'Llamada del metodo de insercion del libro eBook.
                    Return Functions.InsertinBook(BookName, eFields, eFieldValues, CONFIG.SystemConnectionString)

                Else
                    Throw New Exception("No recibí un parámetro valido para Tabla.")
                End If

            Catch ex As Exception
                Dim strError As String = String.Format("CLS_TablaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(strError)
                ' The new exception carries only the message text, not the original exception.
                Throw New Exception(strError)
            End Try

        End Function

#End Region

#Region " Metodo Update "

        ''' <summary>
        ''' Builds the same lists as Insert, and UpdateinBook gets eTabla.Id to locate the record.
        ''' The result it returns is passed back unchanged.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_TablaInfo) As Integer

            Try
                If Not EntityObject Is Nothing Then

                    Dim eTabla As CLS_TablaInfo = EntityObject
                    Dim eFields As List(Of CLS_FieldValues)
                    Dim dFieldValues As List(Of CLS_FieldValues)
                    Dim eFieldValues As List(Of List(Of CLS_FieldValues))

                    'creo los valores de los campos para la tabla
                    eFields = New List(Of CLS_FieldValues)             'campos del encabezado
                    With eTabla
                        eFields.Add(New CLS_FieldValues("cve136", .ClaveTabla, ModEnums.FieldType.Numerico))
                    End With

                    'creo los valores de los campos para la tabla
                    eFieldValues = New List(Of List(Of CLS_FieldValues))
                    For Each det In EntityObject.Detalle
                        dFieldValues = New List(Of CLS_FieldValues)
                        With det
                            dFieldValues.Add(New CLS_FieldValues("num88", .LimInferior, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num89", .LimSuperior, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num90", .CuotaFija, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num91", .Porc_Exced, ModEnums.FieldType.Moneda))
                        End With
                        eFieldValues.Add(dFieldValues)
                    Next

                    'Llamada del metodo de actualizacion del libro eBook.
                    Return Functions.UpdateinBook(BookName, eFields, eFieldValues, eTabla.Id, CONFIG.SystemConnectionString)

                Else
                    Throw New Exception("No recibí un parámetro valido para Tabla.")
                End If

            Catch ex As Exception
                Dim strError As String = String.Format("CLS_TablaDAL.Update: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

#End Region

    End Class

End Namespace
