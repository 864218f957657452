Namespace EntityObjects.InternalBooks

    ''' <summary>
    ''' Un documento digital registrado para un documento de un book (dbIDIGITALIZADOR_DOCTOS): ciclo y
    ''' grupo firmante, descripción, ruta del archivo, su tamaño como texto ("2.5 Mb"), extensión y nombre.
    ''' </summary>
    Public Class CLS_iDigitalizador_DoctosInfo

        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property DocId As Integer
        Public Property CicloId As Integer
        Public Property GrupoFirmanteId As Integer
        Public Property Descripcion As String = ""
        Public Property ArchivoDir As String = ""
        Public Property FileSize As String = ""
        Public Property FileType As String = ""
        Public Property FileName As String = ""

    End Class

    ''' <summary>Un grupo firmante (dbGRUPOS_FIRMANTES) con la carpeta donde el digitalizador deja sus archivos.</summary>
    Public Class CLS_GruposFirmantesInfo

        Public Property Id As Integer
        Public Property Descripcion As String = ""
        Public Property DirDigitalizador As String = ""

    End Class

End Namespace
