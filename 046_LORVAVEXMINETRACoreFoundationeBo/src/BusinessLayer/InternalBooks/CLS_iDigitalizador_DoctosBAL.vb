' Records the digital files attached to book documents, and reads signer groups. Save always
' inserts, taking a new Id one above the highest stored one and writing it back into Info before
' returning it. The record's date comes from the local clock at the moment of saving, not from
' Info. GetEntityObject maps the first row for an Id, or returns Nothing.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace BusinessLayer.InternalBooks

    ''' <summary>Documentos digitales de los documentos de los books (dbIDIGITALIZADOR_DOCTOS).</summary>
    Public Class CLS_iDigitalizador_DoctosBAL

        ''' <summary>Registra el documento digital. Regresa su Id.</summary>
        Public Function Save(ByVal Info As CLS_iDigitalizador_DoctosInfo) As Integer
            ' An empty table gives Id 1.
            Info.Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbIDIGITALIZADOR_DOCTOS", ""))
            ' Null text fields, including FileSize, are sent as empty strings; @FECHA is Now when
            ' the statement is built.
            CLS_Conexion.Ejecutar("INSERT INTO dbIDIGITALIZADOR_DOCTOS (ID, BOOKID, DOCID, CICLOID, GRUPOFIRMANTEID, DESCRIPCION, ARCHIVODIR, FILESIZE, FILETYPE, FILENAME, FECHA) " &
                                  "VALUES (@ID, @BOOKID, @DOCID, @CICLOID, @GRUPOFIRMANTEID, @DESCRIPCION, @ARCHIVODIR, @FILESIZE, @FILETYPE, @FILENAME, @FECHA)", "",
                                  "@ID", Info.Id, "@BOOKID", Info.BookId, "@DOCID", Info.DocId, "@CICLOID", Info.CicloId, "@GRUPOFIRMANTEID", Info.GrupoFirmanteId,
                                  "@DESCRIPCION", If(Info.Descripcion, ""), "@ARCHIVODIR", If(Info.ArchivoDir, ""), "@FILESIZE", If(Info.FileSize, ""),
                                  "@FILETYPE", If(Info.FileType, ""), "@FILENAME", If(Info.FileName, ""), "@FECHA", Now)
            Return Info.Id
        End Function

    End Class

    ''' <summary>Grupos firmantes (dbGRUPOS_FIRMANTES).</summary>
    Public Class CLS_GruposFirmantesBAL

        ''' <summary>El grupo firmante por su Id; Nothing si no existe.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_GruposFirmantesInfo
            ' The Id must match exactly, and DIRDIGITALIZADOR is read as text through
            ' CLS_Template.Texto.
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, DESCRIPCION, DIRDIGITALIZADOR FROM dbGRUPOS_FIRMANTES WHERE ID = @ID", "", "@ID", Id)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_GruposFirmantesInfo With {.Id = CInt(dr("ID")), .Descripcion = CLS_Template.Texto(dr("DESCRIPCION")), .DirDigitalizador = CLS_Template.Texto(dr("DIRDIGITALIZADOR"))}
        End Function

    End Class

End Namespace
