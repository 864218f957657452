' Reads, inserts and updates single branch records in the eBOOK book named by BookName, and
' returns a per-company branch catalog from a stored procedure. GetEntityObject looks up the
' book's header table at runtime and maps one row onto a CLS_SucursalInfo. Insert and Update build
' the same 27-entry list of column name, value and field type, and pass it to the book functions;
' Update also passes the entity's Id. Every method uses [GLOBAL].CONFIG.SystemConnectionString and
' handles errors the same way: it writes a prefixed message to the console and throws a new
' Exception with that text. The column names read in GetEntityObject match those written by Insert
' and Update, so a column renamed in one place must be renamed in the others for a saved value to
' read back into the same property.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports System.Data.SqlClient

Namespace DataLayer
Public Class CLS_SucursalDAL

    ''' <summary>
    ''' Book identifier passed to GetHeaderTableName, InsertinBook and UpdateinBook, so every read
    ''' and write in this class targets the same book.
    ''' </summary>
    Public Const BookName As String = "sucursal"
    Public Const SubSetName As String = "SubSet-sucursal"
    ''' <summary>
    ''' Inside GetEntityObject a local variable of the same name hides this constant, so the
    ''' header-table read there uses the name resolved at runtime, not this literal.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC7"
    Public Const DetailTableName As String = "dbDET7"

#Region "Metodos GET"

    ''' <summary>
    ''' Always returns a new CLS_SucursalInfo and never Nothing. When no header row has the given
    ''' Num_doc, the object comes back with its properties at their initial values. Only the first
    ''' matching row is mapped.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_SucursalInfo
        Try

            ' The table name is resolved from BookName on each call instead of being fixed in
            ' code, so the query follows whatever table the book is configured to use.
            Dim HeaderTableName = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Id is an Integer, so the formatted value is only digits and an optional minus sign.
            ' For example, Id = 42 gives "Select * from <table> where Num_doc = 42". Because of
            ' Select *, each column name read below must exist in that table; otherwise Item
            ' throws and the Catch block wraps the error.
            Dim oDataTable As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where Num_doc = {1}", HeaderTableName, Id), [GLOBAL].CONFIG.SystemConnectionString)

            Dim oEntityObject As New CLS_SucursalInfo
            ' Covers both a Nothing result and an empty result. In either case mapping is skipped
            ' and the caller gets the unfilled object, not an error.
            If Not oDataTable Is Nothing AndAlso oDataTable.Rows.Count > 0 Then
                ' IIf is an ordinary function, so both of its arguments are evaluated before it
                ' picks one, and the Item lookup runs even when the value is DBNull. A DBNull
                ' column becomes an empty string before it is assigned, and the same substitution
                ' is used for every property below, including the Id read back from num_doc.
                oEntityObject.Id = IIf(IsDBNull(oDataTable.Rows(0).Item("num_doc")), "", oDataTable.Rows(0).Item("num_doc"))
                oEntityObject.Clave = IIf(IsDBNull(oDataTable.Rows(0).Item("cve16")), "", oDataTable.Rows(0).Item("cve16"))
                oEntityObject.Sucursal = IIf(IsDBNull(oDataTable.Rows(0).Item("txt12")), "", oDataTable.Rows(0).Item("txt12"))
                oEntityObject.RegistroPatronal = IIf(IsDBNull(oDataTable.Rows(0).Item("txt163")), "", oDataTable.Rows(0).Item("txt163"))
                oEntityObject.Empresa = IIf(IsDBNull(oDataTable.Rows(0).Item("cve349")), "", oDataTable.Rows(0).Item("cve349"))
                oEntityObject.Nombre = IIf(IsDBNull(oDataTable.Rows(0).Item("txt576")), "", oDataTable.Rows(0).Item("txt576"))
                oEntityObject.Gerente = IIf(IsDBNull(oDataTable.Rows(0).Item("txt13")), "", oDataTable.Rows(0).Item("txt13"))
                oEntityObject.Calle = IIf(IsDBNull(oDataTable.Rows(0).Item("txt318")), "", oDataTable.Rows(0).Item("txt318"))
                oEntityObject.Colonia = IIf(IsDBNull(oDataTable.Rows(0).Item("txt317")), "", oDataTable.Rows(0).Item("txt317"))
                oEntityObject.Poblacion = IIf(IsDBNull(oDataTable.Rows(0).Item("txt316")), "", oDataTable.Rows(0).Item("txt316"))
                oEntityObject.Municipio = IIf(IsDBNull(oDataTable.Rows(0).Item("txt315")), "", oDataTable.Rows(0).Item("txt315"))
                oEntityObject.Estado = IIf(IsDBNull(oDataTable.Rows(0).Item("txt314")), "", oDataTable.Rows(0).Item("txt314"))
                ' The num-prefixed columns get the same DBNull-to-empty-string treatment as the
                ' text columns, even though Insert and Update tag them as Numeric.
                oEntityObject.CodigoPostal = IIf(IsDBNull(oDataTable.Rows(0).Item("num148")), "", oDataTable.Rows(0).Item("num148"))
                oEntityObject.Telefono1 = IIf(IsDBNull(oDataTable.Rows(0).Item("num149")), "", oDataTable.Rows(0).Item("num149"))
                oEntityObject.Telefono2 = IIf(IsDBNull(oDataTable.Rows(0).Item("num150")), "", oDataTable.Rows(0).Item("num150"))
                oEntityObject.Telefono3 = IIf(IsDBNull(oDataTable.Rows(0).Item("num151")), "", oDataTable.Rows(0).Item("num151"))
                oEntityObject.CuentaContable = IIf(IsDBNull(oDataTable.Rows(0).Item("num146")), "", oDataTable.Rows(0).Item("num146"))
                oEntityObject.Numero = IIf(IsDBNull(oDataTable.Rows(0).Item("txt389")), "", oDataTable.Rows(0).Item("txt389"))
                oEntityObject.RFC = IIf(IsDBNull(oDataTable.Rows(0).Item("txt492")), "", oDataTable.Rows(0).Item("txt492"))
                oEntityObject.NoAfiliacion = IIf(IsDBNull(oDataTable.Rows(0).Item("txt493")), "", oDataTable.Rows(0).Item("txt493"))
                ' From here on the columns have plain descriptive names instead of the prefixed
                ' coded names above. Insert and Update use exactly the same names.
                oEntityObject.NOMCOMERCIAL = IIf(IsDBNull(oDataTable.Rows(0).Item("NOMCOMERCIAL")), "", oDataTable.Rows(0).Item("NOMCOMERCIAL"))
                oEntityObject.REPRESENTANTE1 = IIf(IsDBNull(oDataTable.Rows(0).Item("REPRESENTANTE1")), "", oDataTable.Rows(0).Item("REPRESENTANTE1"))
                oEntityObject.OCUPACION1 = IIf(IsDBNull(oDataTable.Rows(0).Item("OCUPACION1")), "", oDataTable.Rows(0).Item("OCUPACION1"))
                oEntityObject.REPRESENTANTE2 = IIf(IsDBNull(oDataTable.Rows(0).Item("REPRESENTANTE2")), "", oDataTable.Rows(0).Item("REPRESENTANTE2"))
                oEntityObject.OCUPACION2 = IIf(IsDBNull(oDataTable.Rows(0).Item("OCUPACION2")), "", oDataTable.Rows(0).Item("OCUPACION2"))
                oEntityObject.Refunica = IIf(IsDBNull(oDataTable.Rows(0).Item("refunica")), "", oDataTable.Rows(0).Item("refunica"))
                oEntityObject.Subclave = IIf(IsDBNull(oDataTable.Rows(0).Item("subclave")), "", oDataTable.Rows(0).Item("subclave"))
                oEntityObject.SERIE_TIMBRADO = IIf(IsDBNull(oDataTable.Rows(0).Item("SERIE_TIMBRADO")), "", oDataTable.Rows(0).Item("SERIE_TIMBRADO"))

            End If

            ' Reached whether or not a row was found. Callers cannot tell "not found" from a
            ' record whose fields are all empty, except through the properties themselves.
            Return oEntityObject

        Catch ex As Exception
            ' Callers receive only the original message, prefixed with the class and method name.
            ' The new Exception does not attach the caught one, so its type and stack trace are
            ' not passed on.
            Dim msg As String = String.Format("CLS_SucursalDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
#End Region

#Region "Metodos INSERT"

    ''' <summary>
    ''' Returns whatever InsertinBook returns, unchanged. Id is not in the field list, so any value
    ''' set on EntityObject.Id has no effect on the insert.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_SucursalInfo) As Integer
        Try

            ' This throw happens inside the Try, so the caller sees it as the wrapped message
            ' "CLS_SucursalDAL.Insert: ..." and not as a bare exception.
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")

            ' Each entry pairs a column name with a property value and a field type. KeyType is
            ' used for cve16, cve349 and subclave, Numeric for the num columns and refunica, and
            ' TextType for all the rest.
            Dim oFieldValueList As New List(Of CLS_FieldValues)
            With EntityObject

                ' The entries follow the same order and column set as the reads in
                ' GetEntityObject. Keeping the three methods aligned means a property added here
                ' also needs a matching read and a matching Update entry.
                oFieldValueList.Add(New CLS_FieldValues("cve16", .Clave, eBOOK.DataLayer.ModEnums.FieldType.KeyType))
                oFieldValueList.Add(New CLS_FieldValues("txt12", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt163", .RegistroPatronal, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("cve349", .Empresa, eBOOK.DataLayer.ModEnums.FieldType.KeyType))
                oFieldValueList.Add(New CLS_FieldValues("txt576", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt13", .Gerente, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt318", .Calle, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt317", .Colonia, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt316", .Poblacion, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt315", .Municipio, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt314", .Estado, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("num148", .CodigoPostal, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                oFieldValueList.Add(New CLS_FieldValues("num149", .Telefono1, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                oFieldValueList.Add(New CLS_FieldValues("num150", .Telefono2, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                oFieldValueList.Add(New CLS_FieldValues("num151", .Telefono3, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                oFieldValueList.Add(New CLS_FieldValues("num146", .CuentaContable, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                oFieldValueList.Add(New CLS_FieldValues("txt389", .Numero, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt492", .RFC, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("txt493", .NoAfiliacion, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("NOMCOMERCIAL", .NOMCOMERCIAL, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("REPRESENTANTE1", .REPRESENTANTE1, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("OCUPACION1", .OCUPACION1, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("REPRESENTANTE2", .REPRESENTANTE2, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                oFieldValueList.Add(New CLS_FieldValues("OCUPACION2", .OCUPACION2, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                ' refunica is written as Numeric, although GetEntityObject reads it back through
                ' the same DBNull-to-empty-string path as the text columns.
                oFieldValueList.Add(New CLS_FieldValues("refunica", .Refunica, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                oFieldValueList.Add(New CLS_FieldValues("subclave", .Subclave, eBOOK.DataLayer.ModEnums.FieldType.KeyType))
                oFieldValueList.Add(New CLS_FieldValues("SERIE_TIMBRADO", .SERIE_TIMBRADO, eBOOK.DataLayer.ModEnums.FieldType.TextType))
            End With

            ' The list goes to the book layer together with BookName and the system connection
            ' string. This method does not name the table and writes no SQL.
            Return eBOOK.DataLayer.Functions.InsertinBook(BookName, oFieldValueList, Nothing, [GLOBAL].CONFIG.SystemConnectionString)

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_SucursalDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

#Region "Metodos UPDATE"

    ''' <summary>
    ''' Builds the same 27-entry list as Insert, then asks the book layer to overwrite the record
    ''' identified by EntityObject.Id. Its result is returned unchanged.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_SucursalInfo) As Integer
        Try

            ' As in Insert, this throw is caught below and reaches the caller with the
            ' "CLS_SucursalDAL.Update:" prefix.
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")

            ' The outer With stays open so that .Id in the UpdateinBook call resolves against
            ' EntityObject. The inner With refers to the same object and only scopes the field
            ' list.
            With EntityObject
                Dim oFieldValueList As New List(Of CLS_FieldValues)
                With EntityObject

                    ' Any change to this list should be mirrored in Insert and GetEntityObject.
                    ' Otherwise updated records and newly inserted records end up with different
                    ' columns filled.
                    oFieldValueList.Add(New CLS_FieldValues("cve16", .Clave, eBOOK.DataLayer.ModEnums.FieldType.KeyType))
                    oFieldValueList.Add(New CLS_FieldValues("txt12", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt163", .RegistroPatronal, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("cve349", .Empresa, eBOOK.DataLayer.ModEnums.FieldType.KeyType))
                    oFieldValueList.Add(New CLS_FieldValues("txt576", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt13", .Gerente, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt318", .Calle, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt317", .Colonia, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt316", .Poblacion, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt315", .Municipio, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt314", .Estado, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("num148", .CodigoPostal, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    oFieldValueList.Add(New CLS_FieldValues("num149", .Telefono1, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    oFieldValueList.Add(New CLS_FieldValues("num150", .Telefono2, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    oFieldValueList.Add(New CLS_FieldValues("num151", .Telefono3, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    oFieldValueList.Add(New CLS_FieldValues("num146", .CuentaContable, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    oFieldValueList.Add(New CLS_FieldValues("txt389", .Numero, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt492", .RFC, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("txt493", .NoAfiliacion, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("NOMCOMERCIAL", .NOMCOMERCIAL, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("REPRESENTANTE1", .REPRESENTANTE1, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("OCUPACION1", .OCUPACION1, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("REPRESENTANTE2", .REPRESENTANTE2, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("OCUPACION2", .OCUPACION2, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                    oFieldValueList.Add(New CLS_FieldValues("refunica", .Refunica, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                    oFieldValueList.Add(New CLS_FieldValues("subclave", .Subclave, eBOOK.DataLayer.ModEnums.FieldType.KeyType))
                    oFieldValueList.Add(New CLS_FieldValues("SERIE_TIMBRADO", .SERIE_TIMBRADO, eBOOK.DataLayer.ModEnums.FieldType.TextType))
                End With

                ' Id is the only value that chooses which record is changed. It is passed
                ' separately and not as an entry in the field list, so the key itself is never
                ' rewritten.
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, oFieldValueList, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
            End With

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_SucursalDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function


#End Region

#Region "Beneficiario"


    ''' <summary>
    ''' Returns the stored procedure's result table as it is, with no mapping to entity objects.
    ''' Empresa is sent as a quoted string literal inside an EXEC statement built as text.
    ''' </summary>
    Public Function GetCatalogoSucursal(ByVal Empresa As String) As DataTable
        Try

            ' A Nothing Empresa is sent as an empty string, and each single quote is doubled so
            ' the value stays inside the literal. For example, O'Neil is sent as 'O''Neil'. The
            ' extra 3000 argument is used only here and not in the other SqlHelper calls.
            Return DataAccess.SqlHelper.ExecuteDatatable(String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoSucursalesByEmpresa_ '{0}'", If(Empresa, "").Replace("'", "''")), [GLOBAL].CONFIG.SystemConnectionString, 3000)

        Catch ex As Exception
            ' Uses the same console-and-rethrow pattern as the other methods, so catalog failures
            ' also reach callers as a plain Exception with only the message text.
            Dim msg As String = String.Format("CLS_SucursalDAL.GetCatalogoSucursal: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

End Class
End Namespace
