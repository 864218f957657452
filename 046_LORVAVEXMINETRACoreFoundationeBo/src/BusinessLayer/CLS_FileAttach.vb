' Stores and reads file attachments in dbFILESATTACH, each tied to an owner through the
' ProgramSec/IdSec pair. Save first tries to overwrite by Id and falls back to inserting a row
' with the next free id. FindBy builds its WHERE from the filter members that are set and maps the
' rows back, optionally without the file bytes. GetFileAttach takes FindBy's first result, and
' Delete removes one row by id.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer

    ''' <summary>Archivos adjuntos (dbFILESATTACH).</summary>
    Public Class CLS_FileAttach

        ''' <summary>Guarda el adjunto: con Id (uno leído de la base) lo sobrescribe, sin él es registro nuevo. Regresa su Id.</summary>
        Public Shared Function Save(ByVal Info As CLS_FileAttachInfo) As Integer
            ' Nothing data is stored as a zero-length array, so SILESIZE becomes 0 and FILEDATA
            ' gets an empty value.
            Dim Datos As Byte() = If(Info.FileData, New Byte() {})
            ' Overwrites only when Id > 0 and the UPDATE touches a row. An Id whose row no longer
            ' exists falls through to an insert, so the returned Id can differ from the one passed
            ' in.
            If Info.Id > 0 AndAlso CLS_Conexion.Ejecutar("UPDATE dbFILESATTACH SET FILENAME = @FILENAME, SILESIZE = @SIZE, FILEDATA = @FILEDATA, ATTACHDATE = @FECHA, " &
                                                         "CONTENTTYPE = @CONTENTTYPE, PROGRAMSEC = @PROGRAMSEC, IDSEC = @IDSEC WHERE ID = @ID", "",
                                                         "@ID", Info.Id, "@FILENAME", Info.FileName, "@SIZE", Datos.Length, "@FILEDATA", Datos, "@FECHA", Info.AttachDate,
                                                         "@CONTENTTYPE", If(Info.ContentType, ""), "@PROGRAMSEC", Info.ProgramSec, "@IDSEC", Info.IdSec) > 0 Then Return Info.Id
            ' The new id is the highest existing ID + 1, or 1 on an empty table. It is written
            ' back into Info, so the caller's object carries it.
            Info.Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbFILESATTACH", ""))
            CLS_Conexion.Ejecutar("INSERT INTO dbFILESATTACH (ID, FILENAME, SILESIZE, FILEDATA, ATTACHDATE, CONTENTTYPE, PROGRAMSEC, IDSEC) " &
                                  "VALUES (@ID, @FILENAME, @SIZE, @FILEDATA, @FECHA, @CONTENTTYPE, @PROGRAMSEC, @IDSEC)", "",
                                  "@ID", Info.Id, "@FILENAME", Info.FileName, "@SIZE", Datos.Length, "@FILEDATA", Datos, "@FECHA", Info.AttachDate,
                                  "@CONTENTTYPE", If(Info.ContentType, ""), "@PROGRAMSEC", Info.ProgramSec, "@IDSEC", Info.IdSec)
            Return Info.Id
        End Function

        ''' <summary>Adjuntos de ProgramSec / IdSec (y FileName si se da); con IncludeData también su contenido.</summary>
        Public Function FindBy(ByVal Filtro As CLS_FileAttachInfo, Optional ByVal IncludeData As Boolean = True) As List(Of CLS_FileAttachInfo)
            ' ProgramSec is always part of the condition. IdSec 0 and an empty FileName mean those
            ' columns are not filtered.
            Dim Condiciones As New List(Of String) From {"PROGRAMSEC = @PROGRAMSEC"}
            ' Parameters alternate name and value, in the form CLS_Conexion takes throughout these
            ' files.
            Dim Parametros As New List(Of Object) From {"@PROGRAMSEC", Filtro.ProgramSec}
            If Filtro.IdSec <> 0 Then Condiciones.Add("IDSEC = @IDSEC") : Parametros.AddRange({"@IDSEC", Filtro.IdSec})
            If Not String.IsNullOrEmpty(Filtro.FileName) Then Condiciones.Add("FILENAME = @FILENAME") : Parametros.AddRange({"@FILENAME", Filtro.FileName})
            ' Without IncludeData the FILEDATA column is not selected at all, so the mapping below
            ' must test IncludeData before touching dr("FILEDATA").
            Dim dt As DataTable = CLS_Conexion.Tabla(String.Format("SELECT ID, FILENAME, {0} ATTACHDATE, CONTENTTYPE, PROGRAMSEC, IDSEC FROM dbFILESATTACH WHERE {1} ORDER BY ID",
                                                                   If(IncludeData, "FILEDATA,", ""), String.Join(" AND ", Condiciones)), "", Parametros.ToArray())
            Dim Lista As New List(Of CLS_FileAttachInfo)
            For Each dr As DataRow In dt.Rows
                ' A NULL IDSEC becomes 0 and a NULL ATTACHDATE becomes Date.MinValue. The AndAlso
                ' keeps FILEDATA unread when it was not selected.
                Lista.Add(New CLS_FileAttachInfo With {
                    .Id = CInt(dr("ID")), .FileName = CLS_Template.Texto(dr("FILENAME")), .ProgramSec = CLS_Template.Texto(dr("PROGRAMSEC")),
                    .IdSec = If(IsDBNull(dr("IDSEC")), 0, CInt(dr("IDSEC"))), .ContentType = CLS_Template.Texto(dr("CONTENTTYPE")),
                    .AttachDate = If(IsDBNull(dr("ATTACHDATE")), Date.MinValue, CDate(dr("ATTACHDATE"))),
                    .FileData = If(IncludeData AndAlso Not IsDBNull(dr("FILEDATA")), CType(dr("FILEDATA"), Byte()), Nothing)})
            Next
            Return Lista
        End Function

        Public Function GetFileAttach(ByVal ProgramSec As String, ByVal IdSec As Integer, ByVal IncludeData As Boolean) As CLS_FileAttachInfo
            ' Results are ordered by ID, so this returns the lowest-id match. With IdSec 0 that is
            ' the first attachment of the whole ProgramSec.
            Return FindBy(New CLS_FileAttachInfo With {.ProgramSec = ProgramSec, .IdSec = IdSec}, IncludeData).FirstOrDefault()
        End Function
        Public Function Delete(ByVal Id As Integer) As Integer
            ' Returns the affected row count: 0 when no row has that id.
            Return CLS_Conexion.Ejecutar("DELETE FROM dbFILESATTACH WHERE ID = @ID", "", "@ID", Id)
        End Function

    End Class

End Namespace
