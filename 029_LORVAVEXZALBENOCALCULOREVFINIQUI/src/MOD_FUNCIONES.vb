' Shared helpers that read and write the current folio of a block in dbCONF_BLOQ through the book
' connection, and find the most recent anniversary of an entry date. Both folio helpers show any
' error as a message and return Nothing instead of throwing, so callers must check for Nothing
' before using the result.
Imports LORVAVEX.PROCNASA.DataAccess

Public Module MOD_FUNCIONES

    Function GetNextFolioBloque_(ByVal IdBloque As Integer) As Object
        Try
            Dim SqlCod As String = "SELECT FOL_ACT FROM dbCONF_BLOQ WHERE CVE_BLOQ=" & IdBloque.ToString & ";"
            ' The scalar is converted to Integer and returned boxed; a Nothing result becomes 0.
            Dim Resp As Integer = CInt(SqlHelper.ExecuteScalar(SqlCod, gCONFIG.CONN_STRING_BOOK))
            Return Resp
        Catch ex As Exception
            MessageBox.Show("GetNextFolioBloque_: " & ex.Message)
        End Try
        Return Nothing
    End Function

    Function SetNextFolioBloque_(ByVal IdBloque As Integer, ByVal valor As Integer) As Object
        Try
            Dim SqlCod As String = "UPDATE dbCONF_BLOQ SET FOL_ACT=" & valor.ToString & " WHERE CVE_BLOQ=" & IdBloque.ToString & ";"
            ' Returns whatever count SqlHelper.ExecuteNonQuery reports for the update.
            Dim Resp As Integer = SqlHelper.ExecuteNonQuery(SqlCod, gCONFIG.CONN_STRING_BOOK)
            Return Resp
        Catch ex As Exception
            MessageBox.Show("SetNextFolioBloque_: " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function getUltimoAniversario(ByVal FechaIngreso As Date) As DateTime

        '*******************************************************
        'Dada la fecha de ingreso nos devuelve la última fecha de aniversario
        '*******************************************************

        Dim msDia As Integer = FechaIngreso.Month
        ' msDia holds the month and msMes the day, so each string built below is day/month/year.
        ' Convert.ToDateTime reads that order under the es-MX culture that Main sets.
        Dim msMes As Integer = FechaIngreso.Day
        Dim UnDia As Integer
        Dim FechaAniversario_THIS As Date
        Dim fecha As String

        ' An entry date of 29 February becomes 28 February in a non-leap year, because that date
        ' would not parse.
        If msDia = 2 And msMes = 29 Then
            If DateTime.IsLeapYear(DateTime.Now.Year) = False Then
                fecha = (msMes - 1) & "/" & msDia & "/" & DateTime.Now.Year.ToString()
            Else
                fecha = msMes & "/" & msDia & "/" & DateTime.Now.Year.ToString()
            End If
        Else
            fecha = msMes & "/" & msDia & "/" & DateTime.Now.Year.ToString()
        End If

        FechaAniversario_THIS = Convert.ToDateTime(fecha)

        UnDia = CInt(DateDiff(DateInterval.Day, FechaAniversario_THIS, DateTime.Now))

        ' Example: an entry of 15/03/2010 checked on 10/06/2024 gives 15/03/2024, which is already
        ' past, so it is returned. Checked on 01/02/2024 the count is negative, so 15/03/2023 is
        ' returned instead. A count of zero also takes the previous year.
        If UnDia > 0 Then
            Return FechaAniversario_THIS
        Else
            If msDia = 2 And msMes = 29 Then
                If DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    fecha = (msMes - 1) & "/" & msDia & "/" & CStr(DateTime.Now.Year - 1)
                Else
                    fecha = msMes & "/" & msDia & "/" & CStr(DateTime.Now.Year - 1)
                End If
            Else
                fecha = msMes & "/" & msDia & "/" & CStr(DateTime.Now.Year - 1)
            End If

            Return Convert.ToDateTime(fecha)

        End If

    End Function

End Module
