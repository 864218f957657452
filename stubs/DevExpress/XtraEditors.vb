' Stands in for DevExpress WinForms: DevExpress.XtraEditors (XtraForm, editors, buttons, labels, panels)
' as thin subclasses of the matching Windows Forms controls, with EditValue / EditValueChanged and Properties.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Enum LabelAutoSizeMode
        [Default] = 0
        None = 1
        Horizontal = 2
        Vertical = 3
    End Enum

    ''' <summary>Icono de la forma: Icon pasa al Icon de Windows Forms.</summary>
    Public Class FormIconOptions
        Private ReadOnly _forma As Form
        Private _icon As Icon

        Friend Sub New(forma As Form)
            _forma = forma
        End Sub

        Public Property Icon As Icon
            Get
                Return _icon
            End Get
            Set(value As Icon)
                _icon = value
                If value IsNot Nothing Then _forma.Icon = value
            End Set
        End Property
    End Class

    Public Class XtraForm
        Inherits Form

        Public Sub New()
            IconOptions = New FormIconOptions(Me)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property IconOptions As FormIconOptions
    End Class

    ''' <summary>
    ''' BeginInit and EndInit are empty in this stub, so property changes made between them raise
    ''' events at once rather than being held back until initialization ends.
    ''' </summary>
    Public Class TextEdit
        Inherits TextBox
        Implements ISupportInitialize

        Private ReadOnly _props As RepositoryItemTextEdit

        Public Sub New()
            _props = CrearPropiedades()
            _props.AsignarDueno(Me)
        End Sub

        Protected Overridable Function CrearPropiedades() As RepositoryItemTextEdit
            Return New RepositoryItemTextEdit
        End Function

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return _props
            End Get
        End Property

        Public Property EditValue As Object
            Get
                ' The getter always returns the Text string, unlike DevExpress, where EditValue
                ' keeps the object that was assigned. For example, setting 5 reads back as "5",
                ' not as the Int32 5.
                Return Text
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    Text = ""
                ElseIf Not String.IsNullOrEmpty(_props.DisplayFormat.FormatString) AndAlso Not TypeOf value Is String Then
                    Text = _props.DisplayFormat.GetDisplayText(value)
                Else
                    Text = Convert.ToString(value)
                End If
            End Set
        End Property

        Public Event EditValueChanged As EventHandler

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub

        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip
        Public Property ToolTip As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class ButtonEdit
        Inherits TextEdit

        Private ReadOnly _boton As New Button

        Public Sub New()
            MyBase.New()
            _boton.Text = "..."
            _boton.Dock = DockStyle.Right
            _boton.Width = 22
            _boton.Cursor = Cursors.Default
            _boton.TabStop = False
            Controls.Add(_boton)
            AddHandler _boton.Click, AddressOf BotonClick
        End Sub

        Protected Overrides Function CrearPropiedades() As RepositoryItemTextEdit
            Return New RepositoryItemButtonEdit
        End Function

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public Shadows ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemButtonEdit)
            End Get
        End Property

        Public Event ButtonClick As ButtonPressedEventHandler

        ''' <summary>
        ''' This stub has one "..." button, and every click reports Buttons(0) or a new
        ''' EditorButton. In DevExpress, each entry in Properties.Buttons is drawn as its own
        ''' button, and the one pressed is reported.
        ''' </summary>
        Private Sub BotonClick(sender As Object, e As EventArgs)
            If Not Enabled Then Return
            Dim b = If(Properties.Buttons.Count > 0, Properties.Buttons(0), New EditorButton)
            Dim args = New ButtonPressedEventArgs(b)
            RaiseEvent ButtonClick(Me, args)
            Properties.OnButtonClick(Me, args)
        End Sub
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox
        Implements ISupportInitialize

        Private ReadOnly _props As RepositoryItemComboBox

        Public Sub New()
            _props = New RepositoryItemComboBox
            _props.AsignarDueno(Me)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return _props
            End Get
        End Property

        Public Property EditValue As Object
            Get
                If SelectedItem IsNot Nothing Then Return SelectedItem
                Return Text
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    SelectedIndex = -1
                    If DropDownStyle <> ComboBoxStyle.DropDownList Then Text = ""
                ElseIf Items.Contains(value) Then
                    SelectedItem = value
                Else
                    Dim i = FindStringExact(Convert.ToString(value))
                    If i >= 0 Then
                        SelectedIndex = i
                    ElseIf DropDownStyle <> ComboBoxStyle.DropDownList Then
                        SelectedIndex = -1
                        Text = Convert.ToString(value)
                    End If
                End If
            End Set
        End Property

        Public Event EditValueChanged As EventHandler

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub

        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip
        Public Property ToolTip As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LookUpEdit
        Inherits ComboBox
        Implements ISupportInitialize

        Private ReadOnly _props As RepositoryItemLookUpEdit

        Public Sub New()
            ' su propia posición: elegir un valor no mueve la fila actual de otras vistas del mismo origen
            BindingContext = New BindingContext
            DropDownStyle = ComboBoxStyle.DropDownList
            _props = New RepositoryItemLookUpEdit
            _props.AsignarDueno(Me)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemLookUpEdit
            Get
                Return _props
            End Get
        End Property

        Public Property EditValue As Object
            Get
                If SelectedIndex < 0 Then Return Nothing
                If Not String.IsNullOrEmpty(ValueMember) Then Return SelectedValue
                Return SelectedItem
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    SelectedIndex = -1
                ElseIf Not String.IsNullOrEmpty(ValueMember) AndAlso DataSource IsNot Nothing Then
                    SelectedValue = value
                Else
                    SelectedItem = value
                End If
            End Set
        End Property

        Public Property ItemIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                If value < Items.Count Then SelectedIndex = value
            End Set
        End Property

        Public Event EditValueChanged As EventHandler

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub

        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip
        Public Property ToolTip As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class CheckedComboBoxEdit
        Inherits ComboBox
        Implements ISupportInitialize

        Private ReadOnly _props As RepositoryItemCheckedComboBoxEdit

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            _props = New RepositoryItemCheckedComboBoxEdit
            _props.AsignarDueno(Me)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemCheckedComboBoxEdit
            Get
                Return _props
            End Get
        End Property

        ''' <summary>Valores marcados separados por coma.</summary>
        Public Property EditValue As Object
            Get
                Dim marcados As New List(Of String)
                For Each i As CheckedListBoxItem In _props.Items
                    If i.CheckState = CheckState.Checked Then marcados.Add(Convert.ToString(i.Value))
                Next
                Return String.Join(", ", marcados)
            End Get
            Set(value As Object)
                Dim valores = Convert.ToString(value).Split(","c).Select(Function(s) s.Trim()).ToList()
                For Each i As CheckedListBoxItem In _props.Items
                    i.CheckState = If(valores.Contains(Convert.ToString(i.Value)), CheckState.Checked, CheckState.Unchecked)
                Next
            End Set
        End Property

        ''' <summary>
        ''' This stub has no EditValueChanged event, although DevExpress CheckedComboBoxEdit raises
        ''' one. Checking items in Properties.Items is also not reflected in the combo's own item
        ''' list or text here.
        ''' </summary>
        Public Property MenuManager As Object
        Public Property StyleController As Object

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class CheckEdit
        Inherits CheckBox
        Implements ISupportInitialize

        Private ReadOnly _props As RepositoryItemCheckEdit

        Public Sub New()
            _props = New RepositoryItemCheckEdit
            _props.AsignarDueno(Me)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return _props
            End Get
        End Property

        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso CBool(value)
            End Set
        End Property

        Public Event EditValueChanged As EventHandler

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            MyBase.OnCheckedChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub

        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip
        Public Property ToolTip As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RadioGroup
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly _props As RepositoryItemRadioGroup
        Private _indice As Integer = -1
        Private _valor As Object
        Private _armando As Boolean

        Public Sub New()
            _props = New RepositoryItemRadioGroup
            _props.AsignarDueno(Me)
            AddHandler _props.Items.Cambio, Sub(s, e) Armar()
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemRadioGroup
            Get
                Return _props
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _indice
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= _props.Items.Count Then value = -1
                If value = _indice Then Return
                _indice = value
                _valor = If(value >= 0, _props.Items(value).Value, Nothing)
                MarcarBotones()
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return _valor
            End Get
            Set(value As Object)
                For i = 0 To _props.Items.Count - 1
                    If Object.Equals(_props.Items(i).Value, value) Then
                        SelectedIndex = i
                        Return
                    End If
                Next
                _valor = value
                SelectedIndex = -1
            End Set
        End Property

        Public Event SelectedIndexChanged As EventHandler
        Public Event EditValueChanged As EventHandler

        Public Property AutoSizeInLayoutControl As Boolean
        Public Property MenuManager As Object
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip
        Public Property ToolTip As String

        Private Sub Armar()
            _armando = True
            Controls.Clear()
            Dim n = _props.Items.Count
            If _indice >= n Then _indice = -1
            If _indice < 0 AndAlso _valor Is Nothing Then
                For i = 0 To n - 1
                    If _props.Items(i).Value Is Nothing Then _indice = i : Exit For
                Next
            End If
            For i = 0 To n - 1
                Dim rb As New RadioButton With {.Text = _props.Items(i).Description, .Tag = i, .AutoSize = False}
                AddHandler rb.CheckedChanged, AddressOf BotonCambio
                Controls.Add(rb)
            Next
            Acomodar()
            MarcarBotones()
            _armando = False
        End Sub

        Private Sub Acomodar()
            Dim n = Controls.Count
            If n = 0 Then Return
            Dim cols = If(_props.Columns > 0, _props.Columns, n)
            Dim filas = CInt(Math.Ceiling(n / cols))
            Dim ancho = Math.Max(20, (ClientSize.Width - 4) \ cols)
            Dim alto = Math.Max(18, (ClientSize.Height - 2) \ Math.Max(1, filas))
            For i = 0 To n - 1
                Controls(i).SetBounds(2 + (i Mod cols) * ancho, 1 + (i \ cols) * alto, ancho, alto)
            Next
        End Sub

        Protected Overrides Sub OnResize(eventargs As EventArgs)
            MyBase.OnResize(eventargs)
            Acomodar()
        End Sub

        Private Sub MarcarBotones()
            Dim previo = _armando
            _armando = True
            For Each rb As RadioButton In Controls.OfType(Of RadioButton)()
                rb.Checked = (CInt(rb.Tag) = _indice)
            Next
            _armando = previo
        End Sub

        Private Sub BotonCambio(sender As Object, e As EventArgs)
            If _armando Then Return
            Dim rb = DirectCast(sender, RadioButton)
            If rb.Checked Then SelectedIndex = CInt(rb.Tag)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class CheckedListBoxControl
        Inherits CheckedListBox
        Implements ISupportInitialize

        Private ReadOnly _items As New CheckedListBoxItemCollection

        Public Sub New()
            BindingContext = New BindingContext
            _items.Dueno = Me
        End Sub

        Public Shadows ReadOnly Property Items As CheckedListBoxItemCollection
            Get
                Return _items
            End Get
        End Property

        Public ReadOnly Property ItemCount As Integer
            Get
                Return MyBase.Items.Count
            End Get
        End Property

        Public Sub CheckAll()
            For i = 0 To MyBase.Items.Count - 1
                SetItemChecked(i, True)
            Next
        End Sub

        Public Sub UnCheckAll()
            For i = 0 To MyBase.Items.Count - 1
                SetItemChecked(i, False)
            Next
        End Sub

        Public Function GetItemValue(index As Integer) As Object
            Dim o = MyBase.Items(index)
            Dim c = TryCast(o, CheckedListBoxItem)
            If c IsNot Nothing Then Return c.Value
            If Not String.IsNullOrEmpty(ValueMember) Then Return FilterItemOnProperty(o, ValueMember)
            Return o
        End Function

        Public Overloads Function GetItemText(index As Integer) As String
            Return MyBase.GetItemText(MyBase.Items(index))
        End Function

        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property CheckStyle As CheckStyles
        Public Property StyleController As Object
        Public Property ToolTip As String
        Public Property SuperTip As SuperToolTip

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SpinEdit
        Inherits NumericUpDown

        Private ReadOnly _props As RepositoryItemSpinEdit

        Public Sub New()
            Maximum = Decimal.MaxValue
            Minimum = Decimal.MinValue
            _props = New RepositoryItemSpinEdit
            _props.AsignarDueno(Me)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemSpinEdit
            Get
                Return _props
            End Get
        End Property

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(v As Object)
                If v Is Nothing OrElse IsDBNull(v) Then v = 0D
                Value = Math.Min(Maximum, Math.Max(Minimum, Convert.ToDecimal(v)))
            End Set
        End Property

        Public Event EditValueChanged As EventHandler

        Protected Overrides Sub OnValueChanged(e As EventArgs)
            MyBase.OnValueChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub

        Public Property MenuManager As Object
        Public Property StyleController As Object
    End Class

    Public Class DateEdit
        Inherits DateTimePicker
        Implements ISupportInitialize

        Private ReadOnly _props As RepositoryItemDateEdit
        Private _vacio As Boolean = True

        Public Sub New()
            Format = DateTimePickerFormat.Short
            _props = New RepositoryItemDateEdit
            _props.AsignarDueno(Me)
        End Sub

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Properties As RepositoryItemDateEdit
            Get
                Return _props
            End Get
        End Property

        Public Property EditValue As Object
            Get
                If _vacio Then Return Nothing
                Return Value
            End Get
            Set(v As Object)
                If v Is Nothing OrElse IsDBNull(v) Then
                    ' Clearing only sets the flag. The picker keeps showing the previous date,
                    ' while a DevExpress DateEdit with a null EditValue shows an empty box.
                    _vacio = True
                Else
                    Value = Convert.ToDateTime(v)
                    _vacio = False
                End If
            End Set
        End Property

        Public Property DateTime As Date
            Get
                Return Value
            End Get
            Set(v As Date)
                EditValue = v
            End Set
        End Property

        Public Event EditValueChanged As EventHandler

        Protected Overrides Sub OnValueChanged(eventargs As EventArgs)
            _vacio = False
            MyBase.OnValueChanged(eventargs)
            RaiseEvent EditValueChanged(Me, eventargs)
        End Sub

        Public Property MenuManager As Object
        Public Property StyleController As Object

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class PictureEdit
        Inherits PictureBox

        Private ReadOnly _props As New RepositoryItemPictureEdit

        Public Sub New()
            SizeMode = PictureBoxSizeMode.Zoom
            _props.AsignarDueno(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemPictureEdit
            Get
                Return _props
            End Get
        End Property

        Public Property EditValue As Object
            Get
                Return Image
            End Get
            Set(v As Object)
                ' Any value that is not an Image, such as a byte array read from a database,
                ' becomes Nothing here. DevExpress PictureEdit accepts image bytes as EditValue
                ' and displays them.
                Image = TryCast(v, Image)
            End Set
        End Property

        Public Property MenuManager As Object
    End Class

    Public Class LabelControl
        Inherits Label

        Public ReadOnly Property Appearance As New AppearanceObject
        ''' <summary>
        ''' This value is only stored and does not change how the label sizes itself, unlike
        ''' DevExpress, where AutoSizeMode drives the label's sizing.
        ''' </summary>
        Public Shadows Property AutoSizeMode As LabelAutoSizeMode
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip
        Public Property ToolTip As String
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property LookAndFeel As New LookAndFeel.UserLookAndFeel
        ''' <summary>
        ''' This shadowing property is only stored, so the panel's border drawing never changes. In
        ''' DevExpress, BorderStyle changes how the panel border is painted.
        ''' </summary>
        Public Shadows Property BorderStyle As BorderStyles

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property AppearanceCaption As New AppearanceObject
        Public ReadOnly Property LookAndFeel As New LookAndFeel.UserLookAndFeel
        ''' <summary>
        ''' CaptionLocation and BorderStyle are only stored in this stub. The Windows Forms GroupBox
        ''' always draws its caption at the top with its own border, while DevExpress moves the
        ''' caption and restyles the border.
        ''' </summary>
        Public Property CaptionLocation As Locations
        Public Property BorderStyle As BorderStyles

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class SimpleButtonImageOptions
        Public Property Image As Image
        Public Property ImageIndex As Integer = -1
        Public Property Location As Integer
    End Class

    Public Class SimpleButton
        Inherits Button

        Public ReadOnly Property Appearance As New AppearanceObject
        ''' <summary>
        ''' ImageOptions values are only stored and never reach the Button, so ImageOptions.Image is
        ''' not shown on the button, as it would be in DevExpress.
        ''' </summary>
        Public ReadOnly Property ImageOptions As New SimpleButtonImageOptions
        Public Property ButtonStyle As BorderStyles
        Public Property StyleController As Object
        Public Property SuperTip As SuperToolTip

        ''' <summary>Acepta un ImageCollection o un ImageList.</summary>
        Public Shadows Property ImageList As Object
            Get
                Return MyBase.ImageList
            End Get
            Set(value As Object)
                Dim ic = TryCast(value, ImageCollection)
                MyBase.ImageList = If(ic IsNot Nothing, ic.ImageList, TryCast(value, ImageList))
            End Set
        End Property
    End Class

End Namespace
