Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.ABCP

    ''' <summary>
    ''' Estructura de las tablas de la base de usuarios ABCP (PASSWORDS: usuarios, permisos, sistemas) que
    ''' revisa 024 CLS_DbSTRUCTURE.VerificaEstructuraAbcp: las del esquema passwords de db/.
    ''' </summary>
    Public Class CLS_ABCPSTRUCT

        Public Shared Function getTableStruct() As DataSet
            Return CLS_EstructuraScripts.Tablas("passwords")
        End Function

    End Class

End Namespace
