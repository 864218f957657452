' Answers whether a payroll complement holds a perception or deduction whose type code matches a
' given key, as a private helper on the partial receipt business class.
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataAccessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.Entities

Imports CFDLib.Entities


Namespace BusinessLayer
    Partial Public Class CLS_ReciboBAL

#Region "Métodos Públicos"

#Region "Métodos Privados"

#End Region

#End Region


#Region "Métodos Genéricos"

        ''' <summary>
        ''' Returns True on the first match; otherwise it returns False.
        ''' </summary>
        Private Function ExisteConcepto(ByVal Nomina As Complementos.Nomina12.NominaEntity, ByVal TipoConcepto As String, ByVal ClaveConcepto As String) As Boolean

            ' A missing payroll, concept kind or key can never match, so each yields False instead
            ' of a null dereference.
            If Nomina Is Nothing Then Return False
            If String.IsNullOrEmpty(TipoConcepto) Then Return False
            If String.IsNullOrEmpty(ClaveConcepto) Then Return False

            ' Only "P" and "D" are recognised after trimming and uppercasing, so " p " selects
            ' perceptions; any other kind falls through to False.
            Select Case TipoConcepto.Trim.ToUpper

                Case "P"
                    If Not Nomina.Percepciones Is Nothing Then
                        If Not Nomina.Percepciones.Percepciones Is Nothing AndAlso Nomina.Percepciones.Percepciones.Count > 0 Then
                            For Each oPercepcion As Complementos.Nomina12.PercepcionEntity In Nomina.Percepciones.Percepciones
                                ' The comparison ignores case but not spaces, because the key is
                                ' not trimmed.
                                If String.Compare(ClaveConcepto, oPercepcion.TipoPercepcion, True) = 0 Then Return True
                            Next
                        End If
                    End If

                Case "D"
                    If Not Nomina.Deducciones Is Nothing Then
                        If Not Nomina.Deducciones.Deducciones Is Nothing AndAlso Nomina.Deducciones.Deducciones.Count > 0 Then
                            For Each oDeduccion As Complementos.Nomina12.DeduccionEntity In Nomina.Deducciones.Deducciones
                                ' Given kind "D" and key "002", a deduction whose TipoDeduccion is
                                ' "002" matches.
                                If String.Compare(ClaveConcepto, oDeduccion.TipoDeduccion, True) = 0 Then Return True
                            Next
                        End If
                    End If
            End Select

            Return False

        End Function

#End Region


    End Class

End Namespace
