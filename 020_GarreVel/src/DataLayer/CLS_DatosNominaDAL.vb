' Maps the payroll-data book between a database table and CLS_DatosNominaInfo objects.
' GetEntityObject looks up the book's header table by book name, selects the row whose num_doc
' matches the given Id, and copies its columns into a new info object, turning DBNull into empty
' strings or zero. Insert and Update go the other way: they pack the same nineteen columns, each
' tagged with a field type, into a list of CLS_FieldValues and hand it to the eBook layer under
' BookName, with Update also passing the object's Id. Every method catches any exception, writes a
' message with the class name and a method label to the console, and throws a new exception
' carrying that text.
Imports eBook = LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports CoreFoundation = LORVAVEX.MINETRA.CoreFoundation
Imports Config = LORVAVEX.EVRERA.GLOBAL.CONFIG

Namespace DataLayer
    ''' <summary>
    ''' Holds no instance state beyond shared constants, so each method works only from its
    ''' arguments and one instance can serve repeated calls.
    ''' </summary>
    Public Class CLS_DatosNominaDAL

        ' Propios de la clase CLS_DatosNominaDAL
        Public Const BookName As String = "Datos de Nomina"
        ''' <summary>
        ''' Built from BookName at compile time, so it evaluates to "SubSet-Datos de Nomina" and
        ''' follows any change to BookName.
        ''' </summary>
        Public Const SubSetName As String = "SubSet-" & BookName
        ''' <summary>
        ''' GetEntityObject does not read this constant; it resolves the header table at run time by
        ''' passing BookName to GetHeaderTableName.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC73"
        Public Const DetailTableName As String = "dbDET73"

        ' Métodos
        Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_DatosNominaInfo
            ' With Id = 42 the query becomes "Select * from <header table> where num_doc = 42";
            ' because Id is an Integer, the formatted value is always a bare number. Only the
            ' first returned row is read, so any further rows with the same num_doc are ignored.
            Try

                ' Obtiene el nombre de tabla de la base de datos para el libro de Datos de Nomina
                '
                Dim TableName As String = eBook.DataLayer.Functions.GetHeaderTableName(CLS_DatosNominaDAL.BookName, Config.SystemConnectionString)

                ' Arma la consulta que trae los datos generales del documento
                '
                Dim Querystring As String = String.Format("Select * from {0} where num_doc = {1}", TableName, Id)

                ' Recupera los datos generales del documento
                '
                Dim DTable As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Querystring, Config.SystemConnectionString)

                ' Crea el CLS_DatosNominaInfo al que se le asignarán los valores devueltos en el DTable
                '
                Dim eobj As New EntityObjects.CLS_DatosNominaInfo

                ' Si DTable trajo algún registro
                '
                If DTable IsNot Nothing AndAlso DTable.Rows.Count > 0 Then

                    ' Obtiene los datos generales del documento
                    '
                    eobj.Id = IIf(IsDBNull(DTable.Rows(0)("Num_Doc")) = True, "", DTable.Rows(0)("Num_Doc"))
                    ' IIf is a function, so both the DBNull test and the raw column read run every
                    ' time; a DBNull column becomes "", otherwise the column value is converted to
                    ' the property's type on assignment.
                    eobj.RFC = IIf(IsDBNull(DTable.Rows(0)("txt123")) = True, "", DTable.Rows(0)("txt123"))
                    eobj.PromComisiones = IIf(IsDBNull(DTable.Rows(0)("txt124")) = True, "", DTable.Rows(0)("txt124"))
                    eobj.CuentaBancaria = IIf(IsDBNull(DTable.Rows(0)("txt125")) = True, "", DTable.Rows(0)("txt125"))
                    eobj.ControlInterno = IIf(IsDBNull(DTable.Rows(0)("txt126")) = True, "", DTable.Rows(0)("txt126"))
                    eobj.Extra1 = IIf(IsDBNull(DTable.Rows(0)("txt127")) = True, "", DTable.Rows(0)("txt127"))
                    eobj.Extra2 = IIf(IsDBNull(DTable.Rows(0)("txt128")) = True, "", DTable.Rows(0)("txt128"))
                    eobj.Extra3 = IIf(IsDBNull(DTable.Rows(0)("txt129")) = True, "", DTable.Rows(0)("txt129"))
                    eobj.Descanso1 = IIf(IsDBNull(DTable.Rows(0)("txt130")) = True, "", DTable.Rows(0)("txt130"))
                    eobj.Descanso2 = IIf(IsDBNull(DTable.Rows(0)("txt131")) = True, "", DTable.Rows(0)("txt131"))
                    ' The cve116 to cve120 columns are the ones Insert and Update write with the
                    ' Combo field type, yet they are read here exactly like the text columns.
                    eobj.TipoNomina = IIf(IsDBNull(DTable.Rows(0)("cve116")) = True, "", DTable.Rows(0)("cve116"))
                    eobj.Turno = IIf(IsDBNull(DTable.Rows(0)("cve117")) = True, "", DTable.Rows(0)("cve117"))
                    eobj.TipoPago = IIf(IsDBNull(DTable.Rows(0)("cve118")) = True, "", DTable.Rows(0)("cve118"))
                    eobj.DerechosAPTU = IIf(IsDBNull(DTable.Rows(0)("cve119")) = True, "", DTable.Rows(0)("cve119"))
                    eobj.CuotaSindical = IIf(IsDBNull(DTable.Rows(0)("cve120")) = True, "", DTable.Rows(0)("cve120"))
                    ' From here on the column names are descriptive rather than numbered, but they
                    ' are still the names Insert and Update write, so a rename must be made in all
                    ' three methods.
                    eobj.Banco = IIf(IsDBNull(DTable.Rows(0)("banco")) = True, "", DTable.Rows(0)("banco"))
                    eobj.NumeroTarjeta = IIf(IsDBNull(DTable.Rows(0)("numero_tarjeta")) = True, "", DTable.Rows(0)("numero_tarjeta"))
                    eobj.Clave = IIf(IsDBNull(DTable.Rows(0)("CLABE")) = True, "", DTable.Rows(0)("CLABE"))

                    ' REGIMEN_CONT is written as Numerico, so DBNull reads as 0.
                    eobj.RegimenCont = IIf(IsDBNull(DTable.Rows(0)("REGIMEN_CONT")) = True, 0, DTable.Rows(0)("REGIMEN_CONT"))
                    eobj.TurnoActual = IIf(IsDBNull(DTable.Rows(0)("TURNO_ACTUAL")) = True, "", DTable.Rows(0)("TURNO_ACTUAL"))

                End If

                ' When no row matches, or the query returns no table, the caller still receives a
                ' fresh CLS_DatosNominaInfo with default property values rather than Nothing.
                Return eobj

            Catch ex As System.Exception

                ' Any failure, including one inside the lookup or query helpers, surfaces as a new
                ' exception whose message starts with "CLS_DatosNominaDAL.GetEntityObject: "; only
                ' the message text of the original exception is carried forward.
                Dim strEx As String = String.Format("CLS_DatosNominaDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(strEx)
                Throw New System.Exception(strEx)

            End Try
        End Function

        ''' <summary>
        ''' Builds nineteen name, value and type entries from the object and lets InsertinBook write
        ''' them under BookName; the object's Id is not among them, and the Integer that
        ''' InsertinBook returns is passed straight back to the caller.
        ''' </summary>
        Public Function Insert(EntityObject As EntityObjects.CLS_DatosNominaInfo) As Integer
            Try

                ' A Nothing argument reaches the Else branch, whose exception is caught by this
                ' method's own Catch, so the caller sees "CLS_DatosNominaDAL.Insert: No recibí el
                ' parámetro de DatosNomina.".
                If EntityObject IsNot Nothing Then

                    ' Inicializa la Lista de FieldValues
                    Dim lstFieldValues As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                    ' Each entry pairs a column name with the matching property and a field type:
                    ' Texto for the txt and named text columns, Combo for the cve columns and
                    ' Numerico for REGIMEN_CONT. The column names must match the ones
                    ' GetEntityObject reads, or saved values will not be read back.
                    With EntityObject

                        ' Lista de campos Generales
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt123", .RFC, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt124", .PromComisiones, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt125", .CuentaBancaria, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt126", .ControlInterno, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt127", .Extra1, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt128", .Extra2, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt129", .Extra3, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt130", .Descanso1, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt131", .Descanso2, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve116", .TipoNomina, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve117", .Turno, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve118", .TipoPago, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve119", .DerechosAPTU, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve120", .CuotaSindical, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("banco", .Banco, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("numero_tarjeta", .NumeroTarjeta, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLABE", .Clave, eBook.DataLayer.ModEnums.FieldType.Texto))
                        ' This is the only entry in the list tagged Numerico.
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("REGIMEN_CONT", .RegimenCont, eBook.DataLayer.ModEnums.FieldType.Numerico))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("TURNO_ACTUAL", .TurnoActual, eBook.DataLayer.ModEnums.FieldType.Texto))

                    End With

                    ' The third argument is passed as Nothing, as it is in the UpdateinBook call
                    ' below.
                    Return eBook.DataLayer.Functions.InsertinBook(CLS_DatosNominaDAL.BookName, lstFieldValues, Nothing, Config.SystemConnectionString)

                Else
                    Throw New System.Exception("No recibí el parámetro de DatosNomina.")
                End If
            Catch ex As System.Exception

                Dim strEx As String = String.Format("CLS_DatosNominaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(strEx)
                Throw New System.Exception(strEx)

            End Try
        End Function

        ''' <summary>
        ''' Sends the same nineteen fields as Insert, in the same order and with the same field
        ''' types, so a column added to one list must be added to the other; the row to change is
        ''' chosen by EntityObject.Id, which is not itself in the list.
        ''' </summary>
        Public Function Update(EntityObject As EntityObjects.CLS_DatosNominaInfo) As Integer
            Try

                ' As in Insert, a Nothing argument raises an exception that this method's own
                ' Catch wraps again before it reaches the caller.
                If EntityObject IsNot Nothing Then

                    ' Inicializa la Lista de FieldValues
                    Dim lstFieldValues As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                    With EntityObject

                        ' Lista de campos Generales
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt123", .RFC, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt124", .PromComisiones, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt125", .CuentaBancaria, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt126", .ControlInterno, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt127", .Extra1, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt128", .Extra2, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt129", .Extra3, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt130", .Descanso1, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt131", .Descanso2, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve116", .TipoNomina, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve117", .Turno, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve118", .TipoPago, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve119", .DerechosAPTU, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve120", .CuotaSindical, eBook.DataLayer.ModEnums.FieldType.Combo))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("banco", .Banco, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("numero_tarjeta", .NumeroTarjeta, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLABE", .Clave, eBook.DataLayer.ModEnums.FieldType.Texto))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("REGIMEN_CONT", .RegimenCont, eBook.DataLayer.ModEnums.FieldType.Numerico))
                        lstFieldValues.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("TURNO_ACTUAL", .TurnoActual, eBook.DataLayer.ModEnums.FieldType.Texto))

                    End With

                    ' UpdateinBook receives the object's Id alongside the book name and the field
                    ' list, and its Integer result is returned unchanged.
                    Return eBook.DataLayer.Functions.UpdateinBook(CLS_DatosNominaDAL.BookName, lstFieldValues, Nothing, EntityObject.Id, Config.SystemConnectionString)

                Else
                    Throw New System.Exception("No recibí el parámetro de DatosNomina.")
                End If

            Catch ex As System.Exception

                Dim strEx As String = String.Format("CLS_DatosNominaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(strEx)
                Throw New System.Exception(strEx)
            End Try
        End Function

    End Class
End Namespace
