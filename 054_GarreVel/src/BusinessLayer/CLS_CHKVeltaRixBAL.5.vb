' Sets up the book structure: it gives named sections numeric IDs, restores the header table name
' of one section, places a background image, and updates tables and fields through a data-layer
' class. Each step creates its own data-access or configuration object, so the steps share no
' state. Each step catches its failures, writes a message that starts with the step's name to the
' console, and rethrows it as a new exception. The caller can tell from the message text which
' step failed. InstallBackgroundImage returns True when it succeeds and throws otherwise, so it
' never returns False.
Imports System.IO
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation
Imports GarreVel.DataLayer

Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
    Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

#Region "Especificas"

    ''' <summary>
    ''' Each call passes a section name and the numeric ID that section should carry. The calls run
    ''' in order, so an exception on one pair skips every pair after it, while the calls before it
    ''' have already been made.
    ''' </summary>
    Private Sub ChangeBookId()
        Try
            'revertir IDs de secciones al original
            Dim Dao As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA()
            Dao.ChangeBookId("Meses", 47)
            Dao.ChangeBookId("centro de costos", 1)
            Dao.ChangeBookId("departamentos", 2)
            Dao.ChangeBookId("tipos de integracion", 4)
            Dao.ChangeBookId("puestos", 5)
            Dao.ChangeBookId("sucursal", 7)
            Dao.ChangeBookId("tipos de bajas", 10)
            Dao.ChangeBookId("historial de minimos", 11)
            Dao.ChangeBookId("cuotas imss", 14)
            Dao.ChangeBookId("Escolaridad", 20)
            Dao.ChangeBookId("Tipo de Documento", 23)
            Dao.ChangeBookId("parametros", 45)
            Dao.ChangeBookId("tipo de nomina", 46)
            Dao.ChangeBookId("Conceptos", 49)
            Dao.ChangeBookId("Tablas Art. 113 y 115", 63)
            Dao.ChangeBookId("Tabla Art. 114", 64)
            Dao.ChangeBookId("Conceptos Excentos", 65)
            Dao.ChangeBookId("Imss e Infonavit", 70)
            Dao.ChangeBookId("Tipo de Pago", 71)
            Dao.ChangeBookId("Datos de Nomina", 73)
            Dao.ChangeBookId("Datos de Rec Humanos", 76)
            Dao.ChangeBookId("ABC de Trabajadores", 77)
            Dao.ChangeBookId("Datos Extras", 78)
            Dao.ChangeBookId("Tipo de Movimiento", 83)
            Dao.ChangeBookId("Clasificacion Baja", 84)
            Dao.ChangeBookId("Mov Afiliatorios", 89)
            Dao.ChangeBookId("Tipo de Incapacidad", 96)
            Dao.ChangeBookId("Ausentismo Trabajador", 97)
            Dao.ChangeBookId("Datos de Empresas", 102)
            Dao.ChangeBookId("Causas de Cambio de Puesto", 105)
            Dao.ChangeBookId("Hist Trab Sucursales", 121)
            Dao.ChangeBookId("Hist Trab Puestos", 122)
            Dao.ChangeBookId("Hist Trab Depto", 123)
            Dao.ChangeBookId("registros patronales", 128)
            Dao.ChangeBookId("Tipo de Ausentismo", 129)
            Dao.ChangeBookId("Entidad Federativa", 194)
            Dao.ChangeBookId("Horas Extra", 196)
            Dao.ChangeBookId("Tipos de Finiquitos", 199)
            Dao.ChangeBookId("Causas de separación", 200)
        Catch ex As Exception
            ' The new exception keeps only this prefixed message text, which the console also
            ' receives.
            Dim Msg As String = String.Format("ChangeBookId: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Sub

    Private Sub ChangeBookHeaderTableName()
        'no hubo cambio de nombres pero se hace esto por que el restore no contempla el HeaderTAbleName      
        Try
            Dim Dao As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA()
            ' Only the "Meses" section gets its header table name restored here, and it uses the
            ' same ID, 47, that ChangeBookId gives it.
            Dao.RestoreBookHeaderTableName("Meses", 47)
        Catch ex As Exception
            Dim Msg As String = String.Format("ChangeBookHeaderTableName: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Sub

    Private Function InstallBackgroundImage() As Boolean
        Dim _BackgroundImage = "Fondo_NorberiaJPG.jpg"
        ' The image path is built from the process's current working directory, so its location
        ' changes with where the process was started.
        Dim ImgWallpaper = Path.Combine(Environment.CurrentDirectory, _BackgroundImage)
        Dim Image As Byte()
        Try
            ' The embedded resource is converted to JPEG bytes and written only when no file
            ' exists at that path. An existing file with that name is used as it is.
            If Not File.Exists(ImgWallpaper) Then
                Image = LORVAVEX.PROCNASA.BusinessLayer.CLS_Image.ConvertImageToByteArray(My.Resources.NORBERIA, Drawing.Imaging.ImageFormat.Jpeg)
                CLS_FileAccess.WriteFile(ImgWallpaper, Image)
            End If
            Dim Bal = New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_ClientConfiguration()
            ' Installation receives the same path whether the file was just written or was already
            ' there.
            Bal.InstallBackgroundImage(ImgWallpaper)
            Return True
        Catch ex As Exception
            ' The message includes the full image path, which shows where the file was expected.
            Throw New Exception(String.Format("InstallBackgroundImage : Error al intentar instalar [{0}]: {1}", ImgWallpaper, ex.Message))
        End Try
    End Function
    Public Sub ActualizaTablasCamposEspirit()
        Try
            ' The update is delegated entirely to the data layer. The error prefix below names
            ' CLS_CHKEspiritBAL rather than this class.
            Dim lc_CHKEspiritDAL As New CLS_CHKEspiritDAL
            lc_CHKEspiritDAL.ActualizaTablasCamposEspirit()
        Catch ex As Exception
            Dim Msg As String = String.Format("CLS_CHKEspiritBAL.ActualizaTablasCamposEspirit: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Sub

#End Region
End Class
End Namespace
