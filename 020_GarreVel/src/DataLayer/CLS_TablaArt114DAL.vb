' Reads, inserts and updates a record of the book named by BookName. A record is one header row
' (description, key, subsidy) plus any number of detail rows, each with lower limit, upper limit,
' fixed fee and excess percentage. GetEntityObject queries the header and detail tables by
' document number and maps the columns into CLS_TablaArt114Info and its Detalle list. Insert and
' Update go the other way: they flatten the object into header field values and one field list per
' detail row, then pass both to InsertinBook or UpdateinBook.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    Public Class CLS_TablaArt114DAL

#Region " Campos constantes "

        ''' <summary>
        ''' BookName is the key every method passes to Functions, both to look up the physical
        ''' tables and to insert or update, so changing it moves all three methods to another book.
        ''' </summary>
        Public Const BookName As String = "Tabla Art. 114"
        Public Const SubSetName As String = "SubSet-Tabla Art. 114"
        Public Const HeaderTableName As String = "dbENC64"
        Public Const DetailTableName As String = "dbDET64"

#End Region

#Region " Metodo GetEntityObject "

        ''' <summary>
        ''' A new object is returned even when no header row matches Id; its fields keep whatever
        ''' defaults CLS_TablaArt114Info sets, so a missing record cannot be detected by a Nothing
        ''' result.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_TablaArt114Info

            Try
                Dim strSQLString As String
                Dim htable As DataTable
                Dim eTablaArt114 As CLS_TablaArt114Info
                Dim eDetail As CLS_TablaArt114DETInfo
                Dim eTablaArt114Detalle As List(Of CLS_TablaArt114DETInfo)

                ' Both table names are resolved at run time from BookName through the system
                ' connection, so the queries follow whatever tables the book is mapped to.
                Dim _Header As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim _Detail As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                'Lleno el objeto con los datos del encabezado.
                strSQLString = String.Format("Select * from {0} where num_doc = {1}", _Header, Id)
                ' Id is formatted straight into the SQL text; for Id = 7 the filter reads num_doc
                ' = 7. Only the first returned header row is read.
                htable = SqlHelper.ExecuteDatatable(strSQLString, CONFIG.SystemConnectionString)

                eTablaArt114 = New CLS_TablaArt114Info
                If Not htable Is Nothing AndAlso htable.Rows.Count > 0 Then

                    ' IIf evaluates both branches before choosing, so the row value is always
                    ' read; DBNull becomes an empty string for text columns and 0 for numeric
                    ' ones.
                    eTablaArt114.Id = IIf(IsDBNull(htable.Rows(0)("Num_Doc")), "", htable.Rows(0)("Num_Doc"))
                    eTablaArt114.Descripcion = IIf(IsDBNull(htable.Rows(0)("txt68")), "", htable.Rows(0)("txt68"))
                    eTablaArt114.Clave = IIf(IsDBNull(htable.Rows(0)("cve75")), "", htable.Rows(0)("cve75"))
                    eTablaArt114.Subsidio = IIf(IsDBNull(htable.Rows(0)("num51")), 0, htable.Rows(0)("num51"))

                End If

                'Lleno el objeto con los datos del Detalle.
                strSQLString = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", _Detail, Id)
                ' Because of num_doc>0, an Id of 0 or below matches no detail row and Detalle
                ' stays empty even if such rows exist.
                htable = SqlHelper.ExecuteDatatable(strSQLString, CONFIG.SystemConnectionString)
                eTablaArt114Detalle = New List(Of CLS_TablaArt114DETInfo)
                If Not htable Is Nothing AndAlso htable.Rows.Count > 0 Then
                    ' Rows are appended in the order the query returns them, since no ordering is
                    ' requested.
                    For Each hrow As DataRow In htable.Rows

                        eDetail = New CLS_TablaArt114DETInfo
                        eDetail.LimInferior = IIf(IsDBNull(hrow("num137")), 0, hrow("num137"))
                        eDetail.LimSuperior = IIf(IsDBNull(hrow("num138")), 0, hrow("num138"))
                        eDetail.CuotaFija = IIf(IsDBNull(hrow("num139")), 0, hrow("num139"))
                        eDetail.PorcExedente = IIf(IsDBNull(hrow("num140")), 0, hrow("num140"))
                        eTablaArt114.Detalle.Add(eDetail)

                    Next

                End If

                Return eTablaArt114

            Catch ex As Exception
                Dim strError As String = String.Format("CLS_TablaArt114DAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

#End Region

#Region " Metodo Insert "

        ''' <summary>
        ''' Returns whatever InsertinBook returns. A Nothing argument raises an exception that the
        ''' Catch below wraps again, so its message arrives prefixed with the method name.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_TablaArt114Info) As Integer

            Try
                If Not EntityObject Is Nothing Then

                    Dim eTablaArt114 As CLS_TablaArt114Info = EntityObject
                    Dim eFields As List(Of CLS_FieldValues)
                    Dim dFieldValues As List(Of CLS_FieldValues)
                    Dim eFieldValues As List(Of List(Of CLS_FieldValues))

                    'creo los valores de los campos para la tabla
                    eFields = New List(Of CLS_FieldValues)             'campos del encabezado
                    With EntityObject
                        eFields.Add(New CLS_FieldValues("txt68", .Descripcion, ModEnums.FieldType.Alfanumerico))
                        ' Column names here must match those GetEntityObject reads, or a saved
                        ' record will not load back into the same properties.
                        eFields.Add(New CLS_FieldValues("cve75", .Clave, ModEnums.FieldType.Numerico))
                        eFields.Add(New CLS_FieldValues("num51", .Subsidio, ModEnums.FieldType.Moneda))
                    End With

                    eFieldValues = New List(Of List(Of CLS_FieldValues))
                    ' Each detail item becomes one inner list with the same four columns in the
                    ' same order; an empty Detalle sends an empty outer list.
                    For Each det In EntityObject.Detalle
                        dFieldValues = New List(Of CLS_FieldValues)
                        With det
                            dFieldValues.Add(New CLS_FieldValues("num137", .LimInferior, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num138", .LimSuperior, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num139", .CuotaFija, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num140", .PorcExedente, ModEnums.FieldType.Moneda))
                        End With
                        eFieldValues.Add(dFieldValues)
                    Next

                    Return Functions.InsertinBook(BookName, eFields, eFieldValues, CONFIG.SystemConnectionString)

                Else
                    Throw New Exception("No recibí un parámetro valido para TablaArt114.")
                End If

            Catch ex As Exception
                ' Only the message survives; the original exception's type and stack trace are not
                ' attached to the new one.
                Dim strError As String = String.Format("CLS_TablaArt114DAL.Insert: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

#End Region

#Region " Metodo Update "

        ''' <summary>
        ''' Uses the same mapping as Insert, but UpdateinBook also receives the object's Id, which
        ''' selects the record to change.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_TablaArt114Info) As Integer

            Try
                If Not EntityObject Is Nothing Then

                    Dim eTablaArt114 As CLS_TablaArt114Info = EntityObject
                    Dim eFields As List(Of CLS_FieldValues)
                    Dim dFieldValues As List(Of CLS_FieldValues)
                    Dim eFieldValues As List(Of List(Of CLS_FieldValues))

                    'creo los valores de los campos para la tabla
                    eFields = New List(Of CLS_FieldValues)             'campos del encabezado
                    With eTablaArt114
                        eFields.Add(New CLS_FieldValues("txt68", .Descripcion, ModEnums.FieldType.Alfanumerico))
                        eFields.Add(New CLS_FieldValues("cve75", .Clave, ModEnums.FieldType.Numerico))
                        eFields.Add(New CLS_FieldValues("num51", .Subsidio, ModEnums.FieldType.Moneda))
                    End With

                    eFieldValues = New List(Of List(Of CLS_FieldValues))
                    For Each det In EntityObject.Detalle
                        dFieldValues = New List(Of CLS_FieldValues)
                        With det
                            dFieldValues.Add(New CLS_FieldValues("num137", .LimInferior, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num138", .LimSuperior, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num139", .CuotaFija, ModEnums.FieldType.Moneda))
                            dFieldValues.Add(New CLS_FieldValues("num140", .PorcExedente, ModEnums.FieldType.Moneda))
                        End With
                        eFieldValues.Add(dFieldValues)
                    Next


                    'Llamada del metodo de actualizacion del libro eBook.
                    Return Functions.UpdateinBook(BookName, eFields, eFieldValues, eTablaArt114.Id, CONFIG.SystemConnectionString)

                Else
                    Throw New Exception("No recibí un parámetro valido para TablaArt114.")
                End If

            Catch ex As Exception
                Dim strError As String = String.Format("CLS_TablaArt114DAL.Update: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

#End Region

    End Class

End Namespace
