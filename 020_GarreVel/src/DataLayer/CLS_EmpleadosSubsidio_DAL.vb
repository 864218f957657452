' Queries the EmpleadosSubsidio book, whose rows are keyed by issuer and receiver RFC, Ejercicio,
' Periodo and MontosPe. GetImportSubsidio joins those rows to payroll receipts and their
' complements for an issuer RFC and a year. VerifyExist uses a parameterized query to check
' whether an exact row already exists. GetYears lists the years recorded for an issuer.
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Namespace DataLayer
Public Class CLS_EmpleadosSubsidio_DAL
    Public Const BooKName As String = "EmpleadosSubsidio"

    Public Function GetImportSubsidio(ByVal RFC As String, Fecha As Integer) As DataTable
        Try
            Dim sSQL As New StringBuilder
            sSQL.Append("SELECT ")
            ' Selects the subsidy row's period and amount fields, the receipt UUID, the
            ' complement's employee number, regime and payment date, the regime description, and
            ' the other-payment Importe, which is NULL when no OtrosPagosNomina_INV row matches
            ' because that join is LEFT.
            sSQL.AppendFormat("{0}.{1},{0}.{2},{0}.{3},{0}.{4},{0}.{5},{6}.{7},{6}.{8},{9}.{10},{6}.{11},{12}.{13},{15}.{14} FROM {0}  ", BooKName, "Ejercicio", "Periodo", "RFCEmisor", "RFCReceptor", "MontosPe", "ComplementoNomina_INV", "NumEmpleado", "TipoRegimen", "ReciboNomina_INV", "UUID", "FechaPago", "TipoRegimenDeduPerc", "Descripcion", "Importe", "OtrosPagosNomina_INV")
            sSQL.AppendFormat("INNER JOIN {1} ON {1}.{2}={0}.{3} AND {1}.{4}={0}.{5} ", BooKName, "ReciboNomina_INV", "EmisorRFC", "RFCEmisor", "ReceptorRFC", "RFCReceptor")
            ' Ejercicio is matched to YEAR(FechaPago) and Periodo to MONTH(FechaPago), so a
            ' subsidy row pairs only with complements paid in its own month.
            sSQL.AppendFormat("INNER JOIN {0} ON {0}.{2}={1}.{3} AND {4}.{5}=YEAR({7}.{8}) AND {4}.{6}=month({7}.{8})  ", "ComplementoNomina_INV", "ReciboNomina_INV", "IdReciboNomina", "Num_Doc", BooKName, "Ejercicio", "Periodo", "ComplementoNomina_INV", "FechaPago")
            sSQL.AppendFormat("LEFT JOIN {0} ON {0}.{2}={1}.{3} ", "OtrosPagosNomina_INV", "ComplementoNomina_INV", "IdComplementoNomina", "NUM_DOC")
            ' This INNER JOIN keeps only complements whose regime has a TipoRegimenDeduPerc entry
            ' with Tipo 'O' and Clave '002'; the others drop out.
            sSQL.AppendFormat("INNER JOIN {0} ON {0}.{1}={2}.{3} AND {0}.{4}='O' AND {0}.{5}='002' ", "TipoRegimenDeduPerc", "Regimen", "ComplementoNomina_INV", "TipoRegimen", "Tipo", "Clave")
            sSQL.AppendLine("WHERE ")
            ' Fecha is compared with the year of FechaPago, so it is a year number; a null RFC
            ' becomes an empty string and quotes are doubled.
            sSQL.AppendFormat("{0}='{1}' AND YEAR({2}.{3})='{4}' AND {2}.NUM_DOC>0 ", "EmisorRFC", If(RFC, "").Replace("'", "''"), "ComplementoNomina_INV", "FechaPago", Fecha)
            Return SqlHelper.ExecuteDatatable(sSQL.ToString, CONFIG.SystemConnectionString, 9999)

        Catch ex As Exception
            Throw New Exception(String.Format("GetImportSubsidio:{0}", ex.Message))
        End Try
    End Function

    Public Function VerifyExist(RfcEmisor As String, RfcReceptor As String, Ejercicio As String, Periodo As String, MontosPe As String) As Boolean
        Try
            Dim sSQL As New StringBuilder
            ' IF EXISTS yields a single 1 or 0, which ExecuteScalar returns and Convert.ToBoolean
            ' turns into True or False; all five values must match.
            sSQL.AppendFormat("IF EXISTS (SELECT * FROM {0} WHERE {1}=@RFCEmisor AND {2}=@RFCReceptor AND {3}=@Ejercicio AND {4}=@Periodo AND {5}=@MontosPe) BEGIN ", BooKName, "RFCEmisor", "RFCReceptor", "Ejercicio", "Periodo", "MontosPe")
            sSQL.AppendLine("SELECT 1 ")
            sSQL.AppendLine("END ")
            sSQL.AppendLine("ELSE BEGIN ")
            sSQL.AppendLine("SELECT 0 ")
            sSQL.AppendLine("END ")
            Using oConnection As New SqlConnection(CONFIG.SystemConnectionString)
                Using oCommand As New SqlCommand(sSQL.ToString, oConnection)
                    oCommand.CommandType = CommandType.Text
                    oCommand.Parameters.AddWithValue("@RFCEmisor", If(RfcEmisor, ""))
                    oCommand.Parameters.AddWithValue("@RFCReceptor", If(RfcReceptor, ""))
                    oCommand.Parameters.AddWithValue("@Ejercicio", Ejercicio)
                    oCommand.Parameters.AddWithValue("@Periodo", Periodo)
                    oCommand.Parameters.AddWithValue("@MontosPe", MontosPe)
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
            Dim sSql As New StringBuilder
            ' Groups by Ejercicio to return one row per year with its row count, newest year
            ' first, and leaves the count column unnamed; a null RFC matches an empty RFCEmisor.
            sSql.AppendFormat("SELECT {1} AS Anio,count({1}) FROM {0} ", BooKName, "Ejercicio")
            sSql.AppendFormat("WHERE {0}='{1}' ", "RFCEmisor", If(Rfc, "").Replace("'", "''"))
            sSql.AppendFormat("GROUP BY {0} ", "Ejercicio")
            sSql.AppendFormat("ORDER BY {0} DESC ", "Ejercicio")
            Return SqlHelper.ExecuteDatatable(sSql.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetYears:{0}", ex.Message))
        End Try
    End Function

End Class
End Namespace
