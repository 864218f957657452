' Clase de ReciboNETCore: los catálogos de la nómina 1.1 con los que validan los
' importadores de layouts 1.0/1.1 (CLS_InterfaceExcel, _1, CLS_InterfaceTxt, _1).
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer.Catalog

Namespace CatalogosNomina
    ''' <summary>
    ''' Cada catálogo responde si un código existe. Las claves vienen de los libros de catálogos del SAT; los layouts
    ''' 1.0/1.1 escriben los códigos numéricos sin ceros a la izquierda (2 por "02"), así que un código numérico se
    ''' compara por su valor.
    ''' </summary>
    Public Class CLS_Catalogos

        Private Shared ReadOnly Cache As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

        Private Shared Function Normaliza(ByVal Codigo As String) As String
            Dim Texto As String = Codigo.Trim
            Dim Numero As Long
            If Long.TryParse(Texto, Numero) Then Return Numero.ToString()
            Return Texto.ToUpperInvariant
        End Function

        Private Shared Function Existe(ByVal Codigo As Object, ByVal ParamArray Libros() As String) As Boolean
            If Codigo Is Nothing OrElse IsDBNull(Codigo) OrElse String.IsNullOrWhiteSpace(CStr(Codigo)) Then Return False
            For Each Libro As String In Libros
                Dim Claves As HashSet(Of String) = Nothing
                SyncLock Cache
                    If Not Cache.TryGetValue(Libro, Claves) Then
                        Claves = New HashSet(Of String)
                        For Each Fila As DataRow In (New CLS_GenericCatalogDAL).GetValuesCatalogSAT(Libro, "Clave").Rows
                            If Not IsDBNull(Fila(0)) AndAlso Not String.IsNullOrWhiteSpace(CStr(Fila(0))) Then Claves.Add(Normaliza(CStr(Fila(0))))
                        Next
                        Cache(Libro) = Claves
                    End If
                End SyncLock
                If Claves.Contains(Normaliza(CStr(Codigo))) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Tipo de régimen de contratación (libro SATTipoRegimen).</summary>
        Public Class CLS_TipoRegimen
            Public Shared Function VerifyCode(ByVal Codigo As Object) As Boolean
                Return Existe(Codigo, "SATTipoRegimen")
            End Function
        End Class

        ''' <summary>Banco (libro SATBancos).</summary>
        Public Class CLS_Bancos
            Public Shared Function VerifyCode(ByVal Codigo As Object) As Boolean
                Return Existe(Codigo, "SATBancos")
            End Function
        End Class

        ''' <summary>Riesgo de puesto (libro SATRiesgoPuesto).</summary>
        Public Class CLS_RiesgoPuesto
            Public Shared Function VerifyCode(ByVal Codigo As Object) As Boolean
                Return Existe(Codigo, "SATRiesgoPuesto")
            End Function
        End Class

        ''' <summary>Tipo de percepción o de deducción: la clave existe en cualquiera de los dos libros.</summary>
        Public Class CLS_TipoPercepcion_Deduccion
            Public Shared Function VerifyCode(ByVal Codigo As Object) As Boolean
                Return Existe(Codigo, "SATTipoPercepcion", "SATTipoDeduccion")
            End Function
        End Class

    End Class
End Namespace
