' Reads and writes the "Hist Trab Vacaciones" book, which holds one header record per document and
' no detail rows. GetEntityObject copies the columns of one header row into a
' CLS_HistTrabVacacionesInfo. Insert and Update turn the same seven properties back into
' column/value/type entries and pass them, with Nothing for details, to InsertinBook and
' UpdateinBook. Each method prints its errors to the console and rethrows them with the class and
' method name as a prefix.
Imports System.Data
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
    Public Class CLS_HistTrabVacacionesDAL

#Region "Atributos de Libro Hist Trab Vacaciones"
        ''' <summary>
        ''' The methods identify the book through BookName, and the header table name is resolved
        ''' from it at run time.
        ''' </summary>
        Public Const BookName As String = "Hist Trab Vacaciones"
        Public Const SubSetName As String = "SubSet-Hist Trab Vacaciones"
        Public Const HeaderTableName As String = "dbENC124"
        Public Const DetailTableName As String = "dbDET124"
#End Region

#Region "Funciones y Procedimientos Públicos"

        ''' <summary>
        ''' No detail table is queried for this book. When num_doc matches nothing, an object with
        ''' default property values is returned rather than Nothing.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_HistTrabVacacionesInfo
            Try
                Dim HeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' For Id = 7 the query is "Select * from <header table> where num_doc = 7". Only
                ' the first returned row is used.
                Dim sSql As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSql, CONFIG.SystemConnectionString)
                Dim Doc2 As New CLS_HistTrabVacacionesInfo
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then


                        ' Every column, including the date and numeric ones, falls back to an
                        ' empty string when it is DBNull. The value is converted to the property's
                        ' type on assignment.
                        Doc2.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                        Doc2.ClavedeTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve179")), "", dt.Rows(0).Item("cve179"))
                        Doc2.FechaInicial = IIf(IsDBNull(dt.Rows(0).Item("fha301")), "", dt.Rows(0).Item("fha301"))
                        Doc2.Duracion = IIf(IsDBNull(dt.Rows(0).Item("num131")), "", dt.Rows(0).Item("num131"))
                        Doc2.Prima = IIf(IsDBNull(dt.Rows(0).Item("num132")), "", dt.Rows(0).Item("num132"))
                        Doc2.D1 = IIf(IsDBNull(dt.Rows(0).Item("txt302")), "", dt.Rows(0).Item("txt302"))
                        Doc2.D2 = IIf(IsDBNull(dt.Rows(0).Item("txt303")), "", dt.Rows(0).Item("txt303"))
                        Doc2.VacAlantadas = IIf(IsDBNull(dt.Rows(0).Item("txt304")), "", dt.Rows(0).Item("txt304"))

                    End If
                End If

                Return Doc2

            Catch ex As Exception
                ' A failed query or conversion is printed and rethrown as a new Exception prefixed
                ' with "CLS_HistTrabVacacionesDAL.GetEntityObject: ".
                Dim mensaje As String = String.Format("CLS_HistTrabVacacionesDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Sends seven header fields and Nothing for the detail set, and returns the Integer result
        ''' of InsertinBook. A Nothing argument throws inside the Try and reaches the caller as
        ''' "CLS_HistTrabVacacionesDAL.Insert: No recibí el parámetro de Hist. Trab. Vacaciones.".
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_HistTrabVacacionesInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim fvHeader As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' Each entry pairs a column read by GetEntityObject with its property
                            ' and field type. cve179 is text, fha301 is a date, num131 and num132
                            ' are integers, and txt302 to txt304 are strings.
                            fvHeader.Add(New CLS_FieldValues("cve179", .ClavedeTrabajador, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextFieldType))
                            fvHeader.Add(New CLS_FieldValues("fha301", .FechaInicial, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateFieldType))
                            fvHeader.Add(New CLS_FieldValues("num131", .Duracion, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.IntFieldType))
                            fvHeader.Add(New CLS_FieldValues("num132", .Prima, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.IntFieldType))
                            fvHeader.Add(New CLS_FieldValues("txt302", .D1, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringFieldType))
                            fvHeader.Add(New CLS_FieldValues("txt303", .D2, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringFieldType))
                            fvHeader.Add(New CLS_FieldValues("txt304", .VacAlantadas, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringFieldType))
                        End With
                        Return InsertinBook(BookName, fvHeader, Nothing, CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de Hist. Trab. Vacaciones.")
                End If
            Catch ex As Exception
                Dim mensaje As String = String.Format("CLS_HistTrabVacacionesDAL.Insert: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Uses the same field list as Insert, with the entity's Id passed to UpdateinBook as the
        ''' number of the document to change.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_HistTrabVacacionesInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim fvHeader As New List(Of CLS_FieldValues)
                        With EntityObject
                            fvHeader.Add(New CLS_FieldValues("cve179", .ClavedeTrabajador, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextFieldType))
                            fvHeader.Add(New CLS_FieldValues("fha301", .FechaInicial, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateFieldType))
                            fvHeader.Add(New CLS_FieldValues("num131", .Duracion, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.IntFieldType))
                            fvHeader.Add(New CLS_FieldValues("num132", .Prima, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.IntFieldType))
                            fvHeader.Add(New CLS_FieldValues("txt302", .D1, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringFieldType))
                            fvHeader.Add(New CLS_FieldValues("txt303", .D2, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringFieldType))
                            fvHeader.Add(New CLS_FieldValues("txt304", .VacAlantadas, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.StringFieldType))

                        End With
                        Return UpdateinBook(BookName, fvHeader, Nothing, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de Hist. Trab. Vacaciones.")
                End If
            Catch ex As Exception
                ' This handler also catches the null-argument exception above, so that message
                ' gains the Update prefix.
                Dim mensaje As String = String.Format("CLS_HistTrabVacacionesDAL.Update: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

#End Region

    End Class
End Namespace
