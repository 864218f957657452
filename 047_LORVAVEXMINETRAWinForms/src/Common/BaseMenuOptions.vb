Namespace Common

    ''' <summary>
    ''' Base de las opciones de menú de cada programa (CLS_MenuOption): la clave de la opción
    ''' (p.ej. "AAB"), los argumentos que siguen en la línea de comandos y la forma que la llama.
    ''' Cada programa dice en PerformOption qué hace cada clave.
    ''' </summary>
    Public MustInherit Class BaseMenuOptions

        ''' <summary>Argumentos extra de la opción; Nothing mientras nadie agregue uno.</summary>
        Protected m_ParameterList As List(Of String)

        Public Sub New(ByVal OptionKeys As String)
            Me.OptionKeys = OptionKeys
        End Sub

        Public Property OptionKeys As String

        ''' <summary>Forma desde la que se corre la opción (Nothing desde la línea de comandos).</summary>
        Public Property ParentForm As Form

        ''' <summary>Argumentos extra; se crea la lista al pedirla.</summary>
        Public ReadOnly Property ParameterList As List(Of String)
            Get
                If m_ParameterList Is Nothing Then m_ParameterList = New List(Of String)
                Return m_ParameterList
            End Get
        End Property

        Public MustOverride Sub PerformOption()

    End Class

End Namespace
