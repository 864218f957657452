' Reads, inserts and updates job-position records in the "puestos" book, translating between
' CLS_PuestosInfo properties and the book's generic columns such as cve10, txt6 and num9.
' GetEntityObject resolves the header table name at run time and selects one row by num_doc.
' Insert and Update instead build an ordered list of CLS_FieldValues and hand it to
' Functions.InsertinBook or Functions.UpdateinBook. All three methods repeat the same
' property-to-column mapping, so a new or renamed property must be changed in each of them. Every
' method reports failure by throwing a new Exception whose message is prefixed with the class and
' method name.
Imports Microsoft.VisualBasic
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA
Imports System.Data
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer


''' <summary>
''' Holds only constants and no instance state, so one instance can serve any number of calls.
''' </summary>
Public Class CLS_PuestosDAL

    ''' <summary>
    ''' Book key that all three methods pass to Functions to locate the underlying storage.
    ''' </summary>
    Public Const BookName As String = "puestos"
    Public Const SubSetName As String = "SubSet-puestos"
    Public Const HeaderTableName As String = "dbENC5"
    Public Const DetailTableName As String = "dbDET5"

#Region "Public Methods"

    ''' <summary>
    ''' Regresa un objeto del tipo CLS_PuestosInfo 
    ''' para la clave especificada.
    ''' </summary>
    ''' <param name="Id">Identificador del registro a recuperar.</param>
    ''' <returns>Objeto del tipo CLS_PuestosInfo.</returns>
    ''' <remarks>Si no encuentra registro, regresará un objeto vacío.
    ''' </remarks>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_PuestosInfo
        Try
            ' This local hides the class constant of the same name inside this method; the table
            ' actually queried is whatever GetHeaderTableName returns for BookName.
            Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted as plain digits; for example, Id 42 and a table
            ' named T give "Select * from T where Num_doc = 42".
            Dim DT As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where Num_doc = {1}", HeaderTableName, Id), [GLOBAL].CONFIG.SystemConnectionString)

            ' Created before the row check, so when nothing matches the caller still gets an
            ' object, with properties at whatever defaults CLS_PuestosInfo gives them.
            Dim Obj As New CLS_PuestosInfo
            ' Only Rows(0) is read; if several rows share the num_doc, the others are ignored.
            If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then

                ' Every column below follows the same pattern: DBNull becomes 0 for numeric
                ' columns and "" for text columns, so callers never receive DBNull. IIf evaluates
                ' both branches and returns Object, which is converted to the property's type on
                ' assignment.
                Obj.Id = IIf(IsDBNull(DT.Rows(0)("num_doc")), 0, DT.Rows(0)("num_doc"))
                Obj.Clave = IIf(IsDBNull(DT.Rows(0)("cve10")), "", DT.Rows(0)("cve10"))
                Obj.Descripcion = IIf(IsDBNull(DT.Rows(0)("txt6")), "", DT.Rows(0)("txt6"))
                Obj.TipoTrabajador = IIf(IsDBNull(DT.Rows(0)("txt342")), "", DT.Rows(0)("txt342"))
                Obj.SueldoBase = IIf(IsDBNull(DT.Rows(0)("num9")), 0, DT.Rows(0)("num9"))
                Obj.PlazasDisponibles = IIf(IsDBNull(DT.Rows(0)("num10")), 0, DT.Rows(0)("num10"))
                Obj.NiveldeSueldo = IIf(IsDBNull(DT.Rows(0)("txt7")), "", DT.Rows(0)("txt7"))
                Obj.CuentaContable = IIf(IsDBNull(DT.Rows(0)("txt236")), "", DT.Rows(0)("txt236"))
                Obj.ActividadPuesto1 = IIf(IsDBNull(DT.Rows(0)("txt237")), "", DT.Rows(0)("txt237"))
                Obj.ActividadPuesto2 = IIf(IsDBNull(DT.Rows(0)("txt238")), "", DT.Rows(0)("txt238"))
                Obj.Talentos = IIf(IsDBNull(DT.Rows(0)("num275")), 0, DT.Rows(0)("num275"))
                Obj.Limitaciones = IIf(IsDBNull(DT.Rows(0)("txt510")), "", DT.Rows(0)("txt510"))
                Obj.Clave_empresa = IIf(IsDBNull(DT.Rows(0)("clave_empresa")), "", DT.Rows(0)("clave_empresa"))
                Obj.Clave_depto = IIf(IsDBNull(DT.Rows(0)("clave_depto")), "", DT.Rows(0)("clave_depto"))
                Obj.Refunica = IIf(IsDBNull(DT.Rows(0)("refunica")), 0, DT.Rows(0)("refunica"))
                Obj.Cuota_sindical = IIf(IsDBNull(DT.Rows(0)("cuota_sindical")), 0, DT.Rows(0)("cuota_sindical"))
                Obj.CVE_STPS_OCUPACION = IIf(IsDBNull(DT.Rows(0)("CVE_STPS_OCUPACION")), "", DT.Rows(0)("CVE_STPS_OCUPACION"))

            End If

            Return Obj

        Catch ex As Exception
            ' The caller receives a plain Exception carrying only the prefixed message, without
            ' the original exception attached as InnerException; the same text is also written to
            ' the console.
            Dim ErrMsg As String = String.Format("CLS_PuestosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try

    End Function

    ''' <summary>
    ''' Guarda o inserta un registro en la BD.
    ''' Regresa el identificador del registro guardado.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_PuestosInfo) As Integer
        Try

            ' A null argument raises an exception that the Catch below re-wraps, so it reaches the
            ' caller as "CLS_PuestosDAL.Insert: " followed by this text.
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")

            ' Each entry pairs a column name, its value and a FieldType. num_doc is not listed;
            ' according to the summary, the Integer that InsertinBook returns is the saved
            ' record's identifier.
            Dim Fields As New List(Of CLS_FieldValues)
            With EntityObject

                ' Column names and field types must match GetEntityObject's reads and Update's
                ' list one for one; a column left out here is not passed on insert.
                Fields.Add(New CLS_FieldValues("cve10", .Clave, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                Fields.Add(New CLS_FieldValues("txt6", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("txt342", .TipoTrabajador, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("num9", .SueldoBase, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("num10", .PlazasDisponibles, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("txt7", .NiveldeSueldo, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("txt236", .CuentaContable, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("txt237", .ActividadPuesto1, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("txt238", .ActividadPuesto2, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("num275", .Talentos, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("txt510", .Limitaciones, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("clave_empresa", .Clave_empresa, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                Fields.Add(New CLS_FieldValues("clave_depto", .Clave_depto, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                Fields.Add(New CLS_FieldValues("refunica", .Refunica, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("cuota_sindical", .Cuota_sindical, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("CVE_STPS_OCUPACION", .CVE_STPS_OCUPACION, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))

            End With

            'direct DataBase's insert
            Return Functions.InsertinBook(BookName, Fields, Nothing, [GLOBAL].CONFIG.SystemConnectionString)

        Catch ex As Exception
            Dim ErrMsg As String = String.Format("CLS_PuestosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try

    End Function

    ''' <summary>
    ''' Actualiza el registro en base de datos 
    ''' para la clave especificada.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_PuestosInfo) As Integer

        Try

            ' As in Insert, a null argument ends up re-wrapped with the "CLS_PuestosDAL.Update: "
            ' prefix by the Catch below.
            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de .")

            ' The outer With supplies .Id, which UpdateinBook receives as the key of the row to
            ' change; the inner With refers to the same object and only serves the field list.
            With EntityObject

                Dim Fields As New List(Of CLS_FieldValues)

                With EntityObject

                    ' Uses the same columns and types as Insert, so every mapped column is passed
                    ' on each update, including properties the caller left at their defaults, such
                    ' as an empty Clave.
                    Fields.Add(New CLS_FieldValues("cve10", .Clave, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                Fields.Add(New CLS_FieldValues("txt6", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("txt342", .TipoTrabajador, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("num9", .SueldoBase, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("num10", .PlazasDisponibles, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("txt7", .NiveldeSueldo, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("txt236", .CuentaContable, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("txt237", .ActividadPuesto1, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("txt238", .ActividadPuesto2, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("num275", .Talentos, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("txt510", .Limitaciones, eBOOK.DataLayer.ModEnums.FieldType.FT_TEXTO_LIGADO))
                Fields.Add(New CLS_FieldValues("clave_empresa", .Clave_empresa, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                Fields.Add(New CLS_FieldValues("clave_depto", .Clave_depto, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                Fields.Add(New CLS_FieldValues("refunica", .Refunica, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("cuota_sindical", .Cuota_sindical, eBOOK.DataLayer.ModEnums.FieldType.FT_NUMERICO))
                Fields.Add(New CLS_FieldValues("CVE_STPS_OCUPACION", .CVE_STPS_OCUPACION, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))

                End With

                'direct DataBase's update
                Return Functions.UpdateinBook(BookName, Fields, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)

            End With

        Catch ex As Exception
            ' Wrapped the same way as in the other methods, so callers can tell from the prefix
            ' which operation failed.
            Dim ErrMsg As String = String.Format("CLS_PuestosDAL.Update: {0}", ex.Message)
            Console.WriteLine(ErrMsg)
            Throw New Exception(ErrMsg)
        End Try

    End Function

#End Region

End Class

End Namespace
