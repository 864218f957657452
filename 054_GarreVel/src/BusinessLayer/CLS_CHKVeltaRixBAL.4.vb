' Provides three data-maintenance helpers for the business layer. The first truncates a
' caller-named SQL Server table after checking the name's characters. The second turns a
' spreadsheet embedded in the resources into a DataTable by writing it beside the working
' directory, reading it through CLS_Excel and deleting it again. The third runs two permission
' checks through CLS_PermissionBAL. The public methods log failures to the console and rethrow
' them as a plain Exception whose message names the method and its input. The methods share no
' state beyond CONFIG.SystemConnectionString and the process's current directory.
Imports GarreVel.BusinessLayer
Imports LORVAVEX.CFDCOMMON.BusinessLayer
Imports LORVAVEX.CFDCOMMON.Entities
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.CORE.BusinessLayer
Imports LORVAVEX.ESTUDERCORE.BusinessLayer
Imports LORVAVEX.ESTUDERCORE.BusinessLayer.c942_68quinquies_01_encBAL
Imports LORVAVEX.ESTUDERCORE.Entities
Imports LORVAVEX.LIBROS.BusinessLayer
Imports LORVAVEX.LIBROS.Entities
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Data
Imports LORVAVEX.PROCNASA.Entities
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports System.Environment
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Xml.Serialization
Imports CFDlibSerializer
Imports LORVAVEX.CFDlib.SAT.NOMINAS
Imports LORVAVEX.CFDlib.SAT.NOMINAS.c1_2
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Types
Imports LORVAVEX.CFDlib.V33
Imports LORVAVEX.eFacturas.V33


Namespace BusinessLayer
Partial Public Class CLS_CHKVeltaRixBAL
    Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

#Region "Tracer"

