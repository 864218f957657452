' Computes concept 51C for a worker by taking the captured amount when there is one, or else
' charging each pending 51C balance against its scheduled discount.
Partial Public Class CLS_LORVEZA : Implements I_FORMULARIO
#Region "Calculos"
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            ' A captured entry overrides balances, so Total ends equal to Cap1, and a zero capture
            ' gives 0.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If

            Else
                If mSALDOS IsNot Nothing Then
                    For Each saldo As CLS_SALDOS In mSALDOS
                        If saldo.ClaveConcepto = "51C" Then
                            Dim restante As Double = saldo.Saldo - saldo.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' Charges the discount but never more than is owed: balance 500
                                ' with discount 200 adds 200 and leaves 300, while balance 150
                                ' adds 150 and leaves 0.
                                .Total += IIf(restante > 0, saldo.Descuento, saldo.Saldo)
                                ' Total accumulates over every matching balance, but Saldo keeps
                                ' only the last one's remainder.
                                mCONCEPTOS.Item("51C").Saldo = IIf(restante > 0, restante, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are only shown to the user, not rethrown.
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region
End Class
