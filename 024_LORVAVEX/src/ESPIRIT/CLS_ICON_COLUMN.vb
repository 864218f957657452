' Defines a DataGrid column that draws a picture from an ImageList in each cell instead of text.
' The constructor stores the ImageList and a delegate, and Paint calls the delegate with the row
' number to pick the image index. Edit refuses editing only for a column mapped to "ICONO".
Imports System.Windows.Forms
Imports System.Drawing

Namespace ESPIRIT
Public Class CLS_ICON_COLUMN
    Inherits DataGridTextBoxColumn
    Private WithEvents _icons As ImageList
    Private _getIconIndex As delegateGetIconIndexForRow

    Public Sub New(ByVal Icons As ImageList, ByVal getIconIndex As delegateGetIconIndexForRow)
        _icons = Icons
        _getIconIndex = getIconIndex
    End Sub
    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds _
    As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, _
    ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, _
    ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Try
            ' The delegate maps a row number to an index in the ImageList; an index out of range
            ' throws and is caught below.
            Dim idx As Integer = _getIconIndex(rowNum)
            g.FillRectangle(backBrush, bounds)
            ' The image is stretched to the full cell bounds over the freshly filled background;
            ' any exception leaves the cell with whatever was painted so far.
            g.DrawImage(_icons.Images(idx), bounds)
        Catch ex As Exception
        End Try
    End Sub
    Protected Overrides Sub Edit(ByVal source As CurrencyManager, _
        ByVal rowNum As Integer, ByVal bounds As Rectangle, _
        ByVal readOnly1 As Boolean, ByVal instantText As String, _
        ByVal cellIsVisible As Boolean)
        ' String.Equals is an ordinal, case-sensitive compare, so only a MappingName of exactly
        ' "ICONO" blocks the text editor.
        If String.Equals(Me.MappingName, "ICONO") Then Return
        MyBase.Edit(source, rowNum, bounds, readOnly1, instantText, cellIsVisible)
    End Sub
End Class
End Namespace
