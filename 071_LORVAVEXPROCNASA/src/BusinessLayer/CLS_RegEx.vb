Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace BusinessLayer
    Public Class CLS_RegEx
        ''' <summary>
        ''' Quita acentos (á -> a, ñ -> n) y luego deja sólo los caracteres de la clase dada, p.ej.
        ''' "[&amp;^_@|a-zA-Z0-9 ,./-]": lo que hay entre corchetes es lo permitido (un ^ inicial también
        ''' cuenta como carácter permitido).
        ''' </summary>
        Public Shared Function CleanDiacritics(ByVal cTEXTO As String, ByVal cPERMITIDOS As String) As String
            If String.IsNullOrEmpty(cTEXTO) Then Return If(cTEXTO, "")
            Dim sb As New StringBuilder
            For Each c As Char In cTEXTO.Normalize(NormalizationForm.FormD)
                If CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark Then sb.Append(c)
            Next
            Dim clase As String = If(cPERMITIDOS, "").Trim
            If clase.StartsWith("[") AndAlso clase.EndsWith("]") Then clase = clase.Substring(1, clase.Length - 2)
            If clase = "" Then Return sb.ToString.Normalize(NormalizationForm.FormC)
            If clase.StartsWith("^") Then clase = "\" & clase
            Return Regex.Replace(sb.ToString.Normalize(NormalizationForm.FormC), "[^" & clase & "]", "")
        End Function
    End Class
End Namespace
