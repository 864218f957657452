' Seeds the stored ribbon menu for program code 'Espirit' as a three-level tree: a top-level tab
' row, group rows under it, and item rows that point at entries of the option-menu catalog.
' CreaMenuRibbon decides whether seeding runs at all, then calls one builder per tab in a fixed
' sequence. Each builder below opens its own CLS_RibbonConfiguration, checks whether its tab
' already exists, and otherwise inserts the tab, then its groups, then their items. Ids flow
' downward: InsertParent returns the id of the row just written, and that id becomes the ParentId
' of the next level. Item ids and captions are looked up by caption text in the table from
' GetOptionMenu, and each builder catches its own exceptions and shows them in a message box.
Namespace ESPIRIT.Layers.BAL
Partial Public Class CLS_CHKEspiritBAL
    Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

#Region " Ribbon Menu Structure "

    ''' <summary>
    ''' Entry point of the seeding. It runs the builders only when the ribbon table holds no row at
    ''' all for 'Espirit', so once any Espirit row exists, later calls do nothing here, even if a
    ''' tab was left incomplete. Nothing in this method is inside a Try, so a failure while creating
    ''' the configuration object or loading the table reaches the caller.
    ''' </summary>
    Private Sub CreaMenuRibbon()

        ' Starts False and becomes True only when the program has no ribbon rows yet.
        Dim verifyMenu As Boolean = False
        Dim objRibbonConfiguration As New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
        ' The whole ribbon table is read once here for the program-wide check; each builder
        ' reloads it for its own tab check.
        Dim dtRibbon As DataTable = objRibbonConfiguration.GetSimpleTable
        ' The filter uses ProgramCode alone, so a single row of any level, from any tab, is enough
        ' to suppress the whole build.
        Dim result As Array = dtRibbon.Select("ProgramCode = 'Espirit'")
        ' IIf returns Object, which is converted back to Boolean; the expression equals
        ' result.Length = 0, so 0 matching rows gives True and 3 rows gives False.
        verifyMenu = IIf(result.Length > 0, False, True)

        ' When this is False, none of the builders run, including their per-tab checks.
        If verifyMenu Then

            ' These calls run strictly one after another. Each builder traps its own exceptions,
            ' so a builder that fails shows its message and returns, and the next call still runs.
            Me.VerifyEspirit_RecursosHumanos_Ribbon()
            Me.VerifyEspirit_Incidencias_Ribbon()
            Me.VerifyEspirit_Nomina_Ribbon()
            Me.VerifyEspirit_Finiquitos_Ribbon()
            Me.VerifyEspirit_SeguroSocial_Ribbon()
            Me.VerifyEspirit_RelojChecador_Ribbon()
            Me.VerifyEspirit_Fiscales_Ribbon()
            Me.VerifyEspirit_Utileria_Ribbon()

        End If

    End Sub

    ''' <summary>
    ''' Builds the 'Recursos Humanos' tab with two groups: 'Administracion de Personal' with 2 items
    ''' and 'Contratos' with 4. That is 1 + 2 + 6 = 9 rows when every catalog lookup succeeds.
    ''' </summary>
    Private Sub VerifyEspirit_RecursosHumanos_Ribbon()
        ' One list is cleared and refilled for each group, so it holds only the captions of the
        ' group currently being built.
        Dim items As New List(Of String)
        Dim objRibbonConfiguration As New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
        ' This is loaded before the Try, so an error from the constructor or from GetSimpleTable
        ' is not caught by this method's handler and propagates up through CreaMenuRibbon.
        Dim dtRibbon As DataTable = objRibbonConfiguration.GetSimpleTable
        Try
            ' Per-tab guard matching the tab by caption and program code, which makes a repeated
            ' call skip a tab that is already stored. In this table the caption column is named
            ' Description.
            Dim result As Array = dtRibbon.Select("Description = 'Recursos Humanos' and ProgramCode = 'Espirit'")
            ' Select returns an empty array rather than Nothing when nothing matches, so a length
            ' of zero means the tab is absent.
            If result.Length <= 0 Then
                'Padre
                Dim menuOptions As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                ' Top-level row: ParentId 0 marks a root and ItemType 0 marks the tab level.
                ' Within this file, groups use ItemType 1 and items use 2.
                Dim menuOptionsP As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                                    {
                                                                                                        .Descripcion = "Recursos Humanos",
                                                                                                        .ParentId = 0,
                                                                                                        .Order = 0,
                                                                                                        .ItemType = 0,
                                                                                                        .ProgramCode = "Espirit"
                                                                                                    }
                ' The returned id ties the groups to this tab. For example, if 10 comes back here,
                ' both groups below are written with ParentId 10.
                Dim IdParent As Integer = objRibbonConfiguration.InsertParent(menuOptionsP)
                'Hijos
                Dim menuOptionsC As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                                    {
                                                                                                        .Descripcion = "Administracion de Personal",
                                                                                                        .ParentId = IdParent,
                                                                                                        .Order = 0,
                                                                                                        .ItemType = 1,
                                                                                                        .ProgramCode = "Espirit"
                                                                                                    }

                ' Groups go through the same InsertParent call as tabs; only ParentId and ItemType
                ' differ. Continuing the example, a returned 11 becomes the ParentId of both items
                ' in this group.
                Dim IdRelacionEmpleados As Integer = objRibbonConfiguration.InsertParent(menuOptionsC)
                ' Clear has no effect on this first use; it keeps the same shape as the later
                ' groups.
                items.Clear()
                ' These are lookup keys into the Opcion column of the option-menu catalog, not
                ' captions written directly. They must match the stored text exactly, accents
                ' included.
                items.Add("ABC de Trabajadores")
                items.Add("Relación Empleados")

                ' The catalog is read after the tab and group inserts and read again before each
                ' group, so each loop sees the catalog as it stands at that moment.
                Dim OpcionMenu As Data.DataTable = objRibbonConfiguration.GetOptionMenu
                For Each i As String In items
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' Select returns the matching rows and GetValue(0) takes the first. If several
                    ' rows match, only the first is used. If none match, the array is empty,
                    ' GetValue(0) throws, and the whole builder ends in the Catch below. The
                    ' caption is placed between single quotes in the filter, so any caption
                    ' containing an apostrophe must have it written doubled to keep the expression
                    ' valid.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    ' Column 0 of the catalog row is taken as the option id. A null value there
                    ' makes the conversion throw, which stops the builder the same way a missing
                    ' caption does.
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    ' The item caption comes from column 1 of the catalog row, not from the list
                    ' entry, so the ribbon shows whatever text the catalog holds.
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    ' Item row: ItemType 2, placed under the current group through
                    ' IdRelacionEmpleados and linked to the catalog through MenuOptionId.
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                            {
                                                                                                .Descripcion = Descripcion,
                                                                                                .ItemType = 2,
                                                                                                .MenuOptionId = MenuOptionId,
                                                                                                .Order = 0,
                                                                                                .ParentId = IdRelacionEmpleados,
                                                                                                .ProgramCode = "Espirit"
                                                                                            }

                    ' Each insert is a separate call and nothing in this method undoes earlier
                    ' ones. A failure partway through leaves the tab, its groups and any earlier
                    ' items stored. On the next run the tab guard finds the tab and skips the
                    ' builder, so the partial tab stays as it is.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next

                'Hijos
                menuOptionsC = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                                    {
                                                                                                        .Descripcion = "Contratos",
                                                                                                        .ParentId = IdParent,
                                                                                                        .Order = 0,
                                                                                                        .ItemType = 1,
                                                                                                        .ProgramCode = "Espirit"
                                                                                                    }

                ' The variable is reused for the second group, so from here on items attach to
                ' 'Contratos'. In the running example, a returned 12 replaces 11.
                IdRelacionEmpleados = objRibbonConfiguration.InsertParent(menuOptionsC)
                items.Clear()

                ' Four options for the 'Contratos' group. One of them shares the group's caption,
                ' which causes no clash because this lookup runs against the catalog, not the
                ' ribbon table.
                items.Add("Tipos de Documentos")
                items.Add("Documentos Varios")
                items.Add("Contratos")
                items.Add("Contratos Masivos")
                ' The catalog is re-read with the same query before the second loop.
                OpcionMenu = objRibbonConfiguration.GetOptionMenu
                ' This loop is identical to the first apart from the list contents and the group
                ' id it writes.
                For Each i As String In items
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                            {
                                                                                                .Descripcion = Descripcion,
                                                                                                .ItemType = 2,
                                                                                                .MenuOptionId = MenuOptionId,
                                                                                                .Order = 0,
                                                                                                .ParentId = IdRelacionEmpleados,
                                                                                                .ProgramCode = "Espirit"
                                                                                            }

                    ' Insertion follows list order, and every row is written with Order 0.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next

            End If
        Catch ex As Exception
            ' The error is shown rather than rethrown, with the method name as the title and an
            ' Information icon, so CreaMenuRibbon carries on with the next tab.
            MessageBox.Show(ex.Message, "VerifyEspirit_RecursosHumanos_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the 'Incidencias' tab with a single 'Personal' group holding seven options, 9 rows in
    ''' total when every lookup succeeds.
    ''' </summary>
    Private Sub VerifyEspirit_Incidencias_Ribbon()
        Dim OpcionesMenu As New List(Of String)

        Dim objRibbonConfiguration As New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
        ' Read outside the Try, so failures here propagate as in the other builders.
        Dim dtRibbon As DataTable = objRibbonConfiguration.GetSimpleTable
        Try
            ' CreaMenuRibbon calls this builder before the payroll builder, so this check runs
            ' before that builder writes its own group captioned 'Incidencias'.
            Dim result As Array = dtRibbon.Select("Description = 'Incidencias' and ProgramCode = 'Espirit'")
            If result.Length <= 0 Then
                Dim menuOptions As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                ' Tab row with ParentId 0 and ItemType 0, as in every builder in this file.
                Dim menuOptionsP As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Incidencias",
                                                                                        .ParentId = 0,
                                                                                        .Order = 0,
                                                                                        .ItemType = 0,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }
                ' This id is the parent for the single group below.
                Dim IdParent As Integer = objRibbonConfiguration.InsertParent(menuOptionsP)

                ' The only group of this tab, placed under the tab through IdParent.
                Dim menuOptionsC As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Personal",
                                                                                        .ParentId = IdParent,
                                                                                        .Order = 0,
                                                                                        .ItemType = 1,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }

                ' All seven items attach to this id.
                Dim IdRelacionEmpleados As Integer = objRibbonConfiguration.InsertParent(menuOptionsC)
                OpcionesMenu.Clear()
                ' Seven catalog captions, matched character for character against Opcion. 'Captura
                ' Incapacidade' is looked up exactly as written.
                OpcionesMenu.Add("Captura Ausentismos")
                OpcionesMenu.Add("Captura Incapacidade")
                OpcionesMenu.Add("Captura Vacaciones")
                OpcionesMenu.Add("Captura Hrs. Extra")
                OpcionesMenu.Add("Ausentismos por Fecha")
                OpcionesMenu.Add("Interface Reloj")
                OpcionesMenu.Add("Lista de Asistencia")

                ' A single catalog read is enough because this tab has only one group.
                Dim OpcionMenu As Data.DataTable = objRibbonConfiguration.GetOptionMenu
                For Each i As String In OpcionesMenu
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' A caption missing from the catalog gives an empty array, so GetValue(0)
                    ' throws and the message box appears. By then the tab, the group and the items
                    ' for earlier captions in the list are already stored.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    ' Same item shape as in the other builders: ItemType 2 under the current
                    ' group.
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                            {
                                                                                .Descripcion = Descripcion,
                                                                                .ItemType = 2,
                                                                                .MenuOptionId = MenuOptionId,
                                                                                .Order = 0,
                                                                                .ParentId = IdRelacionEmpleados,
                                                                                .ProgramCode = "Espirit"
                                                                            }

                    ' Rows are inserted in list order.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next

            End If
        Catch ex As Exception
            ' The exception is shown and swallowed, so later builders still run.
            MessageBox.Show(ex.Message, "VerifyEspirit_Incidencias_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the 'Calculo de Nomina' tab, the largest here, with three groups: 'Incidencias' (5
    ''' items), 'Calculo' (10) and 'Procesos Especiales' (3). That is 1 + 3 + 18 = 22 rows when
    ''' every lookup succeeds.
    ''' </summary>
    Private Sub VerifyEspirit_Nomina_Ribbon()
        Dim OpcionesMenu As New List(Of String)

        ' Created outside the Try, like the table read on the next line.
        Dim objRibbonConfiguration As New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
        Dim dtRibbon As DataTable = objRibbonConfiguration.GetSimpleTable
        Try
            ' Guards on the tab caption only; the group captioned 'Incidencias' written below is
            ' not what this check looks for.
            Dim result As Array = dtRibbon.Select("Description = 'Calculo de Nomina' and ProgramCode = 'Espirit'")
            If result.Length <= 0 Then
                Dim menuOptions As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                Dim menuOptionsP As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Calculo de Nomina",
                                                                                        .ParentId = 0,
                                                                                        .Order = 0,
                                                                                        .ItemType = 0,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }
                ' One tab id is shared by all three groups.
                Dim IdParent As Integer = objRibbonConfiguration.InsertParent(menuOptionsP)

                ' This group caption is the same as another builder's tab caption. It differs from
                ' that row by ItemType 1 and by having this tab as its parent.
                Dim menuOptionsC As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Incidencias",
                                                                                        .ParentId = IdParent,
                                                                                        .Order = 0,
                                                                                        .ItemType = 1,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }

                ' IdRelacionEmpleados is reassigned for each group, so it always holds the id of
                ' the group currently being filled.
                Dim IdRelacionEmpleados As Integer = objRibbonConfiguration.InsertParent(menuOptionsC)
                OpcionesMenu.Clear()
                ' Five capture and load options for the first group.
                OpcionesMenu.Add("Capturas x Concepto")
                OpcionesMenu.Add("Capturas x Empleado")
                OpcionesMenu.Add("Capturas Saldos")
                OpcionesMenu.Add("Carga Percep/Deduc")
                OpcionesMenu.Add("Carga Tiempo Extra")

                ' Catalog read for the first group.
                Dim OpcionMenu As Data.DataTable = objRibbonConfiguration.GetOptionMenu
                For Each i As String In OpcionesMenu
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' Same lookup rule as before: the first match wins, and no match throws.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                            {
                                                                                .Descripcion = Descripcion,
                                                                                .ItemType = 2,
                                                                                .MenuOptionId = MenuOptionId,
                                                                                .Order = 0,
                                                                                .ParentId = IdRelacionEmpleados,
                                                                                .ProgramCode = "Espirit"
                                                                            }

                    ' A throw anywhere in this loop ends the builder, so the 'Calculo' and
                    ' 'Procesos Especiales' groups are not created.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next

                'Hijos
                menuOptionsC = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                                    {
                                                                                                        .Descripcion = "Calculo",
                                                                                                        .ParentId = IdParent,
                                                                                                        .Order = 0,
                                                                                                        .ItemType = 1,
                                                                                                        .ProgramCode = "Espirit"
                                                                                                    }

                ' The second group's id replaces the first, so items from here on no longer attach
                ' to the 'Incidencias' group.
                IdRelacionEmpleados = objRibbonConfiguration.InsertParent(menuOptionsC)
                OpcionesMenu.Clear()


                ' Ten options, the longest list in the file. Accented captions such as 'Cálculo
                ' General' must match the catalog exactly as stored.
                OpcionesMenu.Add("Frecuencias de Pago")
                OpcionesMenu.Add("Cálculo General")
                OpcionesMenu.Add("Cálculo Individual")
                OpcionesMenu.Add("Detalle de Nómina")
                OpcionesMenu.Add("Recibos")
                OpcionesMenu.Add("Nomiexcel")
                OpcionesMenu.Add("Bancos Integral")
                OpcionesMenu.Add("Cierre de Nómina")
                OpcionesMenu.Add("Consulta Acumulados")
                OpcionesMenu.Add("Interfase Contable")

                ' Re-read before the second loop, with the same query as the first read.
                OpcionMenu = objRibbonConfiguration.GetOptionMenu

                For Each i As String In OpcionesMenu
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' The lookup runs again for each of the ten captions.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                            {
                                                                                                .Descripcion = Descripcion,
                                                                                                .ItemType = 2,
                                                                                                .MenuOptionId = MenuOptionId,
                                                                                                .Order = 0,
                                                                                                .ParentId = IdRelacionEmpleados,
                                                                                                .ProgramCode = "Espirit"
                                                                                            }

                    ' Items attach to the 'Calculo' group through the reassigned id.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next

                'Hijos
                menuOptionsC = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                                    {
                                                                                                        .Descripcion = "Procesos Especiales",
                                                                                                        .ParentId = IdParent,
                                                                                                        .Order = 0,
                                                                                                        .ItemType = 1,
                                                                                                        .ProgramCode = "Espirit"
                                                                                                    }

                ' Third group id. The two earlier groups keep the ids they were written with.
                IdRelacionEmpleados = objRibbonConfiguration.InsertParent(menuOptionsC)
                OpcionesMenu.Clear()

                ' Three options. 'Cáculo de PTU' is a lookup key and is used exactly as written.
                OpcionesMenu.Add("Cáculo de PTU")
                OpcionesMenu.Add("Cálculo de Aguinaldo")
                OpcionesMenu.Add("Ajuste Anual de ISR")


                ' Re-read for the third group.
                OpcionMenu = objRibbonConfiguration.GetOptionMenu

                For Each i As String In OpcionesMenu
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' A missing caption here leaves the first two groups complete and this one
                    ' partly filled.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                            {
                                                                                                .Descripcion = Descripcion,
                                                                                                .ItemType = 2,
                                                                                                .MenuOptionId = MenuOptionId,
                                                                                                .Order = 0,
                                                                                                .ParentId = IdRelacionEmpleados,
                                                                                                .ProgramCode = "Espirit"
                                                                                            }

                    ' Last inserts of this builder.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next

            End If
        Catch ex As Exception
            ' Shown and swallowed like the other builders' errors.
            MessageBox.Show(ex.Message, "VerifyEspirit_Nomina_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the 'Finiquitos' tab with one group of the same caption holding five options, 7 rows
    ''' in total.
    ''' </summary>
    Private Sub VerifyEspirit_Finiquitos_Ribbon()
        Dim OpcionesMenu As New List(Of String)

        Dim objRibbonConfiguration As New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
        ' Outside the Try, so errors here go to the caller.
        Dim dtRibbon As DataTable = objRibbonConfiguration.GetSimpleTable
        Try
            ' The group below has the same caption as the tab. If the loaded table holds group
            ' rows, a row of either level with this caption and program code satisfies this check.
            Dim result As Array = dtRibbon.Select("Description = 'Finiquitos' and ProgramCode = 'Espirit'")
            If result.Length <= 0 Then
                Dim menuOptions As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                ' Tab row; its caption is what the check above searches for.
                Dim menuOptionsP As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Finiquitos",
                                                                                        .ParentId = 0,
                                                                                        .Order = 0,
                                                                                        .ItemType = 0,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }
                ' Parent id for the single group.
                Dim IdParent As Integer = objRibbonConfiguration.InsertParent(menuOptionsP)
                ' The group repeats the tab caption; it differs from the tab by ItemType 1 and
                ' ParentId.
                Dim menuOptionsC As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Finiquitos",
                                                                                        .ParentId = IdParent,
                                                                                        .Order = 0,
                                                                                        .ItemType = 1,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }

                ' All five items attach under this id.
                Dim IdRelacionEmpleados As Integer = objRibbonConfiguration.InsertParent(menuOptionsC)
                OpcionesMenu.Clear()
                ' The five catalog captions for this group, looked up in list order.
                OpcionesMenu.Add("Tipos de Finiquito")
                OpcionesMenu.Add("Cálculo de Finiquito")
                OpcionesMenu.Add("Nómina Finiquitos")
                OpcionesMenu.Add("Cierre de Finiquito")
                OpcionesMenu.Add("Consulta Finiquito")

                ' Single catalog read for the only group.
                Dim OpcionMenu As Data.DataTable = objRibbonConfiguration.GetOptionMenu
                For Each i As String In OpcionesMenu
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' A caption absent from Opcion throws here and leaves the tab and group stored
                    ' with only the earlier items.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                            {
                                                                                .Descripcion = Descripcion,
                                                                                .ItemType = 2,
                                                                                .MenuOptionId = MenuOptionId,
                                                                                .Order = 0,
                                                                                .ParentId = IdRelacionEmpleados,
                                                                                .ProgramCode = "Espirit"
                                                                            }

                    ' One insert per caption, in list order.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next

            End If
        Catch ex As Exception
            ' Message titled with this method's name, then control returns to CreaMenuRibbon.
            MessageBox.Show(ex.Message, "VerifyEspirit_Finiquitos_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the 'Seguro Social' tab with three groups: 'Seguro Social' (7 items), 'Interface
    ''' IDSE' (1) and 'Interface SUA' (4). That is 1 + 3 + 12 = 16 rows when every lookup succeeds.
    ''' </summary>
    Private Sub VerifyEspirit_SeguroSocial_Ribbon()
        Dim OpcionesMenu As New List(Of String)

        Dim objRibbonConfiguration As New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_RibbonConfiguration
        ' Loaded before the Try, like in the other builders.
        Dim dtRibbon As DataTable = objRibbonConfiguration.GetSimpleTable
        Try
            ' Matches by caption and program code. The first group repeats the tab caption, so the
            ' remark on the 'Finiquitos' check applies here too.
            Dim result As Array = dtRibbon.Select("Description = 'Seguro Social' and ProgramCode = 'Espirit'")
            If result.Length <= 0 Then
                Dim menuOptions As LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                Dim menuOptionsP As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Seguro Social",
                                                                                        .ParentId = 0,
                                                                                        .Order = 0,
                                                                                        .ItemType = 0,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }
                ' This tab id is the parent of all three groups.
                Dim IdParent As Integer = objRibbonConfiguration.InsertParent(menuOptionsP)

                ' First group, captioned the same as the tab.
                Dim menuOptionsC As New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Seguro Social",
                                                                                        .ParentId = IdParent,
                                                                                        .Order = 0,
                                                                                        .ItemType = 1,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }

                ' Holds the current group's id and is reassigned twice below.
                Dim IdRelacionEmpleados As Integer = objRibbonConfiguration.InsertParent(menuOptionsC)
                OpcionesMenu.Clear()
                ' Seven options for the first group, all resolved through the catalog.
                OpcionesMenu.Add("Salarios Minimos")
                OpcionesMenu.Add("Porcentajes de Pagos")
                OpcionesMenu.Add("Registro del UMA")
                OpcionesMenu.Add("Cálculo de Variables")
                OpcionesMenu.Add("Liq. Mensual")
                OpcionesMenu.Add("Liq. Bimestral")
                OpcionesMenu.Add("Movimientos Masivos")

                ' Catalog read for the first group.
                Dim OpcionMenu As Data.DataTable = objRibbonConfiguration.GetOptionMenu
                For Each i As String In OpcionesMenu
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' The first matching catalog row is used, and no match throws.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                            {
                                                                                .Descripcion = Descripcion,
                                                                                .ItemType = 2,
                                                                                .MenuOptionId = MenuOptionId,
                                                                                .Order = 0,
                                                                                .ParentId = IdRelacionEmpleados,
                                                                                .ProgramCode = "Espirit"
                                                                            }

                    ' A throw in this loop leaves both interface groups unbuilt.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next

                'Hijos
                menuOptionsC = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Interface IDSE",
                                                                                        .ParentId = IdParent,
                                                                                        .Order = 0,
                                                                                        .ItemType = 1,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }

                ' Second group id; the following item attaches here instead of to the first group.
                IdRelacionEmpleados = objRibbonConfiguration.InsertParent(menuOptionsC)
                OpcionesMenu.Clear()
                ' The lookup key is spelled 'Interfase', unlike the group caption 'Interface
                ' IDSE'. The catalog is matched on this list text, not on the group caption.
                OpcionesMenu.Add("Interfase IDSE")


                ' Re-read even though this group has only one option.
                OpcionMenu = objRibbonConfiguration.GetOptionMenu
                For Each i As String In OpcionesMenu
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' A loop over a single caption, using the same lookup and insert steps as the
                    ' larger groups.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                            {
                                                                                                .Descripcion = Descripcion,
                                                                                                .ItemType = 2,
                                                                                                .MenuOptionId = MenuOptionId,
                                                                                                .Order = 0,
                                                                                                .ParentId = IdRelacionEmpleados,
                                                                                                .ProgramCode = "Espirit"
                                                                                            }

                    objRibbonConfiguration.InsertChild(menuOptions)
                Next
                'Hijos
                menuOptionsC = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                    {
                                                                                        .Descripcion = "Interface SUA",
                                                                                        .ParentId = IdParent,
                                                                                        .Order = 0,
                                                                                        .ItemType = 1,
                                                                                        .ProgramCode = "Espirit"
                                                                                    }

                ' Third group id; the four SUA options attach here.
                IdRelacionEmpleados = objRibbonConfiguration.InsertParent(menuOptionsC)
                OpcionesMenu.Clear()

                ' Four options, in the order they are inserted.
                OpcionesMenu.Add("Alta de Trabajadores")
                OpcionesMenu.Add("Movimientos")
                OpcionesMenu.Add("Ausentismos")
                OpcionesMenu.Add("Incapacidades")

                ' Catalog read for the last group.
                OpcionMenu = objRibbonConfiguration.GetOptionMenu

                For Each i As String In OpcionesMenu
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo
                    ' A missing caption here leaves the first two groups complete.
                    Dim dr As DataRow = OpcionMenu.Select(String.Format("Opcion = '{0}'", i)).GetValue(0)
                    Dim MenuOptionId As Integer = CType(dr.Item(0), Integer)
                    Dim Descripcion As String = CType(dr.Item(1), String)
                    menuOptions = New LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_RibbonConfigurationInfo With
                                                                                            {
                                                                                                .Descripcion = Descripcion,
                                                                                                .ItemType = 2,
                                                                                                .MenuOptionId = MenuOptionId,
                                                                                                .Order = 0,
                                                                                                .ParentId = IdRelacionEmpleados,
                                                                                                .ProgramCode = "Espirit"
                                                                                            }

                    ' Final inserts of this tab.
                    objRibbonConfiguration.InsertChild(menuOptions)
                Next
            End If
        Catch ex As Exception
            ' Last handler; the message names this method and nothing is rethrown.
            MessageBox.Show(ex.Message, "VerifyEspirit_SeguroSocial_Ribbon : ", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

End Class
End Namespace
