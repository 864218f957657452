Imports System.Data.SqlClient

Namespace DataLayer

    ''' <summary>
    ''' Carga masiva a las tablas de un book: la estructura vacía de su encabezado (sección 1) o
    ''' detalle (sección 2), la inserción de muchos renglones de una vez (SqlBulkCopy) y el folio
    ''' actual del book.
    ''' </summary>
    Public Class CLS_StructureBook_DAL

        Public Const SECCION_ENCABEZADO As Integer = 1
        Public Const SECCION_DETALLE As Integer = 2

        Public Property ConnectionString As String = ""

        ''' <summary>Tabla del book para la sección: 1 = encabezado (dbENCnn), 2 = detalle (dbDETnn).</summary>
        Public Function GetTableName(ByVal BookName As String, ByVal Section As Integer) As String
            Dim Maestra As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            If Section = SECCION_DETALLE Then Return Maestra.GetDetailTableName(BookName)
            Return Maestra.GetHeaderTableName(BookName)
        End Function

        ''' <summary>Tabla vacía con las columnas de la tabla del book para la sección (1 = encabezado, 2 = detalle).</summary>
        Public Function GetStructure(ByVal BookName As String, ByVal Section As Integer) As DataTable
            Dim Tabla As String = GetTableName(BookName, Section)
            Dim dt As DataTable = CLS_Conexion.Tabla(String.Format("SELECT * FROM {0} WHERE 1 = 0", Tabla), ConnectionString)
            dt.TableName = Tabla
            For Each Columna As DataColumn In dt.Columns
                Columna.ReadOnly = False
                Columna.AllowDBNull = True
            Next
            Return dt
        End Function

        ''' <summary>
        ''' Inserta los renglones en la tabla (por nombre de columna). A los renglones sin su
        ''' consecutivo (CVE_ENC del encabezado, idDet del detalle) les da el siguiente de la tabla.
        ''' </summary>
        Public Sub BulkIns(ByVal TableName As String, ByVal Data As DataTable)
            If Data Is Nothing OrElse Data.Rows.Count = 0 Then Return
            For Each Llave As String In New String() {"CVE_ENC", "idDet"}
                If Not Data.Columns.Contains(Llave) Then Continue For
                Dim Maximo As Object = CLS_Conexion.Escalar(String.Format("SELECT MAX({0}) FROM {1}", Llave, TableName), ConnectionString)
                Dim Siguiente As Integer = If(Maximo Is Nothing OrElse IsDBNull(Maximo), 0, CInt(Maximo))
                For Each dr As DataRow In Data.Rows
                    If dr.RowState = DataRowState.Deleted Then Continue For
                    If IsDBNull(dr(Llave)) Then
                        Siguiente += 1
                        dr(Llave) = Siguiente
                    End If
                Next
            Next
            Using Copia As New SqlBulkCopy(CLS_Conexion.Cadena(ConnectionString))
                Copia.DestinationTableName = TableName
                Copia.BulkCopyTimeout = 0
                For Each Columna As DataColumn In Data.Columns
                    Copia.ColumnMappings.Add(Columna.ColumnName, Columna.ColumnName)
                Next
                Copia.WriteToServer(Data)
            End Using
        End Sub

        ''' <summary>
        ''' Al cargar renglones en la tabla de encabezado de un book, su folio actual (FOL_ACT) pasa a
        ''' ser uno más que el mayor NUM_DOC de la tabla. Regresa ese mayor. Con la tabla de detalle no cambia nada.
        ''' </summary>
        Public Function UpdateFolAct(ByVal TableName As String, ByVal Rows As Integer) As Integer
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = @TABLA", ConnectionString, "@TABLA", If(TableName, "").Trim)
            If dt.Rows.Count = 0 Then Return 0
            Dim BookId As Integer = CInt(dt.Rows(0)("CVE_BLOQ"))
            Dim Maximo As Object = CLS_Conexion.Escalar(String.Format("SELECT MAX(ABS(NUM_DOC)) FROM {0}", TableName), ConnectionString)
            Dim Folio As Integer = If(Maximo Is Nothing OrElse IsDBNull(Maximo), 0, CInt(Maximo))
            CLS_Conexion.Ejecutar("UPDATE dbCONF_BLOQ SET FOL_ACT = @FOLIO WHERE CVE_BLOQ = @CVE_BLOQ", ConnectionString, "@FOLIO", Folio + 1, "@CVE_BLOQ", BookId)
            Return Folio
        End Function

        ''' <summary>Id (CVE_BLOQ) y folio actual (FOL_ACT) del book.</summary>
        Friend Function GetFolio(ByVal BookName As String, ByRef BookId As Integer) As Integer
            Dim dr As DataRow = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetBookRow(BookName)
            If dr Is Nothing Then Throw New Exception(String.Format("No existe el book '{0}'.", BookName))
            BookId = CInt(dr("CVE_BLOQ"))
            Dim Folio As Object = CLS_Conexion.Escalar("SELECT FOL_ACT FROM dbCONF_BLOQ WHERE CVE_BLOQ = @CVE_BLOQ", ConnectionString, "@CVE_BLOQ", BookId)
            Return If(Folio Is Nothing OrElse IsDBNull(Folio), 0, CInt(Folio))
        End Function

    End Class

End Namespace
