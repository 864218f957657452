' Reads and writes the "Hist Trab Turnos" book: a header record keyed by num_doc holding a worker
' key (cve353), plus detail rows that each hold a start date, an end date and a shift key.
' GetEntityObject builds a CLS_HistTrabTurnosInfo from one header row and its matching detail
' rows. Insert and Update flatten such an object back into column/value/type lists and hand them
' to InsertinBook and UpdateinBook. All three methods use CONFIG.SystemConnectionString and report
' failures the same way.
Imports System.Data
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.GLOBAL


Namespace DataLayer
    Public Class CLS_HistTrabTurnosDAL

#Region "Constantes de LibroNomina"
        ''' <summary>
        ''' The methods identify the book through BookName. The physical header and detail table
        ''' names are looked up from it at run time.
        ''' </summary>
        Public Const BookName As String = "Hist Trab Turnos"
        Public Const SubSetName As String = "SubSet-Hist Trab Turnos"
        Public Const HeaderTableName As String = "dbENC203"
        Public Const DetailTableName As String = "dbDET203"
#End Region
#Region "Funciones y Procedimientos Públicos"
        ''' <summary>
        ''' Returns an object even when no header row matches, with its fields left at their
        ''' defaults. The detail query still runs in that case, so detail rows stored under that
        ''' number are still collected.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_HistTrabTurnosInfo
            Try
                Dim HeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim Detailtable As String = GetDetailTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so it is formatted straight into the SQL. For Id = 15 the text
                ' is "Select * from <header table> where num_doc = 15".
                Dim sSql As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSql, CONFIG.SystemConnectionString)
                Dim Doc202 As New CLS_HistTrabTurnosInfo
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' Only the first row is read, and a DBNull column yields an empty string.
                        Doc202.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                        Doc202.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve353")), "", dt.Rows(0).Item("cve353"))
                    End If
                End If
                ' Because of the num_doc>0 condition, an Id of 0 or a negative Id returns no
                ' detail rows.
                sSql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", Detailtable, Id)
                dt = SqlHelper.ExecuteDatatable(sSql, CONFIG.SystemConnectionString)
                Dim detalle As New List(Of CLS_HistTrabTurnosDETInfo)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        For Each ddr As DataRow In dt.Rows
                            Dim det As New CLS_HistTrabTurnosDETInfo
                            ' A DBNull detail column becomes 0.
                            det.FechaInicio = IIf(IsDBNull(ddr("fha584")), 0, ddr("fha584"))
                            det.FechaFin = IIf(IsDBNull(ddr("fha585")), 0, ddr("fha585"))
                            det.ClaveTurno = IIf(IsDBNull(ddr("cve354")), 0, ddr("cve354"))
                            ' Rows are appended to the entity's own Detalle list in the order the
                            ' query returns them.
                            Doc202.Detalle.Add(det)
                        Next
                    End If
                End If

                Return Doc202
            Catch ex As Exception
                ' Any failure is printed and rethrown as a new Exception whose message is
                ' "CLS_HistTrabTurnosDAL.GetEntityObject: " followed by the original message.
                Dim mensaje As String = String.Format("CLS_HistTrabTurnosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Returns the Integer result of InsertinBook. A Nothing argument throws inside the Try, so
        ''' the caller sees "CLS_HistTrabTurnosDAL.Insert: No recibí un parámetro valido para
        ''' HistTrabTurnos.".
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_HistTrabTurnosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim fvHeader As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' Each entry carries a column name, a value and the field type the
                            ' book layer should apply.
                            fvHeader.Add(New CLS_FieldValues("cve353", .ClaveTrabajador, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextFieldType))
                        End With
                        Dim fvDetails As New List(Of List(Of CLS_FieldValues))
                        ' Each detail row produces three entries in the same column order used
                        ' when reading (fha584, fha585, cve354). An empty Detalle gives an empty
                        ' outer list.
                        For Each det As CLS_HistTrabTurnosDETInfo In EntityObject.Detalle
                            Dim fvDetail As New List(Of CLS_FieldValues)
                            With det
                                fvDetail.Add(New CLS_FieldValues("fha584", .FechaInicio, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateFieldType))
                                fvDetail.Add(New CLS_FieldValues("fha585", .FechaFin, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateFieldType))
                                fvDetail.Add(New CLS_FieldValues("cve354", .ClaveTurno, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextFieldType))
                            End With
                            fvDetails.Add(fvDetail)
                        Next
                        Return InsertinBook(BookName, fvHeader, fvDetails, CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para HistTrabTurnos.")
                End If
            Catch ex As Exception
                Dim mensaje As String = String.Format("CLS_HistTrabTurnosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same header and detail lists as Insert. It then passes them, with the
        ''' entity's Id as the document number, to UpdateinBook and returns that call's Integer
        ''' result.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_HistTrabTurnosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim fvHeader As New List(Of CLS_FieldValues)
                        With EntityObject
                            fvHeader.Add(New CLS_FieldValues("cve353", .ClaveTrabajador, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextFieldType))
                        End With
                        Dim fvDetails As New List(Of List(Of CLS_FieldValues))
                        For Each det As CLS_HistTrabTurnosDETInfo In EntityObject.Detalle
                            Dim fvDetail As New List(Of CLS_FieldValues)
                            With det
                                fvDetail.Add(New CLS_FieldValues("fha584", .FechaInicio, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateFieldType))
                                fvDetail.Add(New CLS_FieldValues("fha585", .FechaFin, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DateFieldType))
                                fvDetail.Add(New CLS_FieldValues("cve354", .ClaveTurno, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TextFieldType))
                            End With
                            fvDetails.Add(fvDetail)
                        Next
                        Return UpdateinBook(BookName, fvHeader, fvDetails, .Id, CONFIG.SystemConnectionString)
                    End With


                Else
                    Throw New Exception("No recibí un parámetro valido para HistTrabTurnos.")
                End If
            Catch ex As Exception
                Dim mensaje As String = String.Format("CLS_HistTrabTurnosDAL.Update: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

#End Region
    End Class
End Namespace
