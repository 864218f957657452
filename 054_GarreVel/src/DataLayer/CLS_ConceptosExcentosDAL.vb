' Reads and writes records of the book named by BookName, mapping the columns Num_Doc, cve106,
' txt88, txt89 and TIPO to and from CLS_ConceptosExcentosInfo. GetEntityObject finds the header
' table name from the book configuration at run time, then reads the row whose num_doc equals the
' given Id. Insert and Update turn the entity into a list of CLS_FieldValues and pass it with
' BookName to Functions.InsertinBook. Every method uses CONFIG.SystemConnectionString and reports
' any failure by writing it to the console and throwing a new Exception prefixed with the class
' name.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects
Namespace DataLayer

''' <summary>
''' Holds no instance state beyond constants, so one instance can serve any number of calls.
''' </summary>
Public Class CLS_ConceptosExcentosDAL

    'Nombre del libro en la configuración 
    Public Const BookName As String = "Conceptos Excentos"
    Public Const SubSetName As String = "SubSet-Conceptos Excentos"
    'Nombre de las tablas en la BD
    Public Const HeaderTableName As String = "dbENC65"
    ''' <summary>
    ''' GetEntityObject asks Functions.GetHeaderTableName for the table by BookName instead of
    ''' reading HeaderTableName.
    ''' </summary>
    Public Const DetailTableName As String = "dbDET65"

    ''' <summary>
    ''' When no row matches, a new entity with default property values is returned rather than
    ''' Nothing; for example, Id 7 with no num_doc 7 row gives an empty CLS_ConceptosExcentosInfo.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ConceptosExcentosInfo
        Try
            'Obtengo nombre de la tabla del documento maestro
            Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            'Obtengo el documento maestro
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id), CONFIG.SystemConnectionString)
            'Creo objeto 
            Dim EntityObject As New CLS_ConceptosExcentosInfo
            'Lleno objeto con la info de la tabla
            If Not dt Is Nothing Then
                ' Only the first row is mapped; any further rows with the same num_doc are
                ' ignored.
                If dt.Rows.Count > 0 Then

                    ' IIf evaluates both branches before choosing, so the column is read either
                    ' way; a DBNull value yields an empty string.
                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")) = True, "", dt.Rows(0)("Num_Doc"))                         'Campo: Num_Doc
                    EntityObject.Clave = IIf(IsDBNull(dt.Rows(0)("cve106")) = True, "", dt.Rows(0)("cve106"))                       'Campo: cve106
                    EntityObject.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt88")) = True, "", dt.Rows(0)("txt88"))                   'Campo: txt88
                    EntityObject.ClaveExcentos = IIf(IsDBNull(dt.Rows(0)("txt89")) = True, "", dt.Rows(0)("txt89"))                 'Campo: txt89 
                    EntityObject.TIPO = IIf(IsDBNull(dt.Rows(0)("TIPO")) = True, "", dt.Rows(0)("TIPO"))                            'Campo: TIPO 
                End If
            End If

            Return EntityObject
        Catch ex As Exception
            ' The rethrown Exception carries only the message text, so callers lose the original
            ' exception type and stack trace.
            Console.WriteLine(String.Format("CLS_ConceptosExcentosDAL.GetEntityObject: {0}", ex.Message))
            Throw New Exception(String.Format("CLS_ConceptosExcentosDAL.GetEntityObject: {0}", ex.Message))

        End Try
    End Function

    ''' <summary>
    ''' An entity of Nothing throws inside the Try, so the caller sees
    ''' "CLS_ConceptosExcentosDAL.Insert: No recibí el parámetro de ConceptosExcentos." after the
    ''' Catch rewraps it.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ConceptosExcentosInfo) As Integer
        Try

            If Not EntityObject Is Nothing Then 'Validar si el objeto no está vacío
                'Crea la lista de campos
                Dim _FieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    ' cve106 goes as eLong and the other three as eShortText; these column names
                    ' must match the ones GetEntityObject reads.
                    _FieldValues.Add(New CLS_FieldValues("cve106", .Clave, ModEnums.FieldType.eLong))
                    _FieldValues.Add(New CLS_FieldValues("txt88", .Descripcion, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("txt89", .ClaveExcentos, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("TIPO", .TIPO, ModEnums.FieldType.eShortText))
                End With
                'bookname, lista de campos, lista de campos items(se mandan nulos)
                Return Functions.InsertinBook(BookName, _FieldValues, Nothing, CONFIG.SystemConnectionString)
            Else
                Throw New System.Exception("No recibí el parámetro de ConceptosExcentos.")
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("CLS_ConceptosExcentosDAL.Insert: {0}", ex.Message))
            Throw New Exception(String.Format("CLS_ConceptosExcentosDAL.Insert: {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Builds the same four field values as Insert, in the same order, and passes them to the same
    ''' book function; Id is not part of the list.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ConceptosExcentosInfo) As Integer
        Try

            If Not EntityObject Is Nothing Then 'Validar si el objeto no está vacío
                'Crea la lista de campos
                Dim _FieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    _FieldValues.Add(New CLS_FieldValues("cve106", .Clave, ModEnums.FieldType.eLong))
                    _FieldValues.Add(New CLS_FieldValues("txt88", .Descripcion, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("txt89", .ClaveExcentos, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("TIPO", .TIPO, ModEnums.FieldType.eShortText))
                End With
                'bookname, lista de campos, lista de campos items(se mandan nulos)
                Return Functions.InsertinBook(BookName, _FieldValues, Nothing, CONFIG.SystemConnectionString)
            Else
                Throw New System.Exception("No recibí el parámetro de ConceptosExcentos.")
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("CLS_ConceptosExcentosDAL.Insert: {0}", ex.Message))
            Throw New Exception(String.Format("CLS_ConceptosExcentosDAL.Insert: {0}", ex.Message))
        End Try
    End Function

End Class
End Namespace
