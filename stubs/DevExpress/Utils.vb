' Stands in for DevExpress WinForms: DevExpress.Utils, DevExpress.Data and DevExpress.LookAndFeel
' (enumerations, appearance and format bags, tool tips, image collections) as the suite's forms set them.
Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum FormatType
        None = 0
        Numeric = 1
        DateTime = 2
        Custom = 3
    End Enum

    Public Enum HorzAlignment
        [Default] = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    Public Enum Locations
        [Default] = 0
        Left = 1
        Top = 2
        Right = 3
        Bottom = 4
    End Enum

    ''' <summary>Formato de presentación (FormatString / FormatType).</summary>
    Public Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType = FormatType.None

        Friend Function GetDisplayText(valor As Object) As String
            If valor Is Nothing OrElse IsDBNull(valor) Then Return ""
            If String.IsNullOrEmpty(FormatString) Then Return Convert.ToString(valor)
            Try
                If FormatString.Contains("{") Then Return String.Format(FormatString, valor)
                If TypeOf valor Is IFormattable Then Return DirectCast(valor, IFormattable).ToString(FormatString, Nothing)
            Catch ex As Exception
            End Try
            Return Convert.ToString(valor)
        End Function
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseBackColor As Boolean
        Public Property UseBorderColor As Boolean
        Public Property UseTextOptions As Boolean
        Public Property UseImage As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    ''' <summary>Bolsa de apariencia que los diseñadores llenan; sólo Font/ForeColor/BackColor se aplican.</summary>
    Public Class AppearanceObject
        Public Property Font As Font
        Public Property ForeColor As Color
        Public Property BackColor As Color
        Public Property BackColor2 As Color
        Public Property BorderColor As Color
        Public Property Image As Image
        Public ReadOnly Property Options As New AppearanceOptions
        Public ReadOnly Property TextOptions As New TextOptions
    End Class

    Public MustInherit Class BaseToolTipItem
    End Class

    Public Class ToolTipItem
        Inherits BaseToolTipItem
        Public Property Text As String = ""
        Public Property LeftIndent As Integer
    End Class

    Public Class ToolTipTitleItem
        Inherits ToolTipItem
    End Class

    Public Class ToolTipSeparatorItem
        Inherits BaseToolTipItem
    End Class

    Public Class ToolTipItemCollection
        Inherits List(Of BaseToolTipItem)
    End Class

    Public Class SuperToolTip
        Public ReadOnly Property Items As New ToolTipItemCollection
        Public Property AllowHtmlText As DefaultBoolean = DefaultBoolean.Default

        ''' <summary>Texto plano de los elementos, para el ToolTip de Windows Forms.</summary>
        Public Overrides Function ToString() As String
            Return String.Join(Environment.NewLine, Items.OfType(Of ToolTipItem)().Select(Function(i) i.Text))
        End Function
    End Class

    ''' <summary>Flujo serializado de imágenes (sólo lo que leen los diseñadores).</summary>
    <Serializable()>
    Public Class ImageCollectionStreamer
    End Class

    ''' <summary>Imágenes de un ImageCollection. Sin flujo de imágenes, SetKeyName llena con imágenes en blanco.</summary>
    Public Class ImageCollectionImages
        Private ReadOnly _lista As ImageList

        Friend Sub New(lista As ImageList)
            _lista = lista
        End Sub

        Public Sub SetKeyName(index As Integer, name As String)
            While _lista.Images.Count <= index
                _lista.Images.Add(New Bitmap(_lista.ImageSize.Width, _lista.ImageSize.Height))
            End While
            _lista.Images.SetKeyName(index, name)
        End Sub

        Public Sub Add(image As Image)
            _lista.Images.Add(image)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _lista.Images.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Image
            Get
                Return _lista.Images(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As Image
            Get
                Return _lista.Images(key)
            End Get
        End Property
    End Class

    Public Class ImageCollection
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _lista As New ImageList

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        Public Property ImageSize As Size
            Get
                Return _lista.ImageSize
            End Get
            Set(value As Size)
                _lista.ImageSize = value
            End Set
        End Property

        Public Property ImageStream As ImageCollectionStreamer

        Public ReadOnly Property Images As ImageCollectionImages
            Get
                Return New ImageCollectionImages(_lista)
            End Get
        End Property

        Public ReadOnly Property ImageList As ImageList
            Get
                Return _lista
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class DXMouseEventArgs
        Inherits MouseEventArgs

        Public Sub New(button As MouseButtons, clicks As Integer, x As Integer, y As Integer, delta As Integer)
            MyBase.New(button, clicks, x, y, delta)
        End Sub

        Public Property Handled As Boolean

        Friend Shared Function GetMouseArgs(e As EventArgs) As DXMouseEventArgs
            Dim dx = TryCast(e, DXMouseEventArgs)
            If dx IsNot Nothing Then Return dx
            Dim m = TryCast(e, MouseEventArgs)
            If m IsNot Nothing Then Return New DXMouseEventArgs(m.Button, m.Clicks, m.X, m.Y, m.Delta)
            Dim p = Control.MousePosition
            Return New DXMouseEventArgs(Control.MouseButtons, 1, p.X, p.Y, 0)
        End Function
    End Class

End Namespace

Namespace DevExpress.Utils.Svg
    Public Class SvgImage
    End Class
End Namespace

Namespace DevExpress.Data
    Public Enum SummaryItemType
        Sum = 0
        Min = 1
        Max = 2
        Count = 3
        Average = 4
        Custom = 5
        None = 6
    End Enum

    Public Enum ColumnSortOrder
        None = 0
        Ascending = 1
        Descending = 2
    End Enum
End Namespace

Namespace DevExpress.LookAndFeel
    Public Enum LookAndFeelStyle
        Flat = 0
        UltraFlat = 1
        Style3D = 2
        Office2003 = 3
        Skin = 4
    End Enum

    Public Class UserLookAndFeel
        Public Property SkinName As String = ""
        Public Property Style As LookAndFeelStyle = LookAndFeelStyle.Skin
        Public Property UseDefaultLookAndFeel As Boolean = True
    End Class

    ''' <summary>Apariencia por omisión de la aplicación (sólo se guarda).</summary>
    Public Class DefaultLookAndFeel
        Inherits Component

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container?.Add(Me)
        End Sub

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel
    End Class
End Namespace
