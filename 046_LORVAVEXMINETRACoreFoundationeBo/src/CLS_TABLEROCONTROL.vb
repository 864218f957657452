Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

''' <summary>
''' Tableros de control y sus carpetas (dbTABLEROS), el árbol que recorre 047 xEBC360011: NOMBRE20 nombre,
''' FORREP20 "M" carpeta o "R" tablero, MENU20 carpeta que lo contiene (0 la raíz), NOMREP20 el reporte de
''' dbCONF_REPORTES que da sus datos, NIVELES20 las columnas por las que se agrupa (en orden, separadas por
''' coma) y DATOS20 las columnas que se suman en cada grupo. Borrar es lógico (ESTATUS20 = 0).
''' </summary>
Public Class CLS_TABLEROCONTROL

    Private Const SQL_SELECT As String = "SELECT ID, NOMBRE20, FORREP20, MENU20, NOMREP20, NIVELES20, DATOS20 FROM dbTABLEROS "

    Public Property Id As Integer
    Public Property Nombre As String = ""
    Public Property Tipo As String = "R"
    Public Property Carpeta As Integer
    Public Property Reporte As String = ""
    Public Property Niveles As String = ""
    Public Property Datos As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal Id As Integer)
        Me.Id = Id
    End Sub

    ''' <summary>Con Carga lee el tablero o carpeta de la base.</summary>
    Public Sub New(ByVal Id As Integer, ByVal Carga As Boolean)
        Me.Id = Id
        If Not Carga Then Return
        Dim dr As DataRow = GetRow()
        If dr Is Nothing Then Throw New Exception(String.Format("No existe el tablero {0}.", Id))
        Nombre = CLS_Template.Texto(dr("NOMBRE20"))
        Tipo = CLS_Template.Texto(dr("FORREP20"))
        Carpeta = If(IsDBNull(dr("MENU20")), 0, CInt(dr("MENU20")))
        Reporte = CLS_Template.Texto(dr("NOMREP20"))
        Niveles = CLS_Template.Texto(dr("NIVELES20"))
        Datos = CLS_Template.Texto(dr("DATOS20"))
    End Sub

    ''' <summary>Todos los tableros y carpetas vigentes.</summary>
    Public Shared Function getAllTablerosandFolders() As DataTable
        Return CLS_Conexion.Tabla(SQL_SELECT & "WHERE ESTATUS20 = 1 ORDER BY ID", "")
    End Function

    ''' <summary>El renglón del tablero como lo da getAllTablerosandFolders; Nothing si no está vigente.</summary>
    Public Function GetRow() As DataRow
        Dim dt As DataTable = CLS_Conexion.Tabla(SQL_SELECT & "WHERE ESTATUS20 = 1 AND ID = @ID", "", "@ID", Id)
        If dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>Guarda el tablero o carpeta (nuevo si su Id es 0). Regresa su Id.</summary>
    Public Function Save() As Integer
        Dim Nuevo As Boolean = Id = 0
        If Nuevo Then Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbTABLEROS", ""))
        Dim Parametros As Object() = {"@ID", Id, "@NOMBRE", If(Nombre, "").Trim, "@TIPO", If(Tipo, "R"), "@MENU", Carpeta, "@REPORTE", If(Reporte, "").Trim,
                                      "@NIVELES", If(Niveles, ""), "@DATOS", If(Datos, "")}
        If Nuevo Then
            CLS_Conexion.Ejecutar("INSERT INTO dbTABLEROS (ID, NOMBRE20, FORREP20, MENU20, NOMREP20, NIVELES20, DATOS20, ESTATUS20) " &
                                  "VALUES (@ID, @NOMBRE, @TIPO, @MENU, @REPORTE, @NIVELES, @DATOS, 1)", "", Parametros)
        Else
            CLS_Conexion.Ejecutar("UPDATE dbTABLEROS SET NOMBRE20 = @NOMBRE, FORREP20 = @TIPO, MENU20 = @MENU, NOMREP20 = @REPORTE, NIVELES20 = @NIVELES, " &
                                  "DATOS20 = @DATOS WHERE ID = @ID", "", Parametros)
        End If
        Return Id
    End Function

    ''' <summary>Da de baja el tablero o carpeta. False si no estaba vigente.</summary>
    Public Function deletelogic() As Boolean
        Return CLS_Conexion.Ejecutar("UPDATE dbTABLEROS SET ESTATUS20 = 0 WHERE ID = @ID AND ESTATUS20 = 1", "", "@ID", Id) > 0
    End Function

    ''' <summary>Guarda una copia del tablero en su misma carpeta, con " (copia)" en el nombre. Regresa el Id de la copia.</summary>
    Public Function SaveaCopy() As Integer
        Dim Copia As New CLS_TABLEROCONTROL With {.Nombre = Nombre & " (copia)", .Tipo = Tipo, .Carpeta = Carpeta, .Reporte = Reporte, .Niveles = Niveles, .Datos = Datos}
        Return Copia.Save()
    End Function

    ''' <summary>
    ''' Los datos del tablero: corre su reporte (su sentencia SQL o, si no tiene, su procedimiento almacenado
    ''' con el valor por omisión de cada pregunta).
    ''' </summary>
    Public Function GetData() As DataTable
        Dim ReportBAL As New CLS_ReportBAL
        Dim Info As CLS_ReportInfo = ReportBAL.GetReport(Reporte)
        If Info Is Nothing Then Throw New Exception(String.Format("No existe el reporte '{0}' del tablero.", Reporte))
        If Not String.IsNullOrEmpty(Info.SQLStatement) Then Return CLS_Conexion.Tabla(Info.SQLStatement, "")
        Dim Parametros As New Hashtable
        For Each Pregunta As CLS_ReportQuestionInfo In ReportBAL.GetQuestions(Info.Id)
            Parametros(Pregunta.FilterName) = Pregunta.DefaultValue
        Next
        Return ReportBAL.GetReportTableFromStoredProcedure(Info, Parametros)
    End Function

    ''' <summary>Los nombres de columna de una lista separada por comas (Niveles, Datos).</summary>
    Public Shared Function Columnas(ByVal Lista As String) As List(Of String)
        Return If(Lista, "").Split(","c).Select(Function(c) c.Trim).Where(Function(c) c <> "").ToList()
    End Function

    ''' <summary>
    ''' Un nivel del tablero: los renglones de Datos que cumplen Filtros (columna, valor: los grupos ya elegidos)
    ''' agrupados por la columna del nivel Filtros.Count, con cuántos renglones tiene cada grupo y la suma de las
    ''' columnas de datos. Pasado el último nivel regresa los renglones mismos.
    ''' </summary>
    Public Function Agrupa(ByVal Tabla As DataTable, ByVal Filtros As List(Of KeyValuePair(Of String, Object))) As DataTable
        Dim Renglones As IEnumerable(Of DataRow) = Tabla.Rows.Cast(Of DataRow)()
        For Each Filtro As KeyValuePair(Of String, Object) In Filtros
            Dim f As KeyValuePair(Of String, Object) = Filtro
            Renglones = Renglones.Where(Function(r) Object.Equals(r(f.Key), f.Value))
        Next
        Dim ListaNiveles As List(Of String) = Columnas(Niveles)
        If Filtros.Count >= ListaNiveles.Count Then
            Dim Detalle As DataTable = Tabla.Clone()
            For Each r As DataRow In Renglones
                Detalle.ImportRow(r)
            Next
            Return Detalle
        End If
        Dim Nivel As String = ListaNiveles(Filtros.Count)
        Dim Sumas As List(Of String) = Columnas(Datos)
        Dim Resultado As New DataTable("Nivel")
        Resultado.Columns.Add(Nivel, Tabla.Columns(Nivel).DataType)
        Resultado.Columns.Add("Registros", GetType(Integer))
        For Each Columna As String In Sumas
            Resultado.Columns.Add(Columna, GetType(Decimal))
        Next
        For Each Grupo In Renglones.GroupBy(Function(r) r(Nivel)).OrderBy(Function(g) g.Key.ToString)
            Dim Nuevo As DataRow = Resultado.NewRow()
            Nuevo(Nivel) = Grupo.Key
            Nuevo("Registros") = Grupo.Count
            For Each Columna As String In Sumas
                Dim c As String = Columna
                Nuevo(c) = Grupo.Sum(Function(r) If(IsDBNull(r(c)), 0D, CDec(r(c))))
            Next
            Resultado.Rows.Add(Nuevo)
        Next
        Return Resultado
    End Function

End Class
