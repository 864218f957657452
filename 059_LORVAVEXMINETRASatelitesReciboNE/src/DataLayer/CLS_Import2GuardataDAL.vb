' Clase de ReciboNETCore: lectura de los XML de los comprobantes para
' CLS_Import2GuardataBAL.
Imports System.Data.SqlClient

Namespace DataLayer
    ''' <summary>
    ''' Lee de los libros de comprobantes (eFact_Cfds...) el nombre del libro y el XML timbrado (CFDXML) de un comprobante.
    ''' </summary>
    Public Class CLS_Import2GuardataDAL

        Public Property ConnectionString As String = CONFIG.SystemConnectionString

        ''' <summary>El nombre (des_bloq) del libro de comprobantes con clave ComprobanteBookId; vacío si no existe.</summary>
        Public Function GetBookNameFromeFact_Cfds(ByVal ComprobanteBookId As Integer) As String
            Try
                Dim Valor As Object = Escalar("SELECT des_bloq FROM dbCONF_BLOQ WHERE cve_bloq = @BookId", New SqlParameter("@BookId", ComprobanteBookId))
                If Valor Is Nothing OrElse IsDBNull(Valor) Then Return String.Empty
                Return CStr(Valor).Trim
            Catch ex As Exception
                Throw New Exception(String.Format("GetBookNameFromeFact_Cfds: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>El XML (CFDXML) del comprobante ComprobanteId del libro BookName; vacío si no existe.</summary>
        Public Function GetFieldXML(ByVal ComprobanteBookId As Integer, ByVal ComprobanteId As Integer, ByVal BookName As String) As String
            Try
                Dim Maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim Tabla As String = Maestra.GetHeaderTableName(BookName)
                If String.IsNullOrEmpty(Tabla) Then Tabla = String.Format("DBENC{0}", ComprobanteBookId)
                Dim Valor As Object = Escalar(String.Format("SELECT CFDXML FROM {0} WHERE num_doc = @Id", Catalog.CLS_GenericCatalogDAL.Identificador(Tabla)), New SqlParameter("@Id", ComprobanteId))
                If Valor Is Nothing OrElse IsDBNull(Valor) Then Return String.Empty
                Return CStr(Valor)
            Catch ex As Exception
                Throw New Exception(String.Format("GetFieldXML: {0}", ex.Message))
            End Try
        End Function

        Private Function Escalar(ByVal Sql As String, ByVal Parametro As SqlParameter) As Object
            Using Conexion As New SqlConnection(ConnectionString)
                Using Comando As New SqlCommand(Sql, Conexion)
                    Comando.Parameters.Add(Parametro)
                    Conexion.Open()
                    Return Comando.ExecuteScalar()
                End Using
            End Using
        End Function

    End Class
End Namespace
