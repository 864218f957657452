' Reads and writes the import-log table named by BookName, where a row counts as live only while
' its NUM_DOC is positive. Save writes through the Functions book helpers, and every other method
' builds a SQL string and runs it through SqlHelper against the system connection string. Delete
' and ActiveCargaInit never remove rows: they negate NUM_DOC and stamp FHA_CAMBIO and ULTIMOUSR.
' GetBitacoraCI and ActiveCargaInit use the same filter (Estatus 'OK', TipoImportacion 'CI'), so
' after ActiveCargaInit runs, GetBitacoraCI returns False. Any error is rethrown as a plain
' Exception that carries only the original message with a prefix.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports System.Text
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports NASAeDOC.Data.BO
Imports NASAeDOC.Entities
Imports LORVAVEX.PROCNASA.HelperObjectDB.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace DataLayer

    Public Class CLS_BitacoraImportacion_DAL
        ''' <summary>
        ''' Used as the table name in every query and as the book name passed to InsertinBook and
        ''' UpdateinBook.
        ''' </summary>
        Public Const BookName As String = "BitacoraImportacion"

        ''' <summary>
        ''' Soft-deletes the row whose NUM_DOC equals Id by flipping its sign, so row 42 becomes
        ''' -42. The NUM_DOC &gt; 0 guard means a second call matches nothing, so the row is not
        ''' flipped back to 42. It returns Id whether or not a row matched.
        ''' </summary>
        Public Function Delete(Bitacora As CLS_BitacoraImportacion_INFO) As Integer

            Try
                If Bitacora IsNot Nothing Then

                    With Bitacora
                        Dim _SQL As New StringBuilder
                        ' Single quotes in the login are doubled so the value stays inside its SQL
                        ' string literal.
                        _SQL.AppendFormat("UPDATE {0} SET NUM_DOC =( NUM_DOC * -1), FHA_CAMBIO=GETDATE(), ULTIMOUSR='{1}' ", BookName, Replace([GLOBAL].gUsuario.Login, "'", "''"))
                        _SQL.AppendFormat("WHERE NUM_DOC = {0} AND NUM_DOC > 0", .Id)
                        SqlHelper.ExecuteScalar(_SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString)
                        Return .Id

                    End With

                Else
                    Throw New Exception("No recibí al menos un parámetro valido para insertar en Calculo.")
                End If


            Catch ex As Exception
                ' Only the message is kept, with a leading colon. The original exception is not
                ' attached as the inner exception.
                Throw New Exception(String.Format(":{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' An Id of 0 means the record is new: it is inserted, and the value from InsertinBook is
        ''' returned. Any other Id updates that row and returns the same Id. Numeric properties are
        ''' sent as strings tagged with the Int field type.
        ''' </summary>
        Public Function Save(Bitacora As CLS_BitacoraImportacion_INFO) As Integer

            Try
                If Bitacora IsNot Nothing Then

                    With Bitacora
                        Dim FieldValuesList As New List(Of CLS_FieldValues)

                        ' The minute-level format drops seconds, so 14:05:37 is stored as 14:05.
                        FieldValuesList.Add(New CLS_FieldValues("Fecha", .Fecha.ToString("yyyy-MM-dd HH:mm"), ModEnums.FieldType.DateTime))
                        FieldValuesList.Add(New CLS_FieldValues("TipoImportacion", .TipoImportacion, ModEnums.FieldType.Varchar))
                        ' The Origen property is stored in the OrigenDato column, which
                        ' MonthsBitacora filters on.
                        FieldValuesList.Add(New CLS_FieldValues("OrigenDato", .Origen, ModEnums.FieldType.Varchar))
                        FieldValuesList.Add(New CLS_FieldValues("Estatus", .Estatus, ModEnums.FieldType.Varchar))
                        FieldValuesList.Add(New CLS_FieldValues("Meses", .Meses, ModEnums.FieldType.Varchar))
                        FieldValuesList.Add(New CLS_FieldValues("anio", CStr(.Anio), ModEnums.FieldType.Int))
                        FieldValuesList.Add(New CLS_FieldValues("IdProyecto", CStr(.Idproyecto), ModEnums.FieldType.Int))
                        FieldValuesList.Add(New CLS_FieldValues("UsuarioLogin", .UsuarioLogin, ModEnums.FieldType.Varchar))
                        FieldValuesList.Add(New CLS_FieldValues("Proceso", .Proceso, ModEnums.FieldType.Varchar))
                        FieldValuesList.Add(New CLS_FieldValues("Progreso", CStr(.Progreso), ModEnums.FieldType.Int))
                        FieldValuesList.Add(New CLS_FieldValues("TotalComprobantes", CStr(.TotalComprobantes), ModEnums.FieldType.Int))
                        FieldValuesList.Add(New CLS_FieldValues("TotalTrabajadores", CStr(.TotalTrabajadores), ModEnums.FieldType.Int))
                        ' DiaImportMesActual is stored in the DiasImportacion column.
                        FieldValuesList.Add(New CLS_FieldValues("DiasImportacion", CStr(.DiaImportMesActual), ModEnums.FieldType.Int))
                        If .Id = 0 Then
                            Return Functions.InsertinBook(BookName, FieldValuesList, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
                        Else
                            Functions.UpdateinBook(BookName, FieldValuesList, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                            Return .Id
                        End If

                    End With

                Else
                    Throw New Exception("No recibí al menos un parámetro valido para insertar en Calculo.")
                End If


            Catch ex As Exception
                Throw New Exception(String.Format(":{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Retires every live row with status OK and import type CI in one statement, using the
        ''' same sign flip as Delete. It returns nothing, even when no row matches.
        ''' </summary>
        Public Sub ActiveCargaInit()
            Try
                Dim _SQL As New StringBuilder
                _SQL.AppendFormat("UPDATE {0} SET ", BookName)
                _SQL.AppendLine("NUM_DOC =( NUM_DOC * -1),")
                _SQL.AppendLine("FHA_CAMBIO=GETDATE()")
                _SQL.AppendFormat(",ULTIMOUSR='{0}' ", Replace([GLOBAL].gUsuario.Login, "'", "''"))
                _SQL.AppendLine("WHERE ")
                _SQL.AppendLine("NUM_DOC > 0 ")
                _SQL.AppendFormat("AND {0} = '{1}' ", "Estatus", "OK")
                _SQL.AppendFormat("AND {0} = 'CI'", "TipoImportacion")
                SqlHelper.ExecuteScalar(_SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format(":{0}", ex.Message))
            End Try
        End Sub
        ''' <summary>
        ''' The CASE returns 1 or 0, and Convert.ToBoolean maps 1 to True. An empty table gives a
        ''' count of 0, which returns False.
        ''' </summary>
        Public Function GetBitacoraCI() As Boolean
            Try
                Dim _sbSQL As New StringBuilder
                _sbSQL.AppendLine("SELECT ")
                _sbSQL.AppendLine("CASE WHEN COUNT(*) > 0 THEN 1 ELSE 0 END AS CI ")
                _sbSQL.AppendFormat("FROM {0} ", BookName)
                _sbSQL.AppendLine("WHERE ")
                _sbSQL.AppendLine("NUM_DOC > 0 ")
                _sbSQL.AppendFormat("AND {0} = '{1}' ", "Estatus", "OK")
                _sbSQL.AppendFormat("AND {0} = 'CI'", "TipoImportacion")

                Return Convert.ToBoolean(SqlHelper.ExecuteScalar(_sbSQL.ToString, [GLOBAL].CONFIG.SystemConnectionString))
            Catch ex As Exception
                Throw New Exception(String.Format(":{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Counts ComplementoNomina rows per month and year of FechaPago, with no NUM_DOC &gt; 0
        ''' filter, so rows with a negated NUM_DOC are counted too. COUNT(C.NUM_DOC) skips rows
        ''' whose NUM_DOC is null.
        ''' </summary>
        Function MonthsComprobante() As DataTable
            Try

                Dim _SQL As New StringBuilder
                _SQL.Append(" SELECT")
                _SQL.AppendFormat(" COUNT (C.NUM_DOC) As TotalComprobantes ,", New Object() {})
                _SQL.AppendFormat("MONTH(C.FechaPago) As Mes, ", New Object() {})
                _SQL.AppendFormat("YEAR(C.FechaPago) As Anio ", New Object() {})
                _SQL.AppendFormat("FROM {0} AS  C ", "ComplementoNomina")
                ' Rows are ordered only by month, so the same month of different years sits
                ' together. For example, January 2023 and January 2024 both come before February
                ' 2023.
                _SQL.AppendFormat("GROUP BY MONTH(C.FechaPago),YEAR(C.FechaPago) ORDER BY MONTH(C.FechaPago) ASC ", New Object() {})
                Return SqlHelper.ExecuteDatatable(_SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString)

            Catch ex As Exception
                Throw New Exception(String.Format("MonthsComprobante:{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Returns log rows for one origin, including rows already retired by a negative NUM_DOC.
        ''' If Origen is Nothing, the Equals call throws, and the error is rethrown with the
        ''' MonthsBitacora prefix.
        ''' </summary>
        Function MonthsBitacora(Origen As String, Idproyecto As Integer) As DataTable
            Try

                Dim _SQL As New StringBuilder
                _SQL.Append("SELECT ")
                _SQL.AppendFormat("B.{0}, ", "NUM_DOC")
                _SQL.AppendFormat("B.{0}, ", "IdProyecto")
                _SQL.AppendFormat("B.{0}, ", "OrigenDato")
                _SQL.AppendFormat("B.{0}, ", "anio")
                _SQL.AppendFormat("B.{0}, ", "Meses")
                _SQL.AppendFormat("B.{0}, ", "Progreso")
                _SQL.AppendFormat("B.{0}, ", "DiasImportacion")
                _SQL.AppendFormat("B.{0} ", "Estatus")
                _SQL.AppendFormat("From {0} AS B ", BookName)
                ' The always-true condition lets each later filter start with AND, whether or not
                ' the project filter is added.
                _SQL.AppendLine("WHERE 1=1 ")
                ' The comparison is case-sensitive. Only the exact "XML" skips the project filter
                ' and returns rows from every project, while "xml" still filters by IdProyecto.
                If Not Origen.Equals("XML") Then
                    _SQL.AppendFormat("AND B.{0} = {1} ", "IdProyecto", Idproyecto)
                End If
                _SQL.AppendFormat("AND B.{0} = '{1}' ", "OrigenDato", Replace(Origen, "'", "''"))
                ' The newest FHA_ALTA comes first, and year and month then break ties in
                ' descending order.
                _SQL.AppendFormat("ORDER BY B.FHA_ALTA desc, B.{0} desc,B.{1} desc ", "anio", "Meses")
                Return SqlHelper.ExecuteDatatable(_SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString)

            Catch ex As Exception
                Throw New Exception(String.Format("MonthsBitacora:{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Returns every log row, retired ones included, ordered by highest NUM_DOC first, so
        ''' negated rows sort after all live ones.
        ''' </summary>
        Function GetHistoryBitacoraALL() As DataTable
            Try

                Dim _SQL As New StringBuilder
                _SQL.Append("SELECT ")
                _SQL.AppendFormat("C.{0}, ", "NUM_DOC")
                _SQL.AppendFormat("C.{0}, ", "Fecha")
                _SQL.AppendFormat("C.{0}, ", "UsuarioLogin")
                _SQL.AppendFormat("C.{0}, ", "TipoImportacion")
                _SQL.AppendFormat("C.{0}, ", "OrigenDato")
                ' A stored 0 for the project is returned as NULL, so callers see no value instead
                ' of zero. The year column gets the same treatment below.
                _SQL.AppendFormat("CASE WHEN  C.{0} = 0 THEN Null ELSE  C.{0} END AS IdProyecto, ", "IdProyecto")
                _SQL.AppendFormat("C.{0}, ", "Meses")
                _SQL.AppendFormat("CASE WHEN  C.{0} = 0 THEN Null ELSE  C.{0} END AS anio, ", "anio")
                _SQL.AppendFormat("C.{0}, ", "Proceso")
                _SQL.AppendFormat("C.{0}, ", "Progreso")
                _SQL.AppendFormat("C.{0}, ", "TotalComprobantes")
                _SQL.AppendFormat("C.{0}, ", "TotalTrabajadores")
                _SQL.AppendFormat("C.{0}, ", "DiasImportacion")
                _SQL.AppendFormat("C.{0} ", "Estatus")
                _SQL.AppendFormat("FROM {0} AS  C ", BookName)
                _SQL.AppendFormat("ORDER BY  C.NUM_DOC DESC ", New Object() {})
                Return SqlHelper.ExecuteDatatable(_SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString)

            Catch ex As Exception
                Throw New Exception(String.Format("GetHistoryBitacora:{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Returns the single live row whose NUM_DOC equals IdBitacora. A zero, negative or retired
        ''' id gives an empty table. NUM_DOC itself is not among the selected columns.
        ''' </summary>
        Public Function GetRegist(IdBitacora As Integer) As DataTable

            Try

                Dim _SQL As New StringBuilder
                _SQL.Append("SELECT ")
                _SQL.AppendFormat("C.{0}, ", "Fecha")
                _SQL.AppendFormat("C.{0}, ", "UsuarioLogin")
                _SQL.AppendFormat("C.{0}, ", "TipoImportacion")
                _SQL.AppendFormat("C.{0}, ", "OrigenDato")
                _SQL.AppendFormat("C.{0}, ", "IdProyecto")
                _SQL.AppendFormat("C.{0}, ", "Meses")
                _SQL.AppendFormat("C.{0}, ", "anio")
                _SQL.AppendFormat("C.{0}, ", "Proceso")
                _SQL.AppendFormat("C.{0}, ", "Progreso")
                _SQL.AppendFormat("C.{0}, ", "TotalComprobantes")
                _SQL.AppendFormat("C.{0}, ", "TotalTrabajadores")
                _SQL.AppendFormat("C.{0}, ", "DiasImportacion")
                _SQL.AppendFormat("C.{0} ", "Estatus")
                _SQL.AppendFormat("FROM {0} AS  C ", BookName)
                _SQL.AppendFormat("WHERE  C.{0}={1} AND C.{0}>0 ", "NUM_DOC", IdBitacora)
                Return SqlHelper.ExecuteDatatable(_SQL.ToString, [GLOBAL].CONFIG.SystemConnectionString)

            Catch ex As Exception
                Throw New Exception(String.Format("GetRegist:{0}", ex.Message))
            End Try

        End Function

    End Class

End Namespace
