' Maps one human-resources inventory record between a CLS_InventarioRHInfo object and the header
' table of the "Inventario de RH" book. GetEntityObject looks up the physical header table name
' from the book name, selects the row whose num_doc equals the requested Id, and copies its
' columns into the object. Insert and Update build the same ordered list of column, value and
' field-type entries and hand it to the book library's insert or update routine. All three use the
' global system connection string, and each one writes any failure to the console before
' rethrowing it with the method name as a prefix.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.EVRERA


Namespace DataLayer
    Public Class CLS_InventarioRHDAL
#Region "Declaraciones"
        ''' <summary>
        ''' BookName is the key passed to every book routine. GetEntityObject resolves the real
        ''' header table name from it at run time and does not read the HeaderTableName constant.
        ''' </summary>
        Public Const BookName As String = "Inventario de RH"
        Public Const SubSetName As String = "SubSet-Inventario de RH"
        Public Const HeaderTableName As String = "dbENC158"
        Public Const DetailTableName As String = "dbDET158"

#End Region

#Region "Metodos Generador"
        Public Function GetEntityObject(Id As Integer) As CLS_InventarioRHInfo
            Try
                Dim HTName As String = Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.EVRERA.GLOBAL.CONFIG.SystemConnectionString)
                ' Id is an Integer, so it is formatted straight into the statement: Id 15 gives
                ' "Select * from <resolved table> where num_doc = 15".
                Dim Res As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HTName, Id), Global.LORVAVEX.EVRERA.GLOBAL.CONFIG.SystemConnectionString)

                Dim _InventarioRHInfo As Global.GarreVel.EntityObjects.CLS_InventarioRHInfo = New CLS_InventarioRHInfo
                ' When no row matches, a new object with its default property values is returned
                ' instead of Nothing.
                If Res IsNot Nothing AndAlso Res.Rows.Count > 0 Then
                    ' Only the first row is read. A DBNull text column becomes "" and a DBNull
                    ' numeric column becomes 0, so a stored null cannot be told apart from an
                    ' empty or zero value.
                    _InventarioRHInfo.Id = IIf(IsDBNull(Res.Rows(0)("Num_Doc")), "", Res.Rows(0)("Num_Doc"))
                    _InventarioRHInfo.ClaveDeTrabajador = IIf(IsDBNull(Res.Rows(0)("cve200")), "", Res.Rows(0)("cve200"))
                    _InventarioRHInfo.Paterno = IIf(IsDBNull(Res.Rows(0)("txt372")), "", Res.Rows(0)("txt372"))
                    _InventarioRHInfo.Materno = IIf(IsDBNull(Res.Rows(0)("txt373")), "", Res.Rows(0)("txt373"))
                    _InventarioRHInfo.Nombre = IIf(IsDBNull(Res.Rows(0)("txt374")), "", Res.Rows(0)("txt374"))
                    _InventarioRHInfo.Generales = IIf(IsDBNull(Res.Rows(0)("num184")), 0, Res.Rows(0)("num184"))
                    _InventarioRHInfo.Familiares = IIf(IsDBNull(Res.Rows(0)("num185")), 0, Res.Rows(0)("num185"))
                    _InventarioRHInfo.Escolaridad = IIf(IsDBNull(Res.Rows(0)("num183")), 0, Res.Rows(0)("num183"))
                    _InventarioRHInfo.Idiomas = IIf(IsDBNull(Res.Rows(0)("num181")), 0, Res.Rows(0)("num181"))
                    _InventarioRHInfo.Conocimientos = IIf(IsDBNull(Res.Rows(0)("num182")), 0, Res.Rows(0)("num182"))

                End If
                Return _InventarioRHInfo
            Catch ex As Exception
                ' The new exception carries only the original message text, prefixed with the
                ' class and method name.
                Dim strErr As String = String.Format("CLS_InventarioRHDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(strErr)
                Throw New Exception(strErr)
            End Try
        End Function

        ''' <summary>
        ''' Creates a new book record from the entity and returns the number produced by
        ''' InsertinBook. Id is not sent, since the book assigns the document number.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_InventarioRHInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim lstFV As New List(Of Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With EntityObject
                        ' The column codes and field types here must match those in Update and the
                        ' columns read in GetEntityObject. A field added to the entity has to be
                        ' added in all three places. cve200 is tagged as an auto-suggest search
                        ' field, names as text, and the five numeric scores as currency.
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve200", .ClaveDeTrabajador, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftAutoSuggestSearch))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt372", .Paterno, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftText))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt373", .Materno, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftText))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt374", .Nombre, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftText))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num184", .Generales, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num185", .Familiares, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num183", .Escolaridad, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num181", .Idiomas, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num182", .Conocimientos, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))

                    End With
                    ' The book routine receives the book name, not a table name, and resolves the
                    ' storage itself. The Nothing argument is passed the same way in Update.
                    Dim innum_doc As Integer = Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(
                                    BookName,
                                    lstFV, Nothing, Global.LORVAVEX.EVRERA.GLOBAL.CONFIG.SystemConnectionString)
                    Return innum_doc
                Else
                    ' This exception is caught by the method's own Catch and rethrown, so a
                    ' Nothing argument surfaces as "CLS_InventarioRHDAL.Insert: No recibí el
                    ' parámetro de InventarioRH."
                    Throw New Exception("No recibí el parámetro de InventarioRH.")
                End If
            Catch ex As Exception
                Dim strErr As String = String.Format("CLS_InventarioRHDAL.Insert: {0}", ex.Message)
                Console.WriteLine(strErr)
                Throw New Exception(strErr)
            End Try
        End Function

        ''' <summary>
        ''' Overwrites the book record whose document number is EntityObject.Id and returns that
        ''' same Id. The record is identified only by the separate Id argument to UpdateinBook, not
        ''' by an entry in the field list.
        ''' </summary>
        Public Function Update(EntityObject As CLS_InventarioRHInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim lstFV As New List(Of Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With EntityObject
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve200", .ClaveDeTrabajador, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftAutoSuggestSearch))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt372", .Paterno, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftText))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt373", .Materno, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftText))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt374", .Nombre, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftText))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num184", .Generales, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num185", .Familiares, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num183", .Escolaridad, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num181", .Idiomas, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num182", .Conocimientos, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))

                    End With
                    Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(
                                    BookName,
                                    lstFV, Nothing, EntityObject.Id, Global.LORVAVEX.EVRERA.GLOBAL.CONFIG.SystemConnectionString)
                    ' The return value is the caller's own Id, not a value reported by
                    ' UpdateinBook.
                    Return EntityObject.Id
                Else
                    Throw New Exception("No recibí el parámetro de InventarioRH.")
                End If
            Catch ex As Exception
                Dim strErr As String = String.Format("CLS_InventarioRHDAL.Insert: {0}", ex.Message)
                Console.WriteLine(strErr)
                Throw New Exception(strErr)
            End Try
        End Function

#End Region

    End Class

End Namespace
