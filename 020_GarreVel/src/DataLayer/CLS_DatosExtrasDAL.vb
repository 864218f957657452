' Reads, inserts and updates one "Datos Extras" record by mapping the properties of
' CLS_DatosExtrasInfo to the header columns of the book named by BookName. GetEntityObject queries
' the header table, which it resolves at run time from the book name, and copies the first
' matching row into a new entity. Insert and Update go the other way: they turn each property into
' a column, text value and FieldType triple and hand the list to the shared book functions. All
' three methods use Config.SystemConnectionString and handle errors the same way: the message gets
' the class and method name in front, is written to the console and is thrown again as a new
' Exception. The column list in Insert and Update must stay in step with the reads in
' GetEntityObject, or a field would be written but never read back, or the reverse.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports Header = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues
Imports BookFunctions = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports FieldType = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType
Imports EO = GarreVel.EntityObjects
Imports SQL = LORVAVEX.PROCNASA.DataAccess.SqlHelper

Namespace DataLayer
    Public Class CLS_DatosExtrasDAL
        ''' <summary>
        ''' Book key passed to BookFunctions. It decides which header table GetEntityObject queries
        ''' and which book InsertinBook and UpdateinBook write to.
        ''' </summary>
        Public Const BookName As String = "Datos Extras"
        Public Const SubSetName As String = "SubSet-Datos Extras"

        Public Const HeaderTableName As String = "dbENC78"
        Public Const DetailTableName As String = "dbDET78"

        ''' <summary>
        ''' Returns a new entity even when no row matches the Id. In that case every property keeps
        ''' the value it had right after New, so a Nothing check cannot tell a missing record from
        ''' an empty one.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EO.CLS_DatosExtrasInfo
            Try
                ' The table name comes from the book definition at run time, not from the
                ' HeaderTableName constant, so the query follows whatever table the book maps to.
                Dim TbName As String = BookFunctions.GetHeaderTableName(BookName, Config.SystemConnectionString)
                ' Id is an Integer, so String.Format writes it as plain digits. For Id 42 the text
                ' ends in "where num_doc = 42".
                Dim SQLStr As String = String.Format("Select * from {0} where num_doc = {1}", TbName, Id)

                Dim DataT As DataTable = SQL.ExecuteDatatable(SQLStr, Config.SystemConnectionString)

                Dim ent As New EO.CLS_DatosExtrasInfo
                ' A Nothing table or zero rows skips all mapping. If several rows match, only
                ' Rows(0) is used.
                If DataT IsNot Nothing AndAlso DataT.Rows.Count > 0 Then
                    ent.Id = CInt(IIf(IsDBNull(DataT.Rows(0)("Num_Doc")), "", DataT.Rows(0)("Num_Doc")))
                    ' A null date column falls back to Date.MinValue, null text to an empty string
                    ' and a null number to 0, and the same pattern runs through the rest of this
                    ' block. IIf evaluates both branches before it chooses one, which does no harm
                    ' here because each branch is only a field read or a constant.
                    ent.TarjetaSalud = CDate(IIf(IsDBNull(DataT.Rows(0)("fha153")), Date.MinValue, DataT.Rows(0)("fha153")))
                    ent.Induccion = CStr(IIf(IsDBNull(DataT.Rows(0)("txt155")), "", DataT.Rows(0)("txt155")))
                    ent.Locker = CStr(IIf(IsDBNull(DataT.Rows(0)("txt156")), "", DataT.Rows(0)("txt156")))
                    ent.Referencia = CStr(IIf(IsDBNull(DataT.Rows(0)("txt157")), "", DataT.Rows(0)("txt157")))
                    ent.CalcularNomina = CStr(IIf(IsDBNull(DataT.Rows(0)("cve121")), "", DataT.Rows(0)("cve121")))
                    ent.VencimientoFM3 = CDate(IIf(IsDBNull(DataT.Rows(0)("fha535")), Date.MinValue, DataT.Rows(0)("fha535")))
                    ent.LlamarAccidente = CStr(IIf(IsDBNull(DataT.Rows(0)("txt536")), "", DataT.Rows(0)("txt536")))
                    ent.TelefonoAccidente = CStr(IIf(IsDBNull(DataT.Rows(0)("txt537")), "", DataT.Rows(0)("txt537")))
                    ent.txt538 = CStr(IIf(IsDBNull(DataT.Rows(0)("txt538")), "", DataT.Rows(0)("txt538")))
                    ent.txt588 = CStr(IIf(IsDBNull(DataT.Rows(0)("txt588")), "", DataT.Rows(0)("txt588")))
                    ent.txt590 = CStr(IIf(IsDBNull(DataT.Rows(0)("txt590")), "", DataT.Rows(0)("txt590")))
                    ent.txt592 = CStr(IIf(IsDBNull(DataT.Rows(0)("txt592")), "", DataT.Rows(0)("txt592")))
                    ent.txt594 = CStr(IIf(IsDBNull(DataT.Rows(0)("txt594")), "", DataT.Rows(0)("txt594")))
                    ent.txt596 = CStr(IIf(IsDBNull(DataT.Rows(0)("txt596")), "", DataT.Rows(0)("txt596")))
                    ' The num3xx columns are converted with CDbl, so any numeric column type the
                    ' table returns ends up as Double in the entity.
                    ent.num341 = CDbl(IIf(IsDBNull(DataT.Rows(0)("num341")), 0, DataT.Rows(0)("num341")))
                    ent.num342 = CDbl(IIf(IsDBNull(DataT.Rows(0)("num342")), 0, DataT.Rows(0)("num342")))
                    ent.num343 = CDbl(IIf(IsDBNull(DataT.Rows(0)("num343")), 0, DataT.Rows(0)("num343")))
                    ent.num344 = CDbl(IIf(IsDBNull(DataT.Rows(0)("num344")), 0, DataT.Rows(0)("num344")))
                    ent.fha598 = CDate(IIf(IsDBNull(DataT.Rows(0)("fha598")), Date.MinValue, DataT.Rows(0)("fha598")))
                    ent.num346 = CDbl(IIf(IsDBNull(DataT.Rows(0)("num346")), 0, DataT.Rows(0)("num346")))
                    ' OMITE_CALCULO and vig_tarjeta go through CInt rather than CDbl, so a
                    ' fractional stored value would be rounded to the nearest whole number by VB's
                    ' conversion rules.
                    ent.OmiteCalculo = CInt(IIf(IsDBNull(DataT.Rows(0)("OMITE_CALCULO")), 0, DataT.Rows(0)("OMITE_CALCULO")))
                    ent.VigTarjeta = CInt(IIf(IsDBNull(DataT.Rows(0)("vig_tarjeta")), 0, DataT.Rows(0)("vig_tarjeta")))
                    ent.CorreoElectronico = CStr(IIf(IsDBNull(DataT.Rows(0)("correo_electronico")), "", DataT.Rows(0)("correo_electronico")))
                End If

                Return ent

            Catch ex As Exception
                ' Any failure, including a bad conversion in the mapping above, lands here. Only
                ' the message of the original exception is carried over, not its type or stack
                ' trace.
                Dim msg As String = String.Format("CLS_DatosExtrasDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns the value InsertinBook produces, unchanged. The entity's Id is not put in the
        ''' field list, so it plays no part in the insert.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As EO.CLS_DatosExtrasInfo) As Integer
            Try

                ' A Nothing entity raises an exception that the Catch below wraps, so the caller
                ' sees "CLS_DatosExtrasDAL.Insert: No recibí el parámetro de DatosExtras." rather
                ' than a NullReferenceException.
                If EntityObject IsNot Nothing Then
                    With EntityObject


                        Dim lstHeader As New List(Of Header)

                        With EntityObject

                            ' Every value is passed as a String together with its FieldType. Dates
                            ' and numbers are turned into text with CStr, which follows the
                            ' current culture, so the FieldType tag travels with the text to
                            ' describe what it holds.
                            lstHeader.Add(New Header("fha153", CStr(.TarjetaSalud), FieldType.Date)) 'Fecha1
                            lstHeader.Add(New Header("txt155", .Induccion, FieldType.Text)) 'Texto2
                            lstHeader.Add(New Header("txt156", .Locker, FieldType.Text)) 'Texto3
                            lstHeader.Add(New Header("txt157", .Referencia, FieldType.Text))
                            ' cve121 is the only field tagged as Key. It carries CalcularNomina,
                            ' the same value GetEntityObject reads from that column.
                            lstHeader.Add(New Header("cve121", .CalcularNomina, FieldType.Key))
                            lstHeader.Add(New Header("fha535", CStr(.VencimientoFM3), FieldType.Date))
                            lstHeader.Add(New Header("txt536", .LlamarAccidente, FieldType.Text))
                            lstHeader.Add(New Header("txt537", .TelefonoAccidente, FieldType.Text))
                            lstHeader.Add(New Header("txt538", .txt538, FieldType.Text))
                            lstHeader.Add(New Header("txt588", .txt588, FieldType.Text))
                            lstHeader.Add(New Header("txt590", .txt590, FieldType.Text))
                            lstHeader.Add(New Header("txt592", .txt592, FieldType.Text))
                            lstHeader.Add(New Header("txt594", .txt594, FieldType.Text))
                            lstHeader.Add(New Header("txt596", .txt596, FieldType.Text))
                            lstHeader.Add(New Header("num341", CStr(.num341), FieldType.Number))
                            lstHeader.Add(New Header("num342", CStr(.num342), FieldType.Number))
                            lstHeader.Add(New Header("num343", CStr(.num343), FieldType.Number))
                            lstHeader.Add(New Header("num344", CStr(.num344), FieldType.Number))
                            lstHeader.Add(New Header("fha598", CStr(.fha598), FieldType.Date))
                            lstHeader.Add(New Header("num346", CStr(.num346), FieldType.Number))
                            ' OmiteCalculo and VigTarjeta are Integers on the read side but are
                            ' sent with FieldType.Number, like the Double fields num341 to num346.
                            lstHeader.Add(New Header("OMITE_CALCULO", CStr(.OmiteCalculo), FieldType.Number))
                            lstHeader.Add(New Header("vig_tarjeta", CStr(.VigTarjeta), FieldType.Number))
                            lstHeader.Add(New Header("correo_electronico", .CorreoElectronico, FieldType.Text))
                        End With
                        ' Nothing is passed for the detail list, so only header fields are
                        ' supplied for the new record.
                        Dim i As Integer = BookFunctions.InsertinBook(BookName, lstHeader, Nothing, Config.SystemConnectionString)

                        Return i
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de DatosExtras.")
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_DatosExtrasDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds the same field list as Insert and sends it through UpdateinBook for the record Id.
        ''' </summary>
        Public Function Update(ByVal EntityObject As EO.CLS_DatosExtrasInfo) As Integer
            Try

                If EntityObject IsNot Nothing Then
                    With EntityObject


                        Dim lstHeader As New List(Of Header)

                        With EntityObject

                            ' This list must match Insert column for column. A column added to
                            ' only one of the two methods would be saved on create but not on
                            ' edit, or the reverse.
                            lstHeader.Add(New Header("fha153", CStr(.TarjetaSalud), FieldType.Date)) 'Fecha1
                            lstHeader.Add(New Header("txt155", .Induccion, FieldType.Text)) 'Texto2
                            lstHeader.Add(New Header("txt156", .Locker, FieldType.Text)) 'Texto3
                            lstHeader.Add(New Header("txt157", .Referencia, FieldType.Text))
                            lstHeader.Add(New Header("cve121", .CalcularNomina, FieldType.Key))
                            lstHeader.Add(New Header("fha535", CStr(.VencimientoFM3), FieldType.Date))
                            lstHeader.Add(New Header("txt536", .LlamarAccidente, FieldType.Text))
                            lstHeader.Add(New Header("txt537", .TelefonoAccidente, FieldType.Text))
                            lstHeader.Add(New Header("txt538", .txt538, FieldType.Text))
                            lstHeader.Add(New Header("txt588", .txt588, FieldType.Text))
                            lstHeader.Add(New Header("txt590", .txt590, FieldType.Text))
                            lstHeader.Add(New Header("txt592", .txt592, FieldType.Text))
                            lstHeader.Add(New Header("txt594", .txt594, FieldType.Text))
                            lstHeader.Add(New Header("txt596", .txt596, FieldType.Text))
                            lstHeader.Add(New Header("num341", CStr(.num341), FieldType.Number))
                            lstHeader.Add(New Header("num342", CStr(.num342), FieldType.Number))
                            lstHeader.Add(New Header("num343", CStr(.num343), FieldType.Number))
                            lstHeader.Add(New Header("num344", CStr(.num344), FieldType.Number))
                            lstHeader.Add(New Header("fha598", CStr(.fha598), FieldType.Date))
                            lstHeader.Add(New Header("num346", CStr(.num346), FieldType.Number))
                            lstHeader.Add(New Header("OMITE_CALCULO", CStr(.OmiteCalculo), FieldType.Number))
                            lstHeader.Add(New Header("vig_tarjeta", CStr(.VigTarjeta), FieldType.Number))
                            lstHeader.Add(New Header("correo_electronico", .CorreoElectronico, FieldType.Text))
                        End With


                        ' Id is the same value GetEntityObject reads from Num_Doc, so an entity
                        ' loaded there can be edited and passed back here to select the record to
                        ' change. As in Insert, no detail fields are sent.
                        Dim i As Integer = BookFunctions.UpdateinBook(BookName, lstHeader, Nothing, .Id, Config.SystemConnectionString)

                        Return i
                    End With
                Else
                    ' As in Insert, a Nothing entity is rejected before any call to the book
                    ' functions, and the Catch below adds its prefix to this message.
                    Throw New Exception("No recibí el parámetro de DatosExtras.")
                End If

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_DatosExtrasDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function


    End Class


End Namespace
