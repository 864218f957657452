' Reads and writes records of the "dias inhabiles" book, which has one header row holding a
' description and an event type, and detail rows each holding a date and a key. GetEntityObject
' looks up the header and detail table names through the eBOOK layer, queries both by document
' number and fills one CLS_DiasInhabilesInfo along with its Detalle list. Insert and Update turn
' that same object into a header field list plus one field list per detail row, and pass both to
' the eBOOK book functions. Each method reports a failure by writing a prefixed message to the
' console and throwing a new Exception with that text.
Imports System.Collections.Generic
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer
    ''' <summary>
    ''' Holds no instance state beyond its constants, and each call reads
    ''' CONFIG.SystemConnectionString itself, so one instance can serve any number of calls.
    ''' </summary>
    Public Class CLS_DiasInhabilesDAL

#Region "Declarations"

        ''' <summary>
        ''' Contants values for book
        ''' </summary>
        ''' <remarks></remarks>
        Public Const BookName As String = "dias inhabiles"
        Public Const SubSetName As String = "SubSet-dias inhabiles"
        ''' <summary>
        ''' Header Table
        ''' </summary>
        ''' <remarks></remarks>
        Public Const HeaderTableName As String = "dbENC25"
        ''' <summary>
        ''' Detail table
        ''' </summary>
        ''' <remarks></remarks>
        Public Const DetailTableName As String = "dbDET25"
#End Region 'Declarations

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'Constructor

#Region "Methods"

        ''' <summary>
        ''' Return specific CLS_DiasInhabiles from a database
        ''' </summary>
        ''' <param name="Id"></param>
        ''' <returns>
        ''' Un objeto de tipo "CLS_DiasInhabilesInfo"
        ''' </returns>
        ''' <remarks></remarks>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_DiasInhabilesInfo

            Try

                Dim sTable, sDetTable As String

                ' Both table names are resolved from BookName at run time, so the queries use
                ' whatever header and detail tables the eBOOK catalog maps to this book.
                sTable = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                sDetTable = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                ' With Id = 7 this becomes "Select * from <header table> where num_doc = 7"; only
                ' the first returned row is read below.
                Dim sSQL As String = String.Format("Select * from {0} where num_doc = {1}", sTable, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSQL, CONFIG.SystemConnectionString)
                ' The object is created before the row check, so an Id with no header row still
                ' returns an empty object rather than Nothing, and the detail query below runs
                ' either way.
                Dim EntityObject As New CLS_DiasInhabilesInfo
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    EntityObject.Id = Id
                    ' IIf evaluates both branches, which works here because row 0 is known to
                    ' exist; a DBNull column becomes an empty string.
                    EntityObject.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt31")), "", dt.Rows(0)("txt31"))
                    EntityObject.TipoEvento = IIf(IsDBNull(dt.Rows(0)("cve42")), "", dt.Rows(0)("cve42"))

                End If

                ' The num_doc>0 test means an Id of zero or below matches no detail rows: Id = 0
                ' gives "(num_doc>0)and(num_doc=0)", which no row can satisfy.
                sSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", sDetTable, Id)
                dt = SqlHelper.ExecuteDatatable(sSQL, CONFIG.SystemConnectionString)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each dr As DataRow In dt.Rows
                        Dim det As New CLS_DiasInhabilesDETInfo
                        With det
                            ' A DBNull date or key column defaults to 0 before the implicit
                            ' conversion to the detail property's type.
                            .Fecha = IIf(IsDBNull(dr("fha32")), 0, dr("fha32"))
                            .Clave = IIf(IsDBNull(dr("cve42")), 0, dr("cve42"))

                        End With
                        ' Rows are appended in the order the query returns them, and with no ORDER
                        ' BY that order is set by the database.
                        EntityObject.Detalle.Add(det)
                    Next
                End If

                Return EntityObject

            Catch ex As Exception
                ' Only the message text is carried forward, for example
                ' "CLS_DiasInhabilesDAL.GetEntityObject: <original message>"; the original
                ' exception is not attached as InnerException.
                Dim msg As String = String.Format("CLS_DiasInhabilesDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function


        ''' <summary>
        ''' Sends header fields txt31 (Text) and cve42 (Key) and one two-field list per detail
        ''' entry, and returns the Integer that InsertinBook gives back.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_DiasInhabilesInfo) As Integer

            Try

                ' A Nothing argument goes to the Throw below, and this method's own Catch rewraps
                ' it as "CLS_DiasInhabilesDAL.Insert: No recibí el parámetro de Dias Inhabiles.".
                If EntityObject IsNot Nothing Then
                    With EntityObject

                        Dim lst As New List(Of CLS_FieldValues)

                        With EntityObject
                            lst.Add(New CLS_FieldValues("txt31", .Descripcion, ModEnums.FieldType.Text))
                            lst.Add(New CLS_FieldValues("cve42", .TipoEvento, ModEnums.FieldType.Key))

                        End With

                        Dim dt As New List(Of List(Of CLS_FieldValues))
                        Dim lstDet As List(Of CLS_FieldValues)
                        ' An empty Detalle produces an empty outer list, not Nothing. If Detalle
                        ' is Nothing, For Each raises a NullReferenceException, which is caught
                        ' and rewrapped below.
                        For Each DET As CLS_DiasInhabilesDETInfo In EntityObject.Detalle
                            lstDet = New List(Of CLS_FieldValues)
                            With DET
                                lstDet.Add(New CLS_FieldValues("cve42", .Clave, ModEnums.FieldType.Key))
                                ' Fecha is sent as its CStr text and tagged FieldType.Date; the
                                ' field names must match the columns GetEntityObject reads back.
                                lstDet.Add(New CLS_FieldValues("fha32", CStr(.Fecha), ModEnums.FieldType.[Date]))

                            End With
                            dt.Add(lstDet)
                        Next

                        Return eBOOK.DataLayer.Functions.InsertinBook(BookName, lst, dt, CONFIG.SystemConnectionString)

                    End With

                End If

                Throw New Exception("No recibí el parámetro de Dias Inhabiles.")

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_DiasInhabilesDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds exactly the same header and detail lists as Insert, so any change to the fields
        ''' must be made in both methods.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_DiasInhabilesInfo) As Integer

            Try

                If EntityObject IsNot Nothing Then
                    With EntityObject

                        Dim lst As New List(Of CLS_FieldValues)

                        With EntityObject
                            lst.Add(New CLS_FieldValues("txt31", .Descripcion, ModEnums.FieldType.Text))
                            lst.Add(New CLS_FieldValues("cve42", .TipoEvento, ModEnums.FieldType.Key))

                        End With

                        Dim dt As New List(Of List(Of CLS_FieldValues))
                        Dim lstDet As List(Of CLS_FieldValues)
                        For Each DET As CLS_DiasInhabilesDETInfo In EntityObject.Detalle
                            lstDet = New List(Of CLS_FieldValues)
                            With DET
                                lstDet.Add(New CLS_FieldValues("cve42", .Clave, ModEnums.FieldType.Key))
                                lstDet.Add(New CLS_FieldValues("fha32", CStr(.Fecha), ModEnums.FieldType.[Date]))

                            End With
                            dt.Add(lstDet)
                        Next

                        ' .Id comes from the outer With block and is passed to UpdateinBook along
                        ' with both lists.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, lst, dt, .Id, CONFIG.SystemConnectionString)

                    End With

                End If

                Throw New Exception("No recibí el parámetro de Dias Inhabiles.")

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_DiasInhabilesDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function
#End Region 'Methods

    End Class
End Namespace
