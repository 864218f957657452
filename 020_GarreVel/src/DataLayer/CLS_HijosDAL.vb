' Reads and writes records of the "Hijos" book, which holds a header row with a name and detail
' rows that each hold a child's name, age and birth date. GetEntityObject looks up the book's
' header and detail tables from the book name, queries both by document number and maps the rows
' into a CLS_hijosInfo and its Detalle list. Insert and Update flatten that same object into
' field/value lists keyed by column name and pass them to the book functions, so all three methods
' must use the same column names. Every method reports a failure by printing it and rethrowing an
' exception prefixed with its class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_HijosDAL


    ''' <summary>
    ''' Key used to look up the book's tables and to insert or update its records.
    ''' </summary>
    Public Const BookName As String = "Hijos"
    Public Const SubSetName As String = "SubSet-Hijos"
    ''' <summary>
    ''' GetEntityObject declares locals with the same names as these two constants, so its queries
    ''' use the table names resolved at run time from BookName instead.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC184"
    Public Const DetailTableName As String = "dbDET184"

    Public Sub New()

    End Sub


    ''' <summary>
    '''  Obtiene un objeto del Libro de Hijos.
    ''' </summary>
    ''' <param name="Id">Clave del Objeto</param>
    ''' <returns>Objeto CLS_HijosInfo</returns>
    ''' <remarks>No aplica</remarks>
    Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_hijosInfo
        Try
            ' Both table names are looked up from the book on every call, before either data query
            ' runs.
            Dim HeaderTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim DetailTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)


            ' Id is formatted straight into the SQL text, so for Id = 7 the filter reads "where
            ' num_doc = 7".
            Dim sSql As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            Dim dtHijo As DataTable = DataAccess.SqlHelper.ExecuteDatatable(sSql, [GLOBAL].CONFIG.SystemConnectionString)


            Dim oHijos As New EntityObjects.CLS_hijosInfo()

            ' When no header row is found, the object keeps its default values, yet the detail
            ' query below still runs and can still fill Detalle.
            If dtHijo IsNot Nothing AndAlso dtHijo.Rows.Count > 0 Then
                With oHijos
                    .Id = CType(IIf(IsDBNull(dtHijo.Rows(0)("Num_Doc")), "", dtHijo.Rows(0)("Num_Doc")), Integer)
                    ' A null column is replaced before conversion, so a missing name becomes "".
                    .Nombre = CType(IIf(IsDBNull(dtHijo.Rows(0)("txt465")), "", dtHijo.Rows(0)("txt465")), String)
                End With
            End If

            ' Details are matched by the same num_doc as the header, and the num_doc>0 guard means
            ' an Id of 0 or below never returns details.
            sSql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
            dtHijo = DataAccess.SqlHelper.ExecuteDatatable(sSql, [GLOBAL].CONFIG.SystemConnectionString)

            Dim oDetallesHijos As New List(Of EntityObjects.CLS_hijosDETInfo)()

            'Datos generales
            If dtHijo IsNot Nothing AndAlso dtHijo.Rows.Count > 0 Then
                For Each oRow As DataRow In dtHijo.Rows
                    Dim oDetalleHijos As New EntityObjects.CLS_hijosDETInfo()
                    With oDetalleHijos
                        .Nombre = CType(IIf(IsDBNull(oRow("txt466")), "", oRow("txt466")), String)
                        ' A null age becomes 0 and a null birth date becomes Date.MinValue, so
                        ' callers cannot tell a missing value from these defaults.
                        .Edad = CType(IIf(IsDBNull(oRow("num247")), 0, oRow("num247")), Double)
                        .FechaNacimiento = CType(IIf(IsDBNull(oRow("fha467")), Date.MinValue, oRow("fha467")), Date)
                    End With
                    ' Each detail is added directly to the header object's Detalle list, in query
                    ' order.
                    oHijos.Detalle.Add(oDetalleHijos)
                Next
            End If

            Return oHijos

        Catch oEx As Exception
            ' The new exception carries only the prefixed text, for example
            ' "CLS_HijosDAL.GetEntityObject: " followed by the original message.
            Dim strMessage As String = String.Format("CLS_HijosDAL.GetEntityObject: {0}", oEx.Message)
            Console.WriteLine(strMessage)
            Throw New Exception(strMessage)
        End Try
    End Function


    ''' <summary>
    ''' Inserta un nuevo objeto en el libro de Hijos
    ''' </summary>
    ''' <param name="EntityObject">Objeto CLS_HijosInfo a insertar</param>
    ''' <returns>Clave del objeto insertado</returns>
    ''' <remarks>No aplica</remarks>
    Public Function Insert(EntityObject As EntityObjects.CLS_hijosInfo) As Integer
        Try
            ' A Nothing argument throws here and the Catch below rewraps it, so the caller sees
            ' "CLS_HijosDAL.Insert: No recibí un parámetro valido para Hijos.".
            If EntityObject IsNot Nothing Then
                Dim _Hijo As EntityObjects.CLS_hijosInfo = EntityObject
                With _Hijo
                    Dim oFields As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Only the name is written to the header, and unlike the detail fields it
                        ' is added without an explicit field type.
                        oFields.Add(New CLS_FieldValues("txt465", .Nombre))
                    End With

                    Dim oDetails As New List(Of List(Of CLS_FieldValues))
                    ' Builds one inner list per detail with the same three columns that
                    ' GetEntityObject reads back; an empty Detalle yields an empty outer list.
                    For Each EF As EntityObjects.CLS_hijosDetInfo In EntityObject.Detalle
                        Dim oFieldsDet As New List(Of CLS_FieldValues)
                        With EF
                            oFieldsDet.Add(New CLS_FieldValues("txt466", .Nombre, ModEnums.FieldType.eftString))
                            oFieldsDet.Add(New CLS_FieldValues("num247", .Edad, ModEnums.FieldType.eftNumber))
                            oFieldsDet.Add(New CLS_FieldValues("fha467", .FechaNacimiento, ModEnums.FieldType.eftDateTime))
                        End With
                        oDetails.Add(oFieldsDet)
                    Next

                    ' The key returned by the book insert becomes this method's result.
                    Return Functions.InsertinBook(BookName, oFields, oDetails, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para Hijos.")
            End If


        Catch oEx As Exception
            Dim strMessage As String = String.Format("CLS_HijosDAL.Insert: {0}", oEx.Message)
            Console.WriteLine(strMessage)
            Throw New Exception(strMessage)
        End Try
    End Function

    ''' <summary>
    ''' Actualiza un objeto del libro de Hijos
    ''' </summary>
    ''' <param name="EntityObject">Objeto CLS_hijosInfo a Actualizar</param>
    ''' <returns>Clave del objeto actualizado</returns>
    ''' <remarks>No aplica</remarks>
    Public Function Update(EntityObject As EntityObjects.CLS_HijosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                Dim _Hijos As EntityObjects.CLS_HijosInfo = EntityObject

                With _Hijos
                    Dim oFields As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Same header field as Insert, so a column change must be made in both
                        ' methods and in GetEntityObject.
                        oFields.Add(New CLS_FieldValues("txt465", .Nombre))
                    End With

                    Dim oDetails As New List(Of List(Of CLS_FieldValues))
                    For Each EF As EntityObjects.CLS_hijosDetInfo In EntityObject.Detalle
                        Dim oFieldsDet As New List(Of CLS_FieldValues)
                        With EF
                            oFieldsDet.Add(New CLS_FieldValues("txt466", .Nombre, ModEnums.FieldType.eftString))
                            oFieldsDet.Add(New CLS_FieldValues("num247", .Edad, ModEnums.FieldType.eftNumber))
                            oFieldsDet.Add(New CLS_FieldValues("fha467", .FechaNacimiento, ModEnums.FieldType.eftDateTime))
                        End With
                        oDetails.Add(oFieldsDet)
                    Next

                    ' The record to replace is chosen by the entity's Id, and the full detail list
                    ' is sent with it.
                    Return Functions.UpdateinBook(BookName, oFields, oDetails, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para Hijos.")
            End If

        Catch oEx As Exception
            Dim strMessage As String = String.Format("CLS_HijosDAL.Update: {0}", oEx.Message)
            Console.WriteLine(strMessage)
            Throw New Exception(strMessage)
        End Try
    End Function
End Class
End Namespace
