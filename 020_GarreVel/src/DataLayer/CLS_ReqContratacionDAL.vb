' Reads and writes one header record of the "Req de Contratacion" book, mapping fifteen columns
' (cve128, then cve242 through cve255) onto a CLS_ReqContratacionInfo and back. GetEntityObject
' looks up the physical header table from BookName, selects by num_doc and fills a new entity from
' the first row. Insert and Update each build the same ordered list of fifteen integer-tagged
' column entries and pass it to InsertinBook under BookName on the system connection. Every method
' catches any exception, echoes a class-and-method-prefixed message to the console and throws that
' message as a new Exception.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Namespace DataLayer
Public Class CLS_ReqContratacionDAL
    ''' <summary>
    ''' BookName contains spaces and is passed as-is to GetHeaderTableName and InsertinBook; both
    ''' the read path and the write path depend on this exact string.
    ''' </summary>
    Public Const BookName As String = "Req de Contratacion"
    Public Const SubSetName As String = "SubSet-Req de Contratacion"
    Public Const HeaderTableName As String = "dbENC81"
    Public Const DetailTableName As String = "dbDET81"

    Public Function GetEntityObject(Id As Integer) As CLS_ReqContratacionInfo
        Try
            Dim SQL As String
            ' The physical table is resolved on each call from the book name, so every
            ' GetEntityObject call costs one lookup before the select.
            Dim HeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Because Id is an Integer, only digits and an optional minus sign can reach the SQL
            ' text; Id -7 gives "where num_doc = -7".
            SQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            Dim ent As New CLS_ReqContratacionInfo()
            ' An empty or Nothing result skips the copy and returns a blank
            ' CLS_ReqContratacionInfo rather than Nothing; extra matching rows are ignored.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Each IIf evaluates both its branches, so the Item call for the column runs even
                ' when the value is DBNull; a renamed or missing column throws, and that error
                ' ends up as the wrapped GetEntityObject error.
                ent.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")) = True, "", dt.Rows(0).Item("Num_Doc"))
                ' The column numbers are not contiguous: cve128 is followed by the block cve242 to
                ' cve255, and the property-to-column pairing here must match the one in Insert and
                ' Update.
                ent.ActadeNacimiento = IIf(IsDBNull(dt.Rows(0).Item("cve128")) = True, "", dt.Rows(0).Item("cve128"))
                ent.CartillaMilitar = IIf(IsDBNull(dt.Rows(0).Item("cve242")) = True, "", dt.Rows(0).Item("cve242"))
                ent.Fotos = IIf(IsDBNull(dt.Rows(0).Item("cve243")) = True, "", dt.Rows(0).Item("cve243"))
                ent.Solicitud = IIf(IsDBNull(dt.Rows(0).Item("cve244")) = True, "", dt.Rows(0).Item("cve244"))
                ent.CartaRecomenda = IIf(IsDBNull(dt.Rows(0).Item("cve245")) = True, "", dt.Rows(0).Item("cve245"))
                ent.CompDomicilio = IIf(IsDBNull(dt.Rows(0).Item("cve246")) = True, "", dt.Rows(0).Item("cve246"))
                ent.CompEstudios = IIf(IsDBNull(dt.Rows(0).Item("cve247")) = True, "", dt.Rows(0).Item("cve247"))
                ent.AfiliacionIMSS = IIf(IsDBNull(dt.Rows(0).Item("cve248")) = True, "", dt.Rows(0).Item("cve248"))
                ent.Identificacion = IIf(IsDBNull(dt.Rows(0).Item("cve249")) = True, "", dt.Rows(0).Item("cve249"))
                ent.CuentaAfore = IIf(IsDBNull(dt.Rows(0).Item("cve250")) = True, "", dt.Rows(0).Item("cve250"))
                ent.ClaveCURP = IIf(IsDBNull(dt.Rows(0).Item("cve251")) = True, "", dt.Rows(0).Item("cve251"))
                ent.ClaveRFC = IIf(IsDBNull(dt.Rows(0).Item("cve252")) = True, "", dt.Rows(0).Item("cve252"))
                ent.CartaAntecedentes = IIf(IsDBNull(dt.Rows(0).Item("cve253")) = True, "", dt.Rows(0).Item("cve253"))
                ent.LicenciaManejo = IIf(IsDBNull(dt.Rows(0).Item("cve254")) = True, "", dt.Rows(0).Item("cve254"))
                ent.ConstanciaPerDed = IIf(IsDBNull(dt.Rows(0).Item("cve255")) = True, "", dt.Rows(0).Item("cve255"))
            End If

            Return ent
        Catch ex As Exception
            ' Only the message text survives into the rethrown Exception; the original exception
            ' is not attached as its inner exception.
            Dim itmName As String = String.Format("CLS_ReqContratacionDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(itmName)
            Throw New Exception(itmName)
        End Try
    End Function

    Public Function Insert(EntityObject As CLS_ReqContratacionInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim ls_FVH As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Unlike the Reloj book, this book has no text column: all fifteen entries
                        ' are tagged as integer.
                        ls_FVH.Add(New CLS_FieldValues("cve128", .ActadeNacimiento, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve242", .CartillaMilitar, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve243", .Fotos, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve244", .Solicitud, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve245", .CartaRecomenda, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve246", .CompDomicilio, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve247", .CompEstudios, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve248", .AfiliacionIMSS, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve249", .Identificacion, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve250", .CuentaAfore, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve251", .ClaveCURP, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve252", .ClaveRFC, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve253", .CartaAntecedentes, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve254", .LicenciaManejo, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve255", .ConstanciaPerDed, ModEnums.FieldType._integer))

                    End With
                    ' InsertinBook receives Nothing as its third argument, and its integer result
                    ' is returned unchanged.
                    Return InsertinBook(CLS_ReqContratacionDAL.BookName, ls_FVH, Nothing, CONFIG.SystemConnectionString)
                End With
            Else
                ' This is raised inside the Try, so it reaches the caller as
                ' "CLS_ReqContratacionDAL.Insert: No recibí el parámetro de ReqContratacion."
                Throw New Exception("No recibí el parámetro de ReqContratacion.")
            End If
        Catch ex As Exception
            Dim itmName As String = String.Format("CLS_ReqContratacionDAL.Insert: {0}", ex.Message)
            Console.WriteLine(itmName)
            Throw New Exception(itmName)
        End Try
    End Function
    Public Function Update(EntityObject As CLS_ReqContratacionInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim ls_FVH As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' The list must keep the same fifteen columns, in the same order, as in
                        ' Insert.
                        ls_FVH.Add(New CLS_FieldValues("cve128", .ActadeNacimiento, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve242", .CartillaMilitar, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve243", .Fotos, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve244", .Solicitud, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve245", .CartaRecomenda, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve246", .CompDomicilio, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve247", .CompEstudios, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve248", .AfiliacionIMSS, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve249", .Identificacion, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve250", .CuentaAfore, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve251", .ClaveCURP, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve252", .ClaveRFC, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve253", .CartaAntecedentes, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve254", .LicenciaManejo, ModEnums.FieldType._integer))
                        ls_FVH.Add(New CLS_FieldValues("cve255", .ConstanciaPerDed, ModEnums.FieldType._integer))

                    End With
                    ' The list goes to InsertinBook exactly as in Insert, and the returned integer
                    ' is passed back to the caller.
                    Return InsertinBook(CLS_ReqContratacionDAL.BookName, ls_FVH, Nothing, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de ReqContratacion.")
            End If
        Catch ex As Exception
            ' Errors from Update are prefixed "CLS_ReqContratacionDAL.Insert:", so log text does
            ' not show which of the two methods failed.
            Dim itmName As String = String.Format("CLS_ReqContratacionDAL.Insert: {0}", ex.Message)
            Console.WriteLine(itmName)
            Throw New Exception(itmName)
        End Try
    End Function

End Class
End Namespace
