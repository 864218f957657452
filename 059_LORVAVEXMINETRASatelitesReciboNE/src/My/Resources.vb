' Los recursos de ReciboNETCore (My.Resources) que el primer commit no trae: cada uno es un recurso incrustado
' (carpeta Resources) con el nombre que pide el código. Sólo los que lee el código que se compila.
Imports System.IO
Imports System.Reflection

Namespace My.Resources
    Friend Module Resources

        Private Function Texto(ByVal Nombre As String) As String
            Using Flujo As Stream = GetType(Resources).Assembly.GetManifestResourceStream(Nombre)
                If Flujo Is Nothing Then Throw New Global.System.Resources.MissingManifestResourceException(Nombre)
                Using Lector As New StreamReader(Flujo, Text.Encoding.UTF8)
                    Return Lector.ReadToEnd()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Script que marca como cancelados los recibos de un mes cuyo UUID está cancelado; CLS_ReciboBAL.UpdateComprobante
        ''' reemplaza en él @YEAR, @MONTH y UuidCancelados.
        ''' </summary>
        Friend ReadOnly Property CANCELACIONRECIBO() As String
            Get
                Return Texto("CANCELACIONRECIBO.sql")
            End Get
        End Property

    End Module
End Namespace
