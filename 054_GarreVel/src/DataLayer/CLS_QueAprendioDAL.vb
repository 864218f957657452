' Reads and writes one record of the "que aprendio" book: a header row with one observations
' column and any number of detail rows, each holding a catalog key and a memo text.
' GetEntityObject looks up the real header and detail table names, queries both by document number
' and builds one CLS_QueAprendioInfo from them. Insert and Update turn that same object back into
' a header field list plus one field list per detail row, and pass them to the eBook helper
' functions. Each method catches any exception, writes a prefixed message to the console and
' throws a new Exception with that text.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.DataAccess.ConstantesBD
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects


Namespace DataLayer

    Public Class CLS_QueAprendioDAL

        ''' <summary>
        ''' Every eBook helper call in this class receives BookName, both to look up table names and
        ''' to insert or update.
        ''' </summary>
        Public Const BookName As String = "que aprendio"
        Public Const SubSetName As String = "SubSet-que aprendio"
        Public Const HeaderTableName As String = "dbENC32"
        Public Const DetailTableName As String = "dbDET32"

#Region "Metodos Generador"

        ''' <summary>
        ''' Returns a new object even when no header row matches Id; then Id and Observaciones keep
        ''' their defaults and only detail rows, if any, are filled.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_QueAprendioInfo

            Try
                Dim strSQL As String
                Dim DT As DataTable
                Dim HeaderInfo As CLS_QueAprendioInfo
                Dim DetalleInfo As CLS_QueAprendioDETInfo

                ' These locals shadow the class constants of the same names, so the queries below
                ' use the names returned by the lookups, not dbENC32 and dbDET32.
                Dim HeaderTableName As String
                Dim DetailTableName As String

                HeaderTableName = eBook.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                DetailTableName = eBook.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                strSQL = "Select * from " & HeaderTableName & " where num_doc = " & Id
                DT = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

                HeaderInfo = New CLS_QueAprendioInfo
                If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                    HeaderInfo.Id = IIf(IsDBNull(DT.Rows(0)("Num_Doc")), "", DT.Rows(0)("Num_Doc"))
                    HeaderInfo.Observaciones = IIf(IsDBNull(DT.Rows(0)("txt40")), "", DT.Rows(0)("txt40"))
                End If

                ' The num_doc>0 term means an Id of 0 or below never loads details; with Id 7 the
                ' filter reads (num_doc>0)and(num_doc=7).
                strSQL = "select * from " & DetailTableName & " where (num_doc>0)and(num_doc=" & Id & ")"
                DT = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

                Dim Detalle As New List(Of CLS_QueAprendioDETInfo)

                If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                    ' Each detail row becomes one CLS_QueAprendioDETInfo, added in the order the
                    ' query returns them; a null cve51 becomes 0 and a null txt41 an empty string.
                    For Each DR As DataRow In DT.Rows
                        DetalleInfo = New CLS_QueAprendioDETInfo
                        DetalleInfo.Clave = IIf(IsDBNull(DR("cve51")), 0, DR("cve51"))
                        DetalleInfo.Descripcion = IIf(IsDBNull(DR("txt41")), "", DR("txt41"))
                        HeaderInfo.Detalle.Add(DetalleInfo)
                    Next
                End If

                Return HeaderInfo

            Catch ex As Exception
                ' The new exception keeps only the message, so callers see the prefixed text but
                ' not the original exception type or stack.
                Dim msg As String
                msg = $"CLS_QueAprendioDAL.GetEntityObject: {ex.Message}"
                System.Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

#End Region

#Region "Metodos Catalogo"

        ''' <summary>
        ''' Returns whatever InsertinBook returns. Each detail item becomes its own inner list, so
        ''' two details give a list of two lists with two entries each, where cve51 is tagged as a
        ''' catalog field and txt41 as memo.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_QueAprendioInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then

                    Dim fieldValues As New List(Of CLS_FieldValues)
                    Dim fieldValuesDet As List(Of CLS_FieldValues)
                    Dim list As New List(Of List(Of CLS_FieldValues))

                    With EntityObject
                        fieldValues.Add(New CLS_FieldValues("txt40", .Observaciones))
                    End With

                    list = New List(Of List(Of CLS_FieldValues))

                    For Each det As CLS_QueAprendioDETInfo In EntityObject.Detalle

                        fieldValuesDet = New List(Of CLS_FieldValues)

                        With det
                            fieldValuesDet.Add(New CLS_FieldValues("cve51", .Clave, eBOOK.DataLayer.ModEnums.FieldType.catalog))
                            fieldValuesDet.Add(New CLS_FieldValues("txt41", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.memo))
                        End With

                        list.Add(fieldValuesDet)
                    Next

                    Return eBook.DataLayer.Functions.InsertinBook(BookName, fieldValues, list, CONFIG.SystemConnectionString)

                Else
                    ' A Nothing argument is thrown here and then caught below, so the caller
                    ' receives it prefixed like any other failure.
                    Throw New Exception("No recibí el parámetro de Dias Inhabiles.")
                End If

            Catch ex As Exception
                Dim msg As String
                msg = $"CLS_DiasInhabilesDAL.Insert: {ex.Message}"
                System.Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds the same header and detail field lists as Insert and passes them to UpdateinBook
        ''' together with the object's Id, which selects the record to change; its return value is
        ''' passed back unchanged.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_QueAprendioInfo) As Integer

            Try

                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim fieldValues As New List(Of CLS_FieldValues)
                        Dim fieldValuesDet As List(Of CLS_FieldValues)
                        Dim list As New List(Of List(Of CLS_FieldValues))
                        fieldValues.Add(New CLS_FieldValues("txt40", EntityObject.Observaciones))
                        list = New List(Of List(Of CLS_FieldValues))

                        For Each det As CLS_QueAprendioDETInfo In EntityObject.Detalle

                            fieldValuesDet = New List(Of CLS_FieldValues)

                            With det
                                fieldValuesDet.Add(New CLS_FieldValues("cve51", .Clave, eBOOK.DataLayer.ModEnums.FieldType.catalog))
                                fieldValuesDet.Add(New CLS_FieldValues("txt41", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.memo))
                            End With

                            list.Add(fieldValuesDet)
                        Next

                        Return eBook.DataLayer.Functions.UpdateinBook(BookName, fieldValues, list, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de Que AprendioI.")
                End If

            Catch ex As Exception
                Dim msg As String
                msg = $"CLS_QueAprendioIDAL.Update: {ex.Message}"
                System.Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

#End Region


    End Class


End Namespace
