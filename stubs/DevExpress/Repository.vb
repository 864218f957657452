' Stands in for DevExpress WinForms: DevExpress.XtraEditors.Repository (the Properties object of each editor and
' the in-grid editors). What the designers set is kept; what Windows Forms can show is handed to the owning control.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Repository

    Public Class MaskProperties
        Public Property EditMask As String = ""
    End Class

    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        ''' <summary>Control dueño (Nothing en los editores de rejilla).</summary>
        Protected Friend Dueno As Control

        Friend Sub AsignarDueno(c As Control)
            Dueno = c
            AddHandler c.Leave, Sub(s, e) RaiseEvent Leave(s, e)
        End Sub

        Public Event Leave As EventHandler

        Public Property Name As String = ""
        Public Property AutoHeight As Boolean = True
        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property AppearanceDisabled As New AppearanceObject
        Public ReadOnly Property AppearanceFocused As New AppearanceObject
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public Property NullText As String = ""
        Public Property BorderStyle As BorderStyles
        Public Property UseReadOnlyAppearance As Boolean = True

        Private _readOnly As Boolean
        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
                Dim t = TryCast(Dueno, TextBoxBase)
                If t IsNot Nothing Then t.ReadOnly = value
            End Set
        End Property

        ''' <summary>
        ''' Does nothing in this stub, unlike DevExpress, where BeginInit holds back the item's
        ''' change notifications until the matching EndInit applies them.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Public ReadOnly Property Mask As New MaskProperties

        Private _maxLength As Integer
        Public Property MaxLength As Integer
            Get
                Return _maxLength
            End Get
            Set(value As Integer)
                _maxLength = value
                Dim t = TryCast(Dueno, TextBox)
                ' A MaxLength of 0 or less never reaches the TextBox here, so it keeps any earlier
                ' limit, unlike DevExpress, where 0 means no limit.
                If t IsNot Nothing AndAlso value > 0 Then t.MaxLength = value
            End Set
        End Property

    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Public ReadOnly Property Buttons As New EditorButtonCollection

        Private _estilo As TextEditStyles
        Public Property TextEditStyle As TextEditStyles
            Get
                Return _estilo
            End Get
            Set(value As TextEditStyles)
                _estilo = value
                AplicarEstilo()
            End Set
        End Property

        Protected Overridable Sub AplicarEstilo()
            Dim t = TryCast(Dueno, TextBoxBase)
            If t IsNot Nothing AndAlso _estilo <> TextEditStyles.Standard Then t.ReadOnly = True
        End Sub

        Public Event ButtonClick As ButtonPressedEventHandler

        Friend Sub OnButtonClick(sender As Object, e As ButtonPressedEventArgs)
            RaiseEvent ButtonClick(sender, e)
        End Sub
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Private _sola As ComboBox

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Dim c = TryCast(Dueno, ComboBox)
                If c Is Nothing Then
                    If _sola Is Nothing Then _sola = New ComboBox
                    c = _sola
                End If
                Return c.Items
            End Get
        End Property

        Protected Overrides Sub AplicarEstilo()
            Dim c = TryCast(Dueno, ComboBox)
            If c IsNot Nothing Then
                c.DropDownStyle = If(TextEditStyle = TextEditStyles.Standard, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
            End If
        End Sub
    End Class

    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItemButtonEdit

        Private _dataSource As Object
        Private _display As String = ""
        Private _value As String = ""

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                Aplicar()
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _display
            End Get
            Set(value As String)
                _display = value
                Aplicar()
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return _value
            End Get
            Set(value As String)
                _value = value
                Aplicar()
            End Set
        End Property

        Private Sub Aplicar()
            Dim c = TryCast(Dueno, ComboBox)
            If c Is Nothing Then Return
            Try
                c.DataSource = Nothing
                c.DisplayMember = _display
                c.ValueMember = _value
                If _dataSource IsNot Nothing Then
                    c.DataSource = _dataSource
                    c.DisplayMember = _display
                    c.ValueMember = _value
                End If
            Catch ex As ArgumentException
                ' columnas que aún no existen en el origen: se aplican al asignar el origen
            End Try
        End Sub
    End Class

    Public Class RepositoryItemCheckEditImageOptions
        Public Property ImageChecked As Image
        Public Property ImageUnchecked As Image
        Public Property ImageGrayed As Image
        Public Property ImageIndexChecked As Integer = -1
        Public Property ImageIndexUnchecked As Integer = -1
        Public Property ImageIndexGrayed As Integer = -1
        Public Property Images As Object
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private _caption As String = ""
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                If Dueno IsNot Nothing Then Dueno.Text = value
            End Set
        End Property

        Public Property CheckStyle As CheckStyles
        Public ReadOnly Property ImageOptions As New RepositoryItemCheckEditImageOptions
    End Class

    Public Class RepositoryItemRadioGroup
        Inherits RepositoryItem

        Public ReadOnly Property Items As New RadioGroupItemCollection
        Public Property Columns As Integer
    End Class

    Public Class RepositoryItemCheckedComboBoxEdit
        Inherits RepositoryItemButtonEdit

        Public ReadOnly Property Items As New CheckedListBoxItemCollection
        Public Property SynchronizeEditValueWithCheckedItems As Boolean = True
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemButtonEdit

        Public ReadOnly Property CalendarTimeProperties As New RepositoryItemButtonEdit
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemButtonEdit

        Public Property IsFloatValue As Boolean = True

        Public Property MaxValue As Decimal
            Get
                Dim n = TryCast(Dueno, NumericUpDown)
                Return If(n Is Nothing, _max, n.Maximum)
            End Get
            Set(value As Decimal)
                _max = value
                Dim n = TryCast(Dueno, NumericUpDown)
                ' A MaxValue of 0 or less is not passed on, so the NumericUpDown keeps its own
                ' maximum (100 by default), unlike DevExpress, where MinValue and MaxValue both 0
                ' leave the value unbounded.
                If n IsNot Nothing AndAlso value > 0 Then n.Maximum = value
            End Set
        End Property
        Private _max As Decimal

        Public Property MinValue As Decimal
            Get
                Dim n = TryCast(Dueno, NumericUpDown)
                Return If(n Is Nothing, _min, n.Minimum)
            End Get
            Set(value As Decimal)
                _min = value
                Dim n = TryCast(Dueno, NumericUpDown)
                If n IsNot Nothing Then n.Minimum = value
            End Set
        End Property
        Private _min As Decimal
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Public Property SizeMode As PictureBoxSizeMode
    End Class

    Public Class RepositoryItemHyperLinkEdit
        Inherits RepositoryItemTextEdit

        Public Property Caption As String = ""
        Public Event Click As EventHandler

        Friend Sub OnClick(sender As Object, e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Public Property ShowTitle As Boolean
    End Class

    Public Class RepositoryItemCollection
        Inherits List(Of RepositoryItem)
    End Class

End Namespace
