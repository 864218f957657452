' Part of a Windows Forms form: the constructor builds the controls through InitializeComponent,
' and Dispose releases the component container before the base form's own cleanup.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CAPACITACION

Namespace ESPIRIT.CAPACITACION
Partial Public Class NC120010
    Inherits System.Windows.Forms.Form

    Dim lcontinua As Boolean = True
    Dim lcontinua2 As Boolean = False
    Dim lcargado As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component container is released only on explicit disposal, and only when one was
        ' created.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
