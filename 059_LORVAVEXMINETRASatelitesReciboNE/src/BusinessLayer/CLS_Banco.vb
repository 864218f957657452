' Clase de ReciboNETCore: la validación de la CLABE con la que los importadores de
' layouts 1.2 revisan las cuentas bancarias.

Namespace BusinessLayer
    ''' <summary>Cuentas bancarias.</summary>
    Public Class CLS_Banco

        ''' <summary>
        ''' True si los 18 dígitos de la CLABE tienen el dígito de control correcto: cada uno de los 17 primeros se
        ''' multiplica por 3, 7, 1, 3, 7, 1, ... y se toma la unidad; el último dígito es (10 - (suma mod 10)) mod 10.
        ''' </summary>
        Public Function EsDigitoVerificadorClabeCorrecto(ByVal Clabe() As Char) As Boolean
            If Clabe Is Nothing OrElse Clabe.Length <> 18 Then Return False
            Dim Pesos() As Integer = {3, 7, 1}
            Dim Suma As Integer = 0
            For i As Integer = 0 To 16
                If Not Char.IsDigit(Clabe(i)) Then Return False
                Suma += ((AscW(Clabe(i)) - AscW("0"c)) * Pesos(i Mod 3)) Mod 10
            Next
            If Not Char.IsDigit(Clabe(17)) Then Return False
            Return (10 - (Suma Mod 10)) Mod 10 = AscW(Clabe(17)) - AscW("0"c)
        End Function

    End Class
End Namespace
