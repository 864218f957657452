Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder

    ''' <summary>
    ''' Estructura de las tablas de la base Estuder (menús, ribbon, configuración del cliente) que revisa
    ''' 024 CLS_DbSTRUCTURE.VerificaEstructuraEstuder: las del esquema estuder de db/.
    ''' </summary>
    Public Class CLS_TableStruct

        Public Shared Function getTableStruct() As DataSet
            Return CLS_EstructuraScripts.Tablas("estuder")
        End Function

    End Class

End Namespace
