' Reads, inserts and updates branch records stored in the "sucursal" book, and fetches the list of
' branches for a company. The read path runs a direct SQL select on the book's header table and
' copies its columns into a CLS_SucursalInfo. The write paths turn that same object into a list of
' column/value/type triples and hand it to the eBOOK insert or update helpers. Every call uses the
' system connection string from [GLOBAL].CONFIG. Each method catches any exception, writes a
' message prefixed with the class and method name to the console, and throws a new exception with
' that message.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects
Namespace DataLayer


    ''' <summary>
    ''' Has no instance state beyond the constants, so one instance can serve any number of calls;
    ''' the column names and type tags below must match the sucursal book's schema.
    ''' </summary>
    Public Class CLS_SucursalDAL
        ''' <summary>
        ''' BookName is the key passed to the header-table lookup, InsertinBook and UpdateinBook, so
        ''' changing it redirects every operation in this class.
        ''' </summary>
        Public Const BookName As String = "sucursal"
        Public Const SubSetName As String = "SubSet-sucursal"
        Public Const HeaderTableName As String = "dbENC7"
        Public Const DetailTableName As String = "dbDET7"
        'Funciones Genericas
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_SucursalInfo
            Try
                ' The table name is resolved at run time from BookName through the system
                ' connection, so the select follows whatever header table the book maps to.
                Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
                ' Id is an Integer, so it formats as plain digits with no quoting; for example Id
                ' 42 gives "Select * from <header table> where Num_doc = 42".
                Dim strSQL As String = String.Format("Select * from {0} where Num_doc = {1}", HeaderTable, Id)
                Dim d As DataTable = SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)
                Dim _Info As New CLS_SucursalInfo
                ' When nothing matches, the method returns a freshly constructed CLS_SucursalInfo
                ' with default property values rather than Nothing, so callers cannot detect a
                ' missing record by a null check.
                If Not d Is Nothing AndAlso d.Rows.Count > 0 Then
                    ' Only Rows(0) is read, so any further rows with the same Num_doc are ignored;
                    ' IIf evaluates both branches, which is harmless here because indexing a
                    ' DBNull cell does not throw, and a null cell is replaced by "" before
                    ' assignment.
                    _Info.Id = IIf(IsDBNull(d.Rows(0)("num_doc")), "", d.Rows(0)("num_doc"))
                    _Info.Clave = IIf(IsDBNull(d.Rows(0)("cve16")), "", d.Rows(0)("cve16"))
                    _Info.Sucursal = IIf(IsDBNull(d.Rows(0)("txt12")), "", d.Rows(0)("txt12"))
                    _Info.RegistroPatronal = IIf(IsDBNull(d.Rows(0)("txt163")), "", d.Rows(0)("txt163"))
                    _Info.Empresa = IIf(IsDBNull(d.Rows(0)("cve349")), "", d.Rows(0)("cve349"))
                    _Info.Nombre = IIf(IsDBNull(d.Rows(0)("txt576")), "", d.Rows(0)("txt576"))
                    _Info.Gerente = IIf(IsDBNull(d.Rows(0)("txt13")), "", d.Rows(0)("txt13"))
                    _Info.Calle = IIf(IsDBNull(d.Rows(0)("txt318")), "", d.Rows(0)("txt318"))
                    _Info.Colonia = IIf(IsDBNull(d.Rows(0)("txt317")), "", d.Rows(0)("txt317"))
                    _Info.Poblacion = IIf(IsDBNull(d.Rows(0)("txt316")), "", d.Rows(0)("txt316"))
                    _Info.Municipio = IIf(IsDBNull(d.Rows(0)("txt315")), "", d.Rows(0)("txt315"))
                    _Info.Estado = IIf(IsDBNull(d.Rows(0)("txt314")), "", d.Rows(0)("txt314"))
                    ' The num columns are also defaulted to "" when null, so the conversion to
                    ' each property's declared type decides what an empty value becomes.
                    _Info.CodigoPostal = IIf(IsDBNull(d.Rows(0)("num148")), "", d.Rows(0)("num148"))
                    _Info.Telefono1 = IIf(IsDBNull(d.Rows(0)("num149")), "", d.Rows(0)("num149"))
                    _Info.Telefono2 = IIf(IsDBNull(d.Rows(0)("num150")), "", d.Rows(0)("num150"))
                    _Info.Telefono3 = IIf(IsDBNull(d.Rows(0)("num151")), "", d.Rows(0)("num151"))
                    _Info.CuentaContable = IIf(IsDBNull(d.Rows(0)("num146")), "", d.Rows(0)("num146"))
                    _Info.Numero = IIf(IsDBNull(d.Rows(0)("txt389")), "", d.Rows(0)("txt389"))
                    _Info.RFC = IIf(IsDBNull(d.Rows(0)("txt492")), "", d.Rows(0)("txt492"))
                    _Info.NoAfiliacion = IIf(IsDBNull(d.Rows(0)("txt493")), "", d.Rows(0)("txt493"))
                    ' From here on the columns use full names instead of coded ones; if any named
                    ' column is absent from the table, the row indexer throws and the catch block
                    ' reports it.
                    _Info.NOMCOMERCIAL = IIf(IsDBNull(d.Rows(0)("NOMCOMERCIAL")), "", d.Rows(0)("NOMCOMERCIAL"))
                    _Info.REPRESENTANTE1 = IIf(IsDBNull(d.Rows(0)("REPRESENTANTE1")), "", d.Rows(0)("REPRESENTANTE1"))
                    _Info.OCUPACION1 = IIf(IsDBNull(d.Rows(0)("OCUPACION1")), "", d.Rows(0)("OCUPACION1"))
                    _Info.REPRESENTANTE2 = IIf(IsDBNull(d.Rows(0)("REPRESENTANTE2")), "", d.Rows(0)("REPRESENTANTE2"))
                    _Info.OCUPACION2 = IIf(IsDBNull(d.Rows(0)("OCUPACION2")), "", d.Rows(0)("OCUPACION2"))
                    _Info.Refunica = IIf(IsDBNull(d.Rows(0)("refunica")), "", d.Rows(0)("refunica"))
                    _Info.Subclave = IIf(IsDBNull(d.Rows(0)("subclave")), "", d.Rows(0)("subclave"))
                    _Info.SERIE_TIMBRADO = IIf(IsDBNull(d.Rows(0)("SERIE_TIMBRADO")), "", d.Rows(0)("SERIE_TIMBRADO"))
                End If
                Return _Info
            Catch ex As Exception
                ' The new exception carries only the message text, so the original exception type
                ' and stack trace do not reach the caller.
                Dim errorMSG As String = String.Format("CLS_SucursalDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(errorMSG)
                Throw New Exception(errorMSG)
            End Try
        End Function

        Public Function Insert(ByVal EntityObject As CLS_SucursalInfo) As Integer
            Try
                ' A null entity skips straight to the Else branch, whose exception is itself
                ' caught below and rethrown with the method prefix.
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        ' The 27 triples follow the same column order as GetEntityObject, except
                        ' num_doc; a column added to the read must also be added here and in
                        ' Update to round-trip.
                        Dim _FieldsValues As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' The third argument tags the value type for the eBOOK layer:
                            ' TypeString for the cve columns and subclave, TypeNumerico for the
                            ' num columns and refunica, TypeVariedades for the rest.
                            _FieldsValues.Add(New CLS_FieldValues("cve16", .Clave, eBOOK.DataLayer.ModEnums.FieldType.TypeString))
                            _FieldsValues.Add(New CLS_FieldValues("txt12", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt163", .RegistroPatronal, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("cve349", .Empresa, eBOOK.DataLayer.ModEnums.FieldType.TypeString))
                            _FieldsValues.Add(New CLS_FieldValues("txt576", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt13", .Gerente, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt318", .Calle, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt317", .Colonia, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt316", .Poblacion, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt315", .Municipio, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt314", .Estado, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            ' Postal code, telephones and account are sent as numeric although
                            ' GetEntityObject can load them as "" when null, so their properties
                            ' must hold something the eBOOK layer accepts as a number.
                            _FieldsValues.Add(New CLS_FieldValues("num148", .CodigoPostal, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("num149", .Telefono1, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("num150", .Telefono2, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("num151", .Telefono3, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("num146", .CuentaContable, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("txt389", .Numero, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt492", .RFC, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt493", .NoAfiliacion, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("NOMCOMERCIAL", .NOMCOMERCIAL, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("REPRESENTANTE1", .REPRESENTANTE1, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("OCUPACION1", .OCUPACION1, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("REPRESENTANTE2", .REPRESENTANTE2, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("OCUPACION2", .OCUPACION2, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("refunica", .Refunica, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("subclave", .Subclave, eBOOK.DataLayer.ModEnums.FieldType.TypeString))
                            _FieldsValues.Add(New CLS_FieldValues("SERIE_TIMBRADO", .SERIE_TIMBRADO, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                        End With
                        ' Passing Nothing for the detail lines means only header fields are
                        ' written; no detail rows are created.
                        Dim _lineasDet As List(Of List(Of CLS_FieldValues)) = Nothing
                        ' The method returns whatever id InsertinBook reports for the new record.
                        Dim id As Integer = eBOOK.DataLayer.Functions.InsertinBook(BookName, _FieldsValues, _lineasDet, [GLOBAL].CONFIG.SystemConnectionString)
                        Return id
                    End With
                Else
                    ' Because this throw is inside the Try, the caller actually receives
                    ' "CLS_SucursalDAL.Insert: No recibí el parámetro de .".
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                ' Same wrapping as GetEntityObject: the message prefix names the failing method,
                ' and the original exception is not attached.
                Dim errorMSG As String = String.Format("CLS_SucursalDAL.Insert: {0}", ex.Message)
                Console.WriteLine(errorMSG)
                Throw New Exception(errorMSG)
            End Try
        End Function

        Public Function Update(ByVal EntityObject As CLS_SucursalInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        ' This list must stay identical to the one in Insert; a column left out
                        ' here is not passed to UpdateinBook.
                        Dim _FieldsValues As New List(Of CLS_FieldValues)
                        With EntityObject
                            _FieldsValues.Add(New CLS_FieldValues("cve16", .Clave, eBOOK.DataLayer.ModEnums.FieldType.TypeString))
                            _FieldsValues.Add(New CLS_FieldValues("txt12", .Sucursal, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt163", .RegistroPatronal, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("cve349", .Empresa, eBOOK.DataLayer.ModEnums.FieldType.TypeString))
                            _FieldsValues.Add(New CLS_FieldValues("txt576", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt13", .Gerente, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt318", .Calle, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt317", .Colonia, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt316", .Poblacion, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt315", .Municipio, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt314", .Estado, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("num148", .CodigoPostal, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("num149", .Telefono1, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("num150", .Telefono2, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("num151", .Telefono3, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("num146", .CuentaContable, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("txt389", .Numero, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt492", .RFC, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("txt493", .NoAfiliacion, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("NOMCOMERCIAL", .NOMCOMERCIAL, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("REPRESENTANTE1", .REPRESENTANTE1, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("OCUPACION1", .OCUPACION1, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("REPRESENTANTE2", .REPRESENTANTE2, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("OCUPACION2", .OCUPACION2, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                            _FieldsValues.Add(New CLS_FieldValues("refunica", .Refunica, eBOOK.DataLayer.ModEnums.FieldType.TypeNumerico))
                            _FieldsValues.Add(New CLS_FieldValues("subclave", .Subclave, eBOOK.DataLayer.ModEnums.FieldType.TypeString))
                            _FieldsValues.Add(New CLS_FieldValues("SERIE_TIMBRADO", .SERIE_TIMBRADO, eBOOK.DataLayer.ModEnums.FieldType.TypeVariedades))
                        End With
                        ' As in Insert, no detail lines are passed, so only header fields are
                        ' sent.
                        Dim _lineasDet As List(Of List(Of CLS_FieldValues)) = Nothing
                        ' The record to change is identified by .Id passed as a separate argument,
                        ' not by a field in the list, so Id must hold the value stored in num_doc.
                        Dim Result As Integer = eBOOK.DataLayer.Functions.UpdateinBook(BookName, _FieldsValues, _lineasDet, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                        ' Result is returned exactly as UpdateinBook reports it; this method does
                        ' not interpret it.
                        Return Result
                    End With
                Else
                    ' Caught by the handler below, so callers see the message prefixed with
                    ' "CLS_SucursalDAL.Update: ".
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                Dim errorMSG As String = String.Format("CLS_SucursalDAL.Update: {0}", ex.Message)
                Console.WriteLine(errorMSG)
                Throw New Exception(errorMSG)
            End Try
        End Function

#Region "CATALOGOS"
        ''' <summary>
        ''' Returns the stored procedure's result table unchanged; the columns depend entirely on
        ''' the procedure.
        ''' </summary>
        Public Function GetCatalogoSucursal(ByVal Empresa As String) As DataTable
            Try
                ' A null Empresa becomes an empty string, and single quotes are doubled so the
                ' value stays one SQL literal; for example O'Hara is sent as 'O''Hara'.
                Dim strSQL As String = String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoSucursalesByEmpresa_ '{0}'", If(Empresa, "").Replace("'", "''"))
                ' Unlike GetEntityObject, this call passes 3000 as a third argument to
                ' ExecuteDatatable.
                Dim d As DataTable = SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString, 3000)
                Return d
            Catch ex As Exception
                ' Failures from the procedure or the connection are reported with this method's
                ' name and rethrown.
                Dim errorMSG As String = String.Format("CLS_SucursalDAL.GetCatalogoSucursal: {0}", ex.Message)
                Console.WriteLine(errorMSG)
                Throw New Exception(errorMSG)
            End Try
        End Function

#End Region
    End Class
End Namespace
