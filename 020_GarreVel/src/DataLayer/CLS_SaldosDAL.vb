' Reads, inserts and updates a "Saldos" record, made of a header row with nine columns and any
' number of detail rows with two columns each, through the eBOOK book functions keyed by the book
' name. GetEntityObject loads the header row and then the detail rows sharing its num_doc into a
' CLS_SaldosInfo and its Detalle list. Insert and Update turn the header into one list of field
' values and each detail entity into its own list, then hand both to the book layer in a single
' call. Columns named cve are sent as catalog values and columns named num as calculated values,
' and reads and writes use the same column-to-property pairs.
#Region "Imports"

Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.iLOGGER.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports GarreVel.EntityObjects

#End Region

Namespace DataLayer
Public Class CLS_SaldosDAL


    ''' <summary>
    ''' This name is passed to every book function here; GetEntityObject resolves both table names
    ''' from it, and locals there hide the two table-name constants.
    ''' </summary>
    Public Const BookName As String = "Saldos"
    Public Const SubSetName As String = "SubSet-Saldos"
    Public Const HeaderTableName As String = "dbENC197"
    Public Const DetailTableName As String = "dbDET197"


#Region "Functions"


    '''			 
    '''<summary> 
    ''' Represent instance of Saldos 
    '''</summary> 
    '''<returns></returns>
    Public Function GetEntityObject(Id As Integer) As CLS_SaldosInfo

        Try

            ' Both names are resolved before any query runs, so the header and detail reads use
            ' the tables the book layer reports for BookName.
            Dim HeaderTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, SystemConnectionString)
            Dim DetailTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, SystemConnectionString)

            Dim strSQL As String
            Dim dt As DataTable

            ' Id is formatted into the text, e.g. Id 12 gives "Select * from <header table> where
            ' num_doc = 12", and only the first returned row is read.
            strSQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            dt = ExecuteDatatable(strSQL, SystemConnectionString)

            ' The entity is created whether or not a header row exists, so a missing Id returns an
            ' empty entity, yet any detail rows found for that Id are still attached.
            Dim EntityObject As New CLS_SaldosInfo

            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then

                    ' DBNull header columns become an empty string, even the num columns, and
                    ' non-null values are assigned as read.
                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))

                    EntityObject.ClaveEmpleado = IIf(IsDBNull(dt.Rows(0).Item("cve314")), "", dt.Rows(0).Item("cve314"))

                    EntityObject.ConceptoSaldo = IIf(IsDBNull(dt.Rows(0).Item("cve315")), "", dt.Rows(0).Item("cve315"))

                    EntityObject.CantaDescontar = IIf(IsDBNull(dt.Rows(0).Item("num305")), "", dt.Rows(0).Item("num305"))

                    EntityObject.PeriodoInicial = IIf(IsDBNull(dt.Rows(0).Item("cve316")), "", dt.Rows(0).Item("cve316"))

                    EntityObject.MontoTotal = IIf(IsDBNull(dt.Rows(0).Item("num306")), "", dt.Rows(0).Item("num306"))

                    EntityObject.Saldo = IIf(IsDBNull(dt.Rows(0).Item("num307")), "", dt.Rows(0).Item("num307"))

                    EntityObject.CantidaddePeriodos = IIf(IsDBNull(dt.Rows(0).Item("num308")), "", dt.Rows(0).Item("num308"))

                    EntityObject.HacerDeduccion = IIf(IsDBNull(dt.Rows(0).Item("cve317")), "", dt.Rows(0).Item("cve317"))

                    EntityObject.CantPendiente = IIf(IsDBNull(dt.Rows(0).Item("num309")), "", dt.Rows(0).Item("num309"))

                 End If 
            End If


            ' The num_doc>0 condition keeps zero and negative document numbers out, e.g. Id 0
            ' returns no detail rows even if such rows exist.
            strSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
            dt = ExecuteDatatable(strSQL, SystemConnectionString)

            Dim lstDETAIL As New List(Of CLS_SaldosDETInfo)
            If Not (dt Is Nothing) Then
                If dt.Rows.Count > 0 Then
                    Dim entdet As CLS_SaldosDETInfo
                    For Each dr As DataRow In dt.Rows
                        entdet = New CLS_SaldosDETInfo

                        ' Unlike the header, DBNull detail columns become 0; rows are appended to
                        ' Detalle in the order the query returns them.
                        entdet.MontoDescontado = IIf(IsDBNull(dr.Item("cve318")), 0, dr.Item("cve318"))

                        entdet.PeriodoDescuento = IIf(IsDBNull(dr.Item("num310")), 0, dr.Item("num310"))

                        EntityObject.Detalle.Add(entdet)
                    Next
                End If
            End If

            Return EntityObject

        Catch ex As Exception
            ' A failure in either query reaches the caller as "CLS_RutaArchivosDAL"-style text,
            ' here "CLS_SaldosDAL.GetEntityObject: <original message>".
            Dim strError As String = String.Format("CLS_SaldosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try

    End Function

    '''			 
    '''<summary> 
    ''' Inserts instance of Saldos. 
    '''</summary> 
    '''<returns>A int value.</returns>
    Public Function Insert(EntityObject As CLS_SaldosInfo) As Integer

        Try

            If EntityObject IsNot Nothing Then

                With EntityObject

                 ' Each header value is paired with its column name and field type; the same nine
                 ' pairs appear in Update and must stay aligned with the reads in GetEntityObject.
                 Dim lstFields As New List(Of CLS_FieldValues)
                 With EntityObject

                    lstFields.Add(New CLS_FieldValues("cve314", .ClaveEmpleado, FieldType.ftCatalogValue))
                    lstFields.Add(New CLS_FieldValues("cve315", .ConceptoSaldo, FieldType.ftCatalogValue))
                    lstFields.Add(New CLS_FieldValues("num305", .CantaDescontar, FieldType.ftCalculated))
                    lstFields.Add(New CLS_FieldValues("cve316", .PeriodoInicial, FieldType.ftCatalogValue))
                    lstFields.Add(New CLS_FieldValues("num306", .MontoTotal, FieldType.ftCalculated))
                    lstFields.Add(New CLS_FieldValues("num307", .Saldo, FieldType.ftCalculated))
                    lstFields.Add(New CLS_FieldValues("num308", .CantidaddePeriodos, FieldType.ftCalculated))
                    lstFields.Add(New CLS_FieldValues("cve317", .HacerDeduccion, FieldType.ftCatalogValue))
                    lstFields.Add(New CLS_FieldValues("num309", .CantPendiente, FieldType.ftCalculated))

                 End With
                   
                    'detalle:
                    Dim lstFieldsDET As List(Of CLS_FieldValues)
                    ' The outer list holds one inner list per detail entity, in Detalle order, and
                    ' goes to InsertinBook with the header list in one call; an empty Detalle
                    ' gives an empty outer list rather than Nothing, and a Detalle of Nothing
                    ' makes the loop throw, which is rewrapped below.
                    Dim lstRowsDET As New List(Of List(Of CLS_FieldValues))
                    '************************************************************************
                    For Each endet As CLS_SaldosDETInfo In EntityObject.Detalle

                       lstFieldsDET = New List(Of CLS_FieldValues)

                       With endet

                          ' cve318 is sent as a catalog value and num310 as a calculated value,
                          ' following the same cve/num rule as the header.
                          lstFieldsDET.Add(New CLS_FieldValues("cve318", .MontoDescontado, FieldType.ftCatalogValue))
                          lstFieldsDET.Add(New CLS_FieldValues("num310", .PeriodoDescuento, FieldType.ftCalculated))

                       End With

                         lstRowsDET.Add(lstFieldsDET)

                 Next
                   
                    '************************************************************************

                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, lstFields, lstRowsDET, SystemConnectionString)

                End With

            Else
                ' The caller sees this rewrapped as "CLS_SaldosDAL.Insert: No recibí un parámetro
                ' valido para Saldos.".
                Throw New Exception("No recibí un parámetro valido para Saldos.")
            End If

        Catch ex As Exception
            Dim strError As String = String.Format("CLS_SaldosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try

    End Function

    '''			 
    '''<summary> 
    ''' Updates instance of Saldos. 
    '''</summary> 
    '''<returns>A int value.</returns>
    Public Function Update(EntityObject As CLS_SaldosInfo) As Integer

        Try

            If EntityObject IsNot Nothing Then

                With EntityObject

                 ' These are the same nine header pairs as in Insert; EntityObject.Id, passed with
                 ' them to UpdateinBook, picks the record to change.
                 Dim lstFields As New List(Of CLS_FieldValues)
                 With EntityObject

                    lstFields.Add(New CLS_FieldValues("cve314", .ClaveEmpleado, FieldType.ftCatalogValue))
                    lstFields.Add(New CLS_FieldValues("cve315", .ConceptoSaldo, FieldType.ftCatalogValue))
                    lstFields.Add(New CLS_FieldValues("num305", .CantaDescontar, FieldType.ftCalculated))
                    lstFields.Add(New CLS_FieldValues("cve316", .PeriodoInicial, FieldType.ftCatalogValue))
                    lstFields.Add(New CLS_FieldValues("num306", .MontoTotal, FieldType.ftCalculated))
                    lstFields.Add(New CLS_FieldValues("num307", .Saldo, FieldType.ftCalculated))
                    lstFields.Add(New CLS_FieldValues("num308", .CantidaddePeriodos, FieldType.ftCalculated))
                    lstFields.Add(New CLS_FieldValues("cve317", .HacerDeduccion, FieldType.ftCatalogValue))
                    lstFields.Add(New CLS_FieldValues("num309", .CantPendiente, FieldType.ftCalculated))

                 End With
                   
                    'detalle:
                    Dim lstFieldsDET As List(Of CLS_FieldValues)
                    ' Detail rows are rebuilt from the whole Detalle list, so the update call
                    ' receives every detail row the entity currently holds, not only changed ones.
                    Dim lstRowsDET As New List(Of List(Of CLS_FieldValues))
                    '************************************************************************
                    For Each endet As CLS_SaldosDETInfo In EntityObject.Detalle

                       lstFieldsDET = New List(Of CLS_FieldValues)

                       With endet

                          lstFieldsDET.Add(New CLS_FieldValues("cve318", .MontoDescontado, FieldType.ftCatalogValue))
                          lstFieldsDET.Add(New CLS_FieldValues("num310", .PeriodoDescuento, FieldType.ftCalculated))

                       End With

                         lstRowsDET.Add(lstFieldsDET)

                 Next
                   
                    '************************************************************************

                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, lstFields, lstRowsDET, EntityObject.Id, SystemConnectionString)

                End With

            Else
                Throw New Exception("No recibí un parámetro valido para Saldos.")
            End If

        Catch ex As Exception
            ' Errors from Update carry their own prefix, e.g. "CLS_SaldosDAL.Update: <original
            ' message>", so they can be told apart from Insert failures.
            Dim strError As String = String.Format("CLS_SaldosDAL.Update: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try

    End Function


#End Region

End Class
End Namespace
