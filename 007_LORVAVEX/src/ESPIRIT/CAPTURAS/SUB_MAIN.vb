Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace ESPIRIT.CAPTURAS
''' <summary>
''' Entrada de CAPTURAS.exe: CAPTURAS.exe usuario contraseña [clave] (las claves de los renglones de menú de 014;
''' sin clave, el ABC de trabajadores).
''' </summary>
Module SUB_MAIN

    <STAThread()>
    Public Sub Main(ByVal aArrgs() As String)
        Dim LRF As Form
        Try
            If Not GetConfiguracionGeneral() Then End
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
            If aArrgs.Length < 2 Then
                MessageBox.Show("Argumentos invalidos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not CLS_USUARIO.ExistUsuario_(aArrgs(0), aArrgs(1)) Then
                MessageBox.Show("Usuario NO registrado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If
            gUSUARIO = CLS_USUARIO.GetUsuaurioByLogin_(aArrgs(0))
            [GLOBAL].CONFIG.CONN_STRING_SIST = [GLOBAL].CONFIG.SystemConnectionString
            gCONFIG = [GLOBAL].CONFIG

            ' Las pantallas de catálogo de las claves 51, 52, 56, 57, 58 y 59 son las de alta/edición que abría una
            ' pantalla de lista que no está aquí: abren en alta; tras la clave, la empresa (52, 58, 59; si falta, la
            ' primera del perfil del usuario) y la clave de un registro la abren en edición de ese registro.
            Dim Arg As Func(Of Integer, String) = Function(i) If(aArrgs.Length > i, aArrgs(i).Trim, "")
            Select Case Arg(2).ToUpper
                Case "" : LRF = New NC100010
                Case "30" : LRF = New NC300010
                Case "P20" : LRF = New NP200011
                Case "51" : LRF = New NC510011 With {.Operacion = If(Arg(3) = "", "A", "E"), .cve_concepto = Arg(3)}
                Case "52"
                    Dim Empresa As DataRow = EmpresaDelUsuario(Arg(3))
                    LRF = New NC520011 With {.Operacion = If(Arg(4) = "", "A", "E"), .TipoNomina = Arg(4), .usuario = gUSUARIO.Login,
                                             .CveEmpresa = Empresa("CLAVE_COMPANIA"), .DesEmpresa = Empresa("NOMBRE_COMPANIA")}
                Case "55" : LRF = New NC550010
                Case "56" : LRF = New NC560011 With {.Operacion = If(Arg(3) = "", "A", "E"), .CveEmpresa = Arg(3), .usuario = gUSUARIO.Login}
                Case "57" : LRF = New NC570011 With {.Operacion = If(Arg(3) = "", "A", "E"), .CveRegPat = Arg(3), .usuario = gUSUARIO.Login}
                Case "58" : LRF = New NC580011 With {.Operacion = If(Arg(4) = "", "A", "E"), .CveSucursal = Arg(4), .usuario = gUSUARIO.Login,
                                                     .CveEmpresa = EmpresaDelUsuario(Arg(3))("CLAVE_COMPANIA")}
                Case "59" : LRF = New NC410012 With {.Operacion = If(Arg(4) = "", "A", "E"), .CveSucursal = Arg(4), .usuario = gUSUARIO.Login,
                                                     .CveEmpresa = EmpresaDelUsuario(Arg(3))("CLAVE_COMPANIA")}
                    ' Las demás claves de CAPTURAS del menú (08, 13, 22, 25, 26, 31, 32, 34, 38 a 40, 42, 49, 53, 60 a 76, 78,
                    ' 83, 84, 87 a 91, FOTOS, P21) son de pantallas que no están en el repositorio.
            End Select
            If LRF IsNot Nothing Then LRF.ShowDialog()
        Catch ex As Exception
            MessageBox.Show("Main : " & ex.Message)
        Finally
            If LRF IsNot Nothing Then LRF.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' La empresa de clave Clave entre las del perfil del usuario (CLAVE_COMPANIA, NOMBRE_COMPANIA); sin clave, la primera.
    ''' </summary>
    Private Function EmpresaDelUsuario(ByVal Clave As String) As DataRow
        Dim Empresas As DataTable = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        Dim Filas() As DataRow = Empresas.Select(If(Clave = "", "", "CLAVE_COMPANIA = '" & Clave.Replace("'", "''") & "'"))
        If Filas.Length = 0 Then Throw New ArgumentException("Empresa no registrada: " & Clave)
        Return Filas(0)
    End Function

    ''' <summary>
    ''' Lee la configuración y prueba las bases del sistema y de usuarios; False si alguna no responde.
    ''' </summary>
    Private Function GetConfiguracionGeneral() As Boolean
        Try
            gCONFIG = New CLS_Config99("Lorvavex")
            gCONFIG.Read()
            If gCONFIG.Server = String.Empty Then
                gCONFIG = New CLS_Config99("Zalbeno")
                gCONFIG.Read()
            End If
            gCONFIG.CONN_STRING_SIST = gCONFIG.EstuderConnectionString
            gCONFIG.CONN_STRING_PASS = gCONFIG.PassConnectionString
            gCONFIG.CONN_STRING_BOOK = gCONFIG.SystemConnectionString
            [GLOBAL].CONFIG = gCONFIG
            [GLOBAL].CONFIG.CLAVE_SISTEMA = "ESTUDER"
            For Each Base In {({gCONFIG.SystemConnectionString, "del Sistema"}), ({gCONFIG.PassConnectionString, "de Usuarios"})}
                Try
                    Using Cone As New SqlConnection(Base(0))
                        Cone.Open()
                    End Using
                Catch ex As Exception
                    MessageBox.Show("No se encuentra disponible la Base de Datos " & Base(1) & ". Consulte con su administrador de sistemas", "Presione el boton para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End Try
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show("GetConfiguracionGeneral : " & ex.Message)
        End Try
    End Function

End Module
End Namespace
