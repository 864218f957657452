' MaskedTextBox: el campo con máscara de fecha que los diseñadores de NC100010 crean con New MaskedTextBox(Me.components).
' Es el de Windows Forms, que además se da de alta en el contenedor de componentes del formulario.
Namespace ESPIRIT.CAPTURAS

    Public Class MaskedTextBox
        Inherits System.Windows.Forms.MaskedTextBox

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Contenedor As System.ComponentModel.IContainer)
            MyBase.New()
            If Contenedor IsNot Nothing Then Contenedor.Add(Me)
        End Sub

    End Class

End Namespace
