Imports System.Globalization

Namespace BusinessLayer
    ''' <summary>Fechas que llegan como texto de archivos de nómina (txt, Excel, XML).</summary>
    Public Class CLS_DateTime

        Private Shared ReadOnly FORMATOS As String() = {"dd/MM/yyyy", "d/M/yyyy", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd", "dd-MM-yyyy", "yyyy/MM/dd", "dd/MM/yyyy HH:mm:ss", "d/M/yyyy H:mm:ss", "yyyy-MM-dd HH:mm:ss"}

        ''' <summary>
        ''' La fecha de un valor: una Date se regresa igual, un número es fecha de Excel y un texto
        ''' debe tener alguno de los formatos de GetCurrentDateFormats; si no, FormatException.
        ''' </summary>
        Public Shared Function ParseExact(ByVal valor As Object) As Date
            If TypeOf valor Is Date Then Return CDate(valor)
            If TypeOf valor Is Double OrElse TypeOf valor Is Decimal OrElse TypeOf valor Is Integer Then Return Date.FromOADate(CDbl(valor))
            Dim texto As String = If(IsDBNull(valor) OrElse valor Is Nothing, "", CStr(valor)).Trim
            Return Date.ParseExact(texto, FORMATOS, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces)
        End Function

        ''' <summary>Los formatos aceptados, para el mensaje de error.</summary>
        Public Shared Function GetCurrentDateFormats() As String
            Return String.Join(", ", FORMATOS)
        End Function

    End Class
End Namespace
