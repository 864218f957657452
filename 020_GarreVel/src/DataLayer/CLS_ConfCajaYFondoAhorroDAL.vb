' Reads and saves documents of the book named by BookName through the shared eBOOK book functions.
' GetEntityObject looks up the book's header table by name, fetches the row whose num_doc matches
' Id and copies the four text columns txt225 to txt228 into a CLS_ConfCajaYFondoAhorroInfo along
' with the document number. Insert and Update both pair the same four properties with those
' columns and hand the list to InsertinBook with Nothing as the third argument. Every method reads
' CONFIG.SystemConnectionString and reports any failure as a new Exception prefixed with the class
' and method name.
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
''' Clase de acceso a datos para el libro Conf. Caja y Fondo de Ahorro
''' </summary>
Public Class CLS_ConfCajaYFondoAhorroDAL

#Region " Construcción "

    ''' <summary>
    ''' The class holds no instance state; its methods depend only on the shared constants and
    ''' CONFIG.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region


#Region " Campos "

    ''' <summary>
    ''' BookName is the key given to GetHeaderTableName and InsertinBook, so every read and write
    ''' follows it.
    ''' </summary>
    Public Const BookName As String = "Conf. Caja y Fondo de Ahorro"
    Public Const SubSetName As String = "SubSet-Conf. Caja y Fondo de Ahorro"
    Public Const HeaderTableName As String = "dbENC104"
    Public Const DetailTableName As String = "dbDET104"

#End Region


#Region " Leer libro "

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ConfCajaYFondoAhorroInfo
        Try

            ' The table is resolved from BookName on each call, and this local hides the
            ' HeaderTableName constant inside the method.
            Dim HeaderTableName As String = GetHeaderTableName(CLS_ConfCajaYFondoAhorroDAL.BookName, CONFIG.SystemConnectionString)
            ' Because Id is an Integer, the SQL text holds a plain number: Id 7 gives "Select *
            ' from <table> where num_doc = 7".
            Dim T_sSql As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            Dim DT As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(T_sSql, CONFIG.SystemConnectionString)

            ' EO exists before any row is checked, so a missing table result or an empty result
            ' returns an entity with default values, never Nothing.
            Dim EO As New CLS_ConfCajaYFondoAhorroInfo
            If DT IsNot Nothing Then
                If DT.Rows.Count > 0 Then
                    ' Only the first row is used. IIf returns Object and evaluates both branches,
                    ' so Option Strict needs the explicit CInt and CStr; a DBNull text column
                    ' becomes "".
                    EO.Id = CInt(IIf(IsDBNull(DT.Rows(0)("Num_Doc")), "", DT.Rows(0)("Num_Doc")))
                    EO.CajadeAhorro = CStr(IIf(IsDBNull(DT.Rows(0)("txt225")), "", DT.Rows(0)("txt225")))
                    EO.FondodeAhorro = CStr(IIf(IsDBNull(DT.Rows(0)("txt226")), "", DT.Rows(0)("txt226")))
                    EO.PrestamosdeCaja = CStr(IIf(IsDBNull(DT.Rows(0)("txt227")), "", DT.Rows(0)("txt227")))
                    EO.PrestamosdeFondo = CStr(IIf(IsDBNull(DT.Rows(0)("txt228")), "", DT.Rows(0)("txt228")))

                End If
            End If

            Return EO
        Catch ex As Exception
            ' Any exception is written to the console and replaced by a new Exception that holds
            ' only the prefixed message; the original exception is not attached as an inner
            ' exception.
            Dim strErr As String = String.Format("CLS_ConfCajaYFondoAhorroDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strErr)
            Throw New Exception(strErr)
        End Try
    End Function

#End Region

#Region " Insertar en Libro "

    ''' <summary>
    ''' Inserta un nuevo documento en el libro Conf. Caja y Fondo de Ahorro
    ''' </summary>
    ''' <param name="EntityObject">Entidad que contiene los valores a insertar.</param>
    ''' <returns>Identificador del Elemento insertado</returns>
    Public Function Insert(ByVal EntityObject As CLS_ConfCajaYFondoAhorroInfo) As Integer
        Try
            ' Passing Nothing throws inside the Try, so the Catch rewraps it and the caller
            ' receives "CLS_ConfCajaYFondoAhorroDAL.Insert: No recibí el parámetro de
            ' ConfCajaYFondoAhorro.".
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim T_HValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        '------------------------------------------------------------
                        'Coloque aquí todos los campos del ENCABEZADO del documento.
                        '------------------------------------------------------------
                        T_HValues.Add(New CLS_FieldValues("txt225", .CajadeAhorro, FieldType.Txt))
                        ' All four columns go as FieldType.Txt, and they must stay the same names
                        ' that GetEntityObject reads for a saved value to come back in the same
                        ' property. Id is not sent; the integer returned comes from InsertinBook.
                        T_HValues.Add(New CLS_FieldValues("txt226", .FondodeAhorro, FieldType.Txt))
                        T_HValues.Add(New CLS_FieldValues("txt227", .PrestamosdeCaja, FieldType.Txt))
                        T_HValues.Add(New CLS_FieldValues("txt228", .PrestamosdeFondo, FieldType.Txt))
                    End With

                    'Inserto el documento en el Libro.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(CLS_ConfCajaYFondoAhorroDAL.BookName, _
                                                  T_HValues, _
                                                  Nothing, _
                                                  CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de ConfCajaYFondoAhorro.")
            End If
        Catch ex As Exception
            Dim strErr As String = String.Format("CLS_ConfCajaYFondoAhorroDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strErr)
            Throw New Exception(strErr)
        End Try
    End Function
#End Region

#Region " Actualizar Documento "

    ''' <summary>
    ''' Actualiza un documento en el libro Conf. Caja y Fondo de Ahorro
    ''' </summary>
    ''' <param name="EntityObject">Entidad que contiene los valores a actualizar.</param>
    ''' <returns>Identificador del elemento actualizado</returns>
    Public Function Update(ByVal EntityObject As CLS_ConfCajaYFondoAhorroInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim T_HValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        '------------------------------------------------------------
                        'AQUI LAS MODIFICACIONES....
                        '------------------------------------------------------------
                        T_HValues.Add(New CLS_FieldValues("txt225", .CajadeAhorro, FieldType.Txt))
                        ' The column list and FieldTypes are identical to Insert's and leave out
                        ' Id; the list goes to the same InsertinBook call with the same arguments,
                        ' so the returned integer is whatever that call yields.
                        T_HValues.Add(New CLS_FieldValues("txt226", .FondodeAhorro, FieldType.Txt))
                        T_HValues.Add(New CLS_FieldValues("txt227", .PrestamosdeCaja, FieldType.Txt))
                        T_HValues.Add(New CLS_FieldValues("txt228", .PrestamosdeFondo, FieldType.Txt))
                    End With
                    'Inserto el documento en el Libro.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(CLS_ConfCajaYFondoAhorroDAL.BookName, _
                                                  T_HValues, _
                                                  Nothing, _
                                                  CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de ConfCajaYFondoAhorro.")
            End If

        Catch ex As Exception
            ' A Nothing entity ends up here as well, so its message reaches the caller prefixed
            ' with the Update method name.
            Dim strErr As String = String.Format("CLS_ConfCajaYFondoAhorroDAL.Update: {0}", ex.Message)
            Console.WriteLine(strErr)
            Throw New Exception(strErr)

        End Try
    End Function

#End Region

End Class

End Namespace
