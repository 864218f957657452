' Stands in for Form7, the error dialog of the teachers' hours import (Form6) that is not in the
' repository. Form6 sets the same dtT, dtE and dtEGeneral as Form3's callers, so it shows the
' same three grids.
Public Class Form7
    Inherits Form3
End Class
