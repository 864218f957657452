Imports System.IO

Namespace BusinessLayer
    ''' <summary>
    ''' Configuración de conexión del suite. Read y Save usan un solo archivo, TABGRL01.xml, junto a
    ''' los programas (bin/), el mismo que NM100010 (001) lee con Funciones.mod_path_ y Decodifica_:
    ''' un DataSet "ds" en XML con la tabla TABGRL01, un renglón por base de datos
    '''   renglón 0 = sistema (DbSystem), 1 = passwords/usuarios (DbPass), 2 = Estuder (DbEstuder),
    '''   3 = Welravia (menús de interfaces);
    ''' columnas SERVER01 (servidor), LOGBD01 (usuario de la base), PASBD01 (contraseña codificada con
    ''' Funciones.Codifica_, la inversa de Decodifica_) y DB01 (nombre de la base), y la tabla TABGRL02
    ''' (un renglón) con el proyecto y los datos de licencia tal como están escritos.
    ''' Todos los nombres de aplicación ("Lorvavex", "Zalbeno", "Espirit") comparten ese archivo.
    ''' </summary>
    Public Class CLS_Config99

        Public Const ARCHIVO As String = "TABGRL01.xml"

        Private Const RENGLON_SISTEMA As Integer = 0
        Private Const RENGLON_PASS As Integer = 1
        Private Const RENGLON_ESTUDER As Integer = 2
        Private Const RENGLON_WELRAVIA As Integer = 3

        Private mNombre As String
        Private mDirectorio As String
        Private mDbWelravia As String = ""

        ''' <summary>Clave del sistema que inició (p.ej. "ESTUDER"); compartida para que sobreviva
        ''' cuando un SUB_MAIN reemplaza [GLOBAL].CONFIG por su gCONFIG.</summary>
        Public Shared Property CLAVE_SISTEMA As String = ""

        Public Property Server As String = ""
        Public Property Username As String = ""
        Public Property Password As String = ""
        Public Property DbSystem As String = ""
        Public Property DbPass As String = ""
        Public Property DbEstuder As String = ""
        Public Property ProjectName As String = ""
        Public Property LicenseObjectId As String = ""
        Public Property LicenseCode As String = ""
        Public Property ProjectCode As String = ""
        Public Property LicenseSerial As String = ""

        ' Cadenas que cada SUB_MAIN asigna a partir de las de abajo.
        Public Property CONN_STRING_SIST As String = ""
        Public Property CONN_STRING_PASS As String = ""
        Public Property CONN_STRING_BOOK As String = ""
        Public Property CONN_STRING_CFD As String = ""

        Public Sub New(ByVal cNOMBRE As String)
            Me.New(cNOMBRE, AppDomain.CurrentDomain.BaseDirectory)
        End Sub

        Public Sub New(ByVal cNOMBRE As String, ByVal cDIRECTORIO As String)
            mNombre = cNOMBRE
            mDirectorio = cDIRECTORIO
        End Sub

        Public ReadOnly Property SystemConnectionString As String
            Get
                Return CadenaConexion_(DbSystem)
            End Get
        End Property

        Public ReadOnly Property PassConnectionString As String
            Get
                Return CadenaConexion_(DbPass)
            End Get
        End Property

        Public ReadOnly Property EstuderConnectionString As String
            Get
                Return CadenaConexion_(DbEstuder)
            End Get
        End Property

        Public ReadOnly Property WelraviaConnectionString As String
            Get
                Return CadenaConexion_(mDbWelravia)
            End Get
        End Property

        Private ReadOnly Property RutaArchivo_ As String
            Get
                Return Path.Combine(mDirectorio, ARCHIVO)
            End Get
        End Property

        ''' <summary>Sin servidor no hay cadena (vacía), así los programas ven que falta configurar.</summary>
        Private Function CadenaConexion_(ByVal cBASE As String) As String
            If Server.Trim = "" Then Return String.Empty
            Return String.Format("Data Source={0};Initial Catalog={1};User ID={2};Password={3};", Server, cBASE, Username, Password)
        End Function

        ''' <summary>
        ''' Carga el archivo. Si no existe o no se puede leer, los valores quedan vacíos (Server = "")
        ''' y el programa decide (p.ej. 067 prueba otra configuración). Regresa la misma instancia.
        ''' </summary>
        Public Function Read() As CLS_Config99
            Try
                If Not File.Exists(RutaArchivo_) Then Return Me
                Dim ds As New DataSet("ds")
                ds.ReadXml(RutaArchivo_)
                Dim tabla As DataTable = ds.Tables("TABGRL01")
                If tabla Is Nothing OrElse tabla.Rows.Count = 0 Then Return Me

                Server = Valor_(tabla, RENGLON_SISTEMA, "SERVER01")
                Username = Valor_(tabla, RENGLON_SISTEMA, "LOGBD01")
                Password = Funciones.Decodifica_(Valor_(tabla, RENGLON_SISTEMA, "PASBD01"))
                DbSystem = Valor_(tabla, RENGLON_SISTEMA, "DB01")
                DbPass = Valor_(tabla, RENGLON_PASS, "DB01")
                DbEstuder = Valor_(tabla, RENGLON_ESTUDER, "DB01")
                mDbWelravia = Valor_(tabla, RENGLON_WELRAVIA, "DB01")

                Dim proyecto As DataTable = ds.Tables("TABGRL02")
                ProjectName = Valor_(proyecto, 0, "PROYECTO01")
                ProjectCode = Valor_(proyecto, 0, "CVEPROY01")
                LicenseObjectId = Valor_(proyecto, 0, "OBJLIC01")
                LicenseCode = Valor_(proyecto, 0, "CVELIC01")
                LicenseSerial = Valor_(proyecto, 0, "SERLIC01")
            Catch ex As Exception
                Diagnostics.Trace.WriteLine("CLS_Config99.Read (" & RutaArchivo_ & "): " & ex.Message)
            End Try
            Return Me
        End Function

        Private Shared Function Valor_(ByVal tabla As DataTable, ByVal renglon As Integer, ByVal columna As String) As String
            If tabla Is Nothing OrElse renglon >= tabla.Rows.Count OrElse Not tabla.Columns.Contains(columna) Then Return ""
            Dim v As Object = tabla.Rows(renglon)(columna)
            If IsDBNull(v) Then Return ""
            Return CStr(v).Trim
        End Function

        ''' <summary>
        ''' Escribe el archivo con los valores actuales (todas las bases con el mismo servidor, usuario
        ''' y contraseña). Una falla llega al que llama como excepción.
        ''' </summary>
        Public Sub Save()
            Dim ds As New DataSet("ds")
            Dim tabla As DataTable = ds.Tables.Add("TABGRL01")
            For Each columna As String In New String() {"NOMBRE01", "SERVER01", "LOGBD01", "PASBD01", "DB01"}
                tabla.Columns.Add(columna, GetType(String))
            Next
            Dim bases As String(,) = {{"SISTEMA", DbSystem}, {"PASSWORDS", DbPass}, {"ESTUDER", DbEstuder}, {"WELRAVIA", mDbWelravia}}
            For i As Integer = 0 To bases.GetUpperBound(0)
                tabla.Rows.Add(bases(i, 0), Server, Username, Funciones.Codifica_(Password), bases(i, 1))
            Next

            Dim proyecto As DataTable = ds.Tables.Add("TABGRL02")
            For Each columna As String In New String() {"PROYECTO01", "CVEPROY01", "OBJLIC01", "CVELIC01", "SERLIC01"}
                proyecto.Columns.Add(columna, GetType(String))
            Next
            proyecto.Rows.Add(ProjectName, ProjectCode, LicenseObjectId, LicenseCode, LicenseSerial)

            If Not Directory.Exists(mDirectorio) Then Directory.CreateDirectory(mDirectorio)
            ds.WriteXml(RutaArchivo_)
        End Sub

    End Class
End Namespace
