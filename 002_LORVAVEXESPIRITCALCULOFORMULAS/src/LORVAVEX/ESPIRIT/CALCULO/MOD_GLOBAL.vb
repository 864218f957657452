' Sets the absence, vacation and incapacity date windows on the shared gPARAMS02 from one period,
' picking per category its cut-off or regular dates; the three TipoCorte values must be set
' beforehand.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Public Module MOD_GLOBAL
    ' g_PERIODO_ACTUAL: una sola variable, la de 014 (LORVAVEX.ESPIRIT.MOD_CALCULO_CONCEPTOS), que leen los conceptos.
    'Public g_PERIODO_ACTUAL As String
    Public Sub SetVariablesDeEntorno(Periodo As CLS_PERIODO)
        Try

            With Periodo
                ' Only the exact value "A" selects the cut-off range; any other value, empty
                ' included, falls back to FechaInicial and FechaFinal.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    gPARAMS02.FechaFaltaInicial = .FechaCorteInicial
                    gPARAMS02.FechaFaltaFinal = .FechaCorteFinal
                Else
                    gPARAMS02.FechaFaltaInicial = .FechaInicial
                    gPARAMS02.FechaFaltaFinal = .FechaFinal
                End If
                ' Each category is decided on its own, so vacations may use cut-off dates while
                ' absences use the regular range.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    gPARAMS02.FechaVacacionesInicial = .FechaCorteInicial
                    gPARAMS02.FechaVacacionesFinal = .FechaCorteFinal
                Else
                    gPARAMS02.FechaVacacionesInicial = .FechaInicial
                    gPARAMS02.FechaVacacionesFinal = .FechaFinal
                End If
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    gPARAMS02.FechaIncapacidadInicial = .FechaCorteInicial
                    gPARAMS02.FechaIncapacidadFinal = .FechaCorteFinal
                Else
                    gPARAMS02.FechaIncapacidadInicial = .FechaInicial
                    gPARAMS02.FechaIncapacidadFinal = .FechaFinal
                End If
            End With

        Catch ex As Exception
            ' The error is only shown, not rethrown, so windows assigned before the failure keep
            ' their new dates.
            MessageBox.Show("MOD_GLOBAL.SetVariablesDeEntorno : " & ex.Message)
        End Try
    End Sub
End Module

End Namespace
