' Reads and writes records of the "historial de minimos" book, which uses only a header row per
' document: a date and four numeric values. GetEntityObject loads that row by num_doc from the
' table name that Functions looks up from the book name. Insert and Update turn the same five
' columns, plus Num_Doc, into a field list for Functions.InsertInBook or Functions.UpdateInBook
' and pass Nothing for detail rows. Failures are logged to the console and rethrown with the class
' and method name as a prefix.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Business
Imports LORVAVEX.PROCNASA.GLOBAL


Namespace DataLayer
Public Class CLS_HistorialMinimosDAL

    Public Const BookName As String = "historial de minimos"
    ''' <summary>
    ''' Evaluates to "SubSet-historial de minimos".
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" & BookName
    Public Const HeaderTableName As String = "dbENC11"
    Public Const DetailTableName As String = "dbDET11"

    ''' <summary>
    ''' Id is set from the Num_Doc argument, not from the row, and only when a row is found; with no
    ''' row, the returned entity keeps its default values. Null columns are replaced by an empty
    ''' string.
    ''' </summary>
    Public Function GetEntityObject(ByVal Num_Doc As Integer) As EntityObjects.CLS_HistorialMinimosInfo
        Try
            Dim HeaderTName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim query As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTName, Num_Doc)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString)
            Dim obj As New EntityObjects.CLS_HistorialMinimosInfo
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                obj.Id = Num_Doc
                obj.Fecha = IIf(IsDBNull(dt.Rows(0).Item("fha17")) = True, "", dt.Rows(0).Item("fha17"))
                obj.ZonaA = IIf(IsDBNull(dt.Rows(0).Item("num17")) = True, "", dt.Rows(0).Item("num17"))
                obj.ZonaB = IIf(IsDBNull(dt.Rows(0).Item("num18")) = True, "", dt.Rows(0).Item("num18"))
                obj.ZonaC = IIf(IsDBNull(dt.Rows(0).Item("num19")) = True, "", dt.Rows(0).Item("num19"))
                obj.Tope = IIf(IsDBNull(dt.Rows(0).Item("num20")) = True, "", dt.Rows(0).Item("num20"))
            End If
            Return obj
        Catch ex As Exception
            Dim msg = String.Format("CLS_HistorialMinimosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_HistorialMinimosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim oFieldValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Num_Doc is sent as an ordinary field, typed as a string, together with
                        ' the date and four float columns.
                        oFieldValues.Add(New CLS_FieldValues("Num_Doc", .Id, ModEnums.FieldType.StringType))
                        oFieldValues.Add(New CLS_FieldValues("fha17", .Fecha, ModEnums.FieldType.DateType))
                        oFieldValues.Add(New CLS_FieldValues("num17", .ZonaA, ModEnums.FieldType.FloatType))
                        oFieldValues.Add(New CLS_FieldValues("num18", .ZonaB, ModEnums.FieldType.FloatType))
                        oFieldValues.Add(New CLS_FieldValues("num19", .ZonaC, ModEnums.FieldType.FloatType))
                        oFieldValues.Add(New CLS_FieldValues("num20", .Tope, ModEnums.FieldType.FloatType))
                    End With
                    ' Nothing is passed in place of detail rows, and the result of InsertInBook is
                    ' returned unchanged.
                    Return Functions.InsertInBook(BookName, oFieldValues, Nothing, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de Historial De Minimos.")
            End If
        Catch ex As Exception
            Dim msg = String.Format("CLS_HistorialMinimosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same field list as Insert, so .Id appears both as the Num_Doc field and as the
    ''' record key given to UpdateInBook.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_HistorialMinimosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim oFieldValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        oFieldValues.Add(New CLS_FieldValues("Num_Doc", .Id, ModEnums.FieldType.StringType))
                        oFieldValues.Add(New CLS_FieldValues("fha17", .Fecha, ModEnums.FieldType.DateType))
                        oFieldValues.Add(New CLS_FieldValues("num17", .ZonaA, ModEnums.FieldType.FloatType))
                        oFieldValues.Add(New CLS_FieldValues("num18", .ZonaB, ModEnums.FieldType.FloatType))
                        oFieldValues.Add(New CLS_FieldValues("num19", .ZonaC, ModEnums.FieldType.FloatType))
                        oFieldValues.Add(New CLS_FieldValues("num20", .Tope, ModEnums.FieldType.FloatType))
                    End With
                    Return Functions.UpdateInBook(BookName, oFieldValues, Nothing, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                ' Raised inside the Try, so the caller receives "CLS_HistorialMinimosDAL.Update:
                ' No recibí el parámetro de Historial De Minimos."
                Throw New Exception("No recibí el parámetro de Historial De Minimos.")
            End If
        Catch ex As Exception
            Dim msg = String.Format("CLS_HistorialMinimosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
