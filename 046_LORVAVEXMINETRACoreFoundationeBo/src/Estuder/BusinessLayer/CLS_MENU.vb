Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer

    ''' <summary>
    ''' Menú de los programas (dbMENU, base Estuder), que escriben los verificadores de cada módulo:
    ''' submenús (TIPO 'MENU') y opciones. Una opción "EXE" guarda el programa y su línea de
    ''' argumentos ("&amp;USR &amp;PASS clave"); una opción "BOOK" (u otro tipo con id) guarda el id del
    ''' book o reporte que abre.
    ''' </summary>
    Public Class CLS_MENU

        Private Const TIPO_MENU As String = "MENU"

        ''' <summary>Renglones con el ParentId del filtro y, cuando traen texto, su ProgramCode y OptionName.</summary>
        Public Function FindBy(ByVal Filtro As CLS_MenuInfo) As List(Of CLS_MenuInfo)
            Dim Condiciones As New List(Of String) From {"PARENT_ID = @PARENT_ID"}
            Dim Parametros As New List(Of Object) From {"@PARENT_ID", Filtro.ParentId}
            If Not String.IsNullOrEmpty(Filtro.ProgramCode) Then Condiciones.Add("PROGRAMCODE = @PROGRAMCODE") : Parametros.AddRange({"@PROGRAMCODE", Filtro.ProgramCode.Trim})
            If Not String.IsNullOrEmpty(Filtro.OptionName) Then Condiciones.Add("OPCION = @OPCION") : Parametros.AddRange({"@OPCION", Filtro.OptionName.Trim})
            Dim dt As DataTable = CLS_Conexion.Tabla(String.Format("SELECT ID, PARENT_ID, OPCION, DESCRIPCION, PROGRAMCODE FROM dbMENU WHERE {0} ORDER BY ID",
                                                                   String.Join(" AND ", Condiciones)), CLS_Conexion.Estuder, Parametros.ToArray())
            Dim Lista As New List(Of CLS_MenuInfo)
            For Each dr As DataRow In dt.Rows
                Lista.Add(New CLS_MenuInfo With {.Id = CInt(dr("ID")), .ParentId = CInt(dr("PARENT_ID")), .OptionName = Texto(dr("OPCION")),
                                                 .Description = Texto(dr("DESCRIPCION")), .ProgramCode = Texto(dr("PROGRAMCODE"))})
            Next
            Return Lista
        End Function

        ''' <summary>Agrega un submenú bajo ParentId (0 = raíz). Regresa su Id.</summary>
        Public Function CreateMenuItem(ByVal Menu As Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuInfo, ByVal Opt As Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_MenuOptionInfo) As Integer
            Return 0
        End Function
        Public Function CreateMenuItem(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal ProgramCode As String) As Integer
            Return Agrega(ParentId, Caption, Description, TIPO_MENU, "", "", 0, Nothing, "", ProgramCode, "")
        End Function

        ''' <summary>
        ''' Agrega una opción que abre un programa: OptionType "EXE", AssemblyPath el ejecutable y
        ''' Parameters su línea de argumentos. Regresa su Id.
        ''' </summary>
        Public Function CreateMenuOption(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String,
                                         ByVal AssemblyPath As String, ByVal Parameters As String, ByVal Icon As Byte(), ByVal UrlDocumentacion As String,
                                         ByVal ProgramCode As String, Optional ByVal ShortCut As String = "") As Integer
            Return Agrega(ParentId, Caption, Description, OptionType, AssemblyPath, Parameters, 0, Icon, UrlDocumentacion, ProgramCode, ShortCut)
        End Function

        ''' <summary>
        ''' Agrega una opción que abre un book, reporte o subset por su id (OptionType "BOOK"...).
        ''' Regresa su Id.
        ''' </summary>
        Public Function CreateMenuOption(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String,
                                         ByVal OptionId As Integer, ByVal Icon As Byte(), ByVal UrlDocumentacion As String,
                                         ByVal ProgramCode As String, Optional ByVal ShortCut As String = "") As Integer
            Return Agrega(ParentId, Caption, Description, OptionType, "", "", OptionId, Icon, UrlDocumentacion, ProgramCode, ShortCut)
        End Function

        Private Function Agrega(ByVal ParentId As Integer, ByVal Caption As String, ByVal Description As String, ByVal OptionType As String,
                                ByVal AssemblyPath As String, ByVal Parameters As String, ByVal OptionId As Integer, ByVal Icon As Byte(),
                                ByVal Url As String, ByVal ProgramCode As String, ByVal ShortCut As String) As Integer
            ' Los verificadores corren en cada arranque: el renglón que ya está (mismo padre, texto, tipo y programa) se actualiza.
            Dim Previo As Object = CLS_Conexion.Escalar("SELECT MIN(ID) FROM dbMENU WHERE PARENT_ID = @PARENT_ID AND OPCION = @OPCION AND TIPO = @TIPO AND PROGRAMCODE = @PROGRAMCODE",
                                                       CLS_Conexion.Estuder, "@PARENT_ID", ParentId, "@OPCION", If(Caption, "").Trim,
                                                       "@TIPO", If(OptionType, "").Trim.ToUpperInvariant, "@PROGRAMCODE", If(ProgramCode, "").Trim)
            Dim Orden As Object = CLS_Conexion.Escalar("SELECT COALESCE(MAX(ORDEN), 0) + 1 FROM dbMENU WHERE PARENT_ID = @PARENT_ID", CLS_Conexion.Estuder, "@PARENT_ID", ParentId)
            ' Sin icono la columna queda en NULL (un parámetro nulo no dice su tipo binario).
            Dim Parametros As New List(Of Object) From {
                "@PARENT_ID", ParentId, "@OPCION", If(Caption, "").Trim, "@DESCRIPCION", If(Description, "").Trim,
                "@TIPO", If(OptionType, "").Trim.ToUpperInvariant, "@EJECUTABLE", If(AssemblyPath, ""), "@PARAMETROS", If(Parameters, ""),
                "@ID_OPCION", OptionId, "@URL", If(Url, ""), "@PROGRAMCODE", If(ProgramCode, "").Trim, "@ATAJO", If(ShortCut, ""), "@ORDEN", CInt(Orden)}
            If Icon IsNot Nothing Then Parametros.AddRange({"@ICONO", Icon})
            If Previo IsNot Nothing AndAlso Not IsDBNull(Previo) Then
                Parametros.AddRange({"@ID", CInt(Previo)})
                CLS_Conexion.Ejecutar("UPDATE dbMENU SET DESCRIPCION = @DESCRIPCION, EJECUTABLE = @EJECUTABLE, PARAMETROS = @PARAMETROS, ID_OPCION = @ID_OPCION, ICONO = " &
                                      If(Icon Is Nothing, "NULL", "@ICONO") & ", URL = @URL, ATAJO = @ATAJO WHERE ID = @ID", CLS_Conexion.Estuder, Parametros.ToArray())
                Return CInt(Previo)
            End If
            Dim Id As Object = CLS_Conexion.Escalar("INSERT INTO dbMENU (PARENT_ID, OPCION, DESCRIPCION, TIPO, EJECUTABLE, PARAMETROS, ID_OPCION, ICONO, URL, PROGRAMCODE, ATAJO, ORDEN) " &
                                                    "VALUES (@PARENT_ID, @OPCION, @DESCRIPCION, @TIPO, @EJECUTABLE, @PARAMETROS, @ID_OPCION, " & If(Icon Is Nothing, "NULL", "@ICONO") &
                                                    ", @URL, @PROGRAMCODE, @ATAJO, @ORDEN); SELECT CAST(SCOPE_IDENTITY() AS int)", CLS_Conexion.Estuder, Parametros.ToArray())
            Return CInt(Id)
        End Function

        Private Shared Function Texto(ByVal Valor As Object) As String
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return ""
            Return CStr(Valor).Trim
        End Function

    End Class

End Namespace
