Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
''' <summary>
''' Los recibos de nómina que viven en la base de otro proyecto (origen AUDITANET, GUARDATA o RECIBONET de la
''' configuración NorberiaConfig) y el acceso a esos proyectos: VerifySelectProject da la conexión de un proyecto de
''' Projects.xml (CHK_NET), Satelites lista lo instalado en él, e InitGetReceipt trae los recibos del periodo con
''' CLS_gMaestra_DAL.GetReceipt y los pasa a CLS_ImportNomiva_BAL.GetRecibos como ImportXMl pasa los archivos XML.
''' </summary>
Public Class CLS_gMaestra_BAL

    Private m_EntityObjectDAL As New CLS_gMaestra_DAL

    ''' <summary>Recibe los avisos de avance de InitGetReceipt (los de GetRecibos).</summary>
    Public Property CallBack As CLS_BackgroundCallBack

    ''' <summary>
    ''' La cadena de conexión del sistema del proyecto IdProyecto de Projects.xml; error si el proyecto no está
    ''' registrado.
    ''' </summary>
    Public Function VerifySelectProject(ByVal IdProyecto As Integer) As String
        Try
            Dim Proyectos As New CLS_Project
            For Each Proyecto As CLS_ProjectInfo In Proyectos.DeserializeProjects()
                If Proyecto.Id = IdProyecto Then
                    Return Proyectos.GetConnectionStringsObject(Proyecto).SystemConnectionString
                End If
            Next
            Throw New Exception(String.Format("El proyecto {0} no está registrado.", IdProyecto))
        Catch ex As Exception
            Throw New Exception(String.Format("VerifySelectProject:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>Los satélites (columna SATELITE) instalados en el proyecto IdProyecto.</summary>
    Public Function Satelites(ByVal IdProyecto As Integer) As DataTable
        Try
            Return CType(m_EntityObjectDAL.Satelites(VerifySelectProject(IdProyecto)), DataTable)
        Catch ex As Exception
            Throw New Exception(String.Format("Satelites:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Trae de la base del proyecto configurado los recibos timbrados del año y los meses dados (Meses: "3" o
    ''' "1,2,3") según el origen configurado, y los importa a los libros de paso con GetRecibos. Process pasa tal
    ''' cual a GetReceipt.
    ''' </summary>
    Public Sub InitGetReceipt(ByVal Anio As Integer, ByVal Meses As String, ByVal Process As Boolean)
        Try
            Dim Config As CLS_NorberiaConfig_INFO = New CLS_NorberiaConfig_BAL().GetConfig()
            Dim Conexion As String = VerifySelectProject(Config.IdProject)
            Dim Recibos As DataTable = m_EntityObjectDAL.GetReceipt(Anio, Meses, Config.Origin, Conexion, Process)
            Dim Importacion As New CLS_ImportNomiva_BAL
            Importacion.CallBack = CallBack
            Importacion.GetRecibos(Recibos)
        Catch ex As Exception
            Throw New Exception(String.Format("InitGetReceipt:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' InitGetReceipt de la pantalla de carga (xINC120010) con sus filtros: sólo los recibos pagados el día Dia del mes
    ''' ("0", "Todos" o vacío = todos) y de la versión de CFDI VersionCFDI ("Todos", vacío o Nothing = todas), leídos del
    ''' XML de cada recibo (FechaPago del complemento de nómina, Version del comprobante). RowsPerPage es el tamaño de la
    ''' página de la pantalla; GetRecibos escribe por su cuenta en lotes.
    ''' </summary>
    Public Sub InitGetReceipt(ByVal Anio As Integer, ByVal Meses As String, ByVal Dia As String, ByVal VersionCFDI As String, ByVal RowsPerPage As Integer)
        Try
            Dim Config As CLS_NorberiaConfig_INFO = New CLS_NorberiaConfig_BAL().GetConfig()
            Dim Conexion As String = VerifySelectProject(Config.IdProject)
            Dim Recibos As DataTable = m_EntityObjectDAL.GetReceipt(Anio, Meses, Config.Origin, Conexion, False)
            Dim ConDia As Boolean = Not String.IsNullOrWhiteSpace(Dia) AndAlso Not Dia.Trim.Equals("0") AndAlso Not Dia.Trim.Equals("Todos", StringComparison.OrdinalIgnoreCase)
            Dim ConVersion As Boolean = Not String.IsNullOrWhiteSpace(VersionCFDI) AndAlso Not VersionCFDI.Trim.Equals("Todos", StringComparison.OrdinalIgnoreCase)
            If (ConDia OrElse ConVersion) AndAlso Recibos.Columns.Contains("XML") Then
                Dim NumDia As Integer = If(ConDia, CInt(Dia.Trim), 0)
                For i As Integer = Recibos.Rows.Count - 1 To 0 Step -1
                    Dim Xml As String = If(IsDBNull(Recibos.Rows(i)("XML")), "", CStr(Recibos.Rows(i)("XML")))
                    Dim Quitar As Boolean = False
                    If ConVersion AndAlso Not Xml.Contains(String.Format("Version=""{0}""", VersionCFDI.Trim)) Then Quitar = True
                    If ConDia AndAlso Not Quitar Then
                        Dim Pago As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Xml, ":Nomina[^>]*\sFechaPago=""(\d{4})-(\d{2})-(\d{2})""")
                        Quitar = Not Pago.Success OrElse CInt(Pago.Groups(3).Value) <> NumDia
                    End If
                    If Quitar Then Recibos.Rows.RemoveAt(i)
                Next
            End If
            Dim Importacion As New CLS_ImportNomiva_BAL
            Importacion.CallBack = CallBack
            Importacion.GetRecibos(Recibos)
        Catch ex As Exception
            CallBack?.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("InitGetReceipt:{0}", ex.Message)})
        End Try
    End Sub

    ''' <summary>InitGetReceipt de la pantalla anterior de carga (xINC120010back): el periodo completo.</summary>
    Public Sub InitGetReceiptBACK(ByVal Anio As Integer, ByVal Meses As String, ByVal Process As Boolean)
        InitGetReceipt(Anio, Meses, Process)
    End Sub

    ''' <summary>InitGetReceipt del monitor de importación (xINC300011): el periodo completo de la bitácora.</summary>
    Public Sub InitGetReceipt2(ByVal Anio As Integer, ByVal Meses As String, ByVal Process As Boolean)
        InitGetReceipt(Anio, Meses, Process)
    End Sub

End Class
End Namespace
