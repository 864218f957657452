Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

''' <summary>
''' Estructura de las tablas del marco de books en la base del sistema (dbCONF_BLOQ, dbMAESTRA, dbCONF_DOC, ...)
''' que revisa 024 CLS_DbSTRUCTURE.VerificaEstructuraBook: las que crea db/020_minetra.sql en el esquema espirit.
''' </summary>
Public Class CLS_EBOOKSTRUCT

    Public Shared Function getTableStruct() As DataSet
        Return CLS_EstructuraScripts.Tablas("espirit", "020_minetra.sql")
    End Function

End Class
