' Reads and writes Ultimo Movimiento records stored as one header row plus any number of detail
' rows that share its num_doc. GetEntityObject resolves both table names from BookName, loads the
' header into a CLS_UltimoMovimientoInfo and appends one CLS_UltimoMovimientoDETInfo per detail
' row to Detalle. Insert and Update turn the header into one column/value list and each Detalle
' entry into its own list. They then hand both to Functions.InsertinBook or
' Functions.UpdateinBook. Failures are logged to the console and rethrown with a class-and-method
' prefix.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects

Namespace DataLayer

 Public Class CLS_UltimoMovimientoDAL

#Region "ENCABEZADO"
  Public Sub New()
  End Sub

  ''' <summary>
  ''' BookName is the key passed to Functions for both table-name lookups and for the insert and
  ''' update calls.
  ''' </summary>
  Public Const BookName As String = "Ultimo Movimiento"
  Public Const SubSetName As String = "SubSet-Ultimo Movimiento"

  Public Const HeaderTableName As String = "dbENC188"
  Public Const DetailTableName As String = "dbDET188"
#End Region

#Region "METODOS PRINCIPALES"

  ''' <summary>
  ''' Builds the entity in two queries: the header fills the scalar fields, then the detail query
  ''' fills Detalle. With no header row the scalars keep their defaults while details still load, so
  ''' the result can hold detail rows under an empty header.
  ''' </summary>
  Function GetEntityObject(Id As Integer) As CLS_UltimoMovimientoInfo
    Try
      Dim _headerTableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
      Dim _detailTableName = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
      Dim dtItemObject As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", _headerTableName, Id), CONFIG.SystemConnectionString)
      Dim _oCLS_UltimoMovimientoInfo As New CLS_UltimoMovimientoInfo
      If Not dtItemObject Is Nothing AndAlso dtItemObject.Rows.Count > 0 Then
        _oCLS_UltimoMovimientoInfo.Id = IIf(IsDBNull(dtItemObject.Rows(0)("Num_Doc")) = True, "", dtItemObject.Rows(0)("Num_Doc"))
        _oCLS_UltimoMovimientoInfo.ClaveTrabajador = IIf(IsDBNull(dtItemObject.Rows(0)("cve236")) = True, "", dtItemObject.Rows(0)("cve236"))
        ' A DBNull header column becomes "" here, while the detail loop below substitutes 0,
        ' including for the date column fha476.
        _oCLS_UltimoMovimientoInfo.SueldoDiario = IIf(IsDBNull(dtItemObject.Rows(0)("num259")) = True, "", dtItemObject.Rows(0)("num259"))
        _oCLS_UltimoMovimientoInfo.SueldoVariable = IIf(IsDBNull(dtItemObject.Rows(0)("num260")) = True, "", dtItemObject.Rows(0)("num260"))
        _oCLS_UltimoMovimientoInfo.SueldoIntegrado = IIf(IsDBNull(dtItemObject.Rows(0)("num261")) = True, "", dtItemObject.Rows(0)("num261"))
        _oCLS_UltimoMovimientoInfo.SueldoIntReal = IIf(IsDBNull(dtItemObject.Rows(0)("num262")) = True, "", dtItemObject.Rows(0)("num262"))
      End If

      ' The num_doc>0 test means an Id of 0 or below never returns detail rows. For Id = 12 the
      ' text is "select * from <detail table> where (num_doc>0)and(num_doc=12)".
      dtItemObject = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", _detailTableName, Id), CONFIG.SystemConnectionString)
      Dim UltimoMovimientoDETInfoList As New List(Of CLS_UltimoMovimientoDETInfo)
      If Not dtItemObject Is Nothing AndAlso dtItemObject.Rows.Count > 0 Then
        ' Rows are appended in whatever order the query returns them; with no ORDER BY, Detalle
        ' has no guaranteed order.
        For Each dr As DataRow In dtItemObject.Rows
          Dim _oUltimoMovimientoDETInfo As New CLS_UltimoMovimientoDETInfo
          _oUltimoMovimientoDETInfo.SueldoDiario = IIf(IsDBNull(dr("num263")) = True, 0, dr("num263"))
          _oUltimoMovimientoDETInfo.SueldoVariable = IIf(IsDBNull(dr("num264")) = True, 0, dr("num264"))
          _oUltimoMovimientoDETInfo.SueldoIntegrado = IIf(IsDBNull(dr("num265")) = True, 0, dr("num265"))
          _oUltimoMovimientoDETInfo.SueldoIntReal = IIf(IsDBNull(dr("num266")) = True, 0, dr("num266"))
          _oUltimoMovimientoDETInfo.Fecha = IIf(IsDBNull(dr("fha476")) = True, 0, dr("fha476"))
          ' Detalle is not created here, so CLS_UltimoMovimientoInfo must supply a non-null list
          ' or this line throws.
          _oCLS_UltimoMovimientoInfo.Detalle.Add(_oUltimoMovimientoDETInfo)
        Next
      End If
      Return _oCLS_UltimoMovimientoInfo
    Catch ex As Exception
      Dim exceptionMessage As String = $"CLS_UltimoMovimientoDAL.GetEntityObject: {ex.Message}"
      Console.WriteLine(exceptionMessage)
      Throw New Exception(exceptionMessage)
    End Try
  End Function

  ''' <summary>
  ''' Returns the result of Functions.InsertinBook. The columns written here are the same ones
  ''' GetEntityObject reads back, so the two must change together.
  ''' </summary>
  Public Function Insert(EntityObject As CLS_UltimoMovimientoInfo) As Integer
    Try
      If (Not EntityObject Is Nothing) Then
        Dim _oListFieldValues As New List(Of CLS_FieldValues)
        With EntityObject
          _oListFieldValues.Add(New CLS_FieldValues("cve236", .ClaveTrabajador, 2))
          _oListFieldValues.Add(New CLS_FieldValues("num259", .SueldoDiario, 3))
          _oListFieldValues.Add(New CLS_FieldValues("num260", .SueldoVariable, 3))
          _oListFieldValues.Add(New CLS_FieldValues("num261", .SueldoIntegrado, 3))
          _oListFieldValues.Add(New CLS_FieldValues("num262", .SueldoIntReal, 3))
        End With
        ' Holds one inner list per Detalle entry, in Detalle order. An empty Detalle gives an
        ' empty outer list rather than Nothing.
        Dim _oListListFieldValues As New List(Of List(Of CLS_FieldValues))
        For Each detalle In EntityObject.Detalle
          Dim _oListFieldValuesDet As New List(Of CLS_FieldValues)
          With detalle
            _oListFieldValuesDet.Add(New CLS_FieldValues("num263", .SueldoDiario, 3))
            _oListFieldValuesDet.Add(New CLS_FieldValues("num264", .SueldoVariable, 3))
            _oListFieldValuesDet.Add(New CLS_FieldValues("num265", .SueldoIntegrado, 3))
            _oListFieldValuesDet.Add(New CLS_FieldValues("num266", .SueldoIntReal, 3))
            _oListFieldValuesDet.Add(New CLS_FieldValues("fha476", .Fecha, 1))
          End With
          _oListListFieldValues.Add(_oListFieldValuesDet)
        Next
        Return Functions.InsertinBook(BookName, _oListFieldValues, _oListListFieldValues, CONFIG.SystemConnectionString)
      Else
        Throw New Exception("No recibí un parámetro valido para UltimoMovimiento.")
      End If
    Catch ex As Exception
      Dim exceptionMessage As String = $"CLS_UltimoMovimientoDAL.Insert: {ex.Message}"
      Console.WriteLine(exceptionMessage)
      Throw New Exception(exceptionMessage)
    End Try
  End Function

  ''' <summary>
  ''' Builds the same lists as Insert but passes them to Functions.UpdateinBook together with the
  ''' entity's Id.
  ''' </summary>
  Public Function Update(EntityObject As CLS_UltimoMovimientoInfo) As Integer
    Try
      If (Not EntityObject Is Nothing) Then
        With EntityObject
          Dim _oListFieldValues As New List(Of CLS_FieldValues)
          ' This inner With targets the same object as the outer one. After it closes, the .Id in
          ' the UpdateinBook call still resolves to EntityObject through the outer With.
          With EntityObject
            _oListFieldValues.Add(New CLS_FieldValues("cve236", .ClaveTrabajador, 2))
            _oListFieldValues.Add(New CLS_FieldValues("num259", .SueldoDiario, 3))
            _oListFieldValues.Add(New CLS_FieldValues("num260", .SueldoVariable, 3))
            _oListFieldValues.Add(New CLS_FieldValues("num261", .SueldoIntegrado, 3))
            _oListFieldValues.Add(New CLS_FieldValues("num262", .SueldoIntReal, 3))
          End With
          Dim _oListListFieldValues As New List(Of List(Of CLS_FieldValues))
          For Each detalle In EntityObject.Detalle
            Dim _oListFieldValuesDet As New List(Of CLS_FieldValues)
            With detalle
              _oListFieldValuesDet.Add(New CLS_FieldValues("num263", .SueldoDiario, 3))
              _oListFieldValuesDet.Add(New CLS_FieldValues("num264", .SueldoVariable, 3))
              _oListFieldValuesDet.Add(New CLS_FieldValues("num265", .SueldoIntegrado, 3))
              _oListFieldValuesDet.Add(New CLS_FieldValues("num266", .SueldoIntReal, 3))
              _oListFieldValuesDet.Add(New CLS_FieldValues("fha476", .Fecha, 1))
            End With
            _oListListFieldValues.Add(_oListFieldValuesDet)
          Next
          Return Functions.UpdateinBook(BookName, _oListFieldValues, _oListListFieldValues,
                                           .Id, CONFIG.SystemConnectionString)
        End With
      Else
        Throw New Exception("No recibí un parámetro valido para UltimoMovimiento.")
      End If
    Catch ex As Exception
      ' Only the prefixed message survives, because the original exception is not attached as
      ' InnerException.
      Dim exceptionMessage As String = $"CLS_UltimoMovimientoDAL.Update: {ex.Message}"
      Console.WriteLine(exceptionMessage)
      Throw New Exception(exceptionMessage)
    End Try
  End Function


#End Region

 End Class

End Namespace
