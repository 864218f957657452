Namespace BusinessLayer
    Public Class CLS_Reflection
        ''' <summary>Una copia nueva del objeto con los valores de sus propiedades públicas de lectura y escritura.</summary>
        Public Shared Function CopyPropertyValues(Of T As New)(ByVal origen As T) As T
            Dim copia As New T
            If origen Is Nothing Then Return copia
            For Each prop As Reflection.PropertyInfo In GetType(T).GetProperties()
                If prop.CanRead AndAlso prop.CanWrite AndAlso prop.GetIndexParameters().Length = 0 Then
                    prop.SetValue(copia, prop.GetValue(origen, Nothing), Nothing)
                End If
            Next
            Return copia
        End Function
    End Class
End Namespace