#End Region
#Region "Truncate Tables"

    ''' <summary>
    ''' Hacemos TRUNCATE de las tablas del motor contable (CFD)
    ''' </summary>
    ''' <param name="BookName"></param>
    ''' <remarks></remarks>
    Public Sub TruncateLista(ByVal BookName As String)
        Try
            Dim StrSQL As String

            StrSQL = BookName

            ' The pattern accepts only word characters, dots and square brackets, so
            ' "dbo.[Polizas]" passes while "Polizas; x" fails on the space and semicolon. An empty
            ' string also fails, because "+" needs at least one character.
            If StrSQL Is Nothing OrElse Not Regex.IsMatch(StrSQL, "^[\w\.\[\]]+$") Then
                Throw New ArgumentException("Nombre de tabla no valido")
            End If

            ' The Using blocks dispose the command and connection even when ExecuteNonQuery
            ' throws. Each call opens its own connection, so no transaction is shared with other
            ' work.
            Using MyConnection As New SqlClient.SqlConnection
                MyConnection.ConnectionString = CONFIG.SystemConnectionString
                MyConnection.Open()
                ' A table name cannot be sent as a SqlParameter, so the checked text is appended
                ' directly to the statement.
                Using Command As New SqlClient.SqlCommand("Truncate table " + StrSQL, MyConnection)
                    Command.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            ' The ArgumentException from the name check is also caught here. Callers therefore get
            ' a plain Exception, such as "TruncateLista a b : Nombre de tabla no valido", and must
            ' inspect the message rather than the exception type.
            Dim ErrorMessage As String = String.Format("TruncateLista {0} : {1}", BookName, ex.Message)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try

    End Sub

#End Region
#Region "GetDataTable"

    ''' <summary>
    ''' Returns the first sheet's table of a fixed catalogue shipped as a resource, keyed by names
    ''' such as "dbUMA". The resource is written to disk only so CLS_Excel can read it from a path.
    ''' </summary>
    Public Function GetDataFijo(ByVal Archivo As String) As DataTable
        ' Trim applies only to the file name, while the Select Case below matches the untrimmed
        ' Archivo. " dbUMA" would build the path "<current dir>\dbUMA.xlsx" but match no case. A
        ' Nothing argument fails here, before the Try, so it escapes without the console log or
        ' wrapping.
        Dim StrArchivo = Archivo.Trim + ".xlsx"
        Dim ArchivoFull As String = Path.Combine(CurrentDirectory, StrArchivo)
        Try
            ' A name with no matching case writes nothing. The read below then opens whatever file
            ' already sits at that path, or fails if there is none.
            Select Case Archivo
                Case "dbCAMPOS_MELRETIX"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbCAMPOS_MELRETIX_REG)
                Case "dbCAT_BANCOS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbCAT_BANCOS_REG)
                Case "dbCAT_BANCOS_SAT"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbCAT_BANCOS_SAT_REG)
                Case "dbCATRESPALDOS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbCATRESPALDOS_REG)
                Case "dbCODIGOSPOSTALES"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbCODIGOSPOSTALES_REG)
                Case "dbCON_CONFIG"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbCON_CONFIG_REG)
                Case "dbDEMCONFIG"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbDEMCONFIG_REG)
                Case "dbDEMRENGLON"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbDEMRENGLON_REG)
                Case "dbFESTIVOS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbFESTIVOS_REG)
                Case "dbINSTITUCIONES"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbINSTITUCIONES_REG)
                Case "dbMETODOPAGO"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbMETODOPAGO_REG)
                Case "dbMODOOPERACION"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbMODOOPERACION_REG)
                Case "dbORIGENRECURSOS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbORIGENRECURSOS_REG)
                Case "dbPERCDEDUSAT"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbPERCDEDUSAT_REG)
                ' The key keeps the caller's spelling "dbPOLIZA_Path" even though the resource is
                ' dbPOLIZA_PATH_REG. Callers must pass that exact text.
                Case "dbPOLIZA_Path"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbPOLIZA_PATH_REG)
                Case "dbRECIBOS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbRECIBOS_REG)
                Case "dbREFUNICA"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbREFUNICA_REG)
                Case "dbREGIMENCONTRATA"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbREGIMENCONTRATA_REG)
                Case "dbREGIMENFISCALSAT"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbREGIMENFISCALSAT_REG)
                Case "dbRESPALDOS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbRESPALDOS_REG)
                Case "dbSTPSOcupaciones"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbSTPSOcupaciones_REG)
                Case "dbSTPSProbatorios"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbSTPSPROBATORIOS_REG)
                Case "dbSTPSTematicas"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbSTPSTEMATICAS_REG)
                Case "dbTABLASISR"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbTABLASISR_REG)
                Case "dbTIPOSCONTRATOSSAT"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbTIPOSCONTRATOSSAT_REG)
                Case "dbTIPOSJORNADAS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbTIPOSJORNADAS_REG)
                Case "dbTITULOSRE"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbTITULOSRE_REG)
                Case "dbUMA"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbUMA_REG)
                Case "dtCRITERIOSISR"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dtCRITERIOSISR_REG)
                Case "dtENC_ESCOLARIDAD"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dtENC_ESCOLARIDAD_REG)
                Case "dtDET_ESCOLARIDAD"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dtDET_ESCOLARIDAD_REG)
                Case "dtENTIDADES"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dtENTIDADES_REG)
                Case "dtRAMAIMSS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dtRAMAIMSS_REG)
                Case "dtSECUELAS"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dtSECUELAS_REG)
                Case "dtTPoRIESGO"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dtTPORIESGO_REG)

                ' The list continues with numbered ENC and DET resources. Each follows the same
                ' pattern of name plus ".xlsx" mapped to the resource with the _REG suffix.
                Case "dbENC11"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC11_REG)
                Case "dbENC14"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC14_REG)
                Case "dbENC20"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC20_REG)
                Case "dbENC47"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC47_REG)
                Case "dbENC49"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC49_REG)
                Case "dbENC63"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC63_REG)
                Case "dbDET63"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbDET63_REG)
                Case "dbENC64"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC64_REG)
                Case "dbDET64"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbDET64_REG)
                Case "dbENC65"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC65_REG)
                Case "dbENC67"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC67_REG)
                Case "dbENC69"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC69_REG)
                Case "dbENC71"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC71_REG)
                Case "dbENC83"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC83_REG)
                Case "dbENC96"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC96_REG)
                Case "dbENC167"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC167_REG)
                Case "dbENC194"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC194_REG)
                Case "dbDET194"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbDET194_REG)
                Case "dbENC199"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC199_REG)
                Case "dbENC200"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbENC200_REG)
                Case "dbPERFILES"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbPERFILES_REG)
                Case "dbPERFILES_USUARIO"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbPERFILES_USUARIO_REG)
                Case "dbTIPOSPAGO"
                    CLS_FileAccess.WriteFile(ArchivoFull, My.Resources.dbTIPOSPAGO_REG)
            End Select

            ' The whole workbook is loaded into a DataSet, but only its first table is returned.
            Dim dt As DataSet = CLS_Excel.GetExcelDataXLSX(ArchivoFull)

            ' The file is deleted only after a successful read. If the write or the read throws,
            ' control jumps to the Catch and the file stays in the current directory.
            If File.Exists(ArchivoFull) Then File.Delete(ArchivoFull)
            ' A workbook that yields no tables makes Tables(0) throw. That error is wrapped by the
            ' Catch like any other.
            Return dt.Tables(0)
        Catch ex As Exception
            ' The message includes the full path, which shows which directory was used when the
            ' process's current directory differs from the executable's folder.
            Dim ErrorMessage As String = String.Format("GetDataFijo : {0} - Archivo : {1}", ex.Message, ArchivoFull)
            Console.WriteLine(ErrorMessage)
            Throw New Exception(ErrorMessage)
        End Try
    End Function

#End Region
#Region "Verify"
    ''' <summary>
    ''' Runs the Espirit check and then the Estuder check on one new CLS_PermissionBAL instance. If
    ''' the first call throws, the second is not reached. With no Try here, any exception goes
    ''' straight to the caller without the console logging the public methods do.
    ''' </summary>
    Private Sub VerifyEspiritPermissions()
        Dim clsPermisionBAl As New CLS_PermissionBAL
        clsPermisionBAl.VerifyEspiritPermissions()
        clsPermisionBAl.VerifyEstuderPermissions()

    End Sub

#End Region

End Class
End Namespace
