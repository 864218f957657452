' Reads and writes the header record of the book named by BookName. GetEntityObject gets a table
' name from GetHeaderTableName, selects the row whose num_doc equals the requested Id and copies
' its columns into a CLS_RelojInfo. Insert and Update go the other way: they turn the entity's
' properties into a list of column name, value and field type entries and hand that list to
' InsertinBook. Every call uses the shared SystemConnectionString, and the class keeps no instance
' state, so its methods can be called in any order.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_RelojDAL

#Region "Constantes"
    'Constantes
    Public Const BookName As String = "Reloj"
    ''' <summary>
    ''' Built at compile time from BookName, so with the current value it reads "SubSet-Reloj";
    ''' changing BookName changes this constant as well.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" & BookName
    Public Const HeaderTableName As String = "dbENC80"
    Public Const DetailTableName As String = "dbDET80"
#End Region

#Region "Constructores"
    ''' <summary>
    ''' The class holds no fields, so an instance is only a handle for calling the methods; all data
    ''' comes in through arguments and the shared connection string.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Metodos Generador"
    ''' <summary>
    ''' Obtiene un objeto(fila) Reloj.
    ''' </summary>
    ''' <param name="Id">Id del Reloj que se quiere obtener</param>
    ''' <returns></returns>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_RelojInfo
        ' Any failure in here is rewrapped by the Catch below, including an empty or misspelled
        ' column name in the Item lookups, which DataRow rejects with an exception.
        Try
            'Definimos Nombre del Objeto que tiene los Detalles,es el mismo que el nombre dado al Libro, es  la ultima parte de los arboles
            Dim eObjectName As String = GetHeaderTableName(BookName, SystemConnectionString)
            ' Id is an Integer, so it goes into the SQL text as plain digits; for Id 42 the query
            ' ends with "where num_doc = 42", and the table name comes from the line above.
            Dim mDataTable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", eObjectName, Id), SystemConnectionString)
            ' The entity is created before the row check, so an empty or Nothing result still
            ' returns a new, unfilled instance rather than Nothing; callers must inspect its
            ' contents to tell that no record matched.
            Dim EntityObject As New CLS_RelojInfo
            ' Only Rows(0) is read; if more than one row shared the num_doc, the rest would be
            ' ignored.
            If Not mDataTable Is Nothing AndAlso mDataTable.Rows.Count > 0 Then
                With EntityObject
                    ' IIf evaluates both of its branches, so Item is read even when the value is
                    ' DBNull; a DBNull column yields an empty string, which is then converted to
                    ' the property's type on assignment.
                    .Id = IIf(IsDBNull(mDataTable.Rows(0).Item("Num_Doc")), "", mDataTable.Rows(0).Item("Num_Doc"))
                    ' txt161 is the only column here that Insert and Update send as Texto; the cve
                    ' columns below go back as Numero.
                    .JefeDelTrabajador = IIf(IsDBNull(mDataTable.Rows(0).Item("txt161")), "", mDataTable.Rows(0).Item("txt161"))
                    .PermitirChecar = IIf(IsDBNull(mDataTable.Rows(0).Item("cve122")), "", mDataTable.Rows(0).Item("cve122"))
                    .RequiereChecar = IIf(IsDBNull(mDataTable.Rows(0).Item("cve123")), "", mDataTable.Rows(0).Item("cve123"))
                    .PagoHorasExtras = IIf(IsDBNull(mDataTable.Rows(0).Item("cve124")), "", mDataTable.Rows(0).Item("cve124"))
                    .HorarioFlexible = IIf(IsDBNull(mDataTable.Rows(0).Item("cve125")), "", mDataTable.Rows(0).Item("cve125"))
                    .PrimaDominical = IIf(IsDBNull(mDataTable.Rows(0).Item("cve126")), "", mDataTable.Rows(0).Item("cve126"))
                    .FestivosTrabajados = IIf(IsDBNull(mDataTable.Rows(0).Item("cve127")), "", mDataTable.Rows(0).Item("cve127"))

                End With
            End If
            Return EntityObject
        Catch ex As Exception
            ' The class and method name are put in front of the message, which is printed and then
            ' rethrown as a plain Exception, so callers keep the text but not the original
            ' exception type or stack trace.
            Dim strException As String = String.Format("CLS_RelojDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strException)
            Throw New Exception(strException)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un nuevo Reloj.
    ''' </summary>
    ''' <param name="EntityObject">Objeto Reloj a insertar</param>
    ''' <returns>Id generado para el nuevo objeto(Reloj)</returns>
    Public Function Insert(ByVal EntityObject As CLS_RelojInfo) As Integer
        Try
            ' A Nothing argument is rejected before any list is built; the Catch below rethrows it
            ' with the method prefix.
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Reloj.")
            ' Each entry pairs a column name with a property value and a field type; these are the
            ' same seven columns GetEntityObject reads, so a column added to one method needs
            ' adding to the other.
            Dim FieldValuesList As New List(Of CLS_FieldValues)
            With EntityObject
                FieldValuesList.Add(New CLS_FieldValues("txt161", .JefeDelTrabajador, ModEnums.FieldType.Texto))
                FieldValuesList.Add(New CLS_FieldValues("cve122", .PermitirChecar, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve123", .RequiereChecar, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve124", .PagoHorasExtras, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve125", .HorarioFlexible, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve126", .PrimaDominical, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve127", .FestivosTrabajados, ModEnums.FieldType.Numero))
            End With
            ' Nothing is passed as the third argument, and the Integer that InsertinBook returns
            ' becomes this method's result.
            Return InsertinBook(BookName, FieldValuesList, Nothing, SystemConnectionString)
        Catch ex As Exception
            Dim strException As String = String.Format("CLS_RelojDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strException)
            Throw New Exception(strException)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un nuevo Reloj.
    ''' </summary>
    ''' <param name="EntityObject">Objeto Reloj a insertar</param>
    ''' <returns>Id generado para el nuevo objeto(Reloj)</returns>
    Public Function Update(ByVal EntityObject As CLS_RelojInfo) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Reloj.")
            ' Builds the same seven entries, in the same order and with the same field types, as
            ' Insert.
            Dim FieldValuesList As New List(Of CLS_FieldValues)
            With EntityObject
                FieldValuesList.Add(New CLS_FieldValues("txt161", .JefeDelTrabajador, ModEnums.FieldType.Texto))
                FieldValuesList.Add(New CLS_FieldValues("cve122", .PermitirChecar, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve123", .RequiereChecar, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve124", .PagoHorasExtras, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve125", .HorarioFlexible, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve126", .PrimaDominical, ModEnums.FieldType.Numero))
                FieldValuesList.Add(New CLS_FieldValues("cve127", .FestivosTrabajados, ModEnums.FieldType.Numero))
            End With
            Return InsertinBook(BookName, FieldValuesList, Nothing, SystemConnectionString)
        Catch ex As Exception
            Dim strException As String = String.Format("CLS_RelojDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strException)
            Throw New Exception(strException)
        End Try
    End Function
#End Region

End Class
End Namespace
