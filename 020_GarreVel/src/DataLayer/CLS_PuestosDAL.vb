' Maps one record of the "puestos" book between its database columns and a CLS_PuestosInfo entity.
' Reading looks up the book's header table at run time, selects the row whose Num_doc equals the
' requested id, and copies each column into a property, using 0 or an empty string wherever the
' database holds a null. Writing builds a list of column, value and field-type entries from the
' entity and passes it to the book library's insert or update routine. Update also passes the
' entity's Id to choose the record. All three methods use the system connection string from CONFIG
' and rethrow any failure as a new Exception whose message begins with the class and method name.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper

Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL

Imports GarreVel.EntityObjects


Namespace DataLayer
    ''' <summary>
    ''' Holds no instance state and its constructor does nothing, so any instance can serve any call
    ''' and instances can be created freely.
    ''' </summary>
    Public Class CLS_PuestosDAL
        ' ----------------------------------------------------------------------
        'Declaracion de constantes y variables
        ' ----------------------------------------------------------------------
        Public Const BookName As String = "puestos"                 'Nombre del libro base
        Public Const SubSetName As String = "SubSet-puestos"        'Nombre del Subset
        Public Const HeaderTableName As String = "dbENC5"           'Nombre de la tabla de Encabezados
        Public Const DetailTableName As String = "dbDET5"           'Nombre de la tabla del Detalle

        ''' -------------------------------------------------------------------------------------------------------
        ''' Constructor predeterminado
        ''' -------------------------------------------------------------------------------------------------------
        Public Sub New()
        End Sub

        ''' -------------------------------------------------------------------------------------------------------
        ''' Obtiene un(os) registro(s) específico(s) & lo coloca en un Objeto
        ''' -------------------------------------------------------------------------------------------------------
        ''' <param name="Id"></param>
        ''' <returns>Clase Entity Object</returns>
        ''' ----------------------------------------------------------------------
        Public Function GetEntityObject(Id As Integer) As CLS_PuestosInfo
            Try
                ' This local hides the class constant of the same name inside this method, so the
                ' query reads whatever table name the library returns for BookName, not the
                ' constant's value; to change which table is read, change this lookup, not the
                ' constant.
                Dim HeaderTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' The integer Id is written straight into the text; for Id 7 the query is "Select
                ' * from <resolved table> where Num_doc = 7".
                Dim _sql As String = $"Select * from {HeaderTableName} where Num_doc = {Id}"

                Dim _Dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(_sql, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim _EntityObject As New CLS_PuestosInfo
                ' With no table or no matching row, the method still returns a new CLS_PuestosInfo
                ' holding its default values rather than Nothing, so callers cannot detect a
                ' missing record by a null check. When several rows match, only the first one is
                ' read.
                If _Dt IsNot Nothing AndAlso _Dt.Rows.Count > 0 Then
                    ' Each IIf replaces DBNull with a default before converting: a null num_doc
                    ' gives Id 0, and a null txt6 gives Descripcion "". IIf evaluates both
                    ' branches, which here only means reading the column twice, and the conversion
                    ' runs on the selected result only. A non-null value that cannot convert
                    ' throws, and the Catch below reports it.
                    _EntityObject.Id = CInt(IIf(IsDBNull(_Dt.Rows(0)("num_doc")), 0, _Dt.Rows(0)("num_doc")))
                    _EntityObject.Clave = CStr(IIf(IsDBNull(_Dt.Rows(0)("cve10")), "", _Dt.Rows(0)("cve10")))
                    _EntityObject.Descripcion = CStr(IIf(IsDBNull(_Dt.Rows(0)("txt6")), "", _Dt.Rows(0)("txt6")))
                    _EntityObject.TipoTrabajador = CStr(IIf(IsDBNull(_Dt.Rows(0)("txt342")), "", _Dt.Rows(0)("txt342")))
                    ' SueldoBase, PlazasDisponibles, Talentos and Cuota_sindical are read as
                    ' Double, so stored decimals survive; a null num9 yields SueldoBase 0.
                    _EntityObject.SueldoBase = CDbl(IIf(IsDBNull(_Dt.Rows(0)("num9")), 0, _Dt.Rows(0)("num9")))
                    _EntityObject.PlazasDisponibles = CDbl(IIf(IsDBNull(_Dt.Rows(0)("num10")), 0, _Dt.Rows(0)("num10")))
                    _EntityObject.NiveldeSueldo = CStr(IIf(IsDBNull(_Dt.Rows(0)("txt7")), "", _Dt.Rows(0)("txt7")))
                    _EntityObject.CuentaContable = CStr(IIf(IsDBNull(_Dt.Rows(0)("txt236")), "", _Dt.Rows(0)("txt236")))
                    _EntityObject.ActividadPuesto1 = CStr(IIf(IsDBNull(_Dt.Rows(0)("txt237")), "", _Dt.Rows(0)("txt237")))
                    _EntityObject.ActividadPuesto2 = CStr(IIf(IsDBNull(_Dt.Rows(0)("txt238")), "", _Dt.Rows(0)("txt238")))
                    _EntityObject.Talentos = CDbl(IIf(IsDBNull(_Dt.Rows(0)("num275")), 0, _Dt.Rows(0)("num275")))
                    _EntityObject.Limitaciones = CStr(IIf(IsDBNull(_Dt.Rows(0)("txt510")), "", _Dt.Rows(0)("txt510")))
                    ' These column names must match the ones written by Insert and Update. Those
                    ' two lists contain the same columns read here, apart from num_doc, so a
                    ' column added to one of the three methods has to be added to the other two.
                    _EntityObject.Clave_empresa = CStr(IIf(IsDBNull(_Dt.Rows(0)("clave_empresa")), "", _Dt.Rows(0)("clave_empresa")))
                    _EntityObject.Clave_depto = CStr(IIf(IsDBNull(_Dt.Rows(0)("clave_depto")), "", _Dt.Rows(0)("clave_depto")))
                    ' Id and Refunica go through CInt, so a fractional stored value is rounded to
                    ' an even neighbour at .5, for example 2.5 becomes 2 and 3.5 becomes 4.
                    _EntityObject.Refunica = CInt(IIf(IsDBNull(_Dt.Rows(0)("refunica")), 0, _Dt.Rows(0)("refunica")))
                    _EntityObject.Cuota_sindical = CDbl(IIf(IsDBNull(_Dt.Rows(0)("cuota_sindical")), 0, _Dt.Rows(0)("cuota_sindical")))
                    _EntityObject.CVE_STPS_OCUPACION = CStr(IIf(IsDBNull(_Dt.Rows(0)("CVE_STPS_OCUPACION")), "", _Dt.Rows(0)("CVE_STPS_OCUPACION")))
                End If
                Return _EntityObject

            Catch ex As Exception
                ' Only the message survives the rewrap: callers get a plain Exception without the
                ' original type or stack trace, and the same text is also written to the console.
                Dim StrError As String = $"CLS_PuestosDAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(StrError)
                Throw New Exception(StrError)
            End Try
        End Function

        '' -------------------------------------------------------------------------------------------------------
        '' Inserta información en base de datos con un Entity Object
        '' -------------------------------------------------------------------------------------------------------
        '' <param name="EntityObject"></param>
        '' <returns></returns>
        '' -------------------------------------------------------------------------------------------------------
        Public Function Insert(EntityObject As CLS_PuestosInfo) As Integer
            Try
                ' A Nothing entity throws inside the Try, so the Catch rewraps it and the caller
                ' sees the message prefixed with "CLS_PuestosDAL.Insert: ".
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        ' Sixteen entries are built, one per mapped column except num_doc, which
                        ' this method never sends.
                        Dim _Fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' The field type follows a pattern: Alphanumeric for cve10,
                            ' clave_empresa, clave_depto and CVE_STPS_OCUPACION, FormulaS5 for the
                            ' other text columns, and FormulaN5 for the numeric ones. A new column
                            ' should be given a type the same way.
                            _Fields.Add(New CLS_FieldValues("cve10", .Clave, eBOOK.DataLayer.ModEnums.FieldType.Alphanumeric))
                            _Fields.Add(New CLS_FieldValues("txt6", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("txt342", .TipoTrabajador, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("num9", .SueldoBase, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("num10", .PlazasDisponibles, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("txt7", .NiveldeSueldo, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("txt236", .CuentaContable, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("txt237", .ActividadPuesto1, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("txt238", .ActividadPuesto2, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("num275", .Talentos, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("txt510", .Limitaciones, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("clave_empresa", .Clave_empresa, eBOOK.DataLayer.ModEnums.FieldType.Alphanumeric))
                            _Fields.Add(New CLS_FieldValues("clave_depto", .Clave_depto, eBOOK.DataLayer.ModEnums.FieldType.Alphanumeric))
                            _Fields.Add(New CLS_FieldValues("refunica", .Refunica, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("cuota_sindical", .Cuota_sindical, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("CVE_STPS_OCUPACION", .CVE_STPS_OCUPACION, eBOOK.DataLayer.ModEnums.FieldType.Alphanumeric))
                        End With
                        ' Whatever InsertinBook returns is handed back unchanged; the Nothing
                        ' argument is passed the same way in Update.
                        Dim _Result As Integer = eBOOK.DataLayer.Functions.InsertinBook(BookName, _Fields, Nothing, CONFIG.SystemConnectionString)
                        Return _Result
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de .")
                End If

            Catch ex As Exception
                Dim StrError As String = $"CLS_PuestosDAL.Insert: {ex.Message}"
                Console.WriteLine(StrError)
                Throw New Exception(StrError)
            End Try
        End Function

        '' -------------------------------------------------------------------------------------------------------
        '' Actualiza información en base de datos con un Entity Object
        '' -------------------------------------------------------------------------------------------------------
        '' <param name="EntityObject"></param>
        '' <returns></returns>
        '' -------------------------------------------------------------------------------------------------------
        Public Function Update(EntityObject As CLS_PuestosInfo) As Integer
            Try
                ' A Nothing entity ends in the Catch like Insert, producing a message prefixed
                ' with "CLS_PuestosDAL.Update: ".
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        ' The list matches Insert's entry for entry, so every mapped column is
                        ' sent with the entity's current values, including empty strings and
                        ' zeros, not just the properties a caller changed. Loading the entity
                        ' through GetEntityObject before editing keeps the untouched columns as
                        ' they are.
                        Dim _Fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            _Fields.Add(New CLS_FieldValues("cve10", .Clave, eBOOK.DataLayer.ModEnums.FieldType.Alphanumeric))
                            _Fields.Add(New CLS_FieldValues("txt6", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("txt342", .TipoTrabajador, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("num9", .SueldoBase, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("num10", .PlazasDisponibles, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("txt7", .NiveldeSueldo, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("txt236", .CuentaContable, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("txt237", .ActividadPuesto1, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("txt238", .ActividadPuesto2, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("num275", .Talentos, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("txt510", .Limitaciones, eBOOK.DataLayer.ModEnums.FieldType.FormulaS5))
                            _Fields.Add(New CLS_FieldValues("clave_empresa", .Clave_empresa, eBOOK.DataLayer.ModEnums.FieldType.Alphanumeric))
                            _Fields.Add(New CLS_FieldValues("clave_depto", .Clave_depto, eBOOK.DataLayer.ModEnums.FieldType.Alphanumeric))
                            _Fields.Add(New CLS_FieldValues("refunica", .Refunica, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("cuota_sindical", .Cuota_sindical, eBOOK.DataLayer.ModEnums.FieldType.FormulaN5))
                            _Fields.Add(New CLS_FieldValues("CVE_STPS_OCUPACION", .CVE_STPS_OCUPACION, eBOOK.DataLayer.ModEnums.FieldType.Alphanumeric))
                        End With
                        ' The entity's Id, widened to Long, selects the record to change. An
                        ' entity returned by GetEntityObject for a missing row carries whatever
                        ' default Id it was created with, and that value is passed here unchanged.
                        Dim _Result As Integer = eBOOK.DataLayer.Functions.UpdateinBook(BookName, _Fields, Nothing, CLng(.Id), CONFIG.SystemConnectionString)
                        Return _Result
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de .")
                End If

            Catch ex As Exception
                ' Same wrapping as the other methods: the message is prefixed, printed to the
                ' console and rethrown as a plain Exception.
                Dim StrError As String = $"CLS_PuestosDAL.Update: {ex.Message}"
                Console.WriteLine(StrError)
                Throw New Exception(StrError)
            End Try
        End Function

    End Class
End Namespace
