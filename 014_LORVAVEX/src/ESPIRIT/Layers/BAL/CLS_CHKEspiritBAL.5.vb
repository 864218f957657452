' Builds the "Espirit" ribbon tree in the ribbon configuration store and reloads fixed catalog
' tables in the system database. Each ribbon method looks for its top-level group by description
' and program code. If the group is absent, it inserts a Group with no parent, a Menu under it,
' and OptionMenu children whose ids and captions come from the option-menu table. SaveCatalogoFijo
' decides whether to reload a table, calls TruncateLista, copies the fixed rows into a table
' shaped like the target, writes them with BulkIns, and for listed application codes calls
' Actualiza_FOL_ACT. Ribbon failures are shown in a message box, while catalog failures are
' rethrown with the method and table name prefixed.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.Presentation
Imports System.Windows.Forms

Namespace ESPIRIT.Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

#Region "Methods"

    '<summary>
    '   Crea las opciones de la barra de herramientas del modulo de Reloj Checador
    '</summary>
    Private Sub VerifyEspirit_RelojChecador_Ribbon()
        ' Creates the "Reloj Checador" group with two menus, "Generales" and "Registros", with
        ' three options each. The whole tree is skipped when the group row already exists, so
        ' options missing under an existing group are not added here.
        Try

            Dim OptionsList As New List(Of String)

            Dim BR As New CLS_RibbonConfiguration
            Dim RC As CLS_RibbonConfigurationInfo
            Dim DT As DataTable = BR.GetSimpleTable

            ' Comparing Length with Nothing compares it with 0, so a single matching row ends the
            ' method before anything is inserted.
            If DT.Select("Description = 'Reloj Checador' and ProgramCode = 'Espirit'").Length > Nothing Then
                Exit Sub
            End If

            RC = New CLS_RibbonConfigurationInfo
            With RC
                .Descripcion = "Reloj Checador"
                .ParentId = Nothing
                .Order = Nothing
                .ItemType = enumMenuItemType.Group
                .ProgramCode = "Espirit"
            End With

            ' The value returned by InsertParent becomes the ParentId of the next level, which
            ' chains Group to Menu to OptionMenu.
            Dim ParentModulo = BR.InsertParent(RC)

            ' Generales ..............................................................................
            RC = New CLS_RibbonConfigurationInfo
            With RC
                .Descripcion = "Generales"
                .ParentId = ParentModulo
                .Order = Nothing
                .ItemType = enumMenuItemType.Menu
                .ProgramCode = "Espirit"
            End With
            Dim ParentGeneral = BR.InsertParent(RC)

            OptionsList.Clear()
            OptionsList.Add("Turnos y Horarios") : OptionsList.Add("Captura de Festivos") : OptionsList.Add("Mensajes Personales")

            Dim DTM As DataTable = BR.GetOptionMenu
            For Each option_name In OptionsList
                RC = New CLS_RibbonConfigurationInfo
                ' Takes the first row whose Opcion equals the listed name. If none matches,
                ' GetValue(0) throws and the catch shows the message; the group and menu already
                ' inserted stay in place and the remaining items are not created.
                Dim R As DataRow = DTM.Select($"Opcion = '{option_name}'").GetValue(0)

                ' Column 0 is read as the option id and column 1 as the caption, so the stored
                ' Descripcion comes from the option table rather than from OptionsList.
                Dim szId As Integer = R.Item(0)
                Dim szDescription As String = CStr(R.Item(1))

                With RC
                    .Descripcion = szDescription
                    .ItemType = enumMenuItemType.OptionMenu
                    .MenuOptionId = szId
                    .Order = Nothing
                    .ParentId = ParentGeneral
                    .ProgramCode = "Espirit"
                End With
                BR.InsertChild(RC)
            Next
            ' Generales ..............................................................................

            ' Registros ..............................................................................
            RC = New CLS_RibbonConfigurationInfo
            With RC
                .Descripcion = "Registros"
                .ParentId = ParentModulo
                .Order = Nothing
                .ItemType = enumMenuItemType.Menu
                .ProgramCode = "Espirit"
            End With

            Dim ParentReloj = BR.InsertParent(RC)

            OptionsList.Clear()
            OptionsList.Add("Control Acceso") : OptionsList.Add("Checadas Diarias") : OptionsList.Add("Historial de Turnos")

            ' The option table is read again before the second menu, and rows are looked up the
            ' same way as for "Generales".
            DTM = BR.GetOptionMenu
            For Each option_name In OptionsList
                RC = New CLS_RibbonConfigurationInfo
                Dim R As DataRow = DTM.Select($"Opcion = '{option_name}'").GetValue(0)

                Dim szId As Integer = R.Item(0)
                Dim szDescription As String = CStr(R.Item(1))

                With RC
                    .Descripcion = szDescription
                    .ItemType = enumMenuItemType.OptionMenu
                    .MenuOptionId = szId
                    .Order = Nothing
                    .ParentId = ParentReloj
                    .ProgramCode = "Espirit"
                End With
                BR.InsertChild(RC)
            Next
            ' Registros ..............................................................................

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, so the caller continues with its next
            ' step.
            System.Windows.Forms.MessageBox.Show(ex.Message, "VerifyEspirit_RelojChecador_Ribbon : ",
                                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Follows the same pattern as the clock module: one "Utilerias" group, one "Utileria" menu and
    ''' three options, all skipped when the group already exists for Espirit.
    ''' </summary>
    Private Sub VerifyEspirit_Utileria_Ribbon()
        Try

            Dim OptionsList As New List(Of String)

            Dim BR As New CLS_RibbonConfiguration
            Dim RC As CLS_RibbonConfigurationInfo
            Dim DT As DataTable = BR.GetSimpleTable

            If DT.Select("Description = 'Utilerias' and ProgramCode = 'Espirit'").Length > Nothing Then
                Exit Sub
            End If

            RC = New CLS_RibbonConfigurationInfo
            With RC
                .Descripcion = "Utilerias"
                .ParentId = Nothing
                .Order = Nothing
                .ItemType = enumMenuItemType.Group
                .ProgramCode = "Espirit"
            End With

            Dim Parent = BR.InsertParent(RC)

            ' Utileria ..............................................................................
            RC = New CLS_RibbonConfigurationInfo
            With RC
                .Descripcion = "Utileria"
                .ParentId = Parent
                .Order = Nothing
                .ItemType = enumMenuItemType.Menu
                .ProgramCode = "Espirit"
            End With
            Dim ParenUtileria = BR.InsertParent(RC)

            OptionsList.Clear()
            OptionsList.Add("Respaldo") : OptionsList.Add("Bitacora") : OptionsList.Add("Desbloqueo Trabajador")

            Dim DTM As DataTable = BR.GetOptionMenu
            For Each option_name In OptionsList
                RC = New CLS_RibbonConfigurationInfo
                Dim R As DataRow = DTM.Select($"Opcion = '{option_name}'").GetValue(0)

                Dim szId As Integer = R.Item(0)
                Dim szDescription As String = CStr(R.Item(1))

                With RC
                    .Descripcion = szDescription
                    .ItemType = enumMenuItemType.OptionMenu
                    .MenuOptionId = szId
                    .Order = Nothing
                    .ParentId = ParenUtileria
                    .ProgramCode = "Espirit"
                End With
                BR.InsertChild(RC)
            Next
            ' Utileria ..............................................................................

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "VerifyEspirit_Utileria_Ribbon : ",
                                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern for the "Fiscales" group, with an "Interfaces SAT" menu holding
    ''' four options.
    ''' </summary>
    Private Sub VerifyEspirit_Fiscales_Ribbon()
        Try

            Dim OptionsList As New List(Of String)

            Dim BR As New CLS_RibbonConfiguration
            Dim RC As CLS_RibbonConfigurationInfo
            Dim DT As DataTable = BR.GetSimpleTable

            If DT.Select("Description = 'Fiscales' and ProgramCode = 'Espirit'").Length > Nothing Then
                Exit Sub
            End If

            RC = New CLS_RibbonConfigurationInfo
            With RC
                .Descripcion = "Fiscales"
                .ParentId = Nothing
                .Order = Nothing
                .ItemType = enumMenuItemType.Group
                .ProgramCode = "Espirit"
            End With

            Dim Parent = BR.InsertParent(RC)

            ' Interfaces SAT ..............................................................................
            RC = New CLS_RibbonConfigurationInfo
            With RC
                .Descripcion = "Interfaces SAT"
                .ParentId = Parent
                .Order = Nothing
                .ItemType = enumMenuItemType.Menu
                .ProgramCode = "Espirit"
            End With
            Dim ParenInterfacesSAT = BR.InsertParent(RC)

            OptionsList.Clear()
            OptionsList.Add("Timbrado Recibos") : OptionsList.Add("Sincronizar UUID") : OptionsList.Add("Poliza Electronica") : OptionsList.Add("Resumen Anual")

            Dim DTM As DataTable = BR.GetOptionMenu
            For Each option_name In OptionsList
                RC = New CLS_RibbonConfigurationInfo
                Dim R As DataRow = DTM.Select($"Opcion = '{option_name}'").GetValue(0)

                Dim szId As Integer = R.Item(0)
                Dim szDescription As String = CStr(R.Item(1))

                With RC
                    .Descripcion = szDescription
                    .ItemType = enumMenuItemType.OptionMenu
                    .MenuOptionId = szId
                    .Order = Nothing
                    .ParentId = ParenInterfacesSAT
                    .ProgramCode = "Espirit"
                End With
                BR.InsertChild(RC)
            Next
            ' Interfaces SAT ..............................................................................

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "VerifyEspirit_Fiscales_Ribbon : ",
                                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 both when the table is reloaded and when it is left alone; failures surface as
    ''' exceptions rather than as a different return value. Actualizar "SI" forces a reload, "NO"
    ''' reloads only when the table is empty, and any other value leaves the table untouched.
    ''' </summary>
    Public Function SaveCatalogoFijo(ByVal BookName As String, ByVal Actualizar As String) As Integer
        Try
            ' Holds the fixed rows to load, and each of its columns must exist by name in the
            ' target table.
            Dim DT As DataTable = GetDataFijo(BookName)
            ' The application code is the four characters after the "dbENC" prefix, or "0"
            ' otherwise. For example, "dbENC47" gives "47", which later matches the folio list.
            Dim APP_CODE As String = IIf(Mid(BookName, 1, 5) = "dbENC", Mid(BookName, 6, 4), "0")
            Dim TableName As String = BookName
            Dim strQ$ = $"select * from {TableName}"
            '
            If Actualizar = "NO" Then
                Dim DT2 As DataTable = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(strQ, EVRERA.GLOBAL.CONFIG.SystemConnectionString)
                ' A Nothing result or zero rows turns the flag to "SI", so an empty table is
                ' filled even when the caller asked not to update.
                Actualizar = IIf(DT2 IsNot Nothing AndAlso DT2.Rows.Count > 0, "NO", "SI")
            End If

            If Actualizar = "SI" Then

                'TRUNCA LISTAS
                TruncateLista(TableName)

                Dim cmd As New SqlClient.SqlDataAdapter(strQ, EVRERA.GLOBAL.CONFIG.SystemConnectionString)
                Using _sqlInsertCmdBuilder As New SqlClient.SqlCommandBuilder(cmd)
                    cmd.InsertCommand = _sqlInsertCmdBuilder.GetInsertCommand(True).Clone()

                    Dim DTO As New DataTable("Search")
                    ' Because the table was just truncated, this fill gives DTO the target's
                    ' columns in the target's order and no rows.
                    cmd.Fill(DTO)
                    'Hace coinsidir los campos
                    For Each DTF As DataRow In DT.Rows
                        Dim newRow As DataRow = DTO.NewRow()
                        ' Values are copied by column name, so the fixed list may have fewer
                        ' columns than the target. Target columns it lacks keep their defaults in
                        ' the new row, and a column name the target lacks raises an error.
                        For Each column As DataColumn In DTF.Table.Columns
                            'Se Adaptan columnas de la lista fija a los campos en común de la tabla final
                            newRow(column.ColumnName) = DTF(column.ColumnName)
                        Next
                        DTO.Rows.Add(newRow)
                    Next
                    ' DTO was built from the target table itself, so its column order matches the
                    ' destination, which SqlBulkCopy relies on when no column mappings are set.
                    BulkIns(BookName, DTO)
                End Using
                ' Array que identifica las listas que actualizan el numero actual de folio
                ' 2.7.0.0 2021.11.16 se añaden listas nuevas de la Base del Sistema
                If InStr(",11,14,20,47,49,63,64,65,71,83,96,194,199,200,", "," & APP_CODE.Trim & ",") > 0 Then
                    Actualiza_FOL_ACT(APP_CODE.Trim)
                End If
                Return 1

            Else
                Return 1

            End If

        Catch ex As Exception
            ' The caller receives only the prefixed message text; the original exception object is
            ' not attached.
            Dim Mensaje As String = $"SaveCatalogoFijo.Save {BookName}: {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function


    ''' <summary>
    ''' Passes the folio update for one application code to the data layer and wraps any error with
    ''' this class and method name.
    ''' </summary>
    Public Sub Actualiza_FOL_ACT(ByVal BookNumber As String)
        Try
            Dim DAL As New GarreVel.DataLayer.CLS_CHKEspiritDAL
            DAL.Actualiza_FOL_ACT(BookNumber)
        Catch ex As Exception
            Dim Mensaje As String = $"CLS_CHKEspiritBAL.Actualiza_FOL_ACT: {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every row of dt to the table named BookName in one bulk copy over the system
    ''' connection. The Using block releases the copy object even if WriteToServer fails.
    ''' </summary>
    Public Sub BulkIns(ByVal BookName As String, dt As DataTable)
        Try
            Dim destinationTable As String = BookName
            Using bulkcopy As New SqlClient.SqlBulkCopy(EVRERA.GLOBAL.CONFIG.SystemConnectionString)
                bulkcopy.DestinationTableName = destinationTable
                bulkcopy.WriteToServer(dt)
                bulkcopy.Close()
            End Using

        Catch ex As Exception
            Dim Mensaje As String = $"BulkIns {BookName} : {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the named table with TRUNCATE TABLE on its own connection. The name is appended to
    ''' the command text as given, so it must be a valid table name in the system database.
    ''' </summary>
    Public Sub TruncateLista(ByVal BookName As String)
        Try

            Dim destinationTable As String = BookName
            Using cnn As New SqlClient.SqlConnection
                cnn.ConnectionString = EVRERA.GLOBAL.CONFIG.SystemConnectionString
                cnn.Open()

                Using oCommand As New SqlClient.SqlCommand("Truncate table " + destinationTable, cnn)
                    oCommand.ExecuteNonQuery()
                End Using
                cnn.Close()
            End Using
        Catch ex As Exception
            Dim Mensaje As String = $"TruncateLista {BookName} : {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Sub

#End Region

End Class
End Namespace
