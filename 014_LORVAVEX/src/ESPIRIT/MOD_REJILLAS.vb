Namespace ESPIRIT
''' <summary>
''' Mono: DataGrid.OnLeave termina la edición con ListManager.EndCurrentEdit aunque la rejilla no tenga DataSource (las
''' formas la dejan en Nothing cuando no hay renglones) y truena al salir de una rejilla vacía que tiene el foco. El
''' SUB_MAIN de cada programa agrega RevisaRejillas a Application.Idle: cada forma que se abre recibe, en sus rejillas,
''' un Leave (se levanta antes) que les da una tabla vacía. Además, el DateTimePicker de Mono levanta ValueChanged pero no
''' TextChanged, del que cuelgan algunas formas (REP_ALLETIX NR980010 recarga sus trabajadores): bajo Mono cada
''' DateTimePicker levanta también TextChanged cuando cambia su valor.
''' </summary>
Public Module MOD_REJILLAS

    Private ReadOnly formasRevisadas As New HashSet(Of Form)

    Public Sub RevisaRejillas(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms
            If formasRevisadas.Add(f) Then
                AddHandler f.Disposed, Sub() formasRevisadas.Remove(f)
                AgregaLeaveRejillas(f)
            End If
        Next
    End Sub

    Private Sub AgregaLeaveRejillas(ByVal ctl As Control)
        For Each hijo As Control In ctl.Controls
            If TypeOf hijo Is DataGrid Then AddHandler hijo.Leave, AddressOf RejillaVacia_Leave
            If TypeOf hijo Is DateTimePicker AndAlso Type.GetType("Mono.Runtime") IsNot Nothing Then
                AddHandler CType(hijo, DateTimePicker).ValueChanged, AddressOf Fecha_ValueChanged
            End If
            AgregaLeaveRejillas(hijo)
        Next
    End Sub

    Private Sub Fecha_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        GetType(Control).GetMethod("OnTextChanged", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(sender, {EventArgs.Empty})
    End Sub

    Private Sub RejillaVacia_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim dg As DataGrid = CType(sender, DataGrid)
        If dg.DataSource Is Nothing Then dg.DataSource = New DataTable
    End Sub

End Module
End Namespace
