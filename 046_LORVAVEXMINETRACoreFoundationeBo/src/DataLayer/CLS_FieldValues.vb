Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

    ''' <summary>
    ''' Un campo (columna) con su valor, tal como lo reciben InsertinBook y UpdateinBook.
    ''' </summary>
    Public Class CLS_FieldValues

        Public Property FieldName As String
        Public Property Value As Object
        Public Property FieldType As ModEnums.FieldType = ModEnums.FieldType.Text

        Public Sub New()
        End Sub

        Public Sub New(ByVal FieldName As String, ByVal Value As Object)
            Me.FieldName = FieldName
            Me.Value = Value
            ' Sin tipo explícito se toma del valor: así una fecha o un número se guardan como tales.
            If TypeOf Value Is Date Then
                Me.FieldType = ModEnums.FieldType.Date
            ElseIf TypeOf Value Is Boolean Then
                Me.FieldType = ModEnums.FieldType.Boolean
            ElseIf Value IsNot Nothing AndAlso Not TypeOf Value Is String AndAlso IsNumeric(Value) Then
                Me.FieldType = ModEnums.FieldType.Numeric
            End If
        End Sub

        Public Sub New(ByVal FieldName As String, ByVal Value As Object, ByVal FieldType As ModEnums.FieldType)
            Me.FieldName = FieldName
            Me.Value = Value
            Me.FieldType = FieldType
        End Sub

    End Class

End Namespace
