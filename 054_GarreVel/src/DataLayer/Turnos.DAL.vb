' Reads and writes Turnos records kept in a header-only book. GetEntityObject resolves the header
' table from BookName, selects the row whose num_doc equals Id and copies its columns into a
' CLS_TurnosInfo. Insert and Update flatten a CLS_TurnosInfo into column/value pairs and pass them
' to Functions.InsertinBook with no detail rows. Any failure is written to the console and
' rethrown as a new Exception that carries only a prefixed message.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects

Namespace DataLayer

 Public Class CLS_TurnosDAL

#Region "ENCABEZADO"
  Public Sub New()
  End Sub

  ''' <summary>
  ''' BookName is the key every method here passes to Functions, both to resolve the header table
  ''' name and to write the record.
  ''' </summary>
  Public Const BookName As String = "Turnos"
  Public Const SubSetName As String = "SubSet-Turnos"

  Public Const HeaderTableName As String = "dbENC133"
  Public Const DetailTableName As String = "dbDET133"
#End Region

#Region "METODOS PRINCIPALES"

  ''' <summary>
  ''' Returns a new CLS_TurnosInfo filled from the first matching row. When no row matches, the
  ''' object keeps its default values instead of being Nothing, so a null check cannot detect a
  ''' missing record.
  ''' </summary>
  Function GetEntityObject(Id As Integer) As CLS_TurnosInfo
    Try
      Dim _headerTableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
      ' Id is an Integer formatted straight into the text, so Id = 7 yields "Select * from <header
      ' table> where num_doc = 7".
      Dim dtItemObject As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", _headerTableName, Id), CONFIG.SystemConnectionString)
      Dim _oCLS_TurnosInfo As New CLS_TurnosInfo
      If Not dtItemObject Is Nothing AndAlso dtItemObject.Rows.Count > 0 Then
        ' IIf evaluates both branches and returns Object, so a DBNull column becomes an empty
        ' string and each value is converted implicitly to the property's type on assignment.
        _oCLS_TurnosInfo.Id = IIf(IsDBNull(dtItemObject.Rows(0)("Num_Doc")) = True, "", dtItemObject.Rows(0)("Num_Doc"))
        _oCLS_TurnosInfo.Clave = IIf(IsDBNull(dtItemObject.Rows(0)("cve24")) = True, "", dtItemObject.Rows(0)("cve24"))
        _oCLS_TurnosInfo.Descripcion = IIf(IsDBNull(dtItemObject.Rows(0)("txt18")) = True, "", dtItemObject.Rows(0)("txt18"))
        _oCLS_TurnosInfo.Entrada1 = IIf(IsDBNull(dtItemObject.Rows(0)("txt334")) = True, "", dtItemObject.Rows(0)("txt334"))
        _oCLS_TurnosInfo.Entrada2 = IIf(IsDBNull(dtItemObject.Rows(0)("txt335")) = True, "", dtItemObject.Rows(0)("txt335"))
        _oCLS_TurnosInfo.Salida1 = IIf(IsDBNull(dtItemObject.Rows(0)("txt336")) = True, "", dtItemObject.Rows(0)("txt336"))
        _oCLS_TurnosInfo.Salida2 = IIf(IsDBNull(dtItemObject.Rows(0)("txt337")) = True, "", dtItemObject.Rows(0)("txt337"))
        _oCLS_TurnosInfo.HorasTrabajadas = IIf(IsDBNull(dtItemObject.Rows(0)("txt338")) = True, "", dtItemObject.Rows(0)("txt338"))
      End If
      Return _oCLS_TurnosInfo
    Catch ex As Exception
      ' The new Exception has no InnerException, so the original exception type and stack trace do
      ' not reach the caller.
      Dim exceptionMessage As String = $"CLS_TurnosDAL.GetEntityObject: {ex.Message}"
      Console.WriteLine(exceptionMessage)
      Throw New Exception(exceptionMessage)
    End Try
  End Function

  ''' <summary>
  ''' A Nothing argument throws inside the Try, so the caller sees that message with the
  ''' "CLS_TurnosDAL.Insert:" prefix.
  ''' </summary>
  Public Function Insert(EntityObject As CLS_TurnosInfo) As Integer
    Try
      If (Not EntityObject Is Nothing) Then
        Dim _oListFieldValues1 As New List(Of CLS_FieldValues)
        With EntityObject
          ' Column names here must match the ones GetEntityObject reads back. The third argument
          ' is the code CLS_FieldValues receives for each column.
          _oListFieldValues1.Add(New CLS_FieldValues("cve24", .Clave, 2))
          _oListFieldValues1.Add(New CLS_FieldValues("txt18", .Descripcion, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt334", .Entrada1, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt335", .Entrada2, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt336", .Salida1, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt337", .Salida2, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt338", .HorasTrabajadas, 0))

        End With

        ' Nothing is passed for detail rows, which matches GetEntityObject reading only the header
        ' table.
        Return Functions.InsertinBook(BookName, _oListFieldValues1, Nothing, CONFIG.SystemConnectionString)
      Else
        Throw New Exception("No recibí el parámetro de Turnos.")
      End If
    Catch ex As Exception
      Dim exceptionMessage As String = $"CLS_TurnosDAL.Insert: {ex.Message}"
      Console.WriteLine(exceptionMessage)
      Throw New Exception(exceptionMessage)
    End Try
  End Function

  ''' <summary>
  ''' Builds the same seven pairs as Insert and returns the result of the same
  ''' Functions.InsertinBook call, so a column change must be made here, in Insert and in
  ''' GetEntityObject together.
  ''' </summary>
  Public Function Update(EntityObject As CLS_TurnosInfo) As Integer
    Try
      If (Not EntityObject Is Nothing) Then
        Dim _oListFieldValues1 As New List(Of CLS_FieldValues)
        With EntityObject
          _oListFieldValues1.Add(New CLS_FieldValues("cve24", .Clave, 2))
          _oListFieldValues1.Add(New CLS_FieldValues("txt18", .Descripcion, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt334", .Entrada1, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt335", .Entrada2, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt336", .Salida1, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt337", .Salida2, 0))
          _oListFieldValues1.Add(New CLS_FieldValues("txt338", .HorasTrabajadas, 0))

        End With

        Return Functions.InsertinBook(BookName, _oListFieldValues1, Nothing, CONFIG.SystemConnectionString)
      Else
        Throw New Exception("No recibí el parámetro de Turnos.")
      End If
    Catch ex As Exception
      Dim exceptionMessage As String = $"CLS_TurnosDAL.Insert: {ex.Message}"
      Console.WriteLine(exceptionMessage)
      Throw New Exception(exceptionMessage)
    End Try
  End Function

#End Region

 End Class

End Namespace
