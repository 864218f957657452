' Reads and writes one "recursos necesarios 2" document: a header with a cost text and four
' numeric amounts, plus detail rows that each hold a name, a note and two numbers. GetEntityObject
' runs a header query and then a detail query on the tables looked up from BookName, filling a
' CLS_RecursosNecesarios2Info and appending one detail object per returned row. Insert and Update
' rebuild column/value lists from the same object, using the same column names the reader uses, so
' saved values read back into matching properties. Every method wraps failures in a new exception
' whose message is prefixed with the class and method name and also printed to the console.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Dictionary
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_RecursosNecesarios2DAL

  ''' <summary>
  ''' The queries use table names found by looking up this book name, not the table-name constants
  ''' below.
  ''' </summary>
  Public Const BookName As String = "recursos necesarios 2"
  Public Const SubSetName As String = "SubSet-recursos necesarios 2"
  Public Const HeaderTableName As String = "dbENC34"
  Public Const DetailTableName As String = "dbDET34"

  ''' <summary>
  ''' When no header row matches, an object with default values is still returned, and the detail
  ''' query runs anyway.
  ''' </summary>
  Public Function GetEntityObject(ByVal Id As Integer) As CLS_RecursosNecesarios2Info
    Try
      Dim TableName As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
      Dim DTableName As String = GetDetailTableName(BookName, CONFIG.SystemConnectionString)
      Dim Sql As String = String.Format("Select * from {0} where num_doc = {1}", TableName, Id)
      Dim Dt As DataTable = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)

      GetEntityObject = New CLS_RecursosNecesarios2Info
      If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
        ' Only the first header row is read; every null header column, including the num columns
        ' that Insert writes as Numeric, falls back to an empty string.
        GetEntityObject.Id = Iif(IsDBNull(Dt.Rows(0).Item("num_doc")), "", Dt.Rows(0).Item("num_doc"))
        GetEntityObject.Costos = Iif(IsDBNull(Dt.Rows(0).Item("txt439")), "", Dt.Rows(0).Item("txt439"))
        GetEntityObject.Instructor = Iif(IsDBNull(Dt.Rows(0).Item("num227")), "", Dt.Rows(0).Item("num227"))
        GetEntityObject.Recursos = Iif(IsDBNull(Dt.Rows(0).Item("num228")), "", Dt.Rows(0).Item("num228"))
        GetEntityObject.Total = Iif(IsDBNull(Dt.Rows(0).Item("num229")), "", Dt.Rows(0).Item("num229"))
        GetEntityObject.PorPersona = Iif(IsDBNull(Dt.Rows(0).Item("num230")), "", Dt.Rows(0).Item("num230"))
      End If

      ' With num_doc>0 in the filter, an Id of zero or less always returns no detail rows.
      Sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DTableName, Id)
      Dt = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)

      Dim e As CLS_RecursosNecesarios2DETInfo
      Dim det As List(Of CLS_RecursosNecesarios2DETInfo) = New List(Of CLS_RecursosNecesarios2DETInfo)
      If Not Dt Is Nothing Then
        If Dt.Rows.Count > 0 Then
          For Each Registro As DataRow In Dt.Rows
            e = New CLS_RecursosNecesarios2DETInfo
            ' Every null detail column, including the text columns txt43 and txt441, falls back to
            ' 0.
            e.Nombre = Iif(IsDBNull(Registro.Item("txt43")), 0, Registro.Item("txt43"))
            e.Nota = Iif(IsDBNull(Registro.Item("txt441")), 0, Registro.Item("txt441"))
            ' The header's num229 feeds Total, while this detail-level num229 is a separate value
            ' stored per row under the same column name.
            e.num229 = Iif(IsDBNull(Registro.Item("num229")), 0, Registro.Item("num229"))
            e.Costo = Iif(IsDBNull(Registro.Item("num232")), 0, Registro.Item("num232"))
            GetEntityObject.Detalle.Add(e)
          Next

        End If
      End If

    Catch ex As Exception
      ' Only the prefixed message text travels with the new exception; the same text is printed to
      ' the console first.
      Dim exception As String = String.Format("CLS_RecursosNecesarios2DAL.GetEntityObject: {0}", ex.Message)
      System.Console.WriteLine(exception)
      Throw New Exception(exception)
    End Try
  End Function

  ''' <summary>
  ''' The header list always holds five values: txt439 as Text and num227 to num230 as Numeric. Each
  ''' detail adds a list of four values, so three details give fvListList with three inner lists of
  ''' four. InsertinBook's Integer result is returned as is.
  ''' </summary>
  Public Function Insert(ByVal EntityObject As CLS_RecursosNecesarios2Info) As Integer
    Try
      If Not EntityObject Is Nothing Then
        With EntityObject
          Dim fvList As List(Of CLS_FieldValues)
          Dim fvListList As List(Of List(Of CLS_FieldValues))
          Dim fvListDetail As List(Of CLS_FieldValues)
          fvList = New List(Of CLS_FieldValues)
          With EntityObject
            fvList.Add(New CLS_FieldValues("txt439", .Costos, FieldType.Text))
            fvList.Add(New CLS_FieldValues("num227", .Instructor, FieldType.Numeric))
            fvList.Add(New CLS_FieldValues("num228", .Recursos, FieldType.Numeric))
            fvList.Add(New CLS_FieldValues("num229", .Total, FieldType.Numeric))
            fvList.Add(New CLS_FieldValues("num230", .PorPersona, FieldType.Numeric))
          End With
          fvListList = New List(Of List(Of CLS_FieldValues))
          For Each Detail As CLS_RecursosNecesarios2DETInfo In EntityObject.Detalle
            fvListDetail = New List(Of CLS_FieldValues)
            With Detail
              fvListDetail.Add(New CLS_FieldValues("txt43", .Nombre, FieldType.Text))
              fvListDetail.Add(New CLS_FieldValues("txt441", .Nota, FieldType.Text))
              fvListDetail.Add(New CLS_FieldValues("num229", Detail.num229, FieldType.Numeric))
              fvListDetail.Add(New CLS_FieldValues("num232", Detail.Costo, FieldType.Numeric))
            End With
            fvListList.Add(fvListDetail)
          Next
          Return InsertinBook(BookName, fvList, fvListList, CONFIG.SystemConnectionString)
        End With
      Else
        ' This throw falls into the Catch below, so callers see it prefixed with
        ' "CLS_RecursosNecesarios2DAL.Insert: ".
        Throw New Exception("No recibí el parámetro de Cursos Capacitacion 2.")
      End If
    Catch ex As Exception
      Dim exception As String = String.Format("CLS_RecursosNecesarios2DAL.Insert: {0}", ex.Message)
      System.Console.WriteLine(exception)
      Throw New Exception(exception)
    End Try
  End Function

  ''' <summary>
  ''' This method builds the same header and detail lists as Insert, and also passes .Id so
  ''' UpdateinBook targets that document; every detail in Detalle is sent again on each call.
  ''' </summary>
  Public Function Update(ByVal EntityObject As CLS_RecursosNecesarios2Info) As Integer
    Try
      If Not EntityObject Is Nothing Then
        With EntityObject
          Dim fvList As List(Of CLS_FieldValues)
          Dim fvListList As List(Of List(Of CLS_FieldValues))
          Dim fvListDetail As List(Of CLS_FieldValues)
          fvList = New List(Of CLS_FieldValues)
          With EntityObject
            fvList.Add(New CLS_FieldValues("txt439", .Costos, FieldType.Text))
            fvList.Add(New CLS_FieldValues("num227", .Instructor, FieldType.Numeric))
            fvList.Add(New CLS_FieldValues("num228", .Recursos, FieldType.Numeric))
            fvList.Add(New CLS_FieldValues("num229", .Total, FieldType.Numeric))
            fvList.Add(New CLS_FieldValues("num230", .PorPersona, FieldType.Numeric))
          End With
          fvListList = New List(Of List(Of CLS_FieldValues))
          For Each Detail As CLS_RecursosNecesarios2DETInfo In EntityObject.Detalle
            fvListDetail = New List(Of CLS_FieldValues)
            With Detail
              fvListDetail.Add(New CLS_FieldValues("txt43", .Nombre, FieldType.Text))
              fvListDetail.Add(New CLS_FieldValues("txt441", .Nota, FieldType.Text))
              fvListDetail.Add(New CLS_FieldValues("num229", Detail.num229, FieldType.Numeric))
              fvListDetail.Add(New CLS_FieldValues("num232", Detail.Costo, FieldType.Numeric))
            End With
            fvListList.Add(fvListDetail)
          Next
          Return UpdateinBook(BookName, fvList, fvListList, .Id, CONFIG.SystemConnectionString)
        End With
      Else
        Throw New Exception("No recibí el parámetro de Recursos Necesarios 2.")
      End If
    Catch ex As Exception
      ' The message is rebuilt from ex.Message, so a null-argument error from above arrives as
      ' "CLS_RecursosNecesarios2DAL.Update: " followed by the original text.
      Dim exception As String = String.Format("CLS_RecursosNecesarios2DAL.Update: {0}", ex.Message)
      System.Console.WriteLine(exception)
      Throw New Exception(exception)
    End Try
  End Function

End Class
End Namespace
