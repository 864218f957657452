' Reads and writes one "que aprendio" document, made of a header row plus its detail rows, through
' the shared book helpers. GetEntityObject queries the header table and then the detail table for
' the same document number, and maps their columns onto a CLS_QueAprendioInfo and its Detalle
' list. Insert and Update turn that object back into column/value lists, one for the header and
' one per detail, and hand them to InsertinBook or UpdateinBook under BookName. All three methods
' use CONFIG.SystemConnectionString and rethrow any failure with the class and method name
' prefixed.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Dictionary
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_QueAprendioDAL

  ''' <summary>
  ''' The table names used in GetEntityObject's queries come from looking up this book name, not
  ''' from the table-name constants below.
  ''' </summary>
  Public Const BookName As String = "que aprendio"
  Public Const SubSetName As String = "SubSet-que aprendio"
  Public Const HeaderTableName As String = "dbENC32"
  Public Const DetailTableName As String = "dbDET32"

  ''' <summary>
  ''' If no header row matches, a new object with its default values is still returned, and the
  ''' detail query still runs for the same Id.
  ''' </summary>
  Public Function GetEntityObject(ByVal Id As Integer) As CLS_QueAprendioInfo
    Try
      Dim TableName As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
      Dim DTableName As String = GetDetailTableName(BookName, CONFIG.SystemConnectionString)
      Dim Sql As String = String.Format("Select * from {0} where num_doc = {1}", TableName, Id)
      Dim Dt As DataTable = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)

      GetEntityObject = New CLS_QueAprendioInfo
      If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then

        ' Only row 0 is read, and a null header column falls back to an empty string.
        GetEntityObject.Id = Iif(IsDBNull(Dt.Rows(0).Item("Num_Doc")), "", Dt.Rows(0).Item("Num_Doc"))
        GetEntityObject.Observaciones = Iif(IsDBNull(Dt.Rows(0).Item("txt40")), "", Dt.Rows(0).Item("txt40"))

      End If

      ' Because of the num_doc>0 condition, an Id of zero or below never yields detail rows,
      ' whatever the header query returned.
      Sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DTableName, Id)
      Dt = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)

      Dim e As CLS_QueAprendioDETInfo
      Dim det As List(Of CLS_QueAprendioDETInfo) = New List(Of CLS_QueAprendioDETInfo)
      If Not Dt Is Nothing Then
        If Dt.Rows.Count > 0 Then
          For Each Registro As DataRow In Dt.Rows
            e = New CLS_QueAprendioDETInfo
            ' A null cve51 becomes 0 and a null txt41 becomes an empty string; details are
            ' appended in the order the query returns the rows.
            e.Clave = Iif(IsDBNull(Registro.Item("cve51")), 0, Registro.Item("cve51"))
            e.Descripcion = Iif(IsDBNull(Registro.Item("txt41")), "", Registro.Item("txt41"))
            GetEntityObject.Detalle.Add(e)
          Next
        End If
      End If

    Catch ex As Exception
      ' The new exception carries only the text, such as "CLS_QueAprendioDAL.GetEntityObject: "
      ' followed by the original message, and the same text is also written to the console.
      Dim exception As String = String.Format("CLS_QueAprendioDAL.GetEntityObject: {0}", ex.Message)
      System.Console.WriteLine(exception)
      Throw New Exception(exception)
    End Try
  End Function

  ''' <summary>
  ''' Two details, for example, give a header list holding only txt40 and an fvListList of two inner
  ''' lists of two values each (cve51, txt41). These are the same column names GetEntityObject
  ''' reads. The Integer from InsertinBook is returned unchanged.
  ''' </summary>
  Public Function Insert(ByVal EntityObject As CLS_QueAprendioInfo) As Integer
    Try
      If Not EntityObject Is Nothing Then
        With EntityObject
          Dim fvList As List(Of CLS_FieldValues)
          Dim fvListList As List(Of List(Of CLS_FieldValues))
          Dim fvListDetail As List(Of CLS_FieldValues)
          fvList = New List(Of CLS_FieldValues)
          With EntityObject
            fvList.Add(New CLS_FieldValues("txt40", .Observaciones, FieldType.Text))
          End With
          fvListList = New List(Of List(Of CLS_FieldValues))
          For Each Detail As CLS_QueAprendioDETInfo In EntityObject.Detalle
            fvListDetail = New List(Of CLS_FieldValues)
            With Detail
              fvListDetail.Add(New CLS_FieldValues("cve51", .Clave, FieldType.Key))
              fvListDetail.Add(New CLS_FieldValues("txt41", .Descripcion, FieldType.Memo))
            End With
            fvListList.Add(fvListDetail)
          Next
          Return InsertinBook(BookName, fvList, fvListList, CONFIG.SystemConnectionString)
        End With
      Else
        ' This throw is caught by the Catch below, so the caller receives it re-wrapped with the
        ' method prefix.
        Throw New Exception("No recibí el parámetro de Dias Inhabiles.")
      End If
    Catch ex As Exception
      Dim exception As String = String.Format("CLS_DiasInhabilesDAL.Insert: {0}", ex.Message)
      System.Console.WriteLine(exception)
      Throw New Exception(exception)
    End Try
  End Function

  ''' <summary>
  ''' The field lists match Insert's, and .Id is also passed to UpdateinBook to identify the
  ''' document; the detail lists are rebuilt in full from Detalle on every call.
  ''' </summary>
  Public Function Update(ByVal EntityObject As CLS_QueAprendioInfo) As Integer
    Try
      If Not EntityObject Is Nothing Then
        With EntityObject
          Dim fvList As List(Of CLS_FieldValues)
          Dim fvListList As List(Of List(Of CLS_FieldValues))
          Dim fvListDetail As List(Of CLS_FieldValues)
          fvList = New List(Of CLS_FieldValues)
          With EntityObject
            fvList.Add(New CLS_FieldValues("txt40", .Observaciones, FieldType.Text))
          End With
          fvListList = New List(Of List(Of CLS_FieldValues))
          For Each Detail As CLS_QueAprendioDETInfo In EntityObject.Detalle
            fvListDetail = New List(Of CLS_FieldValues)
            With Detail
              fvListDetail.Add(New CLS_FieldValues("cve51", .Clave, FieldType.Key))
              fvListDetail.Add(New CLS_FieldValues("txt41", .Descripcion, FieldType.Memo))
            End With
            fvListList.Add(fvListDetail)
          Next
          Return UpdateinBook(BookName, fvList, fvListList, .Id, CONFIG.SystemConnectionString)
        End With
      Else
        Throw New Exception("No recibí el parámetro de Que AprendioI.")
      End If
    Catch ex As Exception
      Dim exception As String = String.Format("CLS_QueAprendioIDAL.Update: {0}", ex.Message)
      System.Console.WriteLine(exception)
      Throw New Exception(exception)
    End Try
  End Function

End Class
End Namespace
