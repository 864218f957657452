' Reads one integrator configuration by its code and maps the ID, CODE and DESCRIPTION columns
' into an info object, using Texto for the text columns.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace BusinessLayer.InternalBooks

    ''' <summary>Configuraciones del integrador (dbINTEGRADOR_CONFIG).</summary>
    Public Class CLS_IntegradorConfigBAL

        ''' <summary>La configuración por su código (p.ej. "eIntegradorEmployee"); Nothing si no existe.</summary>
        Public Function GetEntityObject(ByVal Code As String) As CLS_IntegradorConfigInfo
            ' A null code is treated as "" and the code is trimmed. Only the first matching row is
            ' used, and no match returns Nothing.
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, CODE, DESCRIPTION FROM dbINTEGRADOR_CONFIG WHERE CODE = @CODE", "", "@CODE", If(Code, "").Trim)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_IntegradorConfigInfo With {.Id = CInt(dr("ID")), .Code = CLS_Template.Texto(dr("CODE")), .Description = CLS_Template.Texto(dr("DESCRIPTION"))}
        End Function

    End Class

End Namespace
