' Stands in for DevExpress WinForms: DevExpress.XtraLayout. LayoutControl is a Panel holding the controls at the places
' the designer gives them and drawing each item's caption beside its control; layout items hide or show their controls.
Imports DevExpress.Utils
Imports DevExpress.XtraLayout.Utils

Namespace DevExpress.XtraLayout.Utils
    Public Enum LayoutVisibility
        Always = 0
        Never = 1
        OnlyInCustomization = 2
        OnlyInRuntime = 3
    End Enum
End Namespace

Namespace DevExpress.XtraLayout

    Public Enum SizeConstraintsType
        [Default] = 0
        SupportHorzAlignment = 1
        Custom = 2
    End Enum

    Public Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Private _visibility As LayoutVisibility = LayoutVisibility.Always

        Public Property Name As String = ""
        Public Property Text As String = ""
        Public Property TextVisible As Boolean = True
        Public Property TextSize As Size
        Public Property CustomizationFormText As String = ""
        Public Property Location As Point
        Public Property Size As Size
        Public Property MinSize As Size
        Public Property SizeConstraintsType As SizeConstraintsType
        Public Property AllowHotTrack As Boolean = True
        Public Property Padding As Padding
        Public ReadOnly Property AppearanceItemCaption As New AppearanceObject

        Public Property Visibility As LayoutVisibility
            Get
                Return _visibility
            End Get
            Set(value As LayoutVisibility)
                _visibility = value
                AplicarVisibilidad()
            End Set
        End Property

        Protected Overridable Sub AplicarVisibilidad()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Private _control As Control

        Public Property ControlAlignment As ContentAlignment

        Public Property Control As Control
            Get
                Return _control
            End Get
            Set(value As Control)
                _control = value
                AplicarVisibilidad()
            End Set
        End Property

        Protected Overrides Sub AplicarVisibilidad()
            If _control IsNot Nothing Then
                ' Only Never hides the control here; DevExpress also hides OnlyInCustomization
                ' items at run time, so such controls stay visible in this stub.
                _control.Visible = (Visibility <> LayoutVisibility.Never)
                _control.Parent?.Invalidate()
            End If
        End Sub
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem
    End Class

    Public Class SimpleSeparator
        Inherits BaseLayoutItem
    End Class

    Public Class BaseLayoutItemCollection
        Inherits List(Of BaseLayoutItem)
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New BaseLayoutItemCollection
        Public Property GroupBordersVisible As Boolean = True
        Public Property EnableIndentsWithoutBorders As DefaultBoolean = DefaultBoolean.Default

        Protected Overrides Sub AplicarVisibilidad()
            For Each i In Items
                i.Visibility = Visibility
            Next
        End Sub

        ''' <summary>Los elementos con control de este grupo y sus subgrupos.</summary>
        Friend Iterator Function ElementosConControl() As IEnumerable(Of LayoutControlItem)
            For Each i In Items
                Dim lci = TryCast(i, LayoutControlItem)
                If lci IsNot Nothing Then Yield lci
                Dim g = TryCast(i, LayoutControlGroup)
                If g IsNot Nothing Then
                    For Each x In g.ElementosConControl()
                        Yield x
                    Next
                End If
            Next
        End Function
    End Class

    Public Class OptionsCustomizationForm
        Public Property DesignTimeCustomizationFormPositionAndSize As Rectangle
    End Class

    Public Class LayoutOptionsView
        Public Property UseDefaultDragAndDropRendering As Boolean = True
    End Class

    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub New()
            DoubleBuffered = True
        End Sub

        Public Property Root As LayoutControlGroup
        Public ReadOnly Property HiddenItems As New BaseLayoutItemCollection
        Public ReadOnly Property OptionsCustomizationForm As New OptionsCustomizationForm
        Public ReadOnly Property OptionsView As New LayoutOptionsView

        ''' <summary>Dibuja el texto de cada elemento a la izquierda de su control.</summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Root Is Nothing Then Return
            For Each i In Root.ElementosConControl()
                Dim c = i.Control
                If c Is Nothing OrElse Not c.Visible OrElse c.Parent IsNot Me OrElse Not i.TextVisible OrElse String.IsNullOrEmpty(i.Text) Then Continue For
                Dim f = If(i.AppearanceItemCaption.Font, Font)
                Dim color = If(i.AppearanceItemCaption.ForeColor.IsEmpty, ForeColor, i.AppearanceItemCaption.ForeColor)
                Dim ancho = TextRenderer.MeasureText(i.Text, f).Width
                ' Controls keep the positions the designer set, and only a caption to their left
                ' is drawn; DevExpress arranges the controls itself and places captions by its own
                ' text settings, so item Location, Size, TextSize and Padding have no effect here.
                Dim x = Math.Max(0, c.Left - ancho - 4)
                TextRenderer.DrawText(e.Graphics, i.Text, f, New Point(x, c.Top + 3), color)
            Next
        End Sub

        ''' <summary>
        ''' Empty here; DevExpress LayoutControl holds back layout updates between BeginInit and
        ''' EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
