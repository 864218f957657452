' Reads and appends rows of a book's header table. The table name is looked up from the book name
' through CLS_MAESTRA on every call, and nothing is cached. Every query and command goes through
' Consulta, Escalar or Ejecuta into Usa. Usa runs the statement on the caller's transaction when
' one is given, and otherwise on a new connection for that statement alone. Parameters travel as
' one flat array of alternating name and value. Inserta numbers the new row as MAX(NUM_DOC)+1,
' then inserts it and moves the book's folio counter in one batch.
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.DataLayer

    ''' <summary>
    ''' Lectura y alta de renglones en un libro de Facturak (el que instala ReciboNET/eFacturas por MINETRA): su tabla de
    ''' encabezado la da dbMAESTRA; los renglones vivos tienen NUM_DOC &gt; 0. Con una transacción (la del timbrado), las
    ''' sentencias van en ella.
    ''' </summary>
    Friend Class CLS_LibroFacturak

        ''' <summary>
        ''' Passed to GetHeaderTableName each time Tabla runs; it is not the table name itself.
        ''' </summary>
        Public ReadOnly BookName As String
        Public ReadOnly ConnectionString As String

        Public Sub New(ByVal BookName As String, ByVal ConnectionString As String)
            Me.BookName = BookName
            ' A null or empty string falls back to the system connection. It is used only when a
            ' method runs without a transaction.
            Me.ConnectionString = If(String.IsNullOrEmpty(ConnectionString), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, ConnectionString)
        End Sub

        ''' <summary>Tabla de encabezado del libro; error si el libro no está instalado.</summary>
        Public Function Tabla() As String
            ' Looked up on every call. Inserta therefore reads dbMAESTRA more than once: once
            ' directly and again through BookId.
            Dim Nombre As String = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(Nombre) Then Throw New Exception(String.Format("No existe el libro {0}: corra la verificación de tablas del módulo.", BookName))
            Return Nombre
        End Function

        ''' <summary>Clave del libro (CVE_BLOQ).</summary>
        Public Function BookId() As Integer
            ' This always runs without a transaction, on its own connection. If no row matches,
            ' ExecuteScalar returns Nothing and CInt turns that into 0.
            Return CInt(Escalar("SELECT CVE_BLOQ FROM dbMAESTRA WHERE TAB_ENC = @TABLA", Nothing, "@TABLA", Tabla()))
        End Function

        ''' <summary>Renglones vivos que cumplen Filtro (SQL sobre las columnas del libro, "" = todos), en orden de NUM_DOC.</summary>
        Public Function Filas(ByVal Filtro As String, ParamArray Parametros As Object()) As DataTable
            ' The filter is ANDed after the live-row test, and Parametros fill its placeholders.
            ' For example, Filtro "SERIE = @S" with "@S","A" gives WHERE NUM_DOC > 0 AND SERIE =
            ' @S ORDER BY NUM_DOC.
            Return Consulta(String.Format("SELECT * FROM {0} WHERE NUM_DOC > 0{1} ORDER BY NUM_DOC", Tabla(), If(String.IsNullOrEmpty(Filtro), "", " AND " & Filtro)), Nothing, Parametros)
        End Function

        ''' <summary>Da de alta un renglón con los valores dados (columna -&gt; valor); regresa su NUM_DOC.</summary>
        Public Function Inserta(ByVal Valores As IDictionary(Of String, Object), Optional ByVal Transaccion As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction = Nothing) As Integer
            Dim Nombre As String = Tabla()
            ' The next number is the highest NUM_DOC plus one, so a max of 7 gives 8 and an empty
            ' table gives 1. It runs in the transaction when one is given.
            Dim Doc As Integer = CInt(Escalar(String.Format("SELECT ISNULL(MAX(NUM_DOC), 0) + 1 FROM {0}", Nombre), Transaccion))
            Dim Columnas As New List(Of String) From {"CVE_ENC", "CVE_BLOQ", "NUM_DOC", "FHA_ALTA", "USUARIO"}
            ' CVE_ENC and NUM_DOC both take the same number. USUARIO is "" when there is no global
            ' user.
            Dim Parametros As New List(Of Object) From {"@CVE_ENC", Doc, "@CVE_BLOQ", BookId(), "@NUM_DOC", Doc, "@FHA_ALTA", Date.Now,
                                                         "@USUARIO", If(LORVAVEX.PROCNASA.GLOBAL.gUsuario Is Nothing, "", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login)}
            ' The caller's keys follow the five fixed columns, and each key becomes both a column
            ' name and a parameter named "@" plus the key. A key equal to a fixed column would
            ' appear twice.
            For Each Valor In Valores
                Columnas.Add(Valor.Key)
                Parametros.Add("@" & Valor.Key)
                ' Nothing is sent as DBNull, which stores SQL NULL.
                Parametros.Add(If(Valor.Value, DBNull.Value))
            Next
            ' The INSERT and the FOL_ACT update share one command. They therefore run in the same
            ' transaction, and FOL_ACT ends equal to the new NUM_DOC.
            Ejecuta(String.Format("INSERT INTO {0} ({1}) VALUES ({2}); UPDATE dbCONF_BLOQ SET FOL_ACT = @NUM_DOC WHERE CVE_BLOQ = @CVE_BLOQ", Nombre,
                                  String.Join(", ", Columnas), String.Join(", ", Columnas.Select(Function(c) "@" & c))), Transaccion, Parametros.ToArray())
            Return Doc
        End Function

        ''' <summary>Cambia los valores dados del renglón NumDoc.</summary>
        Public Sub Actualiza(ByVal NumDoc As Integer, ByVal Valores As IDictionary(Of String, Object), Optional ByVal Transaccion As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction = Nothing)
            Dim Parametros As New List(Of Object) From {"@NUM_DOC", NumDoc}
            For Each Valor In Valores
                Parametros.Add("@" & Valor.Key)
                Parametros.Add(If(Valor.Value, DBNull.Value))
            Next
            ' FHA_CAMBIO is always set to the server's time. For example, keys {"ESTADO"} give SET
            ' FHA_CAMBIO = GETDATE(), ESTADO = @ESTADO WHERE NUM_DOC = @NUM_DOC.
            Ejecuta(String.Format("UPDATE {0} SET FHA_CAMBIO = GETDATE(), {1} WHERE NUM_DOC = @NUM_DOC", Tabla(), String.Join(", ", Valores.Keys.Select(Function(c) c & " = @" & c))), Transaccion, Parametros.ToArray())
        End Sub

        ''' <summary>Agrega la columna si la tabla del libro no la tiene (versiones anteriores del libro).</summary>
        Public Sub AgregaColumna(ByVal Columna As String, ByVal Tipo As String)
            ' The column is added only when INFORMATION_SCHEMA lacks that table and column name,
            ' so repeated calls do nothing. Tipo is SQL type text inserted as is, and the
            ' statement always runs on its own connection.
            Ejecuta(String.Format("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '{0}' AND COLUMN_NAME = '{1}') ALTER TABLE {0} ADD {1} {2}", Tabla(), Columna, Tipo), Nothing)
        End Sub

        Public Function Consulta(ByVal Sql As String, ByVal Transaccion As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction, ParamArray Parametros As Object()) As DataTable
            Dim Resultado As New DataTable
            ' The reader is read to the end inside Usa, before the command is disposed.
            Usa(Sql, Transaccion, Parametros, Sub(Comando) Resultado.Load(Comando.ExecuteReader()))
            Return Resultado
        End Function

        Public Function Escalar(ByVal Sql As String, ByVal Transaccion As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction, ParamArray Parametros As Object()) As Object
            Dim Valor As Object = Nothing
            ' ExecuteScalar returns the first column of the first row, or Nothing when there are
            ' no rows.
            Usa(Sql, Transaccion, Parametros, Sub(Comando) Valor = Comando.ExecuteScalar())
            Return Valor
        End Function

        Public Sub Ejecuta(ByVal Sql As String, ByVal Transaccion As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction, ParamArray Parametros As Object())
            Usa(Sql, Transaccion, Parametros, Sub(Comando) Comando.ExecuteNonQuery())
        End Sub

        ''' <summary>Corre el comando con sus parámetros (nombre, valor, ...) en la transacción dada o en una conexión propia.</summary>
        Private Sub Usa(ByVal Sql As String, ByVal Transaccion As LORVAVEX.PROCNASA.DataAccess.CLS_SqlCommandWithTransaction, ByVal Parametros As Object(), ByVal Accion As Action(Of SqlCommand))
            ' With a transaction, the command comes from Transaccion.CreateCommand. The statement
            ' then commits or rolls back together with the caller's other statements.
            If Transaccion IsNot Nothing Then
                Using Comando As SqlCommand = Transaccion.CreateCommand(Sql)
                    Agrega(Comando, Parametros)
                    Accion(Comando)
                End Using
                Return
            End If
            Using Conexion As New SqlConnection(ConnectionString)
                Conexion.Open()
                ' A CommandTimeout of 0 lets the statement run with no time limit.
                Using Comando As New SqlCommand(Sql, Conexion) With {.CommandTimeout = 0}
                    Agrega(Comando, Parametros)
                    Accion(Comando)
                End Using
            End Using
        End Sub

        Private Shared Sub Agrega(ByVal Comando As SqlCommand, ByVal Parametros As Object())
            If Parametros Is Nothing Then Return
            ' Values are read in pairs, at index i and i+1. With 5 elements the loop takes indexes
            ' 0 to 3, and the unpaired fifth element is ignored.
            For i As Integer = 0 To Parametros.Length - 2 Step 2
                Comando.Parameters.AddWithValue(CStr(Parametros(i)), If(Parametros(i + 1), DBNull.Value))
            Next
        End Sub

        ''' <summary>Texto de la celda ("" si es nula o no está).</summary>
        Public Shared Function Texto(ByVal Fila As DataRow, ByVal Columna As String) As String
            ' A missing column or a DB null gives "". Any other value is converted to text and
            ' trimmed.
            If Not Fila.Table.Columns.Contains(Columna) OrElse IsDBNull(Fila(Columna)) Then Return ""
            Return CStr(Fila(Columna)).Trim()
        End Function

        Public Shared Function Numero(ByVal Fila As DataRow, ByVal Columna As String) As Decimal
            ' A missing column or a DB null gives 0.
            If Not Fila.Table.Columns.Contains(Columna) OrElse IsDBNull(Fila(Columna)) Then Return 0
            Return Convert.ToDecimal(Fila(Columna))
        End Function

        Public Shared Function Fecha(ByVal Fila As DataRow, ByVal Columna As String) As Date
            ' A missing column or a DB null gives Date.MinValue.
            If Not Fila.Table.Columns.Contains(Columna) OrElse IsDBNull(Fila(Columna)) Then Return Date.MinValue
            Return Convert.ToDateTime(Fila(Columna))
        End Function

        Public Shared Function SiNo(ByVal Fila As DataRow, ByVal Columna As String) As Boolean
            ' The text is already trimmed and empty when missing. After upper-casing, "sí" becomes
            ' "SÍ", and any value not in the list, including "", is false.
            Dim Valor As String = Texto(Fila, Columna).ToUpperInvariant()
            Return Valor = "1" OrElse Valor = "SI" OrElse Valor = "SÍ" OrElse Valor = "TRUE" OrElse Valor = "S"
        End Function

    End Class

End Namespace
