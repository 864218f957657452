' Reads and writes records of the book named by BookName, mapping the columns Num_Doc and txt225
' to txt228 to and from CLS_ConfCajaYFondoAhorroInfo. GetEntityObject looks up the header table
' name from the book configuration and selects the row whose num_doc equals the given Id. Insert
' and Update both turn the four text properties into CLS_FieldValues and pass them with BookName
' to Functions.InsertinBook. All calls use CONFIG.SystemConnectionString, and each failure is
' written to the console and rethrown as a new Exception whose message starts with the class name.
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
''' Keeps only constants, so calls share no mutable state and may run in any order.
''' </summary>
Public Class CLS_ConfCajaYFondoAhorroDAL

    'Nombre del libro en la configuración 
    Public Const BookName As String = "Conf. Caja y Fondo de Ahorro"
    Public Const SubSetName As String = "SubSet-Conf. Caja y Fondo de Ahorro"
    'Nombre de las tablas en la BD
    Public Const HeaderTableName As String = "dbENC104"
    ''' <summary>
    ''' The header table used for reads comes from Functions.GetHeaderTableName by BookName, not
    ''' from HeaderTableName.
    ''' </summary>
    Public Const DetailTableName As String = "dbDET104"

    ''' <summary>
    ''' Id is an Integer formatted straight into the query text, so "where num_doc = 12" is built
    ''' for Id 12; no matching row leaves every property at its default.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ConfCajaYFondoAhorroInfo
        Try
            'Obtengo nombre de la tabla del documento maestro
            Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            'Obtengo el documento maestro
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id), CONFIG.SystemConnectionString)
            'Creo objeto 
            Dim EntityObject As New CLS_ConfCajaYFondoAhorroInfo
            'Lleno objeto con la info de la tabla
            If Not dt Is Nothing Then
                ' Only row zero is mapped; other rows with the same num_doc are ignored.
                If dt.Rows.Count > 0 Then
                    ' A DBNull column becomes an empty string; IIf evaluates both arguments, so
                    ' the column value is read even when it is null.
                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")) = True, "", dt.Rows(0)("Num_Doc"))                                                         'Campo: Num_Doc
                    EntityObject.CajadeAhorro = IIf(IsDBNull(dt.Rows(0)("txt225")) = True, "", dt.Rows(0)("txt225"))                                                  'Campo: txt225
                    EntityObject.FondodeAhorro = IIf(IsDBNull(dt.Rows(0)("txt226")) = True, "", dt.Rows(0)("txt226"))                                                'Campo: txt226
                    EntityObject.PrestamosdeCaja = IIf(IsDBNull(dt.Rows(0)("txt227")) = True, "", dt.Rows(0)("txt227"))                                              'Campo: txt227
                    EntityObject.PrestamosdeFondo = IIf(IsDBNull(dt.Rows(0)("txt228")) = True, "", dt.Rows(0)("txt228"))                                            'Campo: txt228
                End If

            End If
            Return EntityObject
        Catch ex As Exception
            ' Only ex.Message survives the rethrow; the inner exception and its stack trace are
            ' not attached.
            Console.WriteLine(String.Format("CLS_ConfCajaYFondoAhorroDAL.GetEntityObject: {0}", ex.Message))
            Throw New Exception(String.Format("CLS_ConfCajaYFondoAhorroDAL.GetEntityObject: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Functions.InsertinBook returns for the book.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ConfCajaYFondoAhorroInfo) As Integer
        Try


            ' A Nothing entity throws here, and the Catch below turns it into
            ' "CLS_ConfCajaYFondoAhorroDAL.Insert: No recibí el parámetro de
            ' ConfCajaYFondoAhorro."
            If Not EntityObject Is Nothing Then 'Validar si el objeto no está vacío
                'Crea la lista de campos
                Dim _FieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    ' All four columns are sent as eShortText under the same names GetEntityObject
                    ' reads back.
                    _FieldValues.Add(New CLS_FieldValues("txt225", .CajadeAhorro, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("txt226", .FondodeAhorro, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("txt227", .PrestamosdeCaja, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("txt228", .PrestamosdeFondo, ModEnums.FieldType.eShortText))
                End With
                'bookname, lista de campos, lista de campos items(se mandan nulos)
                Return Functions.InsertinBook(BookName, _FieldValues, Nothing, CONFIG.SystemConnectionString)
            Else
                Throw New System.Exception("No recibí el parámetro de ConfCajaYFondoAhorro.")
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("CLS_ConfCajaYFondoAhorroDAL.Insert: {0}", ex.Message))
            Throw New Exception(String.Format("CLS_ConfCajaYFondoAhorroDAL.Insert: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Sends the same four text fields in the same order as Insert through the same book function;
    ''' Id is not included in the list.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ConfCajaYFondoAhorroInfo) As Integer
        Try


            If Not EntityObject Is Nothing Then 'Validar si el objeto no está vacío
                'Crea la lista de campos
                Dim _FieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    _FieldValues.Add(New CLS_FieldValues("txt225", .CajadeAhorro, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("txt226", .FondodeAhorro, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("txt227", .PrestamosdeCaja, ModEnums.FieldType.eShortText))
                    _FieldValues.Add(New CLS_FieldValues("txt228", .PrestamosdeFondo, ModEnums.FieldType.eShortText))
                End With
                'bookname, lista de campos, lista de campos items(se mandan nulos)
                Return Functions.InsertinBook(BookName, _FieldValues, Nothing, CONFIG.SystemConnectionString)
            Else
                Throw New System.Exception("No recibí el parámetro de ConfCajaYFondoAhorro.")
            End If
        Catch ex As Exception
            Console.WriteLine(String.Format("CLS_ConfCajaYFondoAhorroDAL.Insert: {0}", ex.Message))
            Throw New Exception(String.Format("CLS_ConfCajaYFondoAhorroDAL.Insert: {0}", ex.Message))
        End Try
    End Function
End Class
End Namespace
