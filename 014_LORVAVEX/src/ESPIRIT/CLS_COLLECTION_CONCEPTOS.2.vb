' Writes a worker's concepts back for the current period and finds concepts by key. Update saves
' the incidence of each concept that has a total or a capture, then makes two calls through the
' last concept of the loop that act on the whole worker for g_PERIODO_ACTUAL.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Collections
Imports LORVAVEX.ESPIRIT.SDK.OLEDB.PrimitivosBasicos
Namespace ESPIRIT

    Partial Public Class CLS_COLLECTION_CONCEPTOS

        Public Function Update(ByVal CveEmpresa As String, ByVal TipoNomina As String) As Integer
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In _ITEMS
                ' A concept with total 0 that was captured is still written, so a captured zero is
                ' saved; one with total 0 and no capture is skipped.
                If mCONCEPTO.Total <> 0 Or mCONCEPTO.Capturado Then
                    Call mCONCEPTO.UpdateIncidencia(_clave_trabajador, CveEmpresa.Trim)
                End If
            Next
            Call mCONCEPTO.NetosEnCeros(_clave_trabajador.Trim, g_PERIODO_ACTUAL.Trim, CveEmpresa.Trim, TipoNomina.Trim)
            ' Sets the worker's calculated state to "N" for this period, after the netos step.
            Call mCONCEPTO.ActualizaEstadoCalculado(_clave_trabajador.Trim, g_PERIODO_ACTUAL.Trim, "N", CveEmpresa.Trim)
        End Function


#Region "Propiedades y metodos generados"
        ''' <summary>
        ''' Returns the first concept whose key matches, ignoring case and surrounding spaces.
        ''' Returns Nothing when no key matches.
        ''' </summary>
        ' La propiedad predeterminada de la clase es Item(clave) (CLS_COLLECTION_CONCEPTOS.vb), que busca igual.
        Public Property Concepto(ByVal clave As String) As CLS_CONCEPTO
            Get
                Dim mCONCEPTO As CLS_CONCEPTO
                For Each mCONCEPTO In _ITEMS
                    ' Both keys are trimmed and uppercased, so " p01 " matches "P01".
                    If clave.ToUpper.Trim = mCONCEPTO.Clave.ToUpper.Trim Then
                        Return mCONCEPTO
                    End If
                Next
            End Get
            Set(ByVal Value As CLS_CONCEPTO)
                Dim mCONCEPTO As CLS_CONCEPTO
                For Each mCONCEPTO In _ITEMS
                    If clave.ToUpper.Trim = mCONCEPTO.Clave.ToUpper.Trim Then
                        mCONCEPTO = Value
                    End If
                Next
            End Set
        End Property
#End Region


    End Class
End Namespace
