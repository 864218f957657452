' Loads and saves an evaluator record that has header fields only, through the same eBOOK book
' functions keyed by BookName. GetEntityObject reads the header row whose num_doc equals the id
' and copies its four data columns into the entity, leaving default values when no row matches.
' Insert and Update build one CLS_FieldValues list for those same four columns, pass Nothing as
' the detail list to InsertinBook or UpdateinBook, and return that function's integer result. Any
' failure, including a Nothing argument, is written to the console and rethrown as a new Exception
' prefixed with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.EVRERA
Imports System.Data.SqlClient
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

Public Class CLS_EvaluadoresDAL

#Region " Constantes de CLS_Evaluadores "

    Public Const BookName As String = "Evaluadores"
    Public Const SubSetName As String = "SubSet-Evaluadores"
    Public Const HeaderTableName As String = "dbENC118"
    Public Const DetailTableName As String = "dbDET118"

#End Region

#Region " Metodos de CLS_Evaluadores "

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_EvaluadoresInfo

        Try

            ' Only the header table name is looked up, because this method reads no detail rows.
            Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim sSQL As String
            ' Id is an Integer, so for Id 7 the query ends "where num_doc = 7".
            sSQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
            Dim Tabla As DataTable = DataAccess.SqlHelper.ExecuteDatatable(sSQL, [GLOBAL].CONFIG.SystemConnectionString)

            Dim EntityObject As New CLS_EvaluadoresInfo

            If Not (Tabla Is Nothing) Then
                ' If several rows share the num_doc, only Rows(0) is used; with no rows the entity
                ' keeps its defaults.
                If Tabla.Rows.Count > 0 Then
                    ' Each DBNull becomes "" before assignment; IIf evaluates both branches, so
                    ' each column lookup runs either way.
                    EntityObject.Id = IIf(IsDBNull(Tabla.Rows(0)("Num_Doc")), "", Tabla.Rows(0)("Num_Doc"))
                    EntityObject.Clave = IIf(IsDBNull(Tabla.Rows(0)("cve169")), "", Tabla.Rows(0)("cve169"))
                    EntityObject.Nombre = IIf(IsDBNull(Tabla.Rows(0)("txt260")), "", Tabla.Rows(0)("txt260"))
                    EntityObject.TipodeEvaluador = IIf(IsDBNull(Tabla.Rows(0)("txt261")), "", Tabla.Rows(0)("txt261"))
                    EntityObject.Nota = IIf(IsDBNull(Tabla.Rows(0)("txt262")), "", Tabla.Rows(0)("txt262"))

                End If
            End If
            Return EntityObject

        Catch ex As Exception
            Dim sMsg As String = String.Format("CLS_EvaluadoresDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function


    Public Function Insert(ByVal EntityObject As CLS_EvaluadoresInfo) As Integer

        Try

            If Not (EntityObject Is Nothing) Then
                ' Insertar el encabezado
                With EntityObject

                    Dim ListFV As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' These four columns and types are repeated in Update, so both methods and
                        ' the reads in GetEntityObject must change together.
                        ListFV.Add(New CLS_FieldValues("cve169", .Clave, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_ALFA))
                        ListFV.Add(New CLS_FieldValues("txt260", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                        ListFV.Add(New CLS_FieldValues("txt261", .TipodeEvaluador, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                        ListFV.Add(New CLS_FieldValues("txt262", .Nota, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                    End With

                    ' Nothing as the detail argument tells InsertinBook there are no detail rows
                    ' for this book.
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, ListFV, Nothing, [GLOBAL].CONFIG.SystemConnectionString)

                End With

            Else
                ' This exception is caught by the handler below and rethrown with the
                ' "CLS_EvaluadoresDAL.Insert: " prefix.
                Throw New Exception("No recibí el parámetro de Evaluadores.")
            End If

        Catch ex As Exception
            Dim sMsg As String = String.Format("CLS_EvaluadoresDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function

    Public Function Update(ByVal EntityObject As CLS_EvaluadoresInfo) As Integer

        Try
            If Not (EntityObject Is Nothing) Then
                With EntityObject
                    Dim ListFV As New List(Of CLS_FieldValues)
                    With EntityObject
                        ListFV.Add(New CLS_FieldValues("cve169", .Clave, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_ALFA))
                        ListFV.Add(New CLS_FieldValues("txt260", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                        ListFV.Add(New CLS_FieldValues("txt261", .TipodeEvaluador, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                        ListFV.Add(New CLS_FieldValues("txt262", .Nota, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                    End With

                    ' .Id, the Num_Doc read by GetEntityObject, picks the record to update; no
                    ' detail list is passed.
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, ListFV, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de Evaluadores.")
            End If

        Catch ex As Exception
            ' The message is written to the console and then rethrown as a plain Exception,
            ' without the caught exception attached.
            Dim sMsg As String = String.Format("CLS_EvaluadoresDAL.Update: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function

#End Region

End Class
End Namespace
