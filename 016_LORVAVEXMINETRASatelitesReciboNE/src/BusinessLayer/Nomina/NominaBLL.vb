' Builds payroll receipts from the rows of a book dataset's header table and stamps them through
' TimbreNominaBAL. GenerarReciboNomina12 splits the rows into groups by trimmed ClaveNomina. For
' each group it fills a NominaEntity, plus a second one for split incapacity concepts, from the
' header columns and movement rows. It totals them with the three CalcularTotales methods and
' stamps them with the operation built by GetOperationInfo. Results go back into each row's
' ErrorMessage and Procesado columns, into CLS_ReciboDAL and into a log record. ConnectionString
' must be set before generating, since it feeds both the DAL and the stamping object.
Imports System.Linq
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports CFDLib.Entities.Complementos.Nomina12
Imports LORVAVEX.MINETRA.CoreFoundation.App.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer.BitacoraNet
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer.SendToGuardata
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer.TimbreFiscal
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer.Dto
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataLayer

Namespace BusinessLayer.Nomina
    ''' <summary>
    ''' Each instance owns one CLS_ReciboDAL and one TimbreNominaBAL, and every receipt generated by
    ''' the instance goes through these two objects, which the ConnectionString property keeps
    ''' pointed at the same database.
    ''' </summary>
    Public Class NominaBLL
        Public Const m_BookDescription As String = ""
        Public Const m_Version As String = "4.4.7.9"
        ''' <summary>
        ''' Key existence checks and the final result updates go through this DAL, and its
        ''' ConnectionString is also the backing value of the public property below.
        ''' </summary>
        Private m_ReciboDAL As New CLS_ReciboDAL
        ''' <summary>
        ''' The getter reads only the DAL's value, while the setter copies the value into both the
        ''' DAL and the stamping object. The stamping object's initializer reads this property
        ''' during construction. Fields initialise in declaration order, so at that point it only
        ''' sees the DAL's initial value, and the setter is what brings the two objects into line
        ''' afterwards.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return m_ReciboDAL.ConnectionString
            End Get
            Set(value As String)
                m_ReciboDAL.ConnectionString = value
                ' Without this line, stamping would keep the connection string the object received
                ' when the instance was constructed.
                TimbreNomina.ConnectionString = value
            End Set
        End Property
        Public Const m_BookName As String = "eRecibos"

        'Objetos para el timbrado
        Private TimbreNomina As TimbreNominaBAL = New TimbreNominaBAL() With {
            .ConnectionString = ConnectionString
        }
        ''' <summary>
        ''' Returns 1 only when every row of the table was visited and the first row carries a log
        ''' id above zero. Returns 0 for a missing or empty table, and also when IdBitacora is blank
        ''' or zero, even if receipts were stamped. The dataset rows are changed in place
        ''' (ErrorMessage, Procesado) so a bound grid can show progress. SplashScreen is only
        ''' touched when ShowSplashScreen is True.
        ''' </summary>
        Public Function GenerarReciboNomina12(ByRef SplashScreen As DevExpress.XtraSplashScreen.SplashScreenManager, ByRef BookDataSet As CLS_BookDataset, Optional ShowSplashScreen As Boolean = True) As Integer
            Try
                If BookDataSet.HeaderTable IsNot Nothing AndAlso BookDataSet.HeaderTable.Rows.Count <> 0 Then
                    Dim oBitacoraBll As New CLS_BitacoraBAL
                    Dim oBitacoraInfo As New CLS_BitacoraInfo
                    Dim ProcessedDocs As Integer = 0
                    Dim IdBitacora As Integer = 0
                    Dim ClaveNomina As String = ""
                    Dim TipoMovimiento As String = ""
                    ' RecibosGenerados and RecordsErr count groups, not rows, across the whole
                    ' run. rowCount counts every row visited so the end of the method can tell
                    ' whether all rows were reached.
                    Dim RecibosGenerados As Integer = 0
                    Dim rowCount As Integer = 0
                    Dim RecordsErr As Integer = 0
                    ' The log id is read from the first row only. A null or blank value keeps 0,
                    ' which later skips the final log update and makes the method return 0.
                    If Not IsDBNull(BookDataSet.HeaderTable.Rows(0)("IdBitacora")) AndAlso Not String.IsNullOrWhiteSpace(BookDataSet.HeaderTable.Rows(0)("IdBitacora")) Then
                        IdBitacora = BookDataSet.HeaderTable.Rows(0)("IdBitacora")
                    End If
                    ' Loaded even when IdBitacora is 0. Its NumRecinosGenerados is saved after
                    ' every group that reaches the stamping step.
                    oBitacoraInfo = oBitacoraBll.GetentityObject(IdBitacora)
                    ' One receipt attempt is made per distinct key. The number of keys is the
                    ' total shown in the splash caption and the target that decides Completo at
                    ' the end.
                    Dim ClavesNomina As String() = GetClaveNomina(BookDataSet.HeaderTable)
                    Dim oOperationInfo As CLS_OperacionInfo
                    For Each ClaveNominaGrupo As String In ClavesNomina
                        ' A fresh operation per group makes the RFC comparison below treat the
                        ' group's first row as a new receiver instead of comparing it with the
                        ' previous group's receiver.
                        oOperationInfo = New CLS_OperacionInfo()
                        ' A blank key must not take the previous group's key.
                        ClaveNomina = ""
                        ' Keys are compared trimmed, the same way GetClaveNomina builds them, so a
                        ' key with surrounding spaces or a null key still finds its rows.
                        Dim _rows As DataRow() = BookDataSet.HeaderTable.Select("", "ClaveNomina", DataViewRowState.CurrentRows).Where(Function(r) r("ClaveNomina").ToString.Trim = ClaveNominaGrupo).ToArray()
                        ' ListaNominas collects the entities stamped together as this group's
                        ' receipt. oNomina12 takes the ordinary concepts; oNomina12Otros receives
                        ' only an incapacity concept whose counterpart is already in oNomina12.
                        Dim ListaNominas As New List(Of NominaEntity)
                        Dim oNomina12 As New NominaEntity
                        Dim oNomina12Otros As New NominaEntity
                        ' Exento and Gravado are Double scratch values used only to decide whether
                        ' a P or S row has any amount. The entities themselves receive Decimal
                        ' values converted from the row.
                        Dim Exento As Double = 0
                        Dim Gravado As Double = 0
                        ' Contador counts only rows that passed the gate below. The receipt is
                        ' built when it reaches the group's row count, so a single failing row
                        ' means the group is never stamped in this run.
                        Dim Contador As Integer = 0
                        For Each row As DataRow In _rows
                            ' Yields to the message loop on every row so a bound grid and the
                            ' splash caption can repaint during long runs. Other UI events can
                            ' also run in the middle of the loop.
                            Application.DoEvents()
                            rowCount += 1
                            If IsDBNull(row("Procesado")) Then
                                ProcessedDocs = 0
                            End If
                            ' A blank TipoMovimiento keeps the value read from the previous row,
                            ' even when that row belonged to another group; a blank ClaveNomina
                            ' keeps the one read earlier in this group.
                            If Not IsDBNull(row.Item("TipoMovimiento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoMovimiento")) Then
                                TipoMovimiento = row.Item("TipoMovimiento")
                            End If
                            If Not IsDBNull(row.Item("ClaveNomina")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ClaveNomina")) Then
                                ClaveNomina = row.Item("ClaveNomina")
                            End If
                            ' The gate needs a movement type and a key, taken from this row or
                            ' carried over, and asks the DAL on every row whether the key already
                            ' has a stored receipt. A key the DAL already reports sends the row to
                            ' the Else branch, which marks the group as processed.
                            If ProcessedDocs = 0 AndAlso Not String.IsNullOrWhiteSpace(TipoMovimiento) AndAlso Not String.IsNullOrWhiteSpace(ClaveNomina) AndAlso IsValid2Continue(ClaveNomina) Then
                                ' This marker is replaced at the end of the group with OK or the
                                ' error text, or by the Else branch if a later row of the group
                                ' fails the gate.
                                row("ErrorMessage") = "Procesando..."
                                Application.DoEvents()
                                If ShowSplashScreen Then
                                    ' The splash is refreshed once per row that passes the gate,
                                    ' so the same caption repeats while a group's rows are being
                                    ' read.
                                    SetTiempoRestante(SplashScreen, ClavesNomina, RecibosGenerados, RecordsErr)
                                End If

                                ' A change of RFC starts a new receiver: the operation header and
                                ' both entities are rebuilt from this row. Entities built for an
                                ' earlier RFC in the same group are replaced, so only the last run
                                ' of rows sharing one RFC reaches the receipt. Rows that repeat
                                ' the previous RFC only add concepts below.
                                If oOperationInfo.Receptor.Rfc <> row("RFC") Then
                                    oOperationInfo = GetOperationInfo(row)
                                    oNomina12 = New NominaEntity
                                    oNomina12Otros = New NominaEntity

                                    With oNomina12
                                        ' Header fields come from the first row of each RFC run;
                                        ' later rows with the same RFC never update them.
                                        .Version = "1.2"

                                        ' TipoNomina is trimmed and set before PeriodicidadPago
                                        ' further down, which reads it to decide the periodicity
                                        ' code.
                                        If Not IsDBNull(row.Item("TipoNomina")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoNomina")) Then
                                            .TipoNomina = row.Item("TipoNomina").ToString.Trim()
                                        End If
                                        ' Dates pass through ParceDateNomina and then CDate. Both
                                        ' parse with the current culture, and any time part of the
                                        ' column is dropped on the way.
                                        If Not IsDBNull(row.Item("FechaPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("FechaPago")) Then
                                            .FechaPago = CDate(ParceDateNomina(row.Item("FechaPago").ToString))
                                        End If
                                        If Not IsDBNull(row.Item("FechaInicialPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("FechaInicialPago")) Then
                                            .FechaInicialPago = CDate(ParceDateNomina(row.Item("FechaInicialPago").ToString))
                                        End If
                                        If Not IsDBNull(row.Item("FechaFinalPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("FechaFinalPago")) Then
                                            .FechaFinalPago = CDate(ParceDateNomina(row.Item("FechaFinalPago").ToString))
                                        End If
                                        ' Non-numeric text in these numeric columns makes CDec
                                        ' throw. That is outside the stamping Try, so it ends the
                                        ' whole run through the outer Catch, not just this group;
                                        ' groups stamped earlier keep their results.
                                        If Not IsDBNull(row.Item("NumDiasPagados")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("NumDiasPagados")) Then
                                            .NumDiasPagados = CDec(row.Item("NumDiasPagados"))
                                        End If
                                        If Not IsDBNull(row.Item("Total")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Total")) Then
                                            .Total = CDec(row.Item("Total"))
                                        End If

                                        ' Emisor
                                        .Emisor = New EmisorEntity
                                        If Not IsDBNull(row.Item("EmisorCurp")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("EmisorCurp")) Then
                                            .Emisor.Curp = row.Item("EmisorCurp").ToString.Trim
                                        End If
                                        If Not IsDBNull(row.Item("RegistroPatronal")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("RegistroPatronal")) Then
                                            .Emisor.RegistroPatronal = row.Item("RegistroPatronal").ToString.Trim
                                        End If
                                        If Not IsDBNull(row.Item("RfcPatronOrigen")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("RfcPatronOrigen")) Then
                                            .Emisor.RfcPatronOrigen = row.Item("RfcPatronOrigen").ToString.Trim
                                        End If
                                        ' EntidadSNCF is created only when OrigenRecurso has a
                                        ' value. Without it, MontoRecursoPropio is ignored even
                                        ' when the column holds an amount.
                                        If Not IsDBNull(row.Item("OrigenRecurso")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OrigenRecurso")) Then
                                            .Emisor.EntidadSNCF = New EntidadSNCFEntity
                                            If Not IsDBNull(row.Item("OrigenRecurso")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OrigenRecurso")) Then
                                                .Emisor.EntidadSNCF.OrigenRecurso = row.Item("OrigenRecurso").ToString.Trim
                                            End If
                                            If Not IsDBNull(row.Item("MontoRecursoPropio")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("MontoRecursoPropio")) Then
                                                .Emisor.EntidadSNCF.MontoRecursoPropio = CDec(row.Item("MontoRecursoPropio").ToString.Trim)
                                            End If
                                        End If

                                        ' Receptor
                                        .Receptor = New ReceptorEntity
                                        If Not IsDBNull(row.Item("CURP")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("CURP")) Then
                                            .Receptor.Curp = row.Item("CURP").ToString.Trim
                                        End If
                                        If Not IsDBNull(row.Item("NumSeguridadSocial")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("NumSeguridadSocial")) Then
                                            .Receptor.NumSeguridadSocial = row.Item("NumSeguridadSocial").ToString.Trim
                                        End If
                                        If Not IsDBNull(row.Item("FechaInicioRelLaboral")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("FechaInicioRelLaboral")) Then
                                            ' A column already typed DateTime is kept as is; any
                                            ' other value goes through CLS_DateTime.ParseExact.
                                            ' IIf evaluates both arguments before choosing, so
                                            ' ParseExact is called on every non-blank value,
                                            ' DateTime values included.
                                            .Receptor.FechaInicioRelLaboral = IIf(GetType(DateTime).Equals(row.Item("FechaInicioRelLaboral").GetType), row.Item("FechaInicioRelLaboral"), CLS_DateTime.ParseExact(row.Item("FechaInicioRelLaboral")))
                                        End If
                                        If Not IsDBNull(row.Item("Antiguedad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Antiguedad")) Then
                                            .Receptor.Antigüedad = row.Item("Antiguedad")
                                        End If
                                        If Not IsDBNull(row.Item("TipoContrato")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoContrato")) Then
                                            ' Catalog codes are fitted to a fixed width by
                                            ' AjustaCaracteres: a short code is left-padded with
                                            ' zeros and a longer one keeps its rightmost
                                            ' characters. So "1" becomes "01", and "101" also
                                            ' becomes "01".
                                            .Receptor.TipoContrato = AjustaCaracteres(row.Item("TipoContrato").ToString, 2)
                                        End If
                                        If Not IsDBNull(row.Item("Sindicalizado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Sindicalizado")) Then
                                            ' AjustaSiNo maps the listed spellings of yes and no
                                            ' to "Sí" and "No"; any other text is stored exactly
                                            ' as read.
                                            .Receptor.Sindicalizado = AjustaSiNo(row.Item("Sindicalizado").ToString)
                                        End If
                                        If Not IsDBNull(row.Item("TipoJornada")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoJornada")) Then
                                            .Receptor.TipoJornada = AjustaCaracteres(row.Item("TipoJornada").ToString, 2)
                                        End If
                                        If Not IsDBNull(row.Item("TipoRegimen")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoRegimen")) Then
                                            .Receptor.TipoRegimen = AjustaCaracteres(row.Item("TipoRegimen").ToString.Trim, 2)
                                        End If
                                        If Not IsDBNull(row.Item("NumEmpleado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("NumEmpleado")) Then
                                            .Receptor.NumEmpleado = row.Item("NumEmpleado").ToString.Trim
                                        End If
                                        If Not IsDBNull(row.Item("Departamento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Departamento")) Then
                                            ' Trimming and collapsing runs of whitespace to one
                                            ' space keeps free-text fields such as Departamento
                                            ' and Puesto single-spaced in the receipt.
                                            .Receptor.Departamento = Regex.Replace(row.Item("Departamento").ToString.Trim, "\s+", " ")
                                        End If
                                        If Not IsDBNull(row.Item("Puesto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Puesto")) Then
                                            .Receptor.Puesto = Regex.Replace(row.Item("Puesto").ToString.Trim, "\s+", " ")
                                        End If
                                        If Not IsDBNull(row.Item("RiesgoPuesto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("RiesgoPuesto")) Then
                                            .Receptor.RiesgoPuesto = AjustaCaracteres(row.Item("RiesgoPuesto").ToString.Trim, 1)
                                        End If
                                        If Not IsDBNull(row.Item("PeriodicidadPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("PeriodicidadPago")) Then
                                            ' Periodicity is forced to "99" when TipoNomina is
                                            ' "E". A blank TipoNomina leaves the property Nothing,
                                            ' which compares unequal to "E", so the row's code is
                                            ' padded as usual.
                                            .Receptor.PeriodicidadPago = IIf(.TipoNomina <> "E", AjustaCaracteres(row.Item("PeriodicidadPago").ToString.Trim, 2), "99")
                                        End If
                                        If Not IsDBNull(row.Item("Banco")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Banco")) Then
                                            .Receptor.Banco = AjustaCaracteres(row.Item("Banco").ToString.Trim, 3)
                                        End If
                                        ' CLABE fills CuentaBancaria first; CuentaBancaria
                                        ' overrides it when both columns have values.
                                        If Not IsDBNull(row.Item("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("CLABE")) Then
                                            .Receptor.CuentaBancaria = row.Item("CLABE").ToString.Trim
                                        End If
                                        If Not IsDBNull(row.Item("CuentaBancaria")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("CuentaBancaria")) Then
                                            .Receptor.CuentaBancaria = row.Item("CuentaBancaria").ToString.Trim
                                        End If
                                        ' An 18-character account clears Banco, so the bank code
                                        ' is only kept with account numbers of any other length,
                                        ' for example a 10-digit account keeps the padded
                                        ' three-digit bank code.
                                        If Not String.IsNullOrEmpty(.Receptor.CuentaBancaria) AndAlso .Receptor.CuentaBancaria.Length = 18 Then
                                            .Receptor.Banco = ""
                                        End If
                                        If Not IsDBNull(row.Item("SalarioBaseCotApor")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SalarioBaseCotApor")) Then
                                            .Receptor.SalarioBaseCotApor = CDec(row.Item("SalarioBaseCotApor"))
                                        End If
                                        If Not IsDBNull(row.Item("SalarioDiarioIntegrado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SalarioDiarioIntegrado")) Then
                                            .Receptor.SalarioDiarioIntegrado = CDec(row.Item("SalarioDiarioIntegrado"))
                                        End If
                                        If Not IsDBNull(row.Item("ClaveEntFed")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ClaveEntFed")) Then
                                            .Receptor.ClaveEntFed = row.Item("ClaveEntFed")
                                        End If
                                        If Not IsDBNull(row.Item("SubRFCLabora")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SubRFCLabora")) Then
                                            ' RFCs and percentages are paired by position. With
                                            ' SubRFCLabora "A|B|C" and SubPorcentajeTiempo
                                            ' "60|40", two subcontracts are added and C is
                                            ' skipped. A null percentage column reads as one empty
                                            ' item, so only the first RFC is kept, with Val("")
                                            ' giving 0.
                                            .Receptor.SubContrataciones = New List(Of SubContratacionEntity)
                                            Dim RFCs = row.Item("SubRFCLabora").ToString.Trim.Split("|"c)
                                            Dim PorcentageTiempoLaborado = row.Item("SubPorcentajeTiempo").ToString.Trim.Split("|"c)
                                            If RFCs IsNot Nothing AndAlso RFCs.Length > 0 AndAlso PorcentageTiempoLaborado IsNot Nothing AndAlso PorcentageTiempoLaborado.Length > 0 Then
                                                Dim iRow As Integer
                                                For iRow = 0 To RFCs.Length - 1
                                                    Dim subcntrt As New SubContratacionEntity

                                                    If RFCs.Length > iRow AndAlso PorcentageTiempoLaborado.Length > iRow Then
                                                        subcntrt.RfcLabora = RFCs(iRow)
                                                        ' Val reads the leading number of the text and
                                                        ' yields 0 when there is none, so malformed
                                                        ' percentages do not throw here.
                                                        subcntrt.PorcentajeTiempo = Val(PorcentageTiempoLaborado(iRow))
                                                        .Receptor.SubContrataciones.Add(subcntrt)
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End With

                                    ' oNomina12Otros starts as a copy of the freshly filled
                                    ' header, made before any concept from this row is added, so a
                                    ' split receipt carries the same employee and employer data.
                                    oNomina12Otros = CLS_Reflection.CopyPropertyValues(oNomina12)
                                End If

                                Select Case TipoMovimiento.Trim.ToUpper()
                                    Case "P", "S" 'Percepciones 
                                        If row("TipoPercepcion_Deduccion").ToString.Trim = "014" Then
                                            Exit Select
                                        End If

                                        If oNomina12.Percepciones Is Nothing Then
                                            oNomina12.Percepciones = New PercepcionesEntity
                                            oNomina12.Percepciones.Percepciones = New List(Of PercepcionEntity)
                                        End If
                                        ' The perception list is created even when no line ends up
                                        ' being added. A P or S row whose amounts are both zero or
                                        ' null adds no perception line but can still feed the
                                        ' separation or retirement blocks below.
                                        If Not IsDBNull(row.Item("TipoPercepcion_Deduccion")) Then
                                            ' Reset for each row so an amount read from a previous
                                            ' row cannot make this row look non-zero.
                                            Exento = 0
                                            Gravado = 0
                                            If Not IsDBNull(row.Item("ImporteExento")) Then
                                                Exento = row.Item("ImporteExento")
                                            End If
                                            If Not IsDBNull(row.Item("ImporteGravado")) Then
                                                Gravado = row.Item("ImporteGravado")
                                            End If
                                            If Exento <> 0 OrElse Gravado <> 0 Then
                                                Dim oPercepcion As New PercepcionEntity
                                                With oPercepcion
                                                    If Not IsDBNull(row.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Clave")) Then
                                                        .Clave = row.Item("Clave").ToString
                                                    End If
                                                    If Not IsDBNull(row.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Concepto")) Then
                                                        .Concepto = Regex.Replace(row.Item("Concepto").ToString.Trim, "\s+", " ")
                                                    End If
                                                    If Not IsDBNull(row.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteExento")) Then
                                                        .ImporteExento = CDec(row.Item("ImporteExento"))
                                                    End If
                                                    If Not IsDBNull(row.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteGravado")) Then
                                                        .ImporteGravado = CDec(row.Item("ImporteGravado"))
                                                    End If
                                                    If Not IsDBNull(row.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoPercepcion_Deduccion")) Then
                                                        .TipoPercepcion = AjustaCaracteres(row.Item("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                                    End If
                                                End With
                                                oNomina12.Percepciones.Percepciones.Add(oPercepcion)
                                            End If
                                        End If

                                        ' A null type code reads as an empty string here, so such
                                        ' rows fall into the separation case together with 022,
                                        ' 023 and 025.
                                        Select Case row("TipoPercepcion_Deduccion").ToString.Trim
                                            Case "022", "023", "025", ""
                                                ' Separation data accumulates across rows:
                                                ' TotalPagado and both income amounts are summed.
                                                ' Years of service and last monthly salary take the
                                                ' latest row's values. Rows whose SepTotalPagado is
                                                ' zero are ignored.
                                                If Not IsDBNull(row.Item("SepTotalPagado")) AndAlso Not row.Item("SepTotalPagado") = 0 Then
                                                    If oNomina12.Percepciones.SeparacionIndemnizacion Is Nothing Then
                                                        oNomina12.Percepciones.SeparacionIndemnizacion = New SeparacionIndemnizacionEntity
                                                    End If

                                                    With oNomina12.Percepciones.SeparacionIndemnizacion

                                                        If Not IsDBNull(row.Item("SepTotalPagado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SepTotalPagado")) Then
                                                            .TotalPagado += row.Item("SepTotalPagado")
                                                        End If

                                                        If Not IsDBNull(row.Item("SepNumAniosServicio")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SepNumAniosServicio")) Then
                                                            .NumAñosServicio = CInt(row.Item("SepNumAniosServicio"))
                                                        End If

                                                        If Not IsDBNull(row.Item("SepUltimoSueldoMensOrd")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SepUltimoSueldoMensOrd")) Then
                                                            .UltimoSueldoMensOrd = CDec(row.Item("SepUltimoSueldoMensOrd"))
                                                        End If

                                                        If Not IsDBNull(row.Item("SepIngresoAcumulable")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SepIngresoAcumulable")) Then
                                                            .IngresoAcumulable += row.Item("SepIngresoAcumulable")
                                                        End If

                                                        If Not IsDBNull(row.Item("SepIngresoNoAcumulable")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("SepIngresoNoAcumulable")) Then
                                                            .IngresoNoAcumulable += row.Item("SepIngresoNoAcumulable")
                                                        End If
                                                    End With
                                                End If

                                            ' Each 039 row replaces the whole retirement block, so
                                            ' only the last such row of the RFC run is kept.
                                            Case "039"
                                                'Jubilaciones Pensiones o Retiroes 

                                                If oNomina12.Percepciones Is Nothing Then
                                                    oNomina12.Percepciones = New PercepcionesEntity
                                                End If

                                                oNomina12.Percepciones.JubilacionPensionRetiro = New JubilacionPensionRetiroEntity()

                                                With oNomina12.Percepciones.JubilacionPensionRetiro

                                                    If Not IsDBNull(row.Item("JubTotalPagado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubTotalPagado")) Then
                                                        .TotalUnaExhibicion = CDec(row.Item("JubTotalPagado"))
                                                    End If

                                                    If Not IsDBNull(row.Item("JubTotalParcialidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubTotalParcialidad")) Then
                                                        .TotalParcialidad = CDec(row.Item("JubTotalParcialidad"))
                                                    End If

                                                    If Not IsDBNull(row.Item("JubMontoDiario")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubMontoDiario")) Then
                                                        .MontoDiario = CDec(row.Item("JubMontoDiario"))
                                                    End If

                                                    If Not IsDBNull(row.Item("JubIngresoAcumulable")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubIngresoAcumulable")) Then
                                                        .IngresoAcumulable = CDec(row.Item("JubIngresoAcumulable"))
                                                    End If

                                                    If Not IsDBNull(row.Item("JubIngresoNoAcumulable")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubIngresoNoAcumulable")) Then
                                                        .IngresoNoAcumulable = CDec(row.Item("JubIngresoNoAcumulable"))
                                                    End If

                                                End With
                                        End Select
                                    Case "D" 'Deducciones
                                        If row("TipoPercepcion_Deduccion").ToString.Trim = "006" Then
                                            Exit Select
                                        End If

                                        If oNomina12.Deducciones Is Nothing Then
                                            oNomina12.Deducciones = New DeduccionesEntity
                                            oNomina12.Deducciones.Deducciones = New List(Of DeduccionEntity)
                                        End If

                                        ' The deduction amount is the sum of both amount columns.
                                        ' For example, exento 0 and gravado 150.50 give an Importe
                                        ' of 150.50.
                                        Dim oDeduccion As New DeduccionEntity
                                        With oDeduccion
                                            If Not IsDBNull(row.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Clave")) Then
                                                .Clave = row.Item("Clave").ToString
                                            End If
                                            If Not IsDBNull(row.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Concepto")) Then
                                                .Concepto = Regex.Replace(row.Item("Concepto").ToString.Trim, "\s+", " ")
                                            End If
                                            If Not IsDBNull(row.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteExento")) Then
                                                .Importe += row.Item("ImporteExento")
                                            End If
                                            If Not IsDBNull(row.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteGravado")) Then
                                                .Importe += row.Item("ImporteGravado")
                                            End If
                                            If Not IsDBNull(row.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoPercepcion_Deduccion")) Then
                                                .TipoDeduccion = AjustaCaracteres(row.Item("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                            End If
                                        End With
                                        oNomina12.Deducciones.Deducciones.Add(oDeduccion)

                                    Case "I"
                                        Select Case row("TipoPercepcion_Deduccion").ToString.Trim
                                            Case "014"
                                                Dim oDestNomina As NominaEntity = IIf(ExisteConcepto(oNomina12, "D", "006"), oNomina12Otros, oNomina12)
                                                If oDestNomina.Percepciones Is Nothing Then
                                                    oDestNomina.Percepciones = New PercepcionesEntity
                                                    oDestNomina.Percepciones.Percepciones = New List(Of PercepcionEntity)
                                                End If

                                                Dim oPercepcion As New PercepcionEntity
                                                With oPercepcion
                                                    If Not IsDBNull(row.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Clave")) Then
                                                        .Clave = row.Item("Clave").ToString
                                                    End If
                                                    If Not IsDBNull(row.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Concepto")) Then
                                                        .Concepto = Regex.Replace(row.Item("Concepto").ToString.Trim, "\s+", " ")
                                                    End If
                                                    If Not IsDBNull(row.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteExento")) Then
                                                        .ImporteExento = CDec(row.Item("ImporteExento"))
                                                    End If
                                                    If Not IsDBNull(row.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteGravado")) Then
                                                        .ImporteGravado = CDec(row.Item("ImporteGravado"))
                                                    End If
                                                    If Not IsDBNull(row.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoPercepcion_Deduccion")) Then
                                                        .TipoPercepcion = AjustaCaracteres(row.Item("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                                    End If
                                                End With
                                                oDestNomina.Percepciones.Percepciones.Add(oPercepcion)

                                                ' Only one incapacity record is kept per entity. The
                                                ' first row sets type, days and discount; later rows
                                                ' only add their discount to it. For example,
                                                ' discounts of 100 and 50 give one record of 150
                                                ' with the first row's type and days.
                                                If oDestNomina.Incapacidades Is Nothing Then
                                                    oDestNomina.Incapacidades = New List(Of IncapacidadEntity)
                                                End If

                                                If oDestNomina.Incapacidades.Count = 0 Then
                                                    Dim oIncapacidad As New IncapacidadEntity
                                                    With oIncapacidad
                                                        If Not IsDBNull(row.Item("DescuentoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DescuentoIncapacidad")) Then
                                                            .ImporteMonetario = CDec(row.Item("DescuentoIncapacidad"))
                                                        End If
                                                        If Not IsDBNull(row.Item("TipoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoIncapacidad")) Then
                                                            .TipoIncapacidad = AjustaCaracteres(row.Item("TipoIncapacidad").ToString, 2)
                                                        End If
                                                        If Not IsDBNull(row.Item("DiasIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DiasIncapacidad")) Then
                                                            .DiasIncapacidad = CInt(row.Item("DiasIncapacidad"))
                                                        End If
                                                    End With
                                                    oDestNomina.Incapacidades.Add(oIncapacidad)
                                                Else
                                                    If Not IsDBNull(row.Item("DescuentoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DescuentoIncapacidad")) Then
                                                        oDestNomina.Incapacidades(0).ImporteMonetario += row.Item("DescuentoIncapacidad")
                                                    End If
                                                End If

                                                If Not IsDBNull(row.Item("TipoOtroPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoOtroPago")) AndAlso row.Item("TipoOtroPago").ToString.Equals("002") Then
                                                    If oDestNomina.OtrosPagos Is Nothing Then
                                                        oDestNomina.OtrosPagos = New List(Of OtroPagoEntity)
                                                    End If
                                                    Dim oOtroPago As New OtroPagoEntity
                                                    With oOtroPago
                                                        If Not IsDBNull(row.Item("TipoOtroPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoOtroPago")) Then
                                                            .TipoOtroPago = row.Item("TipoOtroPago")
                                                        End If
                                                        If Not IsDBNull(row.Item("OtroPagoClave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OtroPagoClave")) Then
                                                            .Clave = row.Item("OtroPagoClave")
                                                        End If
                                                        If Not IsDBNull(row.Item("OtroPagoConcepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OtroPagoConcepto")) Then
                                                            .Concepto = row.Item("OtroPagoConcepto")
                                                        End If
                                                        If Not IsDBNull(row.Item("OtroPagoImporte")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OtroPagoImporte")) Then
                                                            .Importe = CDec(row.Item("OtroPagoImporte"))
                                                        End If
                                                        If Not IsDBNull(row.Item("OtroPagoSubsidioCausado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OtroPagoSubsidioCausado")) AndAlso .TipoOtroPago = "002" Then
                                                            .SubsidioAlEmpleo = New SubsidioAlEmpleoEntity
                                                            .SubsidioAlEmpleo.SubsidioCausado = CDec(row.Item("OtroPagoSubsidioCausado"))
                                                        End If

                                                    End With
                                                    oDestNomina.OtrosPagos.Add(oOtroPago)
                                                End If

                                            Case "006"
                                                Dim oDestNomina As NominaEntity = IIf(ExisteConcepto(oNomina12, "P", "014"), oNomina12Otros, oNomina12)
                                                If oDestNomina.Deducciones Is Nothing Then
                                                    oDestNomina.Deducciones = New DeduccionesEntity
                                                    oDestNomina.Deducciones.Deducciones = New List(Of DeduccionEntity)
                                                End If

                                                Dim oDeduccion As New DeduccionEntity
                                                With oDeduccion
                                                    If Not IsDBNull(row.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Clave")) Then
                                                        .Clave = row.Item("Clave").ToString
                                                    End If
                                                    If Not IsDBNull(row.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Concepto")) Then
                                                        .Concepto = Regex.Replace(row.Item("Concepto").ToString.Trim, "\s+", " ")
                                                    End If
                                                    If Not IsDBNull(row.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteExento")) Then
                                                        .Importe += row.Item("ImporteExento")
                                                    End If
                                                    If Not IsDBNull(row.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteGravado")) Then
                                                        .Importe += row.Item("ImporteGravado")
                                                    End If
                                                    If Not IsDBNull(row.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoPercepcion_Deduccion")) Then
                                                        .TipoDeduccion = AjustaCaracteres(row.Item("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                                    End If
                                                End With
                                                oDestNomina.Deducciones.Deducciones.Add(oDeduccion)

                                                ' The same single-record rule as for 014 applies, on
                                                ' whichever entity received the deduction.
                                                If oDestNomina.Incapacidades Is Nothing Then
                                                    oDestNomina.Incapacidades = New List(Of IncapacidadEntity)
                                                End If

                                                If oDestNomina.Incapacidades.Count = 0 Then
                                                    Dim oIncapacidad As New IncapacidadEntity
                                                    With oIncapacidad
                                                        If Not IsDBNull(row.Item("DescuentoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DescuentoIncapacidad")) Then
                                                            .ImporteMonetario = CDec(row.Item("DescuentoIncapacidad"))
                                                        End If
                                                        If Not IsDBNull(row.Item("TipoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoIncapacidad")) Then
                                                            .TipoIncapacidad = AjustaCaracteres(row.Item("TipoIncapacidad").ToString, 2)
                                                        End If
                                                        If Not IsDBNull(row.Item("DiasIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DiasIncapacidad")) Then
                                                            .DiasIncapacidad = CInt(row.Item("DiasIncapacidad"))
                                                        End If
                                                    End With
                                                    oDestNomina.Incapacidades.Add(oIncapacidad)
                                                Else
                                                    If Not IsDBNull(row.Item("DescuentoIncapacidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DescuentoIncapacidad")) Then
                                                        oDestNomina.Incapacidades(0).ImporteMonetario += row.Item("DescuentoIncapacidad")
                                                    End If
                                                End If
                                        End Select

                                    ' Each H row adds its own perception line carrying one
                                    ' overtime entry. Rows with the same code are not merged into
                                    ' one line.
                                    Case "H"
                                        'Horas extra

                                        If oNomina12.Percepciones Is Nothing Then
                                            oNomina12.Percepciones = New PercepcionesEntity
                                            oNomina12.Percepciones.Percepciones = New List(Of PercepcionEntity)
                                        End If

                                        Dim oPercepcion As New PercepcionEntity
                                        Dim oHorasExtra As HorasExtraEntity
                                        With oPercepcion
                                            If Not IsDBNull(row.Item("Clave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Clave")) Then
                                                .Clave = row.Item("Clave").ToString
                                            End If
                                            If Not IsDBNull(row.Item("Concepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("Concepto")) Then
                                                .Concepto = Regex.Replace(row.Item("Concepto").ToString.Trim, "\s+", " ")
                                            End If
                                            If Not IsDBNull(row.Item("ImporteExento")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteExento")) Then
                                                .ImporteExento = CDec(row.Item("ImporteExento"))
                                            End If
                                            If Not IsDBNull(row.Item("ImporteGravado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImporteGravado")) Then
                                                .ImporteGravado = CDec(row.Item("ImporteGravado"))
                                            End If
                                            If Not IsDBNull(row.Item("TipoPercepcion_Deduccion")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoPercepcion_Deduccion")) Then
                                                .TipoPercepcion = AjustaCaracteres(row.Item("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                            End If
                                        End With
                                        oNomina12.Percepciones.Percepciones.Add(oPercepcion)

                                        oPercepcion.HorasExtra = New List(Of HorasExtraEntity)
                                        oHorasExtra = New HorasExtraEntity
                                        With oHorasExtra
                                            If Not IsDBNull(row.Item("DiasHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("DiasHorasExtra")) Then
                                                .Dias = CInt(row.Item("DiasHorasExtra"))
                                            End If
                                            If Not IsDBNull(row.Item("HorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("HorasExtra")) Then
                                                .HorasExtra = CInt(row.Item("HorasExtra"))
                                            End If
                                            If Not IsDBNull(row.Item("ImportePagadoHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("ImportePagadoHorasExtra")) Then
                                                .ImportePagado = CDec(row.Item("ImportePagadoHorasExtra"))
                                            End If
                                            If Not IsDBNull(row.Item("TipoHorasExtra")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoHorasExtra")) Then
                                                .TipoHoras = AjustaCaracteres(row.Item("TipoHorasExtra").ToString.Trim, 2)
                                            End If
                                        End With
                                        oPercepcion.HorasExtra.Add(oHorasExtra)

                                    ' J rows only replace the retirement block. Unlike perceptions
                                    ' with code 039, they add no perception line, so their amounts
                                    ' do not enter TotalPercepciones.
                                    Case "J"
                                        'Jubilaciones Pensiones o Retiroes 

                                        If oNomina12.Percepciones Is Nothing Then
                                            oNomina12.Percepciones = New PercepcionesEntity
                                            oNomina12.Percepciones.Percepciones = New List(Of PercepcionEntity)
                                        End If

                                        oNomina12.Percepciones.JubilacionPensionRetiro = New JubilacionPensionRetiroEntity()

                                        With oNomina12.Percepciones.JubilacionPensionRetiro

                                            If Not IsDBNull(row.Item("JubTotalPagado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubTotalPagado")) Then
                                                .TotalUnaExhibicion = CDec(row.Item("JubTotalPagado"))
                                            End If

                                            If Not IsDBNull(row.Item("JubTotalParcialidad")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubTotalParcialidad")) Then
                                                .TotalParcialidad = CDec(row.Item("JubTotalParcialidad"))
                                            End If

                                            If Not IsDBNull(row.Item("JubMontoDiario")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubMontoDiario")) Then
                                                .MontoDiario = CDec(row.Item("JubMontoDiario"))
                                            End If

                                            If Not IsDBNull(row.Item("JubIngresoAcumulable")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubIngresoAcumulable")) Then
                                                .IngresoAcumulable = CDec(row.Item("JubIngresoAcumulable"))
                                            End If

                                            If Not IsDBNull(row.Item("JubIngresoNoAcumulable")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("JubIngresoNoAcumulable")) Then
                                                .IngresoNoAcumulable = CDec(row.Item("JubIngresoNoAcumulable"))
                                            End If

                                        End With
                                    ' Each O row adds one other-payment entry. SubsidioAlEmpleo is
                                    ' attached only for type 002 and CompensacionSaldosAFavor only
                                    ' for type 004, the latter even when its amount columns are
                                    ' blank. Both type comparisons are untrimmed.
                                    Case "O"
                                        'Otros pagos

                                        If oNomina12.OtrosPagos Is Nothing Then
                                            oNomina12.OtrosPagos = New List(Of OtroPagoEntity)
                                        End If

                                        Dim oOtroPago As New OtroPagoEntity
                                        With oOtroPago
                                            If Not IsDBNull(row.Item("TipoOtroPago")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("TipoOtroPago")) Then
                                                .TipoOtroPago = row.Item("TipoOtroPago")
                                            End If
                                            If Not IsDBNull(row.Item("OtroPagoClave")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OtroPagoClave")) Then
                                                .Clave = row.Item("OtroPagoClave")
                                            End If
                                            If Not IsDBNull(row.Item("OtroPagoConcepto")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OtroPagoConcepto")) Then
                                                .Concepto = row.Item("OtroPagoConcepto")
                                            End If
                                            If Not IsDBNull(row.Item("OtroPagoImporte")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OtroPagoImporte")) Then
                                                .Importe = CDec(row.Item("OtroPagoImporte"))
                                            End If
                                            If Not IsDBNull(row.Item("OtroPagoSubsidioCausado")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("OtroPagoSubsidioCausado")) AndAlso .TipoOtroPago = "002" Then
                                                .SubsidioAlEmpleo = New SubsidioAlEmpleoEntity
                                                .SubsidioAlEmpleo.SubsidioCausado = CDec(row.Item("OtroPagoSubsidioCausado"))
                                            End If
                                            If Not IsDBNull(row.Item("TipoOtroPago")) AndAlso row.Item("TipoOtroPago") = "004" Then
                                                .CompensacionSaldosAFavor = New CompensacionSaldosAFavorEntity
                                                If Not IsDBNull(row.Item("CompensacionSaldoAFavor")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("CompensacionSaldoAFavor")) Then
                                                    .CompensacionSaldosAFavor.SaldoAFavor = CDec(row.Item("CompensacionSaldoAFavor"))
                                                End If
                                                If Not IsDBNull(row.Item("CompensacionAnio")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("CompensacionAnio")) Then
                                                    .CompensacionSaldosAFavor.Año = CInt(row.Item("CompensacionAnio"))
                                                End If
                                                If Not IsDBNull(row.Item("CompensacionRemanenteSalFav")) AndAlso Not String.IsNullOrWhiteSpace(row.Item("CompensacionRemanenteSalFav")) Then
                                                    .CompensacionSaldosAFavor.RemanenteSalFav = CDec(row.Item("CompensacionRemanenteSalFav"))
                                                End If
                                            End If

                                        End With
                                        oNomina12.OtrosPagos.Add(oOtroPago)
                                End Select


                                'Excepciones
                                'Cuando se quieran generar recibos de nomina para un empleado en los que se
                                'incluyan Percepciones o Deducciones mayores a cero (0) y al mismo tiempo
                                'Otros Pagos, no se podrá incluir más de un recibo para el mismo empleado 
                                'siempre y cuando la clave del tipo de nómina sea la misma para ese empleado.
                                'En caso de que existan más de un recibo de nómina para un empleado y estos
                                'sean de diferente clave del tipo de nómina, se deberá agregar una nómina
                                'adicional para ese tipo y clave del tipo de nómina generándose en total una factura
                                'CFDI por empleado y por clave de tipo de nómina.


                                Contador += 1
                                ' The receipt is built on the group's last row, and only if every
                                ' row passed the gate. Each entity is totalled and included only
                                ' when it has perceptions, deductions or other payments, so
                                ' oNomina12Otros is stamped only when a concept was split off.
                                If _rows.Length = Contador Then
                                    If oNomina12.Percepciones IsNot Nothing OrElse oNomina12.Deducciones IsNot Nothing OrElse oNomina12.OtrosPagos IsNot Nothing Then
                                        ' These methods add to the entity's running totals, so
                                        ' each entity must be totalled exactly once. Calling them
                                        ' again would double the sums.
                                        CalcularTotalesPercepciones(oNomina12)
                                        CalcularTotalesDeducciones(oNomina12)
                                        CalcularTotalesOtrosPagos(oNomina12)
                                        ' ListaNominas is created fresh for each group, so it
                                        ' holds at most these two entities.
                                        ListaNominas.Add(oNomina12)
                                    End If

                                    If oNomina12Otros.Percepciones IsNot Nothing OrElse oNomina12Otros.Deducciones IsNot Nothing OrElse oNomina12Otros.OtrosPagos IsNot Nothing Then
                                        CalcularTotalesPercepciones(oNomina12Otros)
                                        CalcularTotalesDeducciones(oNomina12Otros)
                                        CalcularTotalesOtrosPagos(oNomina12Otros)
                                        ListaNominas.Add(oNomina12Otros)
                                    End If


                                    ' Stamping needs an operation with EntregarA set. If it is
                                    ' missing, nothing is stamped and the group's rows keep the
                                    ' "Procesando..." marker with Procesado unchanged.
                                    If oOperationInfo IsNot Nothing AndAlso oOperationInfo.EntregarA IsNot Nothing AndAlso (oNomina12 IsNot Nothing Or oNomina12Otros IsNot Nothing) Then
                                        ' ErrHasOccurred decides every row's result in the loop
                                        ' below; ErrMessage stays empty on success.
                                        Dim ErrHasOccurred As Boolean = False
                                        Dim ErrMessage As String = String.Empty
                                        Dim _Comprobante As CLS_ComprobanteInfo = Nothing
                                        Try
                                            ' Both entities go into a single stamping call, which
                                            ' returns one comprobante for the whole group.
                                            _Comprobante = TimbreNomina.CreateCfdWithLorvavexLibrary2(oOperationInfo, ListaNominas)

                                            ' Automatic sending is tried only when the result
                                            ' carries a UUID. SendRecibo2Guardata swallows its own
                                            ' errors, so a failed send never marks the group as
                                            ' failed.
                                            If _Comprobante IsNot Nothing AndAlso Not String.IsNullOrEmpty(_Comprobante.UUID) Then
                                                'Envíar el recibo si el envío automático se activó en la configuración
                                                SendRecibo2Guardata(_Comprobante.Id, _Comprobante.ComprobanteBookId)
                                            End If

                                            ' RecibosGenerados counts every stamping call that did
                                            ' not throw, whether or not a UUID came back.
                                            RecibosGenerados += 1
                                        Catch ex As Exception
                                            RecordsErr += 1
                                            ErrMessage = ex.Message
                                            ' The error text is cut to its first 3999 characters
                                            ' before it is stored in the rows and passed to the
                                            ' DAL.
                                            If ErrMessage.Length > 3999 Then
                                                ErrMessage = ErrMessage.Substring(0, 3999)
                                            End If
                                            ' The error is written to the current row here and
                                            ' then again to every row of the group in the loop
                                            ' below.
                                            row("ErrorMessage") = ErrMessage
                                            ErrHasOccurred = True
                                        End Try

                                        Dim allDocuments As String = ""
                                        ' Every row of the group shares one outcome. Num_Doc
                                        ' values are joined as "D1, D2, D3", and Procesado becomes
                                        ' 1 on success or 0 on error.
                                        For Each row2 As DataRow In _rows
                                            allDocuments &= IIf(String.IsNullOrEmpty(allDocuments), row2("Num_Doc"), ", " & row2("Num_Doc"))
                                            row2("ErrorMessage") = IIf(ErrHasOccurred, ErrMessage, "OK")
                                            row2("Procesado") = IIf(ErrHasOccurred, 0, 1)
                                        Next
                                        If Not ErrHasOccurred Then
                                            ' On success the DAL records both comprobante ids, the
                                            ' joined documents and the folio as series followed by
                                            ' number; for example, series "R" with number 15 gives
                                            ' "R15".
                                            m_ReciboDAL.Update(_Comprobante.Id, _Comprobante.ComprobanteBookId, allDocuments, String.Format("{0}{1}", _Comprobante.FolioSeries, _Comprobante.FolioNumber), _Comprobante.FolioSeries, _Comprobante.FolioNumber)
                                        Else
                                            ' On failure only the error text and the joined
                                            ' documents are passed to the DAL.
                                            m_ReciboDAL.Update(ErrMessage, allDocuments)
                                        End If
                                        ' The log record is saved after every group that reaches
                                        ' stamping, so the stored count stays current even if a
                                        ' later group throws out of the method.
                                        oBitacoraInfo.NumRecinosGenerados = RecibosGenerados
                                        oBitacoraBll.Save(oBitacoraInfo)
                                        Application.DoEvents()
                                    End If
                                End If
                            Else
                                ' Any row of a group that fails the gate marks every row of the
                                ' group. Rows that already have Procesado = 1 are left as they
                                ' are. Only a key that already has a receipt sets Procesado = 1; a
                                ' blank movement type or key leaves the rows open.
                                If IsDBNull(row("Procesado")) OrElse row("Procesado") <> 1 Then
                                    ' These group-wide messages also replace the "Procesando..."
                                    ' marker on rows that passed the gate earlier. A later row of
                                    ' the same group that passes will set the marker again without
                                    ' a receipt ever being built.
                                    Dim SinDatos As Boolean = String.IsNullOrWhiteSpace(TipoMovimiento) OrElse String.IsNullOrWhiteSpace(ClaveNomina)
                                    For Each row2 As DataRow In _rows
                                        row2("ErrorMessage") = If(SinDatos, "Tipo de movimiento o clave de nómina vacíos.", "Este recibo ya fue procesado.")
                                        If Not SinDatos Then row2("Procesado") = 1
                                    Next
                                End If
                            End If
                        Next
                    Next


                    If rowCount = BookDataSet.HeaderTable.Rows.Count AndAlso IdBitacora > 0 Then
                        ' Failures while saving the final log state are swallowed, and 1 is still
                        ' returned.
                        Try
                            Dim Ahora As DateTime = Now
                            ' The time is rebuilt from its parts to drop fractions of a second
                            ' before it is saved.
                            oBitacoraInfo.FechaGeneracion = New DateTime(Ahora.Year, Ahora.Month, Ahora.Day, Ahora.Hour, Ahora.Minute, Ahora.Second)
                            ' Completo is True only when the number of receipts equals the number
                            ' of distinct keys, so any failed, skipped or already processed key
                            ' leaves it False.
                            If RecibosGenerados = ClavesNomina.Length Then
                                oBitacoraInfo.Completo = True
                            Else
                                oBitacoraInfo.Completo = False
                            End If
                            oBitacoraBll.Save(oBitacoraInfo)
                        Catch ex As Exception
                        End Try
                        Return 1
                    End If

                End If
                ' Also reached when the log id is 0 or not every row was visited, even after
                ' receipts were stamped.
                Return 0
            Catch ex As Exception
                ' Rethrows as a plain Exception carrying only the message, so callers receive the
                ' text but not the original exception type or stack trace. Rows and receipts
                ' already stamped keep their results.
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Calcula los totales de las percepciones
        ''' </summary>
        ''' <param name="Nomina"></param>
        Public Sub CalcularTotalesPercepciones(Nomina As NominaEntity)
            If Nomina.Percepciones IsNot Nothing AndAlso Nomina.Percepciones.Percepciones IsNot Nothing AndAlso Nomina.Percepciones.Percepciones.Count > 0 Then
                For Each Percepcion As PercepcionEntity In Nomina.Percepciones.Percepciones
                    Select Case Percepcion.TipoPercepcion
                        Case "022", "023", "025"
                            'Percepciones.SeparacionIndemnizacion
                            'Percepciones.TotalSeparacionIndemnizacion
                            Nomina.Percepciones.TotalSeparacionIndemnizacion += Percepcion.ImporteGravado + Percepcion.ImporteExento
                        Case "039", "044"
                            'Percepciones.JubilacionPensionRetiro 
                            'Percepciones.TotalJubilacionPensionRetiro
                            Nomina.Percepciones.TotalJubilacionPensionRetiro += Percepcion.ImporteGravado + Percepcion.ImporteExento

                        Case Else
                            'Percepciones.TotalSueldos
                            Nomina.Percepciones.TotalSueldos += Percepcion.ImporteGravado + Percepcion.ImporteExento
                    End Select


                    Nomina.Percepciones.TotalGravado += Percepcion.ImporteGravado
                    Nomina.Percepciones.TotalExento += Percepcion.ImporteExento
                Next
                ' TotalPercepciones is added to, not assigned, so any value already on the entity
                ' is kept. On a fresh entity it equals the three bucket totals combined, 1500 in
                ' the example above.
                Nomina.TotalPercepciones += Nomina.Percepciones.TotalJubilacionPensionRetiro + Nomina.Percepciones.TotalSeparacionIndemnizacion + Nomina.Percepciones.TotalSueldos
            End If
        End Sub

        ''' <summary>
        ''' Calcula los totales de las deducciones
        ''' </summary>
        ''' <param name="Nomina"></param>
        Public Sub CalcularTotalesDeducciones(Nomina As NominaEntity)
            ' Deductions of type 002 go to TotalImpuestosRetenidos and all others to
            ' TotalOtrasDeducciones. For example, 002 of 200 and 001 of 50 give subtotals of 200
            ' and 50. An entity without deductions is left untouched.
            If Nomina.Deducciones IsNot Nothing AndAlso Nomina.Deducciones.Deducciones IsNot Nothing AndAlso Nomina.Deducciones.Deducciones.Count > 0 Then
                For Each deduccion As DeduccionEntity In Nomina.Deducciones.Deducciones
                    Select Case deduccion.TipoDeduccion
                        Case "002" 'ISR
                            'Deducciones.TotalImpuestosRetenidos
                            Nomina.Deducciones.TotalImpuestosRetenidos += deduccion.Importe

                        Case Else
                            'Deducciones.TotalOtrasDeducciones
                            Nomina.Deducciones.TotalOtrasDeducciones += deduccion.Importe

                    End Select
                Next
                ' Unlike the perception and other-payment totals, TotalDeducciones is assigned, so
                ' after the call it equals the two subtotals combined, 250 in the example above.
                Nomina.TotalDeducciones = Nomina.Deducciones.TotalImpuestosRetenidos + Nomina.Deducciones.TotalOtrasDeducciones
            End If
        End Sub

        ''' <summary>
        ''' Calcula los totales de los otros pagos
        ''' </summary>
        ''' <param name="Nomina"></param>
        Public Sub CalcularTotalesOtrosPagos(Nomina As NominaEntity)
            ' Adds each other payment's Importe to TotalOtrosPagos; subsidy and compensation
            ' amounts are not part of this total. An empty or missing list leaves the total as it
            ' was.
            If Nomina.OtrosPagos IsNot Nothing AndAlso Nomina.OtrosPagos.Count > 0 Then
                For Each otrosPagos As OtroPagoEntity In Nomina.OtrosPagos
                    Nomina.TotalOtrosPagos += otrosPagos.Importe
                Next
            End If
        End Sub


        ''' <summary>
        ''' Obtiene un arreglo con las claves de nómina distintas
        ''' </summary>
        ''' <param name="dt"></param>
        ''' <returns></returns>
        Public Function GetClaveNomina(dt As DataTable) As String()
            ' Keys are trimmed and kept in order of first appearance. A null key becomes an empty
            ' string and forms a group of its own, whose rows then fail the generation gate as
            ' missing data. Two keys that differ only in surrounding spaces fall into one group.
            Dim lClaves As New List(Of String)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each row As DataRow In dt.Rows
                    If Not lClaves.Contains(row.Item("ClaveNomina").ToString.Trim) Then
                        lClaves.Add(row.Item("ClaveNomina").ToString.Trim)
                    End If
                Next
            End If
            Return lClaves.ToArray
        End Function

        ''' <summary>
        ''' Obtiene un valor que indica si, dada una clave de nómina, es posible
        ''' generar un recibo de nómina. No es posible si ya existe un recibo
        ''' con esa clave de nómina
        ''' </summary>
        ''' <param name="ClaveNomina"></param>
        ''' <returns></returns>
        Public Function IsValid2Continue(ClaveNomina As String) As Boolean
            ' True when the DAL reports no stored receipt for this key. The generation loop
            ' queries it once for every row that reaches the gate.
            Return Not m_ReciboDAL.ClaveNominaExists(ClaveNomina)
        End Function

        ''' <summary>
        ''' The caption counts from one. After 3 receipts and 2 failures with 10 entries in the
        ''' array it reads "Generando recibo 4 de 10", with "Sin generar :2" on a second line.
        ''' RecibosGenerados arrives as a String and is converted back to a number for the
        ''' increment; the caller passes the distinct keys as the array.
        ''' </summary>
        Public Sub SetTiempoRestante(ByRef SplashScreen As DevExpress.XtraSplashScreen.SplashScreenManager, RFCs As String(), RecibosGenerados As String, ErrorInvoices As Integer)
            Dim recibosgenerados_ As Integer = RecibosGenerados + 1
            If ErrorInvoices > 0 Then
                SplashScreen.SetWaitFormCaption((String.Format("Generando recibo {0} de {1}{2}Sin generar :{3}", recibosgenerados_, RFCs.Length, vbCrLf, ErrorInvoices)))
            Else
                SplashScreen.SetWaitFormCaption(String.Format("Generando recibo {0} de {1}", recibosgenerados_, RFCs.Length))
            End If
        End Sub

        ''' <summary>
        ''' Builds the invoice-level header for one receiver from a single row. It sets fixed
        ''' payment and currency values, a series, receipt type "R", the receiver's address and tax
        ''' data, a branch, the amounts and one service detail line. Null or blank columns become
        ''' empty strings or zero amounts.
        ''' </summary>
        Public Function GetOperationInfo(Row As DataRow) As CLS_OperacionInfo
            ' CLS_OperacionInfo representa una Factura (Subtotal, Iva, Total, Moneda) 
            Dim oOperation = New CLS_OperacionInfo With {
                 .FechaFactura = IIf(Now.Year < 2014, CDate(New Date(2014, 1, 1)), CType(Now.Date, DateTime)),
                 .FormaPago = "En una sola exhibición",
                .CondicionesPago = "",
                .MetodoPago = "NA",
                .NumeroControl = IIf(Not IsDBNull(Row.Item("NoControl")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("NoControl")), Row.Item("NoControl"), String.Empty),
                .MotivoDescuento = "",
                 .Moneda = "MXN",
                 .Paridad = 1,
                 .NumeroOrden = "0",
                 .NumeroRemision = "0",
                 .ExportacionSAT = "01"
            }
            ' The row's Serie is tried first, and the first ReciboNET series is the fallback. A
            ' series whose type description is not "RECIBOS DE NOMINA" is also replaced by that
            ' fallback. Any exception here is swallowed and leaves FolioSerie unset.
            Try
                '
                ' CLS_SerieInfo (Company, Sucursal, Serie,...)
                '
                Dim oSerieInfo As CLS_SerieInfo = Nothing
                Dim oSerieBAL As New CLS_SerieBAL()
                If Not IsDBNull(Row.Item("Serie")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Serie")) Then
                    oSerieInfo = oSerieBAL.GetSeriesBySerie(Row.Item("Serie"))
                    If (oSerieInfo Is Nothing) Then
                        oSerieInfo = oSerieBAL.GetSeriesReciboNET()(0)
                    End If
                ElseIf oSerieInfo Is Nothing Then
                    oSerieInfo = oSerieBAL.GetSeriesReciboNET()(0)
                End If
                Dim oComprobante As New CLS_TipoComprobanteBAL
                Dim _TipoComprobanteInfo = New CLS_TipoComprobanteInfo
                If oComprobante.GetTipoComprobante(oSerieInfo.OperationType).Descripcion <> "RECIBOS DE NOMINA" Then
                    oSerieInfo = oSerieBAL.GetSeriesReciboNET()(0)
                End If

                oOperation.FolioSerie = oSerieInfo.Serie
            Catch ex As Exception
            End Try

            Dim oComprobanteTipoBAL As CLS_TipoComprobanteBAL = New CLS_TipoComprobanteBAL()

            ' The type is looked up by clave "R", and the Descripcion of the returned object is
            ' then overwritten with "R".
            oOperation.TipoComprobante = oComprobanteTipoBAL.GetTipoComprobanteByClave("R")
            oOperation.TipoComprobante.Descripcion = "R"

            ' Each address field falls back to an empty string when its column is null or blank.
            Dim oDomicilioInfo As New CLS_DomicilioInfo With {
                 .Calle = IIf(Not IsDBNull(Row.Item("Calle")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Calle")), Row.Item("Calle"), ""),
                 .CodigoPostal = IIf(Not IsDBNull(Row.Item("CodigoPostal")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("CodigoPostal")), Row.Item("CodigoPostal"), ""),
                 .Colonia = IIf(Not IsDBNull(Row.Item("Colonia")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Colonia")), Row.Item("Colonia"), ""),
                 .Estado = IIf(Not IsDBNull(Row.Item("Estado")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Estado")), Row.Item("Estado"), ""),
                 .Localidad = IIf(Not IsDBNull(Row.Item("Localidad")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Localidad")), Row.Item("Localidad"), ""),
                 .Municipio = IIf(Not IsDBNull(Row.Item("Municipio")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Municipio")), Row.Item("Municipio"), ""),
                 .noExterior = IIf(Not IsDBNull(Row.Item("NoExterior")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("NoExterior")), Row.Item("NoExterior"), ""),
                 .noInterior = IIf(Not IsDBNull(Row.Item("NoInterior")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("NoInterior")), Row.Item("NoInterior"), ""),
                 .Referencia = IIf(Not IsDBNull(Row.Item("Referencia")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Referencia")), Row.Item("Referencia"), ""),
                 .Pais = IIf(Not IsDBNull(Row.Item("Pais")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Pais")), Row.Item("Pais"), "")
            }
            Dim oCliente As New CLS_ClienteInfo With {
                .DomicilioFical = oDomicilioInfo
            }

            With oCliente
                .Email = IIf(Not IsDBNull(Row.Item("Email")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Email")), Row.Item("Email"), "")
                .RazonSocial = IIf(Not IsDBNull(Row.Item("RazonSocial")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("RazonSocial")), Row.Item("RazonSocial"), "")
                .Rfc = IIf(Not IsDBNull(Row.Item("RFC")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("RFC")), Row.Item("RFC").ToString(), "")
                ' Fiscal regime and CFDI use are fixed for every receiver, whatever the row holds.
                .RegimenFiscalReceptor = "605"
                .UsoCFDI = "CN01"
            End With
            oOperation.Receptor = oCliente

            Dim oSurcursalBAL As New CLS_SucursalBAL()
            Dim oSurcursalInfo As CLS_SurcursalInfo = Nothing
            Try
                ' A branch is taken from the row only when its value converts to a number above
                ' zero. A conversion or lookup error is swallowed, and branch 1 is used instead.
                ' The same branch object also serves as the issuing place.
                If Not IsDBNull(Row.Item("Sucursal")) AndAlso Not String.IsNullOrEmpty(Row.Item("Sucursal")) AndAlso CInt(Row.Item("Sucursal")) > 0 Then
                    oSurcursalInfo = oSurcursalBAL.GetSucursal(Row.Item("Sucursal"))
                End If
            Catch ex As Exception
            End Try
            If oSurcursalInfo Is Nothing Then
                ' En NET  la sucursal default tiene en 1
                oSurcursalInfo = oSurcursalBAL.GetSucursal(1)
            End If
            oOperation.Sucursal = oSurcursalInfo
            oOperation.ExpedidoEn = oSurcursalInfo

            ' The If operator yields Decimal here, so Nothing means 0 and a blank Subtotal or
            ' Total becomes 0. Discount and VAT rate are set to 0 for every operation.
            oOperation.Subtotal = CDec(If(Not IsDBNull(Row.Item("Subtotal")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Subtotal")), CDec(Row.Item("Subtotal")), Nothing))
            oOperation.DescuentoImporte = CDec("0")
            oOperation.TasaIva = CDec("0")
            oOperation.TotalIva = CDec(If(Not IsDBNull(Row.Item("IVAimporte")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("IVAimporte")), CDec(Row.Item("IVAimporte")), 0D))
            oOperation.TotalImporte = CDec(If(Not IsDBNull(Row.Item("Total")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Total")), CDec(Row.Item("Total")), Nothing))
            ' The related CFDI is set only when both columns are non-null; blank text still passes
            ' this test.
            If Not IsDBNull(Row.Item("TipoRelacion")) AndAlso Not IsDBNull(Row.Item("UUID")) Then
                oOperation.TipoRelacionCFDIRelacionado = CStr(Row.Item("TipoRelacion"))
                oOperation.UUIDCFDIRelacionado = CStr(Row.Item("UUID"))
            End If

            '                       Información de los conceptos de factura
            Dim oDetalle As New CLS_OperacionDetalleInfo With {
                 .Cantidad = 1,
                 .Unidades = "SERVICIO",
                 .Importe = CDec(IIf(Not IsDBNull(Row.Item("Total")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Total")), Row.Item("Total"), Nothing)),
                 .Identificacion = IIf(Not IsDBNull(Row.Item("NoControl")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("NoControl")), Row.Item("NoControl"), Nothing),
                 .Descripcion = IIf(Not IsDBNull(Row.Item("ConceptoPago")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("ConceptoPago")), Row.Item("ConceptoPago"), "Pago Nomina"),
                 .ValorUnitario = CDec(IIf(Not IsDBNull(Row.Item("Subtotal")) AndAlso Not String.IsNullOrWhiteSpace(Row.Item("Subtotal")), Row.Item("Subtotal"), Nothing)),
                 .ObjetoImp = "01",
                 .ClaveProdServ = "84111505",
                 .ClaveUnidad = "ACT"
            }


            ' A single detail line carries the whole amount: quantity 1, Importe from Total and
            ' ValorUnitario from Subtotal, with "Pago Nomina" as description when ConceptoPago is
            ' blank.
            oOperation.Detalle.Add(oDetalle)
            Return oOperation
        End Function

        ''' <summary>
        ''' Parses the text with the current culture and rewrites it as year-month-day without zero
        ''' padding, so a value for 5 March comes back as its year followed by "-3-5". The time part
        ''' is dropped, and parse errors are rethrown with the method name prefixed.
        ''' </summary>
        Private Function ParceDateNomina(Fecha As String) As String
            Try
                Dim _date As DateTime = Convert.ToDateTime(Fecha)
                Dim _day As Integer = _date.Day
                Dim _Month As Integer = _date.Month
                Dim _year As Integer = _date.Year
                Return $"{_year}-{_Month}-{_day}"
            Catch ex As Exception
                Throw New Exception($"ParceDateNomina:{ex.Message}")
            End Try
        End Function

        ''' <summary>
        ''' Fits a code to exactly NumeroDeCaracteres characters. "7" with 3 gives "007", "1234"
        ''' with 3 gives "234", and a string of the right length comes back as it is. Null or empty
        ''' input, or a width of zero or less, is returned unchanged.
        ''' </summary>
        Public Function AjustaCaracteres(Cadena As String, NumeroDeCaracteres As Integer) As String
            Dim cadenaajustada As String = Cadena
            If Not String.IsNullOrEmpty(Cadena) AndAlso NumeroDeCaracteres > 0 Then
                If Cadena.Length < NumeroDeCaracteres Then
                    cadenaajustada = New String("0"c, NumeroDeCaracteres - Cadena.Length) & Cadena
                Else
                    cadenaajustada = Cadena.Substring(Cadena.Length - NumeroDeCaracteres)
                End If
            End If
            Return cadenaajustada
        End Function

        ''' <summary>
        ''' Only the exact spellings listed are mapped. Case variants not listed, such as "sI", and
        ''' any other text are returned unchanged; null or empty input is returned as is.
        ''' </summary>
        Public Function AjustaSiNo(Cadena As String) As String
            Dim cadenaajustada As String = Cadena

            If Not String.IsNullOrEmpty(Cadena) Then
                Select Case Cadena
                    Case "Si", "SI", "SÍ", "si", "sí", "Sí"
                        cadenaajustada = "Sí"
                    Case "No", "NO", "no"
                        cadenaajustada = "No"
                End Select
            End If

            Return cadenaajustada
        End Function

        ''' <summary>
        ''' Indica si existe un determinado concepto en un recibo de nómina
        ''' </summary>
        ''' <param name="Nomina"></param>
        ''' <param name="TipoConcepto"></param>
        ''' <param name="ClaveConcepto"></param>
        ''' <returns></returns>
        Private Function ExisteConcepto(Nomina As NominaEntity, TipoConcepto As String, ClaveConcepto As String) As Boolean
            ' Compares the given code with each perception or deduction type, ignoring case. Only
            ' "P" and "D" are recognised, and a null entity or empty argument gives False. It
            ' looks at one entity only, which is how the incapacity routing chooses between
            ' oNomina12 and oNomina12Otros.
            If Nomina IsNot Nothing AndAlso Not String.IsNullOrEmpty(TipoConcepto) AndAlso Not String.IsNullOrEmpty(ClaveConcepto) Then
                Select Case TipoConcepto.Trim.ToUpper()
                    Case "P"
                        If Nomina.Percepciones IsNot Nothing AndAlso Nomina.Percepciones.Percepciones IsNot Nothing AndAlso Nomina.Percepciones.Percepciones.Count > 0 Then
                            For Each Percepcion As PercepcionEntity In Nomina.Percepciones.Percepciones
                                If String.Compare(ClaveConcepto, Percepcion.TipoPercepcion, True) = 0 Then
                                    Return True
                                End If
                            Next
                        End If
                    Case "D"
                        If Nomina.Deducciones IsNot Nothing AndAlso Nomina.Deducciones.Deducciones IsNot Nothing AndAlso Nomina.Deducciones.Deducciones.Count > 0 Then
                            For Each Deduccion As DeduccionEntity In Nomina.Deducciones.Deducciones
                                If String.Compare(ClaveConcepto, Deduccion.TipoDeduccion, True) = 0 Then
                                    Return True
                                End If
                            Next
                        End If
                End Select
            End If

            Return False
        End Function


        ''' <summary>
        ''' Sends one stamped receipt only when the general configuration exists, names a project
        ''' with an id above zero and has automatic sending switched on. Every exception, from
        ''' reading the configuration or from sending, is swallowed, so the caller cannot tell
        ''' whether the receipt was sent.
        ''' </summary>
        Public Sub SendRecibo2Guardata(ComprobanteId As Integer, ComprobanteBookId As Integer)

            Try
                Dim _GeneralConfigBAL As New CLS_GeneralConfigBAL
                Dim _GeneralConfigINFO As CLS_GeneralConfigInfo = _GeneralConfigBAL.GetGeneralConfig()
                If _GeneralConfigINFO IsNot Nothing AndAlso _GeneralConfigINFO.IdGuardataProject > 0 AndAlso _GeneralConfigINFO.IsAutomaticSending2Guardata Then
                    Dim _ProjectBAL As New CLS_SendRecibos2GuardataBAL()
                    Dim ListRecibos As New List(Of CLS_RecibosSelectDtoInfo)
                    ListRecibos.Add(New CLS_RecibosSelectDtoInfo With {
                                           .ComprobanteBookId = ComprobanteBookId,
                                           .ComprobanteId = ComprobanteId
                                           })
                    _ProjectBAL.SendRecibos2Guardata(ListRecibos)
                End If


            Catch ex As Exception

            End Try
        End Sub

    End Class
End Namespace
