' Reads and writes a bimonthly accumulated record, made of a header (worker key and year) plus
' detail rows that each hold a concept key and six bimester amounts. GetEntityObject loads the
' header and detail tables for one num_doc into a CLS_AcomuladosBimestralInfo. Insert and Update
' flatten that object into a header field list and one field list per detail row, then pass them
' to the Functions book routines. All three methods must use the same column names: cve210 and
' num201 for the header, and cve211 plus num202 to num207 for the detail. Each method wraps any
' error in a message prefixed with its class and method name, prints it to the console and throws
' it again.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace ESPIRIT.DataLayer
Public Class CLS_AcomuladosBimestralDAL
    Public Const BookName As String = "Acumulados Bimestral"
    Public Const SubSetName As String = "SubSet-Acumulados Bimestral"
    Public Const HeaderTableName As String = "dbENC163"
    Public Const DetailTableName As String = "dbDET163"

    Function GetEntityObject(ByVal Id As Integer) As CLS_AcomuladosBimestralInfo
        Try
            ' The table names are asked of Functions at run time for BookName over the system
            ' connection, and are not taken from the constants above.
            Dim varHeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim varDetailTableName As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

            'Lleno Encabezado
            Dim varSQL As String = String.Format("Select * from {0} where num_doc = {1}", varHeaderTableName, Id)

            Dim tbHeader As DataTable = SqlHelper.ExecuteDatatable(varSQL, CONFIG.SystemConnectionString)

            ' Obj is returned even when no header row matches, so its header properties keep their
            ' defaults while detail rows may still be added.
            Dim Obj As New CLS_AcomuladosBimestralInfo()
            If tbHeader IsNot Nothing Then
                If tbHeader.Rows.Count > 0 Then
                    ' Only the first header row is read, and a DBNull column becomes "" before it
                    ' is assigned.
                    Obj.Id = IIf(IsDBNull(tbHeader.Rows(0)("Num_Doc")), "", tbHeader.Rows(0)("Num_Doc"))
                    Obj.ClaveTrabajador = IIf(IsDBNull(tbHeader.Rows(0)("cve210")), "", tbHeader.Rows(0)("cve210"))
                    Obj.Ano = IIf(IsDBNull(tbHeader.Rows(0)("num201")), "", tbHeader.Rows(0)("num201"))
                End If
            End If

            ' The num_doc>0 test means an Id of 0 or below never returns detail rows; for example,
            ' Id=0 asks for num_doc>0 and num_doc=0, which no row can meet.
            varSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", varDetailTableName, Id)

            Dim tbDetail As DataTable = SqlHelper.ExecuteDatatable(varSQL, CONFIG.SystemConnectionString)
            Dim ObjDET As CLS_AcomuladosBimestralDETInfo

            If tbDetail IsNot Nothing Then
                If tbDetail.Rows.Count > 0 Then
                    For Each Row As DataRow In tbDetail.Rows
                        ObjDET = New CLS_AcomuladosBimestralDETInfo()
                        ' A DBNull in any detail column becomes 0, and a new DET object is built
                        ' for each row, in the order the query returns them.
                        ObjDET.ClaveConsepto = IIf(IsDBNull(Row("cve211")), 0, Row("cve211"))
                        ObjDET.Bimestre1 = IIf(IsDBNull(Row("num202")), 0, Row("num202"))
                        ObjDET.Bimestre2 = IIf(IsDBNull(Row("num203")), 0, Row("num203"))
                        ObjDET.Bimestre3 = IIf(IsDBNull(Row("num204")), 0, Row("num204"))
                        ObjDET.Bimestre4 = IIf(IsDBNull(Row("num205")), 0, Row("num205"))
                        ObjDET.Bimestre5 = IIf(IsDBNull(Row("num206")), 0, Row("num206"))
                        ObjDET.Bimestre6 = IIf(IsDBNull(Row("num207")), 0, Row("num207"))

                        Obj.Detalle.Add(ObjDET)
                    Next
                End If
            End If

            Return Obj
        Catch ex As Exception
            ' Callers receive a plain Exception carrying only this prefixed text, for example
            ' "CLS_AcomuladosBimestralDAL.GetEntityObject: " followed by the inner message.
            Dim varExMessage As String = String.Format("CLS_AcomuladosBimestralDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(varExMessage)
            Throw New Exception(varExMessage)
        End Try
    End Function

    ''' <summary>
    ''' Builds field lists in the same column order that GetEntityObject reads, and returns whatever
    ''' integer InsertinBook gives back.
    ''' </summary>
    Function Insert(ByVal EntityObject As CLS_AcomuladosBimestralInfo) As Integer
        Try
            Dim objKey As CLS_AcomuladosBimestralInfo
            ' A Nothing argument throws here, and the Catch below rewraps it, so the caller sees
            ' "CLS_AcomuladosBimestralDAL.Insert: " before the Spanish text.
            If EntityObject IsNot Nothing Then
                objKey = EntityObject
                Dim varFields As New List(Of CLS_FieldValues)
                Dim varItems As List(Of CLS_FieldValues)
                Dim varDetail As New List(Of List(Of CLS_FieldValues))

                With EntityObject
                    ' The worker key is sent as alphanumeric and the year as numeric; Id is not
                    ' among the fields.
                    varFields.Add(New CLS_FieldValues("cve210", .ClaveTrabajador, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Alfanumerico))
                    varFields.Add(New CLS_FieldValues("num201", .Ano, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                End With

                ' Each detail item becomes its own seven-field list; an empty Detalle yields an
                ' empty varDetail.
                For Each Item As CLS_AcomuladosBimestralDETInfo In EntityObject.Detalle
                    varItems = New List(Of CLS_FieldValues)
                    With Item
                        varItems.Add(New CLS_FieldValues("cve211", .ClaveConsepto, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Alfanumerico))
                        varItems.Add(New CLS_FieldValues("num202", .Bimestre1, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num203", .Bimestre2, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num204", .Bimestre3, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num205", .Bimestre4, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num206", .Bimestre5, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num207", .Bimestre6, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))

                    End With

                    varDetail.Add(varItems)
                Next

                Return Functions.InsertinBook(BookName, varFields, varDetail, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí un parámetro valido para AcomuladosBimestral.")
            End If
        Catch ex As Exception
            Dim varExMessage As String = String.Format("CLS_AcomuladosBimestralDAL.Insert: {0}", ex.Message)
            Console.WriteLine(varExMessage)
            Throw New Exception(varExMessage)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Insert field for field, so any column added to one method must also be added to the
    ''' other and to GetEntityObject.
    ''' </summary>
    Function Update(ByVal EntityObject As CLS_AcomuladosBimestralInfo) As Integer
        Try
            Dim objKey As CLS_AcomuladosBimestralInfo
            If EntityObject IsNot Nothing Then
                objKey = EntityObject
                Dim varFields As New List(Of CLS_FieldValues)
                Dim varItems As List(Of CLS_FieldValues)
                Dim varDetail As New List(Of List(Of CLS_FieldValues))

                With EntityObject
                    varFields.Add(New CLS_FieldValues("cve210", .ClaveTrabajador, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Alfanumerico))
                    varFields.Add(New CLS_FieldValues("num201", .Ano, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                End With

                For Each Item As CLS_AcomuladosBimestralDETInfo In EntityObject.Detalle
                    varItems = New List(Of CLS_FieldValues)
                    With Item
                        varItems.Add(New CLS_FieldValues("cve211", .ClaveConsepto, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Alfanumerico))
                        varItems.Add(New CLS_FieldValues("num202", .Bimestre1, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num203", .Bimestre2, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num204", .Bimestre3, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num205", .Bimestre4, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num206", .Bimestre5, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))
                        varItems.Add(New CLS_FieldValues("num207", .Bimestre6, CONSOFT.CoreFoundation.eBOOK.DataLayer.FieldType.Numerico))

                    End With

                    varDetail.Add(varItems)
                Next

                ' objKey.Id selects which record UpdateinBook rewrites, and the result is returned
                ' unchanged.
                Return Functions.UpdateinBook(BookName, varFields, varDetail, objKey.Id, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí un parámetro valido para AcomuladosBimestral.")
            End If

        Catch ex As Exception
            ' Same wrapping as the other methods, prefixed with Update so the failing operation
            ' can be told apart.
            Dim varExMessage As String = String.Format("CLS_AcomuladosBimestralDAL.Update: {0}", ex.Message)
            Console.WriteLine(varExMessage)
            Throw New Exception(varExMessage)
        End Try
    End Function
End Class
End Namespace
