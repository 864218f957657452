' Reads and writes an annual accumulated-totals record made of a header (worker key and year) and
' detail rows (a concept key with five amounts each). GetEntityObject looks up the header and
' detail table names from the book name, queries both by document number, and maps the columns
' into the entity and its Detalle list. Insert and Update flatten the entity into one header field
' list plus one field list per detail row, then pass them to the eBOOK insert or update function.
' Each method catches any exception, writes a message prefixed with its class and method name to
' the console, and throws a new Exception carrying that message.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace Zalbeno.DataLayer
    Public Class CLS_AcumuladosAnualDAL

        ''' <summary>
        ''' Key the eBOOK functions use to find this entity's tables and to store its records; every
        ''' method here passes it.
        ''' </summary>
        Public Const BookName As String = "Acumulados Anual"
        Public Const SubSetName As String = "SubSet-Acumulados Anual"
        Public Const HeaderTableName As String = "dbENC164"
        Public Const DetailTableName As String = "dbDET164"

        ''' <summary>
        ''' Returns a new entity even when no header row matches; Detalle is still filled from any
        ''' detail rows with the same num_doc.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_AcumuladosAnualInfo

            Try
                ' Table names are looked up from the system connection on every call, so the
                ' queries target whatever tables are registered for the book.
                Dim headerTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_AcumuladosAnualDAL.BookName, CONFIG.SystemConnectionString)
                Dim detailTable As String = eBOOK.DataLayer.Functions.GetDetailTableName(CLS_AcumuladosAnualDAL.BookName, CONFIG.SystemConnectionString)

                Dim StrSQL As String

                ' Id is an Integer, so it formats as a plain numeric literal: Id 15 gives "where
                ' num_doc = 15".
                StrSQL = String.Format("Select * from {0} where num_doc = {1}", headerTable, Id)

                Dim dtb As DataTable = SqlHelper.ExecuteDatatable(StrSQL, CONFIG.SystemConnectionString)

                Dim result As New EntityObjects.CLS_AcumuladosAnualInfo

                'Si se ejecuto el query y me regreso informacion
                If dtb IsNot Nothing AndAlso dtb.Rows.Count > 0 Then
                    ' IIf evaluates both arguments, and the DBNull check picks "" for a NULL
                    ' column, otherwise the column value, which is converted implicitly to the
                    ' property's type.
                    result.Id = IIf(IsDBNull(dtb.Rows(0)("Num_Doc")), "", dtb.Rows(0)("Num_Doc"))
                    result.ClaveTrabajador = IIf(IsDBNull(dtb.Rows(0)("cve212")), "", dtb.Rows(0)("cve212"))
                    result.Ano = IIf(IsDBNull(dtb.Rows(0)("num208")), "", dtb.Rows(0)("num208"))

                End If


                ' The num_doc>0 condition means an Id of zero or less never returns detail rows.
                StrSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", detailTable, Id)

                dtb = SqlHelper.ExecuteDatatable(StrSQL, CONFIG.SystemConnectionString)

                Dim detalle As New List(Of EntityObjects.CLS_AcumuladosAnualDETInfo)

                If dtb IsNot Nothing AndAlso dtb.Rows.Count > 0 Then

                    For Each dtr As DataRow In dtb.Rows

                        Dim det As New EntityObjects.CLS_AcumuladosAnualDETInfo


                        ' A NULL concept key or amount reads as 0.
                        det.ClaveConcepto = IIf(IsDBNull(dtr("cve213")), 0, dtr("cve213"))
                        det.Anual = IIf(IsDBNull(dtr("num209")), 0, dtr("num209"))
                        det.PTU = IIf(IsDBNull(dtr("num210")), 0, dtr("num210"))
                        det.Aguinaldo = IIf(IsDBNull(dtr("num211")), 0, dtr("num211"))
                        det.Finiquito = IIf(IsDBNull(dtr("num212")), 0, dtr("num212"))
                        det.Especial = IIf(IsDBNull(dtr("num213")), 0, dtr("num213"))


                        ' Rows are appended in the order the query returns them; with no ORDER BY
                        ' that order is not fixed.
                        result.Detalle.Add(det)
                    Next

                End If

                Return result

            Catch ex As Exception
                ' The new exception keeps only the message text; the original stack trace and
                ' inner exception are not attached.
                Dim msj As String = String.Format("CLS_AcumuladosAnualDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msj)
                Throw New Exception(msj)
            End Try

        End Function

        ''' <summary>
        ''' Returns whatever InsertinBook returns; a Nothing entity raises the exception below,
        ''' which the Catch then wraps with this method's name.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As EntityObjects.CLS_AcumuladosAnualInfo) As Integer

            Try
                If EntityObject IsNot Nothing Then

                    With EntityObject

                        Dim headerFieldValues As New List(Of Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            headerFieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve212", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            ' Numbers travel as strings tagged ftNumeric; CStr follows the current
                            ' culture, so 1500.5 may become "1500,5" where the comma is the
                            ' decimal separator.
                            headerFieldValues.Add(New Common.DataLayer.CLS_FieldValues("num208", CStr(.Ano), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                        End With

                        Dim detailFieldValues As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                        Dim detField As List(Of Common.DataLayer.CLS_FieldValues)
                        ' Each detail entity becomes its own inner list of six fields, so the
                        ' outer list has one entry per Detalle row; an empty Detalle gives an
                        ' empty outer list.
                        For Each _Det As EntityObjects.CLS_AcumuladosAnualDETInfo In EntityObject.Detalle
                            detField = New List(Of Common.DataLayer.CLS_FieldValues)
                            With _Det
                                detField.Add(New Common.DataLayer.CLS_FieldValues("cve213", .ClaveConcepto, eBOOK.DataLayer.ModEnums.FieldType.ftString))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num209", CStr(.Anual), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num210", CStr(.PTU), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num211", CStr(.Aguinaldo), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num212", CStr(.Finiquito), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num213", CStr(.Especial), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                            End With
                            detailFieldValues.Add(detField)
                        Next

                        Return eBOOK.DataLayer.Functions.InsertinBook(CLS_AcumuladosAnualDAL.BookName, headerFieldValues, detailFieldValues, CONFIG.SystemConnectionString)

                    End With

                Else
                    ' Thrown inside the Try, so the caller sees it prefixed with
                    ' "CLS_AcumuladosAnualDAL.Insert: ".
                    Throw New Exception("No recibí un parámetro valido para Acumulados Anual.")
                End If

            Catch ex As Exception
                Dim msj As String = String.Format("CLS_AcumuladosAnualDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msj)
                Throw New Exception(msj)
            End Try

        End Function

        ''' <summary>
        ''' Uses the same header and detail field mapping as Insert, plus the entity's Id to select
        ''' the document; a column change must be made in both methods.
        ''' </summary>
        Public Function Update(ByVal EntityObject As EntityObjects.CLS_AcumuladosAnualInfo) As Integer

            Try
                If EntityObject IsNot Nothing Then

                    With EntityObject

                        Dim headerFieldValues As New List(Of Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            headerFieldValues.Add(New Common.DataLayer.CLS_FieldValues("cve212", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            headerFieldValues.Add(New Common.DataLayer.CLS_FieldValues("num208", CStr(.Ano), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                        End With

                        Dim detailFieldValues As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                        Dim detField As List(Of Common.DataLayer.CLS_FieldValues)
                        For Each _Det As EntityObjects.CLS_AcumuladosAnualDETInfo In EntityObject.Detalle
                            detField = New List(Of Common.DataLayer.CLS_FieldValues)
                            With _Det
                                detField.Add(New Common.DataLayer.CLS_FieldValues("cve213", .ClaveConcepto, eBOOK.DataLayer.ModEnums.FieldType.ftString))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num209", CStr(.Anual), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num210", CStr(.PTU), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num211", CStr(.Aguinaldo), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num212", CStr(.Finiquito), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                                detField.Add(New Common.DataLayer.CLS_FieldValues("num213", CStr(.Especial), eBOOK.DataLayer.ModEnums.FieldType.ftNumeric))
                            End With
                            detailFieldValues.Add(detField)
                        Next

                        ' .Id resolves against the outer With on EntityObject; the result is
                        ' whatever UpdateinBook returns.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(CLS_AcumuladosAnualDAL.BookName, headerFieldValues, detailFieldValues, .Id, CONFIG.SystemConnectionString)

                    End With

                Else
                    Throw New Exception("No recibí un parámetro valido para Acumulados Anual.")
                End If

            Catch ex As Exception
                ' Same wrapping as the other methods, so every error from this class reaches
                ' callers as a plain Exception named after the failing method.
                Dim msj As String = String.Format("CLS_AcumuladosAnualDAL.Update: {0}", ex.Message)
                Console.WriteLine(msj)
                Throw New Exception(msj)
            End Try

        End Function

    End Class
End Namespace
