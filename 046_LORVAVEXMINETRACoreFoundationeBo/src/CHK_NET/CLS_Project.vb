Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.CHK_NET.BusinessLayer

    ''' <summary>
    ''' Proyectos (instalaciones) que conoce el verificador: la lista serializada en Projects.xml en
    ''' la carpeta de los programas, y la configuración de conexión de cada uno.
    ''' </summary>
    Public Class CLS_Project

        Public Const PROJECTS_FILE As String = "Projects.xml"

        ''' <summary>Los proyectos de Projects.xml; lista vacía si el archivo no existe.</summary>
        Public Function DeserializeProjects() As List(Of CLS_ProjectInfo)
            Dim Ruta As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PROJECTS_FILE)
            If Not IO.File.Exists(Ruta) Then Return New List(Of CLS_ProjectInfo)
            Using Lector As New IO.StreamReader(Ruta)
                Return CType(New XmlSerializer(GetType(List(Of CLS_ProjectInfo))).Deserialize(Lector), List(Of CLS_ProjectInfo))
            End Using
        End Function

        ''' <summary>La configuración de conexión del proyecto (su TABGRL01.xml).</summary>
        Public Function GetConnectionStringsObject(ByVal Project As CLS_ProjectInfo) As CLS_Config99
            Dim Carpeta As String = If(String.IsNullOrEmpty(Project.Directory), AppDomain.CurrentDomain.BaseDirectory, Project.Directory)
            Return New CLS_Config99(Project.ConfigurationName, Carpeta).Read()
        End Function

    End Class

End Namespace
