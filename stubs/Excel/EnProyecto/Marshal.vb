' Stand-in for System.Runtime.InteropServices.Marshal.ReleaseComObject, compiled into the
' programs that drive Excel through CreateObject("Excel.Application") (see Excel.props).
' On Mono the "Excel" they get is the ExcelStub library, a plain managed object, and the
' framework's ReleaseComObject throws "Value must be a Com object." for it. Visual Basic takes
' this class, declared in source, before the framework's Marshal. Only ReleaseComObject, the
' one member the suite calls: a real COM object is handed on to the framework; any other
' object has no COM reference to drop, and 0 is returned.
Namespace Global.System.Runtime.InteropServices

    Friend NotInheritable Class Marshal

        Private Sub New()
        End Sub

        Public Shared Function ReleaseComObject(o As Object) As Integer
            If o Is Nothing Then Throw New ArgumentException("Value cannot be null.", "o")
            If Not o.GetType().IsCOMObject Then Return 0
            Dim real As Type = GetType(Object).Assembly.GetType("System.Runtime.InteropServices.Marshal")
            Return CInt(real.GetMethod("ReleaseComObject", New Type() {GetType(Object)}).Invoke(Nothing, New Object() {o}))
        End Function

    End Class

End Namespace
