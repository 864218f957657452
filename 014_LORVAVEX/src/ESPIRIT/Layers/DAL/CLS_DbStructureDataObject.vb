Imports LORVAVEX.PROCNASA.DataLayer
Imports System.Data.SqlClient

Namespace ESPIRIT.Layers.DAL
    ''' <summary>
    ''' Clase que define la estructura de bases de datos de catálogos de la aplicación.
    ''' </summary>
    Public Class CLS_DbStructureDataObject

        Sub New()

        End Sub

        Public Function CrateTable() As Integer

        End Function

    End Class
End Namespace
