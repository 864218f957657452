' Reads and writes records of the "Entidad Federativa" book, which stores header rows only.
' GetEntityObject resolves the header table by book name, reads the row whose num_doc matches and
' copies seven columns into a CLS_EntidadFederativaInfo. Insert and Update put the six data fields
' into a CLS_FieldValues list, pass Nothing for the detail rows and leave the write to the eBOOK
' book functions. The column names must agree across all three methods: cve269, txt534, cve270,
' porcentaje, PAIS and PAIS_SAT.
Imports System.Collections.Generic
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer
    ''' <summary>
    ''' Holds only constants, and each call reads CONFIG.SystemConnectionString itself, so instances
    ''' carry no state between calls.
    ''' </summary>
    Public Class CLS_EntidadFederativaDAL

#Region "Declarations"

        ''' <summary>
        ''' Contants values for book
        ''' </summary>
        ''' <remarks></remarks>
        Public Const BookName As String = "Entidad Federativa"
        Public Const SubSetName As String = "SubSet-Entidad Federativa"
        ''' <summary>
        ''' Header Table
        ''' </summary>
        ''' <remarks></remarks>
        Public Const HeaderTableName As String = "dbENC194"
        ''' <summary>
        ''' Detail table
        ''' </summary>
        ''' <remarks></remarks>
        Public Const DetailTableName As String = "dbDET194"
#End Region 'Declarations

#Region "Constructor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'Constructor

#Region "Methods"

        ''' <summary>
        ''' Return specific CLS_EntidadFederativa from a database
        ''' </summary>
        ''' <param name="Id"></param>
        ''' <returns>
        ''' Un objeto de tipo "CLS_EntidadFederativaInfo"
        ''' </returns>
        ''' <remarks></remarks>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_EntidadFederativaInfo

            Try

                Dim sTable As String

                ' Only the header table is resolved, because reads from this book never query
                ' detail rows.
                sTable = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

                ' Id = 15 gives "Select * from <header table> where num_doc = 15"; if several rows
                ' match, only row 0 is used.
                Dim sSQL As String = String.Format("Select * from {0} where num_doc = {1}", sTable, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSQL, CONFIG.SystemConnectionString)
                ' Created before the check, so a missing record returns an object with default
                ' property values instead of Nothing.
                Dim EntityObject As New CLS_EntidadFederativaInfo
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Id is taken from the row's Num_Doc column rather than from the argument.
                    ' Each DBNull column is replaced by an empty string, and the value is then
                    ' converted implicitly to the property's type.
                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    EntityObject.ClaveEntidad = IIf(IsDBNull(dt.Rows(0)("cve269")), "", dt.Rows(0)("cve269"))
                    EntityObject.EntidadFederativa = IIf(IsDBNull(dt.Rows(0)("txt534")), "", dt.Rows(0)("txt534"))
                    EntityObject.Codigo = IIf(IsDBNull(dt.Rows(0)("cve270")), "", dt.Rows(0)("cve270"))
                    EntityObject.Porcentaje = IIf(IsDBNull(dt.Rows(0)("porcentaje")), "", dt.Rows(0)("porcentaje"))
                    EntityObject.Pais = IIf(IsDBNull(dt.Rows(0)("PAIS")), "", dt.Rows(0)("PAIS"))
                    EntityObject.PaisSAT = IIf(IsDBNull(dt.Rows(0)("PAIS_SAT")), "", dt.Rows(0)("PAIS_SAT"))

                End If

                Return EntityObject

            Catch ex As Exception
                ' Only the message text survives, prefixed with the class and method name; the
                ' caller does not get the original exception as InnerException.
                Dim msg As String = String.Format("CLS_EntidadFederativaDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function


        ''' <summary>
        ''' Sends the six fields in a fixed order, each with its FieldType tag, passes Nothing in
        ''' place of detail rows, and returns the Integer that InsertinBook gives back.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_EntidadFederativaInfo) As Integer

            Try

                ' A Nothing argument goes to the Throw below, and this method's Catch rewraps it
                ' as "CLS_EntidadFederativaDAL.Insert: No recibí el parámetro de
                ' EntidadFederativa.".
                If EntityObject IsNot Nothing Then
                    With EntityObject

                        Dim lst As New List(Of CLS_FieldValues)

                        With EntityObject
                            lst.Add(New CLS_FieldValues("cve269", .ClaveEntidad, ModEnums.FieldType.Key))
                            lst.Add(New CLS_FieldValues("txt534", .EntidadFederativa, ModEnums.FieldType.Text))
                            lst.Add(New CLS_FieldValues("cve270", .Codigo, ModEnums.FieldType.Key))
                            ' porcentaje is the only field tagged Numeric; cve269 and cve270 are
                            ' tagged Key and the rest Text.
                            lst.Add(New CLS_FieldValues("porcentaje", .Porcentaje, ModEnums.FieldType.Numeric))
                            lst.Add(New CLS_FieldValues("PAIS", .Pais, ModEnums.FieldType.Text))
                            lst.Add(New CLS_FieldValues("PAIS_SAT", .PaisSAT, ModEnums.FieldType.Text))

                        End With

                        Return eBOOK.DataLayer.Functions.InsertinBook(BookName, lst, Nothing, CONFIG.SystemConnectionString)

                    End With

                End If

                Throw New Exception("No recibí el parámetro de EntidadFederativa.")

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_EntidadFederativaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds the same six-field list as Insert, so the two field lists have to be changed
        ''' together.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_EntidadFederativaInfo) As Integer

            Try

                If EntityObject IsNot Nothing Then
                    With EntityObject

                        Dim lst As New List(Of CLS_FieldValues)

                        With EntityObject
                            lst.Add(New CLS_FieldValues("cve269", .ClaveEntidad, ModEnums.FieldType.Key))
                            lst.Add(New CLS_FieldValues("txt534", .EntidadFederativa, ModEnums.FieldType.Text))
                            lst.Add(New CLS_FieldValues("cve270", .Codigo, ModEnums.FieldType.Key))
                            lst.Add(New CLS_FieldValues("porcentaje", .Porcentaje, ModEnums.FieldType.Numeric))
                            lst.Add(New CLS_FieldValues("PAIS", .Pais, ModEnums.FieldType.Text))
                            lst.Add(New CLS_FieldValues("PAIS_SAT", .PaisSAT, ModEnums.FieldType.Text))

                        End With

                        ' .Id from the outer With block is passed to UpdateinBook together with
                        ' the field list, and detail rows are again Nothing.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, lst, Nothing, .Id, CONFIG.SystemConnectionString)

                    End With

                End If

                Throw New Exception("No recibí el parámetro de EntidadFederativa.")

            Catch ex As Exception
                Dim msg As String = String.Format("CLS_EntidadFederativaDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function
#End Region 'Methods

    End Class
End Namespace
