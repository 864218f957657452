Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer

    ''' <summary>
    ''' Ribbon de los programas (dbRIBBON, base Estuder): grupos, menús y opciones que apuntan a
    ''' las opciones del menú (dbMENU). Los verificadores lo leen con GetSimpleTable para saber si
    ''' ya crearon su grupo, y con GetOptionMenu buscan la opción de menú por su texto.
    ''' </summary>
    Public Class CLS_RibbonConfiguration

        ''' <summary>Todos los elementos: Id, ParentId, Description, Orden, ItemType, MenuOptionId, ProgramCode.</summary>
        Public Function GetSimpleTable() As DataTable
            Return CLS_Conexion.Tabla("SELECT ID AS Id, PARENT_ID AS ParentId, DESCRIPCION AS Description, ORDEN AS Orden, ITEM_TYPE AS ItemType, " &
                                      "MENU_OPTION_ID AS MenuOptionId, PROGRAMCODE AS ProgramCode FROM dbRIBBON ORDER BY ID", CLS_Conexion.Estuder)
        End Function

        ''' <summary>
        ''' Las opciones del menú (no los submenús): columna 0 su Id, columna 1 su texto (Opcion),
        ''' luego Descripcion y ProgramCode.
        ''' </summary>
        Public Function GetOptionMenu() As DataTable
            Return CLS_Conexion.Tabla("SELECT ID AS Id, OPCION AS Opcion, DESCRIPCION AS Descripcion, PROGRAMCODE AS ProgramCode FROM dbMENU " &
                                      "WHERE TIPO <> @TIPO ORDER BY ID", CLS_Conexion.Estuder, "@TIPO", "MENU")
        End Function

        ''' <summary>
        ''' Los elementos con el programa y los argumentos de la opción de menú que abre cada opción:
        ''' Id, ParentId, Description, ItemType, Ejecutable, Parametros. Lo lee el menú principal.
        ''' </summary>
        Public Function GetRibbonMenu() As DataTable
            Return CLS_Conexion.Tabla("SELECT R.ID AS Id, R.PARENT_ID AS ParentId, R.DESCRIPCION AS Description, R.ITEM_TYPE AS ItemType, " &
                                      "M.EJECUTABLE AS Ejecutable, M.PARAMETROS AS Parametros FROM dbRIBBON R LEFT JOIN dbMENU M ON M.ID = R.MENU_OPTION_ID " &
                                      "ORDER BY R.ORDEN, R.ID", CLS_Conexion.Estuder)
        End Function

        ''' <summary>Agrega un grupo (ParentId 0) o un menú. Regresa su Id, padre de lo que va debajo.</summary>
        Public Function InsertParent(ByVal Info As CLS_RibbonConfigurationInfo) As Integer
            Return Agrega(Info)
        End Function

        ''' <summary>Agrega una opción (MenuOptionId = la opción de menú que abre). Regresa su Id.</summary>
        Public Function InsertChild(ByVal Info As CLS_RibbonConfigurationInfo) As Integer
            Return Agrega(Info)
        End Function

        ' ---- Altas que se pueden repetir (verificador de 056): buscan antes de agregar ----

        ''' <summary>El grupo de primer nivel (pestaña) con ese texto y programa; lo agrega si no existe. Regresa su Id.</summary>
        Public Function RibbonAddPage(ByVal Caption As String, ByVal ProgramCode As String) As Integer
            Dim Id As Integer = Busca("PARENT_ID = 0 AND ITEM_TYPE = @TIPO AND DESCRIPCION = @DESCRIPCION AND PROGRAMCODE = @PROGRAMCODE",
                                      "@TIPO", CInt(enumMenuItemType.Group), "@DESCRIPCION", If(Caption, "").Trim, "@PROGRAMCODE", If(ProgramCode, "").Trim)
            If Id > 0 Then Return Id
            Return InsertParent(New CLS_RibbonConfigurationInfo With {.Descripcion = Caption, .ParentId = 0, .ItemType = enumMenuItemType.Group, .ProgramCode = ProgramCode})
        End Function

        ''' <summary>El menú con ese texto dentro de la pestaña; lo agrega si no existe. Regresa su Id.</summary>
        Public Function RibbonAddGroup(ByVal PageId As Integer, ByVal Order As Integer, ByVal Caption As String, ByVal ProgramCode As String) As Integer
            Dim Id As Integer = Busca("PARENT_ID = @PARENT_ID AND ITEM_TYPE = @TIPO AND DESCRIPCION = @DESCRIPCION",
                                      "@PARENT_ID", PageId, "@TIPO", CInt(enumMenuItemType.Menu), "@DESCRIPCION", If(Caption, "").Trim)
            If Id > 0 Then Return Id
            Return InsertParent(New CLS_RibbonConfigurationInfo With {.Descripcion = Caption, .ParentId = PageId, .Order = Order, .ItemType = enumMenuItemType.Menu, .ProgramCode = ProgramCode})
        End Function

        ''' <summary>
        ''' Deja un solo menú con ese texto en la pestaña: las copias repetidas (las de Id mayor) se
        ''' borran con sus opciones.
        ''' </summary>
        Public Sub RibbonCleanObsoleteGroup(ByVal PageId As Integer, ByVal Caption As String, ByVal ProgramCode As String)
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID FROM dbRIBBON WHERE PARENT_ID = @PARENT_ID AND ITEM_TYPE = @TIPO AND DESCRIPCION = @DESCRIPCION ORDER BY ID",
                                                     CLS_Conexion.Estuder, "@PARENT_ID", PageId, "@TIPO", CInt(enumMenuItemType.Menu), "@DESCRIPCION", If(Caption, "").Trim)
            For i As Integer = 1 To dt.Rows.Count - 1
                Borra(CInt(dt.Rows(i)("ID")))
            Next
        End Sub

        ''' <summary>Agrega al menú una opción por cada texto de opción de menú (dbMENU.OPCION) que aún no tenga.</summary>
        Public Sub RibbonAddItems(ByVal GroupId As Integer, ByVal Options As List(Of String), ByVal ProgramCode As String)
            If Options Is Nothing Then Return
            Dim Opciones As DataTable = GetOptionMenu()
            For Each Opcion As String In Options
                Dim Renglones As DataRow() = Opciones.Select(String.Format("Opcion = '{0}'", If(Opcion, "").Trim.Replace("'", "''")))
                If Renglones.Length = 0 Then Continue For
                Dim MenuOptionId As Integer = CInt(Renglones(0)(0))
                If Busca("PARENT_ID = @PARENT_ID AND ITEM_TYPE = @TIPO AND MENU_OPTION_ID = @MENU_OPTION_ID",
                         "@PARENT_ID", GroupId, "@TIPO", CInt(enumMenuItemType.OptionMenu), "@MENU_OPTION_ID", MenuOptionId) > 0 Then Continue For
                InsertChild(New CLS_RibbonConfigurationInfo With {.Descripcion = CStr(Renglones(0)(1)), .ParentId = GroupId, .ItemType = enumMenuItemType.OptionMenu,
                                                                  .MenuOptionId = MenuOptionId, .ProgramCode = ProgramCode})
            Next
        End Sub

        ''' <summary>Quita del menú las opciones cuyo texto no está en la lista.</summary>
        Public Sub RibbonRemoveMissingItems(ByVal GroupId As Integer, ByVal Options As List(Of String))
            Dim Vigentes As New HashSet(Of String)(If(Options, New List(Of String)).Select(Function(o) If(o, "").Trim), StringComparer.OrdinalIgnoreCase)
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, DESCRIPCION FROM dbRIBBON WHERE PARENT_ID = @PARENT_ID AND ITEM_TYPE = @TIPO", CLS_Conexion.Estuder,
                                                     "@PARENT_ID", GroupId, "@TIPO", CInt(enumMenuItemType.OptionMenu))
            For Each dr As DataRow In dt.Rows
                If Not Vigentes.Contains(If(IsDBNull(dr("DESCRIPCION")), "", CStr(dr("DESCRIPCION")).Trim)) Then Borra(CInt(dr("ID")))
            Next
        End Sub

        ''' <summary>Quita de la pestaña los menús que se quedaron sin opciones.</summary>
        Public Sub RibbonRemoveEmptyGroups(ByVal PageId As Integer)
            CLS_Conexion.Ejecutar("DELETE FROM dbRIBBON WHERE PARENT_ID = @PARENT_ID AND ITEM_TYPE = @TIPO AND NOT EXISTS (SELECT 1 FROM dbRIBBON H WHERE H.PARENT_ID = dbRIBBON.ID)",
                                  CLS_Conexion.Estuder, "@PARENT_ID", PageId, "@TIPO", CInt(enumMenuItemType.Menu))
        End Sub

        Private Function Busca(ByVal Condicion As String, ParamArray Parametros As Object()) As Integer
            Dim Id As Object = CLS_Conexion.Escalar("SELECT MIN(ID) FROM dbRIBBON WHERE " & Condicion, CLS_Conexion.Estuder, Parametros)
            If Id Is Nothing OrElse IsDBNull(Id) Then Return 0
            Return CInt(Id)
        End Function

        ''' <summary>Borra el elemento y lo que cuelga de él.</summary>
        Private Sub Borra(ByVal Id As Integer)
            CLS_Conexion.Ejecutar("DELETE FROM dbRIBBON WHERE PARENT_ID = @ID", CLS_Conexion.Estuder, "@ID", Id)
            CLS_Conexion.Ejecutar("DELETE FROM dbRIBBON WHERE ID = @ID", CLS_Conexion.Estuder, "@ID", Id)
        End Sub

        Private Function Agrega(ByVal Info As CLS_RibbonConfigurationInfo) As Integer
            Info.Id = CInt(CLS_Conexion.Escalar("INSERT INTO dbRIBBON (PARENT_ID, DESCRIPCION, ORDEN, ITEM_TYPE, MENU_OPTION_ID, PROGRAMCODE) " &
                                                "VALUES (@PARENT_ID, @DESCRIPCION, @ORDEN, @ITEM_TYPE, @MENU_OPTION_ID, @PROGRAMCODE); SELECT CAST(SCOPE_IDENTITY() AS int)",
                                                CLS_Conexion.Estuder, "@PARENT_ID", Info.ParentId, "@DESCRIPCION", If(Info.Descripcion, "").Trim, "@ORDEN", Info.Order,
                                                "@ITEM_TYPE", Info.ItemType, "@MENU_OPTION_ID", Info.MenuOptionId, "@PROGRAMCODE", If(Info.ProgramCode, "").Trim))
            Return Info.Id
        End Function

    End Class

End Namespace
