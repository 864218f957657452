' Holds seven string constants in the FieldNames.Header layout, with no instance members of its
' own.
Namespace EntityObjects
Public Class CLS_LogsErrorNomina_INFO
#Region "Variables"
#End Region

#Region "Propiedades"
#End Region

#Region "Propiedades sólo lectura"
#End Region

#Region "Metodos"
#End Region

#Region "FieldNames"
    Public Class FieldNames

#Region "Campos Header"
        Public Class Header
            Public Const Id As String = "NUM_DOC"
            Public Const Fecha As String = "Fecha"
            ''' <summary>
            ''' From here on, each constant's text differs from its name: Usuario gives
            ''' "UsuarioError", Nombre "NombreArchivo", ErrorName "Causa", Bitacora "IdBitacora" and
            ''' Xml "XmlSat".
            ''' </summary>
            Public Const Usuario As String = "UsuarioError"
            Public Const Nombre As String = "NombreArchivo"
            Public Const ErrorName As String = "Causa"
            Public Const Bitacora As String = "IdBitacora"
            Public Const Xml As String = "XmlSat"
        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
