' Reads, inserts and updates the "Ruta de Archivos" record, which holds five text paths, through
' the eBOOK book functions keyed by the book name. GetEntityObject selects the header row by
' num_doc and copies columns txt220 to txt224 into a CLS_RutaArchivosInfo. Insert and Update send
' the same five columns as text field values, with no detail rows. Each method turns any failure
' into a new Exception whose message is prefixed with the class name, after writing that message
' to the console.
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
Public Class CLS_RutaArchivosDAL


    ''' <summary>
    ''' Every eBOOK call in this class receives this book name, and GetEntityObject looks up the
    ''' header table name from it.
    ''' </summary>
    Public Const BookName As String = "Ruta de Archivos"
    Public Const SubSetName As String = "SubSet-Ruta de Archivos"
    Public Const HeaderTableName As String = "dbENC103"
    Public Const DetailTableName As String = "dbDET103"


#Region "Functions"


    '''			 
    '''<summary> 
    ''' Represent instance of Ruta de Archivos 
    '''</summary> 
    '''<returns></returns>
    Public Function GetEntityObject(Id As Integer) As CLS_RutaArchivosInfo

        Try

            ' This local hides the HeaderTableName constant, so the query targets whatever table
            ' name GetHeaderTableName returns for BookName, not the literal dbENC103.
            Dim HeaderTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, SystemConnectionString)

            Dim strSQL As String
            Dim dt As DataTable

            ' Id is formatted straight into the text, e.g. Id 5 gives "Select * from <table> where
            ' num_doc = 5"; only the first returned row is read below.
            strSQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            dt = ExecuteDatatable(strSQL, SystemConnectionString)

            ' The entity is created before the row check, so an Id with no matching row yields an
            ' entity with default property values rather than Nothing.
            Dim EntityObject As New CLS_RutaArchivosInfo

            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then

                    ' Each DBNull column becomes an empty string, and non-null values are assigned
                    ' as read from the row.
                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))

                    EntityObject.RutadeDatos = IIf(IsDBNull(dt.Rows(0).Item("txt220")), "", dt.Rows(0).Item("txt220"))

                    EntityObject.RutadeRespaldos = IIf(IsDBNull(dt.Rows(0).Item("txt221")), "", dt.Rows(0).Item("txt221"))

                    EntityObject.RutadeFotografias = IIf(IsDBNull(dt.Rows(0).Item("txt222")), "", dt.Rows(0).Item("txt222"))

                    EntityObject.RutadeReportes = IIf(IsDBNull(dt.Rows(0).Item("txt223")), "", dt.Rows(0).Item("txt223"))

                    EntityObject.SalidaReportes = IIf(IsDBNull(dt.Rows(0).Item("txt224")), "", dt.Rows(0).Item("txt224"))

                 End If 
            End If

            Return EntityObject

        Catch ex As Exception
            ' Any failure, including a query error, reaches the caller as a new Exception, e.g.
            ' "CLS_RutaArchivosDAL.GetEntityObject: <original message>".
            Dim strError As String = String.Format("CLS_RutaArchivosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try

    End Function

    '''			 
    '''<summary> 
    ''' Inserts instance of Ruta de Archivos. 
    '''</summary> 
    '''<returns>A int value.</returns>
    Public Function Insert(EntityObject As CLS_RutaArchivosInfo) As Integer

        Try

            If EntityObject IsNot Nothing Then

                With EntityObject

                 ' Column names here must match those read in GetEntityObject, txt220 to txt224,
                 ' so a path saved into a column comes back in the same property.
                 Dim lstFields As New List(Of CLS_FieldValues)
                 With EntityObject

                    lstFields.Add(New CLS_FieldValues("txt220", .RutadeDatos, FieldType.ftText))
                    lstFields.Add(New CLS_FieldValues("txt221", .RutadeRespaldos, FieldType.ftText))
                    lstFields.Add(New CLS_FieldValues("txt222", .RutadeFotografias, FieldType.ftText))
                    lstFields.Add(New CLS_FieldValues("txt223", .RutadeReportes, FieldType.ftText))
                    lstFields.Add(New CLS_FieldValues("txt224", .SalidaReportes, FieldType.ftText))

                 End With

                 ' Nothing is passed for the detail rows because this book uses only its header
                 ' table, and the integer result of InsertinBook is returned unchanged.
                 Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, lstFields, Nothing, SystemConnectionString) 

                End With

            Else
                ' This is thrown inside the Try, so the caller sees it rewrapped as
                ' "CLS_RutaArchivosDAL.Insert: No recibí el parámetro de RutaArchivos.".
                Throw New Exception("No recibí el parámetro de RutaArchivos.")
            End If

        Catch ex As Exception
            Dim strError As String = String.Format("CLS_RutaArchivosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try

    End Function

    '''			 
    '''<summary> 
    ''' Updates instance of Ruta de Archivos. 
    '''</summary> 
    '''<returns>A int value.</returns>
    Public Function Update(EntityObject As CLS_RutaArchivosInfo) As Integer

        Try

            If EntityObject IsNot Nothing Then

                With EntityObject

                 Dim lstFields As New List(Of CLS_FieldValues)
                 With EntityObject

                    lstFields.Add(New CLS_FieldValues("txt220", .RutadeDatos, FieldType.ftText))
                    lstFields.Add(New CLS_FieldValues("txt221", .RutadeRespaldos, FieldType.ftText))
                    lstFields.Add(New CLS_FieldValues("txt222", .RutadeFotografias, FieldType.ftText))
                    lstFields.Add(New CLS_FieldValues("txt223", .RutadeReportes, FieldType.ftText))
                    lstFields.Add(New CLS_FieldValues("txt224", .SalidaReportes, FieldType.ftText))

                 End With
                   
                ' EntityObject.Id picks the record UpdateinBook changes, so pass an entity whose
                ' Id holds the num_doc read by GetEntityObject; all five columns are sent, not
                ' only changed ones.
                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, lstFields, Nothing, EntityObject.Id, SystemConnectionString) 

                End With

            Else
                Throw New Exception("No recibí el parámetro de RutaArchivos.")
            End If

        Catch ex As Exception
            Dim strError As String = String.Format("CLS_RutaArchivosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strError)
            Throw New Exception(strError)
        End Try

    End Function


#End Region

End Class
End Namespace
