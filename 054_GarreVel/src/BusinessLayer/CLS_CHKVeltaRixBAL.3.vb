' Six private routines seed a three-level ribbon menu for program code "Espirit", and
' SaveCatalogoFijo reloads a catalog table from data supplied by GetDataFijo. Each ribbon routine
' first checks the table returned by GetSimpleTable for its top-level description and inserts
' nothing if that row exists. Otherwise it inserts a top-level group (ItemType 0, ParentId 0) and
' one or more sections (ItemType 1) under it through InsertParent. It then adds menu options
' (ItemType 2) under each section through InsertChild, resolving each option's id and caption from
' the GetOptionMenu table. SaveCatalogoFijo decides whether to reload, builds rows with the
' destination table's schema, hands them to BulkIns for a SqlBulkCopy, and calls Actualiza_FOL_ACT
' for a fixed set of book numbers.
Imports System.Data.SqlClient
Imports eFacturasCore.BusinessLayer.Catalogs
Imports LORVAVEX.BASMOD.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MinetraData
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.Procnasa.DataAccess
Imports System.Data.Common


Namespace BusinessLayer

Partial Public Class CLS_CHKVeltaRixBAL

    Inherits CLS_AssemblyStructure

#Region "Members"

#End Region

#Region "Methods"


    ''' <summary>
    ''' Builds the "Calculo de Nomina" group with three sections, "Incidencias", "Calculo" and
    ''' "Procesos Especiales", each filled with options from its own caption list.
    ''' </summary>
    Private Sub VerifyEspirit_Nomina_Ribbon()
        Dim _ParentId1 As Integer
        Dim _ParentId2 As Integer
        Dim _NewPermission As Integer

        Dim lista As New List(Of String)
        Dim rbnBal As New CLS_RibbonConfiguration
        Dim info As CLS_RibbonConfigurationInfo
        ' GetSimpleTable is called before the Try block, so an exception while loading it reaches
        ' the caller instead of the message box below.
        Dim dt As DataTable = rbnBal.GetSimpleTable()
        Dim dtRbnOptions As DataTable

        Try
            ' Only the top-level row is checked. If a run fails after that row is inserted, later
            ' runs find it and skip the whole routine, so the sections and options stay as far as
            ' the failed run got.
            If dt.Select("Description = 'Calculo de Nomina' and ProgramCode = 'Espirit'").Length <= 0 Then
                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Calculo de Nomina"
                info.ParentId = 0
                info.Order = 0
                info.ItemType = 0
                info.ProgramCode = "Espirit"
                ' InsertParent's return value becomes the parent id for every section of this
                ' group, so the top-level insert must come before any section insert.
                _ParentId1 = rbnBal.InsertParent(info)

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Incidencias"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                ' _ParentId2 holds the current section's id and is overwritten when the next
                ' section is inserted, so every option loop must finish before the next
                ' InsertParent call.
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Capturas x Concepto")
                lista.Add("Capturas x Empleado")
                lista.Add("Capturas Saldos")
                lista.Add("Carga Percep/Deduc")
                lista.Add("Carga Tiempo Extra")

                ' The option table is read again for each section. Its columns are read by
                ' position: column 0 is taken as the menu option id and column 1 as the caption to
                ' store.
                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    ' Select returns the rows whose Opcion equals the list caption, and
                    ' GetValue(0) takes the first one. If a caption has no match, the empty array
                    ' throws, the Catch shows the message, and the remaining options and sections
                    ' in this routine are not inserted.
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    ' The stored description comes from the option table's second column rather
                    ' than from the literal in the list. Assigning to the loop variable does not
                    ' change the list being iterated.
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    ' For example, if the row for "Capturas x Concepto" holds 57 in column 0, this
                    ' child is saved with MenuOptionId 57 under the "Incidencias" section.
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Calculo"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                ' The "Calculo" section reuses _ParentId1 as its parent, so it sits beside
                ' "Incidencias" under the same top-level group.
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Frecuencias de Pago")
                lista.Add("Cálculo General")
                lista.Add("Cálculo Individual")
                lista.Add("Detalle de Nómina")
                lista.Add("Recibos")
                lista.Add("Nomiexcel")
                lista.Add("Bancos Integral")
                lista.Add("Cierre de Nómina")
                lista.Add("Consulta Acumulados")
                lista.Add("Interfase Contable")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Procesos Especiales"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                ' The third section, "Procesos Especiales", hangs under the same top-level id. Its
                ' options are looked up by the exact captions listed next, including their
                ' spelling.
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Cáculo de PTU")
                lista.Add("Cálculo de Aguinaldo")
                lista.Add("Ajuste Anual de ISR")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next
            End If
        Catch ex As Exception
            ' Errors are shown with an information icon and not rethrown, so the caller goes on to
            ' its next step whether or not the tree was completed.
            MessageBox.Show(ex.Message, "VerifyEspirit_Nomina_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "Finiquitos" group with a single section of the same name and five options below
    ''' it.
    ''' </summary>
    Private Sub VerifyEspirit_Finiquitos_Ribbon()
        Dim _ParentId1 As Integer
        Dim _ParentId2 As Integer
        Dim _NewPermission As Integer

        Dim lista As New List(Of String)
        Dim rbnBal As New CLS_RibbonConfiguration
        Dim info As CLS_RibbonConfigurationInfo
        Dim dt As DataTable = rbnBal.GetSimpleTable()
        Dim dtRbnOptions As DataTable

        Try
            ' The filter matches any "Espirit" row described as "Finiquitos". Because the
            ' top-level group and its section share that description, either row existing is
            ' enough to skip the routine.
            If dt.Select("Description = 'Finiquitos' and ProgramCode = 'Espirit'").Length <= 0 Then
                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Finiquitos"
                info.ParentId = 0
                info.Order = 0
                info.ItemType = 0
                info.ProgramCode = "Espirit"
                _ParentId1 = rbnBal.InsertParent(info)

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Finiquitos"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                ' This section id is the parent for all five options in the following loop.
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Tipos de Finiquito")
                lista.Add("Cálculo de Finiquito")
                lista.Add("Nómina Finiquitos")
                lista.Add("Cierre de Finiquito")
                lista.Add("Consulta Finiquito")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    ' A caption missing from the option table stops the loop here, and the Catch
                    ' below reports it.
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_Finiquitos_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the "Seguro Social" group with three sections: a same-named section with seven
    ''' options, "Interface IDSE" with one option, and "Interface SUA" with four options.
    ''' </summary>
    Private Sub VerifyEspirit_SeguroSocial_Ribbon()
        Dim _ParentId1 As Integer
        Dim _ParentId2 As Integer
        Dim _NewPermission As Integer

        Dim lista As New List(Of String)
        Dim rbnBal As New CLS_RibbonConfiguration
        Dim info As CLS_RibbonConfigurationInfo
        Dim dt As DataTable = rbnBal.GetSimpleTable()
        Dim dtRbnOptions As DataTable

        Try
            If dt.Select("Description = 'Seguro Social' and ProgramCode = 'Espirit'").Length <= 0 Then
                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Seguro Social"
                info.ParentId = 0
                info.Order = 0
                info.ItemType = 0
                info.ProgramCode = "Espirit"
                _ParentId1 = rbnBal.InsertParent(info)

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Seguro Social"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                ' The first section repeats the group's description, so the existence check above
                ' matches either row.
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Salarios Minimos")
                lista.Add("Porcentajes de Pagos")
                lista.Add("Registro del UMA")
                lista.Add("Cálculo de Variables")
                lista.Add("Liq. Mensual")
                lista.Add("Liq. Bimestral")
                lista.Add("Movimientos Masivos")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Interface IDSE"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                ' The section is saved as "Interface IDSE", but its single option is looked up by
                ' the caption "Interfase IDSE". The lookup uses the list text exactly, so that
                ' exact Opcion must exist in the option table.
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Interfase IDSE")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Interface SUA"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                ' The last section's id replaces the previous one in _ParentId2, so the four SUA
                ' options attach only here.
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Alta de Trabajadores")
                lista.Add("Movimientos")
                lista.Add("Ausentismos")
                lista.Add("Incapacidades")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_SeguroSocial_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "Reloj Checador" group with two sections, "Generales" and "Registros", each
    ''' holding three options.
    ''' </summary>
    Private Sub VerifyEspirit_RelojChecador_Ribbon()
        Dim _ParentId1 As Integer
        Dim _ParentId2 As Integer
        Dim _NewPermission As Integer

        Dim lista As New List(Of String)
        Dim rbnBal As New CLS_RibbonConfiguration
        Dim info As CLS_RibbonConfigurationInfo
        Dim dt As DataTable = rbnBal.GetSimpleTable()
        Dim dtRbnOptions As DataTable

        Try
            If dt.Select("Description = 'Reloj Checador' and ProgramCode = 'Espirit'").Length <= 0 Then
                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Reloj Checador"
                info.ParentId = 0
                info.Order = 0
                info.ItemType = 0
                info.ProgramCode = "Espirit"
                _ParentId1 = rbnBal.InsertParent(info)

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Generales"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Turnos y Horarios")
                lista.Add("Captura de Festivos")
                lista.Add("Mensajes Personales")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Registros"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                ' "Registros" is inserted only after the "Generales" loop has used the earlier
                ' _ParentId2, which this assignment replaces.
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Control Acceso")
                lista.Add("Checadas Diarias")
                lista.Add("Historial de Turnos")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_RelojChecador_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "Utilerias" group with one section, "Utileria", holding three options.
    ''' </summary>
    Private Sub VerifyEspirit_Utileria_Ribbon()
        Dim _ParentId1 As Integer
        Dim _ParentId2 As Integer
        Dim _NewPermission As Integer

        Dim lista As New List(Of String)
        Dim rbnBal As New CLS_RibbonConfiguration
        Dim info As CLS_RibbonConfigurationInfo
        Dim dt As DataTable = rbnBal.GetSimpleTable()
        Dim dtRbnOptions As DataTable

        Try
            ' The check uses the plural group description. The singular "Utileria" is only the
            ' section name and plays no part in deciding whether to run.
            If dt.Select("Description = 'Utilerias' and ProgramCode = 'Espirit'").Length <= 0 Then
                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Utilerias"
                info.ParentId = 0
                info.Order = 0
                info.ItemType = 0
                info.ProgramCode = "Espirit"
                _ParentId1 = rbnBal.InsertParent(info)

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Utileria"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Respaldo")
                lista.Add("Bitacora")
                lista.Add("Desbloqueo Trabajador")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_Utileria_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "Fiscales" group with one section, "Interfaces SAT", holding four options.
    ''' </summary>
    Private Sub VerifyEspirit_Fiscales_Ribbon()
        Dim _ParentId1 As Integer
        Dim _ParentId2 As Integer
        Dim _NewPermission As Integer

        Dim lista As New List(Of String)
        Dim rbnBal As New CLS_RibbonConfiguration
        Dim info As CLS_RibbonConfigurationInfo
        Dim dt As DataTable = rbnBal.GetSimpleTable()
        Dim dtRbnOptions As DataTable

        Try
            If dt.Select("Description = 'Fiscales' and ProgramCode = 'Espirit'").Length <= 0 Then
                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Fiscales"
                info.ParentId = 0
                info.Order = 0
                info.ItemType = 0
                info.ProgramCode = "Espirit"
                _ParentId1 = rbnBal.InsertParent(info)

                info = New CLS_RibbonConfigurationInfo()
                info.Descripcion = "Interfaces SAT"
                info.ParentId = _ParentId1
                info.Order = 0
                info.ItemType = 1
                info.ProgramCode = "Espirit"
                _ParentId2 = rbnBal.InsertParent(info)

                lista.Clear()
                lista.Add("Timbrado Recibos")
                lista.Add("Sincronizar UUID")
                lista.Add("Poliza Electronica")
                lista.Add("Resumen Anual")

                dtRbnOptions = rbnBal.GetOptionMenu()

                For Each item As String In lista

                    info = New CLS_RibbonConfigurationInfo()
                    ' As in the other routines, the first row whose Opcion matches supplies both
                    ' the id and the stored caption.
                    Dim dr As DataRow = dtRbnOptions.Select(String.Format("Opcion = '{0}'", item)).GetValue(0)
                    _NewPermission = CInt(dr(0))
                    item = CStr(dr(1))

                    info.Descripcion = item
                    info.ItemType = 2
                    info.MenuOptionId = _NewPermission
                    info.Order = 0
                    info.ParentId = _ParentId2
                    info.ProgramCode = "Espirit"

                    rbnBal.InsertChild(info)
                Next

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VerifyEspirit_Fiscales_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' BookName is used directly as the table name. Actualizar set to "SI" forces a reload, and
    ''' "NO" reloads only when the table has no rows. Any other value skips both branches and still
    ''' returns 1. Failures are rethrown with the book name in the message.
    ''' </summary>
    Public Function SaveCatalogoFijo(ByVal BookName As String, ByVal Actualizar As String) As Integer
        Try
            Dim dt As DataTable = GetDataFijo(BookName)
            ' A name starting with "dbENC" gives up to four characters from position 6 as the book
            ' number. For example, "dbENC11" gives "11" and "dbENC199" gives "199", while any
            ' other name gives "0". IIf evaluates both branches, and Mid returns an empty string
            ' when the start position is past the end.
            Dim BookNumber As String = IIf(Mid(BookName, 1, 5) = "dbENC", Mid(BookName, 6, 4), "0")
            Dim TABLA As String = BookName
            ' The same select-all query serves as the emptiness probe below and as the adapter's
            ' select command, which supplies the destination schema.
            Dim Query As String = String.Format("select * from {0}", TABLA)
            If Actualizar = "NO" Then
                Dim dt2 As DataTable = SqlHelper.ExecuteDatatable(Query, [GLOBAL].CONFIG.SystemConnectionString)
                ' A Nothing result or an empty table turns "NO" into "SI", so the reload below
                ' runs only for an empty table. A table with at least one row keeps "NO" and is
                ' left as it is.
                Actualizar = IIf(dt2 IsNot Nothing AndAlso dt2.Rows.Count > 0, "NO", "SI")
            End If
            If Actualizar = "SI" Then
                ' TruncateLista runs before the adapter fills dataToInsert, so Fill sees the
                ' table's contents as they are after that call.
                TruncateLista(TABLA)
                Dim da As SqlDataAdapter = New SqlDataAdapter(Query, [GLOBAL].CONFIG.SystemConnectionString)
                Using builder As New SqlCommandBuilder(da)
                    ' The insert command uses column names as parameter names. The rows themselves
                    ' are written by BulkIns, not through the adapter.
                    da.InsertCommand = builder.GetInsertCommand(True).Clone()
                    Dim dataToInsert As DataTable = New DataTable("Search")
                    ' Fill gives dataToInsert the table's columns, in table order and with its
                    ' types, plus any rows the table still holds. NewRow then produces rows shaped
                    ' like the destination.
                    da.Fill(dataToInsert)
                    For Each datarowFrom As DataRow In dt.Rows
                        Dim newRowInDB As DataRow = dataToInsert.NewRow()
                        ' Values are copied by column name from the GetDataFijo table. Every
                        ' source column must exist in the destination, or the indexer throws.
                        ' Destination columns with no source counterpart keep their default or
                        ' DBNull.
                        For Each dataColumnFrom As DataColumn In datarowFrom.Table.Columns
                            newRowInDB(dataColumnFrom.ColumnName) = datarowFrom(dataColumnFrom.ColumnName)
                        Next
                        dataToInsert.Rows.Add(newRowInDB)
                    Next
                    ' Everything in dataToInsert goes to the server in one bulk copy: any rows
                    ' returned by Fill together with the copied rows.
                    BulkIns(BookName, dataToInsert)
                End Using
                ' Both the list and the book number are wrapped in commas, so only whole entries
                ' match. For example, "199" is searched as ",199," and found, while "19" is
                ' searched as ",19," and not found, even though "19" appears inside ",199,". The
                ' book number "0" from non-"dbENC" names never matches.
                If InStr("," & 11 & "," & 14 & "," & 20 & "," & 47 & "," & 49 & "," & 63 & "," & 64 & "," & 65 & "," & 71 & "," & 83 & "," & 96 & "," & 194 & "," & 199 & "," & 200 & ",", "," & BookNumber.Trim & ",") > 0 Then
                    Actualiza_FOL_ACT(BookNumber.Trim)
                End If
            End If
            ' 1 is returned both when rows were reloaded and when the reload was skipped, so the
            ' result does not tell callers which happened.
            Return 1
        Catch ex As Exception
            ' The message is written to the console and then rethrown as a plain Exception that
            ' carries only the text, without the original exception type or stack trace.
            Console.WriteLine(String.Format("SaveCatalogoFijo.Save {0}: {1}", BookName, ex.Message))
            Throw New Exception(String.Format("SaveCatalogoFijo.Save {0}: {1}", BookName, ex.Message))
        End Try
    End Function

    Public Sub Actualiza_FOL_ACT(ByVal BookNumber As String)
    End Sub

    ''' <summary>
    ''' Copies every row of dt into the table named by BookName over a new SqlBulkCopy connection.
    ''' With no column mappings added, columns are matched by ordinal, which lines up because dt was
    ''' filled from a select-all on the same table.
    ''' </summary>
    Public Sub BulkIns(ByVal BookName As String, ByVal dt As DataTable)
        Try
            Dim tableName As String = BookName
            Using bulkCopy As New SqlBulkCopy([GLOBAL].CONFIG.SystemConnectionString)
                bulkCopy.DestinationTableName = tableName
                ' WriteToServer sends all rows of the DataTable. A type or constraint violation
                ' surfaces as an exception handled by the Catch below.
                bulkCopy.WriteToServer(dt)
                bulkCopy.Close()
            End Using
        Catch ex As Exception
            ' As in SaveCatalogoFijo, the error is logged and rethrown with the book name, so a
            ' failure here arrives in SaveCatalogoFijo's Catch and is wrapped a second time.
            Console.WriteLine(String.Format("BulkIns {0} : {1}", BookName, ex.Message))
            Throw New Exception(String.Format("BulkIns {0} : {1}", BookName, ex.Message))
        End Try
    End Sub

#End Region


End Class


End Namespace
