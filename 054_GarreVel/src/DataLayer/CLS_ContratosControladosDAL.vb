' Reads, inserts and updates one controlled-contract record stored as a book in the eBOOK data
' layer. The record is identified by the book name held in BookName. GetEntityObject looks up the
' header table for that book and copies one row into a CLS_ContratosControladosInfo. Insert and
' Update build the same 13-item list pairing column names with entity properties and field types,
' then hand it to the book functions. All three methods catch any failure, prefix the message with
' the class and method name, print it to the console and rethrow it as a plain Exception.
Imports GarreVel.EntityObjects
Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]

Namespace DataLayer

    Public Class CLS_ContratosControladosDAL

        ''' <summary>
        ''' The book key passed to GetHeaderTableName, InsertinBook and UpdateinBook, so renaming it
        ''' changes which stored book every method reads or writes.
        ''' </summary>
        Public Const BookName As String = "Contratos Controlados"
        Public Const SubSetName As String = "SubSet-Contratos Controlados"
        Public Const HeaderTableName As String = "dbENC166"
        Public Const DetailTableName As String = "dbDET166"


        Public Function GetEntityObject(ByVal Id As Integer) As CLS_ContratosControladosInfo
            Try
                Dim HeaderTable As DataTable
                ' This local hides the class constant of the same name, so the query uses whatever
                ' table name the lookup returns for BookName rather than the literal constant.
                Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so it is formatted as plain digits into the where clause. For
                ' example, Id 42 gives "where num_doc = 42".
                HeaderTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id), CONFIG.SystemConnectionString)
                Dim Resultado As New CLS_ContratosControladosInfo
                ' If the query returns no rows, or no table at all, the method still returns a
                ' new, unpopulated object rather than Nothing. Callers must test a field such as
                ' Id to tell "not found" from "found".
                If (Not HeaderTable Is Nothing AndAlso HeaderTable.Rows.Count > 0) Then
                    ' Only the first row is read. IIf evaluates both of its arguments and returns
                    ' Object, so each database null becomes an empty string before it is assigned
                    ' to the property.
                    Resultado.Id = IIf(IsDBNull(HeaderTable.Rows(0)("Num_Doc")), "", HeaderTable.Rows(0)("Num_Doc"))
                    Resultado.ClaveTrabajador = IIf(IsDBNull(HeaderTable.Rows(0)("cve215")), "", HeaderTable.Rows(0)("cve215"))
                    Resultado.ApellidoPaterno = IIf(IsDBNull(HeaderTable.Rows(0)("txt413")), "", HeaderTable.Rows(0)("txt413"))
                    Resultado.ApellidoMaterno = IIf(IsDBNull(HeaderTable.Rows(0)("txt414")), "", HeaderTable.Rows(0)("txt414"))
                    Resultado.Nombre = IIf(IsDBNull(HeaderTable.Rows(0)("txt415")), "", HeaderTable.Rows(0)("txt415"))
                    Resultado.Contrato = IIf(IsDBNull(HeaderTable.Rows(0)("txt398")), "", HeaderTable.Rows(0)("txt398"))
                    Resultado.IniciodeContrato = IIf(IsDBNull(HeaderTable.Rows(0)("fha399")), "", HeaderTable.Rows(0)("fha399"))
                    Resultado.Duracion = IIf(IsDBNull(HeaderTable.Rows(0)("num216")), "", HeaderTable.Rows(0)("num216"))
                    Resultado.DuracionIntermedia = IIf(IsDBNull(HeaderTable.Rows(0)("num217")), "", HeaderTable.Rows(0)("num217"))
                    Resultado.TipodeDocumento = IIf(IsDBNull(HeaderTable.Rows(0)("txt487")), "", HeaderTable.Rows(0)("txt487"))
                    Resultado.FechadeInicio = IIf(IsDBNull(HeaderTable.Rows(0)("fha401")), "", HeaderTable.Rows(0)("fha401"))
                    Resultado.FechaFinal = IIf(IsDBNull(HeaderTable.Rows(0)("fha402")), "", HeaderTable.Rows(0)("fha402"))
                    Resultado.FechadeVigencia = IIf(IsDBNull(HeaderTable.Rows(0)("txt416")), "", HeaderTable.Rows(0)("txt416"))
                    Resultado.FinContrato = IIf(IsDBNull(HeaderTable.Rows(0)("fha577")), "", HeaderTable.Rows(0)("fha577"))

                End If

                Return Resultado
            Catch ex As Exception
                ' The new exception carries only this prefixed text, so callers see the message
                ' but not the original exception type or stack trace.
                Dim Mensaje As String = $"{NameOf(CLS_ContratosControladosDAL)}.{NameOf(GetEntityObject)}: {ex.Message}"
                Console.WriteLine(Mensaje)
                Throw New Exception(Mensaje)
            End Try
        End Function

        Public Function Insert(ByVal EntityObject As CLS_ContratosControladosInfo) As Integer
            Try
                If (Not EntityObject Is Nothing) Then
                    ' The column codes follow a prefix pattern that matches their field types: txt
                    ' is Char, fha is DateTime, num is Number and cve is Integer_Number. txt416 is
                    ' the exception: it holds FechadeVigencia as Char even though the name
                    ' suggests a date.
                    Dim HeaderFields As New List(Of CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    ' Id is deliberately left out of the field list, so it is never written by an
                    ' insert. Update supplies it separately as the row key.
                    With EntityObject
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve215", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.Integer_Number))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt413", .ApellidoPaterno, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt414", .ApellidoMaterno, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt415", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt398", .Contrato, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha399", .IniciodeContrato, eBOOK.DataLayer.ModEnums.FieldType.DateTime))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("num216", .Duracion, eBOOK.DataLayer.ModEnums.FieldType.Number))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("num217", .DuracionIntermedia, eBOOK.DataLayer.ModEnums.FieldType.Number))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt487", .TipodeDocumento, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha401", .FechadeInicio, eBOOK.DataLayer.ModEnums.FieldType.DateTime))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha402", .FechaFinal, eBOOK.DataLayer.ModEnums.FieldType.DateTime))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt416", .FechadeVigencia, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha577", .FinContrato, eBOOK.DataLayer.ModEnums.FieldType.DateTime))
                    End With
                    ' Nothing is passed in the slot after the header fields, so only header
                    ' columns are supplied. The Integer that InsertinBook returns is handed
                    ' straight back to the caller.
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, HeaderFields, Nothing, CONFIG.SystemConnectionString)
                Else
                    ' This throw happens inside the Try, so the caller receives
                    ' "CLS_ContratosControladosDAL.Insert: No recibí el parámetro de Contratos
                    ' Controlados." rather than this bare text.
                    Throw New Exception("No recibí el parámetro de Contratos Controlados.")
                End If
            Catch ex As Exception
                Dim Mensaje As String = $"{NameOf(CLS_ContratosControladosDAL)}.{NameOf(Insert)}: {ex.Message}"
                Console.WriteLine(Mensaje)
                Throw New Exception(Mensaje)
            End Try
        End Function
        Public Function Update(ByVal EntityObject As CLS_ContratosControladosInfo) As Integer
            Try
                If (Not EntityObject Is Nothing) Then
                    ' This list must stay column-for-column and type-for-type identical to the one
                    ' in Insert. Otherwise a record saved by one method and edited by the other
                    ' would map its values differently.
                    Dim HeaderFields As New List(Of CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With EntityObject
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve215", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.Integer_Number))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt413", .ApellidoPaterno, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt414", .ApellidoMaterno, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt415", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt398", .Contrato, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha399", .IniciodeContrato, eBOOK.DataLayer.ModEnums.FieldType.DateTime))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("num216", .Duracion, eBOOK.DataLayer.ModEnums.FieldType.Number))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("num217", .DuracionIntermedia, eBOOK.DataLayer.ModEnums.FieldType.Number))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt487", .TipodeDocumento, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha401", .FechadeInicio, eBOOK.DataLayer.ModEnums.FieldType.DateTime))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha402", .FechaFinal, eBOOK.DataLayer.ModEnums.FieldType.DateTime))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt416", .FechadeVigencia, eBOOK.DataLayer.ModEnums.FieldType.Char))
                        HeaderFields.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha577", .FinContrato, eBOOK.DataLayer.ModEnums.FieldType.DateTime))
                    End With
                    ' EntityObject.Id picks the row to update. An object returned by
                    ' GetEntityObject for a missing row carries no loaded Id, so it should not be
                    ' passed here unchanged.
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, HeaderFields, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de Contratos Controlados.")
                End If
            Catch ex As Exception
                ' The prefix built here names Insert, so error text raised from Update reads
                ' "CLS_ContratosControladosDAL.Insert: ..." in both the console output and the
                ' rethrown exception.
                Dim Mensaje As String = $"{NameOf(CLS_ContratosControladosDAL)}.{NameOf(Insert)}: {ex.Message}"
                Console.WriteLine(Mensaje)
                Throw New Exception(Mensaje)
            End Try
        End Function


    End Class

End Namespace
