' Miembros de Bancos Integral (NL9I0010): los catálogos de formas de pago y de
' bancos de la empresa (sp_LAY_GetCatFormaPagos_, sp_LAY_GetCatBancosEmpresa_), la limpieza de caracteres especiales
' de los nombres que van a los archivos del banco, las columnas de la hoja de Banregio y el constructor.
Imports System.Data.SqlClient

Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010

    ''' <summary>La forma no trae constructor (ni el atributo DesignerGenerated que lo genera): arma sus controles.</summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>Formas de pago (columna "forma").</summary>
    Private Function GetCatFormaPagos() As DataTable
        Return GetCatalogoLayout_("GetCatFormaPagos", "sp_LAY_GetCatFormaPagos_")
    End Function

    ''' <summary>Bancos de la empresa con sus propiedades de interfaz (CLAVE, nombre, clave_banco, clave_sucursal, ...).</summary>
    Private Function GetCatBancosEmpresa(ByVal CveEmpresa As String) As DataTable
        Return GetCatalogoLayout_("GetCatBancosEmpresa", "sp_LAY_GetCatBancosEmpresa_", CveEmpresa)
    End Function

    Private Function GetCatalogoLayout_(ByVal Nombre As String, ByVal Procedimiento As String, Optional ByVal CveEmpresa As String = Nothing) As DataTable
        Dim dt As New DataTable
        Try
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                Using cmd As New SqlCommand(Procedimiento, cn)
                    cmd.CommandType = CommandType.StoredProcedure
                    If CveEmpresa IsNot Nothing Then cmd.Parameters.AddWithValue("@CVEEMPRESA", CveEmpresa.Trim)
                    Using da As New SqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(Nombre & " : " & ex.Message)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Deja en el texto sólo lo que los archivos de los bancos aceptan: vocales acentuadas y Ñ pasan a su letra simple
    ''' y cualquier otro carácter que no sea letra, dígito o espacio pasa a espacio (el largo de los campos fijos no cambia).
    ''' </summary>
    Private Function QuitaEspeciales(ByVal Texto As String) As String
        If Texto Is Nothing Then Return ""
        Dim origen As String = "ÁÉÍÓÚÜÑáéíóúüñ"
        Dim destino As String = "AEIOUUNaeiouun"
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In Texto
            Dim i As Integer = origen.IndexOf(c)
            If i >= 0 Then
                sb.Append(destino(i))
            ElseIf Char.IsLetterOrDigit(c) Then
                sb.Append(c)
            Else
                sb.Append(" "c)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Columnas de la hoja de Banregio (las del layout de Banregio en texto): ExportaDataGridToExcelBanregio las toma de tsDatos.
    ''' </summary>
    Private Sub SetTableStyleBanRegioExcel_()
        tsDatos.GridColumnStyles.Clear()
        For Each columna As String In New String() {"Cuenta_Destino", "Ref_Numerica", "Secuencia"}
            Dim tc As New DataGridTextBoxColumn
            tc.MappingName = columna
            tc.HeaderText = columna
            tc.Alignment = HorizontalAlignment.Left
            tsDatos.GridColumnStyles.Add(tc)
        Next
    End Sub
End Class
End Namespace
