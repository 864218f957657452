Namespace ZALBENO
''' <summary>
''' Returns the icon index to show for the given row.
''' </summary>
Public Delegate Function delegateGetIconIndexForRow( _
                                ByVal row As Integer) As Integer
End Namespace
