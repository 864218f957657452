' Routes the form's toolbar button clicks to menu options identified by fixed code strings. Each
' click handler passes its own code to ExecuteOption, which builds a CLS_MenuOption for that code,
' attaches this form as its parent and runs it. The bEnableEvents flag is shared by every handler,
' so only one option runs at a time. Failures are reported in a message box and never leave the
' buttons disabled.
Imports LORVAVEX.MINETRA.WinForms
Imports VeltaRix.Classes


Namespace Forms

Public Class xINM100010
    ''' <summary>
    ''' Each handler only chooses a code string. CLS_MenuOption is built from that string alone, so
    ''' renaming a button changes nothing, but editing the string changes which option runs.
    ''' </summary>
    Private Sub BarButtonItemCHK_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCHK.ItemClick
        ExecuteOption("CHK_NORBERIA")
    End Sub
    ''' <summary>
    ''' Runs one option while blocking re-entry. If bEnableEvents is already False because another
    ''' option is still running, the click is dropped without a message and is not queued.
    ''' </summary>
    Private Sub ExecuteOption(ByVal OptionName As String)
        If bEnableEvents Then
            ' The flag is cleared before any work starts. Any click that reaches this method
            ' before the Finally block restores the flag is therefore ignored.
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            Try
                Dim oMenuOption = New CLS_MenuOption(OptionName)
                ' The parent form is assigned before PerformOption is called, so it is already set
                ' for the whole call.
                oMenuOption.ParentForm = Me
                oMenuOption.PerformOption()
            Catch ex As Exception
                ' Message and stack trace are joined with a line break. The exception is not
                ' rethrown, so the form stays open after a failed option.
                MessageBox.Show(String.Format("{0}{1}{2}", ex.Message, vbCrLf, ex.StackTrace))
            Finally
                ' The Finally block runs on both success and failure. It clears the program
                ' message, turns events back on and restores the cursor. Without it, a throwing
                ' option would leave bEnableEvents False and make every button on the form inert.
                SetProgramMessage("")
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub BarButtonItemConfig_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemConfig.ItemClick

    End Sub

    Private Sub BarButtonItemImport_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImport.ItemClick
        ExecuteOption("AAB")
    End Sub

    Private Sub BarButtonItemConfG_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemConfG.ItemClick
        ExecuteOption("AAA")
    End Sub

    Private Sub BarButtonItemClear_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemClear.ItemClick
        ExecuteOption("AAC")
    End Sub

    Private Sub BarButtonItemNotCar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemNotCar.ItemClick
        ExecuteOption("AAD")
    End Sub

    Private Sub BarButtonItemCHKP_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCHKP.ItemClick
        ' "CHK" and "CHK_NORBERIA" are different strings, so this button and BarButtonItemCHK
        ' start different options.
        ExecuteOption("CHK")
    End Sub

    Private Sub BarButtonItemCatAcum_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemCatAcum.ItemClick
        ExecuteOption("AAE")
    End Sub

    Private Sub BarButtonItemConfronta_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemConfronta.ItemClick
        ExecuteOption("AAG")
    End Sub

    Private Sub BarButtonItemACUM_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemACUM.ItemClick
        ExecuteOption("AAH")
    End Sub

    Private Sub BarButtonItemRecibos_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemRecibos.ItemClick
        ExecuteOption("AAI")
    End Sub

    Private Sub BarButtonItem2_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        ExecuteOption("AAJ")
    End Sub

    Private Sub BarButtonItem3_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem3.ItemClick
        ExecuteOption("AAK")
    End Sub

    Private Sub BarButtonItemGNL_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemGNL.ItemClick
        ExecuteOption("AAL")
    End Sub

    Private Sub BarButtonItemAnual_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemAnual.ItemClick
        ExecuteOption("AAM")
    End Sub

    Private Sub BarButtonItem4_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem4.ItemClick
        ExecuteOption("AAN")
    End Sub

    Private Sub BarButtonItem5_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem5.ItemClick
        ExecuteOption("AAO")
    End Sub

    Private Sub BarButtonItemTotalesCatalogsAt_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemTotalesCatalogsAt.ItemClick
        ExecuteOption("AAP")
    End Sub

    Private Sub BarButtonItemSubsidioEmpleado_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemSubsidioEmpleado.ItemClick
        ExecuteOption("AAQ")
    End Sub

    Private Sub BarButtonItemEspirit_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemEspirit.ItemClick
        ExecuteOption("AAR")
    End Sub

    Private Sub BarButtonItemImp_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImp.ItemClick
        ExecuteOption("AAS")
    End Sub

    Private Sub BarButtonItemNominaSAt_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemNominaSAt.ItemClick
        ExecuteOption("AAU")
    End Sub

    Private Sub BarButtonItem6_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem6.ItemClick
        ExecuteOption("AEA")
    End Sub

    Private Sub BarButtonItemDuplicado_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemDuplicado.ItemClick
        ExecuteOption("AEB")
    End Sub

    Private Sub BarButtonItemImpuestos_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemImpuestos.ItemClick
        ExecuteOption("AED")
    End Sub

    Private Sub BarButtonItem7_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem7.ItemClick
        ' Across all the handlers that call ExecuteOption, each code string is different, so no
        ' two buttons start the same option.
        ExecuteOption("AEE")
    End Sub
End Class
End Namespace
