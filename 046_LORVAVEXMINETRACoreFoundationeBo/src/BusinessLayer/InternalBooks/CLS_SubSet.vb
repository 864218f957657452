' Reads a subset's configuration by its code and saves it keyed by that code. Save first looks the
' code up with GetSubSetConfiguration. When the code exists, the stored Id replaces the caller's
' Id and the row is updated. Otherwise Save inserts with a reserved Id, or updates the row whose
' nonzero Id the caller set. Boolean options are stored as 1/0 columns and read back as "nonzero
' is true", so a save followed by a read returns the same values.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace BusinessLayer.InternalBooks

    ''' <summary>Subsets (vistas de captura/consulta de un book): dbSUBSETS.</summary>
    Public Class CLS_SubSet

        ''' <summary>El subset por su código (p.ej. "SubSet-Acumula Contratos"); Nothing si no existe.</summary>
        Public Function GetSubSetConfiguration(ByVal Code As String) As CLS_SubsetInfo
            ' A null code becomes empty and the code is trimmed before matching.
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, CODE, TITLE, SOURCE_ID, SOURCE_TYPE, FILTER_ID, ALLOW_EDIT, ALLOW_NEW, DISPLAY_EMAIL, DISPLAY_EXCEL, DISPLAY_PREVIEW " &
                                                     "FROM dbSUBSETS WHERE CODE = @CODE", "", "@CODE", If(Code, "").Trim)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            ' SOURCE_TYPE is cast straight to the enum, and each flag is true for any nonzero
            ' value. ID, SOURCE_ID, FILTER_ID and the flags are converted without null checks, so
            ' those columns must hold values.
            Return New CLS_SubsetInfo With {
                .Id = CInt(dr("ID")), .Code = CLS_Template.Texto(dr("CODE")), .Title = CLS_Template.Texto(dr("TITLE")),
                .SourceId = CInt(dr("SOURCE_ID")), .SourceType = CType(CInt(dr("SOURCE_TYPE")), CLS_SubsetInfo.eSubSetSourceType),
                .FilterId = CInt(dr("FILTER_ID")), .AllowEdit = CInt(dr("ALLOW_EDIT")) <> 0, .AllowNew = CInt(dr("ALLOW_NEW")) <> 0,
                .DisplayEmailButton = CInt(dr("DISPLAY_EMAIL")) <> 0, .DisplayExcelButton = CInt(dr("DISPLAY_EXCEL")) <> 0,
                .DisplayPreviewButton = CInt(dr("DISPLAY_PREVIEW")) <> 0}
        End Function

        ''' <summary>Guarda el subset (por su código). Regresa su Id.</summary>
        Public Function Save(ByVal Info As CLS_SubsetInfo) As Integer
            Dim Previo As CLS_SubsetInfo = GetSubSetConfiguration(Info.Code)
            ' Keying by code means that saving a new object whose code already exists updates the
            ' existing row instead of adding a second one.
            If Previo IsNot Nothing Then Info.Id = Previo.Id
            ' If the code is absent but Info.Id is, say, 5, this is not new: row 5 is updated and
            ' its CODE becomes Info.Code.
            Dim Nuevo As Boolean = Info.Id = 0
            If Nuevo Then Info.Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbSUBSETS", ""))
            ' The enum goes as its integer and each Boolean as 1 or 0, matching the conversions in
            ' GetSubSetConfiguration. The placeholders @EMAIL, @EXCEL and @PREVIEW need only match
            ' the SQL text, not the column names.
            Dim Parametros As Object() = {"@ID", Info.Id, "@CODE", Info.Code, "@TITLE", If(Info.Title, ""), "@SOURCE_ID", Info.SourceId,
                                          "@SOURCE_TYPE", CInt(Info.SourceType), "@FILTER_ID", Info.FilterId, "@ALLOW_EDIT", If(Info.AllowEdit, 1, 0),
                                          "@ALLOW_NEW", If(Info.AllowNew, 1, 0), "@EMAIL", If(Info.DisplayEmailButton, 1, 0),
                                          "@EXCEL", If(Info.DisplayExcelButton, 1, 0), "@PREVIEW", If(Info.DisplayPreviewButton, 1, 0)}
            If Nuevo Then
                CLS_Conexion.Ejecutar("INSERT INTO dbSUBSETS (ID, CODE, TITLE, SOURCE_ID, SOURCE_TYPE, FILTER_ID, ALLOW_EDIT, ALLOW_NEW, DISPLAY_EMAIL, DISPLAY_EXCEL, DISPLAY_PREVIEW) " &
                                      "VALUES (@ID, @CODE, @TITLE, @SOURCE_ID, @SOURCE_TYPE, @FILTER_ID, @ALLOW_EDIT, @ALLOW_NEW, @EMAIL, @EXCEL, @PREVIEW)", "", Parametros)
            Else
                CLS_Conexion.Ejecutar("UPDATE dbSUBSETS SET CODE = @CODE, TITLE = @TITLE, SOURCE_ID = @SOURCE_ID, SOURCE_TYPE = @SOURCE_TYPE, FILTER_ID = @FILTER_ID, " &
                                      "ALLOW_EDIT = @ALLOW_EDIT, ALLOW_NEW = @ALLOW_NEW, DISPLAY_EMAIL = @EMAIL, DISPLAY_EXCEL = @EXCEL, DISPLAY_PREVIEW = @PREVIEW WHERE ID = @ID", "", Parametros)
            End If
            Return Info.Id
        End Function

    End Class

End Namespace
