' Queries the EmpleadosSubsidio table and its links to payroll receipt data. GetImportSubsidio
' joins subsidy rows to receipts by issuer and receiver RFC, and to receipt complements whose
' payment year and month match the row's Ejercicio and Periodo. It keeps only regime entries of
' type 'O' with clave '002'. VerifyExist checks whether a row with the same five key values
' already exists, and GetYears lists the exercise years recorded for an issuer. The methods share
' no state, and each runs its own query against the system connection string.
Imports System.Text
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_EmpleadosSubsidio_DAL

    Public Const BooKName As String = "EmpleadosSubsidio"
    Public Function GetImportSubsidio(RFC As String, Fecha As Integer) As DataTable
        Try
            Dim sb As New StringBuilder
            sb.Append("SELECT ")
            sb.AppendFormat("{0}.{1},{0}.{2},{0}.{3},{0}.{4},{0}.{5},{6}.{7},{6}.{8},{9}.{10},{6}.{11},{12}.{13},{9}.{14} FROM {0}  ", BooKName, "Ejercicio",
                            "Periodo", "RFCEmisor", "RFCReceptor", "MontosPe", "ComplementoNomina_INV", "NumEmpleado", "TipoRegimen", "ReciboNomina_INV", "UUID", "FechaPago", "TipoRegimenDeduPerc", "Descripcion", "Importe")
            ' A subsidy row matches every receipt that shares both its issuer RFC and its receiver
            ' RFC.
            sb.AppendFormat("INNER JOIN {1} ON {1}.{2}={0}.{3} AND {1}.{4}={0}.{5} ", BooKName, "ReciboNomina_INV", "EmisorRFC", "RFCEmisor", "ReceptorRFC", "RFCReceptor")
            ' Complements link to their receipt through IdReciboNomina. Only those whose FechaPago
            ' falls in the subsidy row's Ejercicio year and Periodo month are kept; for example, a
            ' Periodo of 3 matches payments in month 3 of the Ejercicio year.
            sb.AppendFormat("INNER JOIN {0} ON {0}.{2}={1}.{3} AND {4}.{5}=YEAR({7}.{8}) AND {4}.{6}=month({7}.{8})  ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc", BooKName, "Ejercicio", "Periodo", "ComplementoNomina_INV", "FechaPago")
            ' The LEFT JOIN keeps complements that have no OtrosPagosNomina_INV row. None of its
            ' columns are selected, but a complement with several such rows is repeated in the
            ' result.
            sb.AppendFormat("LEFT JOIN {0} ON {0}.{2}={1}.{3} ", "OtrosPagosNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")
            ' This inner join drops any complement whose TipoRegimen has no regime entry with Tipo
            ' 'O' and Clave '002'.
            sb.AppendFormat("INNER JOIN {0} ON {0}.{1}={2}.{3} AND {0}.{4}='O' AND {0}.{5}='002' ", "TipoRegimenDeduPerc", "Regimen", "ComplementoNomina_INV", "TipoRegimen", "Tipo", "Clave")
            sb.AppendLine("WHERE ")
            ' Fecha is a year compared against YEAR(FechaPago). A Nothing RFC becomes an empty
            ' string, and quotes are doubled before the value is embedded.
            sb.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' AND {2}.NUM_DOC>0 ", "EmisorRFC", If(RFC, "").Replace("'", "''"), "ComplementoNomina_INV", "FechaPago", Fecha)
            Return SqlHelper.ExecuteDatatable(sb.ToString(), CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("GetImportSubsidio:{0}", ex.Message))
        End Try
    End Function

    Public Function VerifyExist(RfcEmisor As String, RfcReceptor As String, Ejercicio As String, Periodo As String, MontosPe As String) As Boolean
        Try

            Dim sb As New StringBuilder()

            ' Values go in as parameters rather than inline text, and the batch returns a single 1
            ' or 0 that Convert.ToBoolean turns into True or False.
            sb.AppendFormat("IF EXISTS (SELECT * FROM {0} WHERE {1}=@RfcEmisor AND {2}=@RfcReceptor AND {3}=@Ejercicio AND {4}=@Periodo AND {5}=@MontosPe) BEGIN ", BooKName, "RFCEmisor", "RFCReceptor", "Ejercicio", "Periodo", "MontosPe")
            sb.AppendLine("SELECT 1 ")
            sb.AppendLine("END ")
            sb.AppendLine("ELSE BEGIN ")
            sb.AppendLine("SELECT 0 ")
            sb.AppendLine("END ")

            Using oConnection As New SqlConnection(CONFIG.SystemConnectionString)
                Using oCommand As New SqlCommand(sb.ToString(), oConnection)
                    oCommand.CommandType = CommandType.Text
                    oCommand.Parameters.AddWithValue("@RfcEmisor", If(RfcEmisor, ""))
                    oCommand.Parameters.AddWithValue("@RfcReceptor", If(RfcReceptor, ""))
                    ' A Nothing Ejercicio, Periodo or MontosPe is sent as DBNull; under SQL's
                    ' usual null comparison, column = NULL never matches, so such a call returns
                    ' False.
                    oCommand.Parameters.AddWithValue("@Ejercicio", If(CObj(Ejercicio), DBNull.Value))
                    oCommand.Parameters.AddWithValue("@Periodo", If(CObj(Periodo), DBNull.Value))
                    oCommand.Parameters.AddWithValue("@MontosPe", If(CObj(MontosPe), DBNull.Value))
                    oConnection.Open()
                    Return Convert.ToBoolean(oCommand.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("VerifiStoreExist:{0}", ex.Message))
        End Try
    End Function

    Public Function GetYears(Rfc As String)
        Try
            Dim sb As New StringBuilder
            ' Groups by Ejercicio and returns each year with its row count, newest first.
            sb.AppendFormat("SELECT {1} AS Anio,count({1}) FROM {0} ", BooKName, "Ejercicio")
            sb.AppendFormat("WHERE {0}='{1}' ", "RFCEmisor", If(Rfc, "").Replace("'", "''"))
            sb.AppendFormat("GROUP BY {0} ", "Ejercicio")
            sb.AppendFormat("ORDER BY {0} DESC ", "Ejercicio")
            Return SqlHelper.ExecuteDatatable(sb.ToString(), CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetYears:{0}", ex.Message))
        End Try
    End Function
End Class
End Namespace
