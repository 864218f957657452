' Holds one record of an integer terminal number, a date, a time kept as text and a credential
' string. The properties only store and return values. Callers must set Fecha and Hora together,
' because their defaults do not describe the same moment.
Namespace Entities

    Public Class TransaccionEntityObject

#Region "Declarations"
        Private _terminal As Integer = 0
        ''' <summary>
        ''' Fecha defaults to the full date and time of construction, while _hora defaults to
        ''' midnight text. An unset object's Fecha and Hora therefore disagree.
        ''' </summary>
        Private _fecha As DateTime = DateTime.Now
        Private _hora As String = "00:00:00"
        Private _credencial As String = String.Empty
#End Region

#Region "Properties"

        Public Property Terminal() As Integer
            Get
                Return _terminal
            End Get
            Set(ByVal value As Integer)
                _terminal = value
            End Set
        End Property

        Public Property Fecha() As DateTime
            Get
                Return _fecha
            End Get
            Set(ByVal value As DateTime)
                _fecha = value
            End Set
        End Property

        Public Property Hora() As String
            Get
                Return _hora
            End Get
            Set(ByVal value As String)
                _hora = value
            End Set
        End Property

        Public Property Credencial() As String
            Get
                Return _credencial
            End Get
            Set(ByVal value As String)
                _credencial = value
            End Set
        End Property

#End Region
    End Class

End Namespace
