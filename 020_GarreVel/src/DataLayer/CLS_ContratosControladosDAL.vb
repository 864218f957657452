' Reads, adds and changes records of the book named by BookName through the eBOOK library, mapping
' its coded columns to the properties of CLS_ContratosControladosInfo. GetEntityObject looks up
' the header table at run time and reads one row by num_doc. Insert and Update build the same
' ordered list of column, value and type entries and pass it to InsertinBook or UpdateinBook. All
' three use CONFIG.SystemConnectionString, print a labelled message to the console and rethrow it
' as a new Exception. The column-to-property mapping appears three times, so a column change must
' be made in GetEntityObject, Insert and Update together.
Imports System.Data
Imports System.Data.SqlClient
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Objects
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer


    Public Class CLS_ContratosControladosDAL
        ''' <summary>
        ''' Every eBOOK call in the class identifies the book by this string, so renaming it changes
        ''' which table and records are reached.
        ''' </summary>
        Public Const BookName As String = "Contratos Controlados"
        Public Const SubSetName As String = "SubSet-Contratos Controlados"
        Public Const HeaderTableName As String = "dbENC166"
        Public Const DetailTableName As String = "dbDET166"

#Region "Consultas"
        Public Function GetEntityObject(Id As Integer) As CLS_ContratosControladosInfo
            Try
                ' The header table is resolved from the book name on each call, so the query
                ' follows whatever table the library maps the book to.
                Dim CNMV_TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer written straight into the SQL text; for example, Id 42 gives
                ' "Select * from <table> where num_doc = 42".
                Dim Str As String = String.Format("Select * from {0} where num_doc = {1}", CNMV_TableName, Id)
                Dim Dt As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Str, CONFIG.SystemConnectionString)
                Dim Ent As New CLS_ContratosControladosInfo
                ' When no row matches, a new entity with default property values is returned
                ' rather than Nothing. Only the first row is read if more come back.
                If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                    ' Each DBNull becomes an empty string. IIf evaluates both branches and returns
                    ' Object, so the value is converted implicitly to the property's type. If a
                    ' property is not a string, an empty string reaching it can fail that
                    ' conversion and end in the Catch.
                    Ent.Id = IIf(IsDBNull(Dt.Rows(0)("Num_Doc")), "", Dt.Rows(0)("Num_Doc"))
                    Ent.ClaveTrabajador = IIf(IsDBNull(Dt.Rows(0)("cve215")), "", Dt.Rows(0)("cve215"))
                    Ent.ApellidoPaterno = IIf(IsDBNull(Dt.Rows(0)("txt413")), "", Dt.Rows(0)("txt413"))
                    Ent.ApellidoMaterno = IIf(IsDBNull(Dt.Rows(0)("txt414")), "", Dt.Rows(0)("txt414"))
                    Ent.Nombre = IIf(IsDBNull(Dt.Rows(0)("txt415")), "", Dt.Rows(0)("txt415"))
                    Ent.Contrato = IIf(IsDBNull(Dt.Rows(0)("txt398")), "", Dt.Rows(0)("txt398"))
                    ' The column prefixes match the FieldType used for the same codes in Insert:
                    ' fha columns are sent as tFecha, num as tNumerico, txt as tTexto and cve as
                    ' tClave.
                    Ent.IniciodeContrato = IIf(IsDBNull(Dt.Rows(0)("fha399")), "", Dt.Rows(0)("fha399"))
                    Ent.Duracion = IIf(IsDBNull(Dt.Rows(0)("num216")), "", Dt.Rows(0)("num216"))
                    Ent.DuracionIntermedia = IIf(IsDBNull(Dt.Rows(0)("num217")), "", Dt.Rows(0)("num217"))
                    Ent.TipodeDocumento = IIf(IsDBNull(Dt.Rows(0)("txt487")), "", Dt.Rows(0)("txt487"))
                    Ent.FechadeInicio = IIf(IsDBNull(Dt.Rows(0)("fha401")), "", Dt.Rows(0)("fha401"))
                    Ent.FechaFinal = IIf(IsDBNull(Dt.Rows(0)("fha402")), "", Dt.Rows(0)("fha402"))
                    ' txt416 is a text column, and Insert sends it as tTexto, so this value is
                    ' stored as text rather than as a date.
                    Ent.FechadeVigencia = IIf(IsDBNull(Dt.Rows(0)("txt416")), "", Dt.Rows(0)("txt416"))
                    Ent.FinContrato = IIf(IsDBNull(Dt.Rows(0)("fha577")), "", Dt.Rows(0)("fha577"))
                End If
                Return Ent
            Catch ex As Exception
                ' Only the message is carried into the new exception, so the original exception
                ' type, stack trace and inner exception are not kept.
                Dim msg As String = String.Format("CLS_ContratosControladosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
#End Region

#Region "Inserción"
        ''' <summary>
        ''' Returns whatever Integer InsertinBook gives back. Id is not in the field list, so the
        ''' record number is left to the library.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_ContratosControladosInfo) As Integer
            Try

                If EntityObject IsNot Nothing Then
                    With EntityObject
                    ' Each entry pairs a column code with its value and a FieldType. The codes
                    ' must match those read in GetEntityObject, or a saved value will not be read
                    ' back into the same property.
                    Dim Fl As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve215", .ClaveTrabajador, FieldType.tClave))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt413", .ApellidoPaterno, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt414", .ApellidoMaterno, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt415", .Nombre, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt398", .Contrato, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha399", .IniciodeContrato, FieldType.tFecha))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num216", .Duracion, FieldType.tNumerico))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num217", .DuracionIntermedia, FieldType.tNumerico))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt487", .TipodeDocumento, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha401", .FechadeInicio, FieldType.tFecha))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha402", .FechaFinal, FieldType.tFecha))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt416", .FechadeVigencia, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha577", .FinContrato, FieldType.tFecha))
                        End With
                        ' Nothing is passed as the third argument in both Insert and Update.
                        Return eBOOK.DataLayer.Functions.InsertinBook(BookName, Fl, Nothing, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' This exception is caught just below and rethrown, so the caller sees
                    ' "CLS_ContratosControladosDAL.Insert: No recibí el parámetro de Contratos
                    ' Controlados.".
                    Throw New Exception("No recibí el parámetro de Contratos Controlados.")
                End If
            Catch ex As Exception
                Dim Msg As String = String.Format("CLS_ContratosControladosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function
#End Region

#Region "Actualización"
        ''' <summary>
        ''' Builds the same field list as Insert and passes it to UpdateinBook, which changes the
        ''' record whose Num_Doc is the entity's Id.
        ''' </summary>
        Public Function Update(EntityObject As CLS_ContratosControladosInfo) As Integer
            Try

                If EntityObject IsNot Nothing Then
                    With EntityObject
                    Dim Fl As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            ' The list must stay identical to the one in Insert, with the same
                            ' codes, properties and FieldTypes. If it differs, an update writes
                            ' columns differently from the way a new record was created.
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve215", .ClaveTrabajador, FieldType.tClave))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt413", .ApellidoPaterno, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt414", .ApellidoMaterno, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt415", .Nombre, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt398", .Contrato, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha399", .IniciodeContrato, FieldType.tFecha))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num216", .Duracion, FieldType.tNumerico))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num217", .DuracionIntermedia, FieldType.tNumerico))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt487", .TipodeDocumento, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha401", .FechadeInicio, FieldType.tFecha))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha402", .FechaFinal, FieldType.tFecha))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt416", .FechadeVigencia, FieldType.tTexto))
                            Fl.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha577", .FinContrato, FieldType.tFecha))
                        End With
                        ' Here .Id binds to the outer With on EntityObject because the inner With
                        ' has ended. It selects the record whose Num_Doc is changed, and the
                        ' Integer returned comes straight from UpdateinBook.
                        Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, Fl, Nothing, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' A Nothing entity is rejected before any field list is built, so UpdateinBook
                    ' is never called with an empty list.
                    Throw New Exception("No recibí el parámetro de Contratos Controlados.")
                End If
            Catch ex As Exception
                Dim Msg As String = String.Format("CLS_ContratosControladosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function
#End Region
    End Class
End Namespace
