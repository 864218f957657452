' Libro por omisión del eBook (LORVAVEX.MINETRA.CoreFoundation.eBook ...DefaultBooks) que el primer commit no trae:
' la compañía emisora. Por su espacio de nombres va con 046; está aquí hasta que 046 la tome (sólo ReciboNETCore
' la llama).
Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>Datos de la compañía emisora de los comprobantes.</summary>
    Public Class CLS_CompaniaInfo
        Public Property Rfc As String
        Public Property RazonSocial As String
    End Class
End Namespace

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>
    ''' Lee la compañía del libro "CompanyInfo": la primera fila viva (num_doc &gt; 0) de su tabla de encabezado.
    ''' </summary>
    Public Class CLS_CompaniaBAL
        Public Const BookName As String = "CompanyInfo"

        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Public Function GetCompaniaInfo() As EntityObjects.DefaultBooks.CLS_CompaniaInfo
            Try
                Dim Maestra As New DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim Tabla As String = Maestra.GetHeaderTableName(BookName)
                If String.IsNullOrEmpty(Tabla) Then Return Nothing
                Dim Filas As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 Rfc FROM {0} WHERE num_doc > 0 ORDER BY num_doc", Tabla), ConnectionString)
                If Filas Is Nothing OrElse Filas.Rows.Count = 0 Then Return Nothing
                Return New EntityObjects.DefaultBooks.CLS_CompaniaInfo With {.Rfc = If(IsDBNull(Filas.Rows(0)("Rfc")), String.Empty, CStr(Filas.Rows(0)("Rfc")).Trim)}
            Catch ex As Exception
                Throw New Exception(String.Format("GetCompaniaInfo: {0}", ex.Message))
            End Try
        End Function
    End Class
End Namespace
