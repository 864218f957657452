' Reads and saves documents of the book named by BookName through the shared eBOOK book functions.
' GetEntityObject looks up the book's header table at run time, selects the row whose num_doc
' equals the given Id and copies five columns into a CLS_ConceptosExcentosInfo. Insert and Update
' each pair four entity properties with header column names and pass that list to InsertinBook
' with Nothing as the third argument. Every method reads CONFIG.SystemConnectionString, and each
' turns any failure into a new Exception whose message begins with the class and method name.
Option Explicit On
Option Strict On
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions 'GetHeaderTableName 
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects
Namespace DataLayer
''' <summary>
''' Clase de acceso a datos para el libro 180.- Conceptos Excentos
''' </summary>
''' <remarks>
''' Documento: 171-180 Conceptos Excentos
''' </remarks>
Public Class CLS_ConceptosExcentosDAL

#Region " Construcción "

    ''' <summary>
    ''' The class holds no instance state; every method works only from the shared constants and
    ''' CONFIG, so any instance behaves the same.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region


#Region " Campos "

    ''' <summary>
    ''' BookName is the key that the methods below pass to GetHeaderTableName and InsertinBook, so
    ''' changing it moves every read and write to a different book.
    ''' </summary>
    Public Const BookName As String = "Conceptos Excentos"
    Public Const SubSetName As String = "SubSet-Conceptos Excentos"
    Public Const HeaderTableName As String = "dbENC65"
    Public Const DetailTableName As String = "dbDET65"

#End Region


#Region " Leer libro "

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ConceptosExcentosInfo
        Try

            ' The header table is resolved from BookName at run time, and this local shadows the
            ' HeaderTableName constant for the rest of the method.
            Dim HeaderTableName As String = GetHeaderTableName(CLS_ConceptosExcentosDAL.BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted as a plain number: Id 12 produces "Select *
            ' from <table> where num_doc = 12".
            Dim T_sSql As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            Dim DT As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(T_sSql, CONFIG.SystemConnectionString)

            ' EO is created before the checks, so when DT is Nothing or has no rows the caller
            ' gets an entity with default property values rather than Nothing.
            Dim EO As New CLS_ConceptosExcentosInfo
            If DT IsNot Nothing Then
                If DT.Rows.Count > 0 Then
                    ' Only the first row is read. IIf evaluates both branches and returns Object,
                    ' which Option Strict requires converting explicitly, so each value goes
                    ' through CInt or CStr; a DBNull text column becomes an empty string.
                    EO.Id = CInt(IIf(IsDBNull(DT.Rows(0)("Num_Doc")), "", DT.Rows(0)("Num_Doc")))
                    EO.Clave = CStr(IIf(IsDBNull(DT.Rows(0)("cve106")), "", DT.Rows(0)("cve106")))
                    EO.Descripcion = CStr(IIf(IsDBNull(DT.Rows(0)("txt88")), "", DT.Rows(0)("txt88")))
                    EO.ClaveExcentos = CStr(IIf(IsDBNull(DT.Rows(0)("txt89")), "", DT.Rows(0)("txt89")))
                    EO.TIPO = CStr(IIf(IsDBNull(DT.Rows(0)("TIPO")), "", DT.Rows(0)("TIPO")))

                End If
            End If

            Return EO
        Catch ex As Exception
            ' Failures from the lookup, the query or the mapping are written to the console and
            ' rethrown as a new Exception that carries only the prefixed message, with no inner
            ' exception attached.
            Dim strErr As String = String.Format("CLS_ConceptosExcentosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strErr)
            Throw New Exception(strErr)
        End Try
    End Function

#End Region

#Region " Insertar en Libro "

    ''' <summary>
    ''' Inserta un nuevo documento en el libro 180.- Conceptos Excentos
    ''' </summary>
    ''' <param name="EntityObject">Entidad que contiene los valores a insertar.</param>
    ''' <returns>Identificador del Elemento insertado</returns>
    Public Function Insert(ByVal EntityObject As CLS_ConceptosExcentosInfo) As Integer
        Try
            ' A Nothing entity throws inside the Try, so the Catch rewraps it and the caller sees
            ' "CLS_ConceptosExcentosDAL.Insert: No recibí el parámetro de ConceptosExcentos.".
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim T_HValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        '------------------------------------------------------------
                        'Coloque aquí todos los campos del ENCABEZADO del documento.
                        '------------------------------------------------------------
                        T_HValues.Add(New CLS_FieldValues("cve106", .Clave, FieldType.Str))
                        ' These column names must match the ones GetEntityObject reads for a saved
                        ' value to come back in the same property; cve106 is sent as FieldType.Str
                        ' and the others as FieldType.Txt. Id is not in the list, and the integer
                        ' returned comes from InsertinBook.
                        T_HValues.Add(New CLS_FieldValues("txt88", .Descripcion, FieldType.Txt))
                        T_HValues.Add(New CLS_FieldValues("txt89", .ClaveExcentos, FieldType.Txt))
                        T_HValues.Add(New CLS_FieldValues("TIPO", .TIPO, FieldType.Txt))     'Propiedad tipo en base de datos
                    End With

                    'Inserto el documento en el Libro.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(CLS_ConceptosExcentosDAL.BookName, _
                                                  T_HValues, _
                                                  Nothing, _
                                                  CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de ConceptosExcentos.")
            End If
        Catch ex As Exception
            Dim strErr As String = String.Format("CLS_ConceptosExcentosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strErr)
            Throw New Exception(strErr)
        End Try
    End Function
#End Region

#Region " Actualizar Documento "

    ''' <summary>
    ''' Actualiza un documento en el libro 180.- Conceptos Excentos 
    ''' </summary>
    ''' <param name="EntityObject">Entidad que contiene los valores a actualizar.</param>
    ''' <returns>Identificador del elemento actualizado</returns>
    Public Function Update(ByVal EntityObject As CLS_ConceptosExcentosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim T_HValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        '------------------------------------------------------------
                        'AQUI LAS MODIFICACIONES....
                        '------------------------------------------------------------
                        T_HValues.Add(New CLS_FieldValues("cve106", .Clave, FieldType.Str))
                        ' The column list and FieldTypes are the same as in Insert, and Id is
                        ' again left out; the list goes to the same InsertinBook call with the
                        ' same arguments, so the returned integer is whatever that call yields.
                        T_HValues.Add(New CLS_FieldValues("txt88", .Descripcion, FieldType.Txt))
                        T_HValues.Add(New CLS_FieldValues("txt89", .ClaveExcentos, FieldType.Txt))
                        T_HValues.Add(New CLS_FieldValues("TIPO", .TIPO, FieldType.Txt))     'Propiedad tipo en base de datos
                    End With
                    'Inserto el documento en el Libro.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(CLS_ConceptosExcentosDAL.BookName, _
                                                  T_HValues, _
                                                  Nothing, _
                                                  CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de ConceptosExcentos.")
            End If

        Catch ex As Exception
            ' A Nothing entity ends up here too, so the caller sees the Update prefix in front of
            ' the "No recibí" message.
            Dim strErr As String = String.Format("CLS_ConceptosExcentosDAL.Update: {0}", ex.Message)
            Console.WriteLine(strErr)
            Throw New Exception(strErr)

        End Try
    End Function

#End Region

End Class


End Namespace
