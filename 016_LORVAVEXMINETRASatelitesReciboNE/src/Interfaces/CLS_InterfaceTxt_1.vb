' Imports a pipe-delimited payroll text file into a CLS_BookDataset, one table row per movement
' line. ImportDocument reads the lines in order and dispatches on the leading tag. FE, FD, GT and
' DE lines gather group-level values into the Cabecera hashtable, and DP and DD lines also gather
' per-line extras into Detalles. Each DP, DD, DI and DH line then yields one row through FillRow,
' which merges those tables, and an FR line clears them for the next group. Missing required
' values and catalog misses add text to ErroMessage, while wrong field counts throw; afterwards
' the rows are logged through CLS_BitacoraBAL, and Save separately pushes the dataset with Update.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina.CLS_Catalogos.CLS_TipoPercepcion_Deduccion
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina.CLS_Catalogos.CLS_RiesgoPuesto
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina.CLS_Catalogos

Namespace Interfaces
''' <summary>
''' Keeps import state in instance fields (the current RFC and the error text), so two imports
''' running on one instance would share them.
''' </summary>
Public Class CLS_InterfaceTxt_1
    ''' <summary>
    ''' Accumulates readable problem messages across the whole file, each ending in vbCrLf.
    ''' ImportDocument never clears it, so a reused instance carries earlier text into the next
    ''' import and into its HasError flag. A non-blank value after an import means at least one
    ''' required field was missing or a catalog or length check failed.
    ''' </summary>
    Public Property ErroMessage As String = String.Empty

    ''' <summary>
    ''' RFC of the group being read, taken from field 9 of each FE line and quoted in every message
    ''' built here and in ValidateField; it keeps the raw trimmed text even when ValidateField
    ''' rejects its length.
    ''' </summary>
    Dim RFC As String = String.Empty

    ''' <summary>
    ''' Set to the last backslash-separated segment of the input path.
    ''' </summary>
    Dim NameFile As String = String.Empty

    ''' <summary>
    ''' Cleared on each FR line; the key actually written to rows is the ClaveNomina entry of
    ''' Cabecera built from the GT line.
    ''' </summary>
    Dim ClaveNomina As String = String.Empty

    ''' <summary>
    ''' Builds a fresh dataset into BookDataSet and reports problems through ErroMessage; the return
    ''' value is Nothing on every path. A blank RFC stops the import at once with nothing logged,
    ''' while other missing values only add text and reading continues. Any exception, including the
    ''' count errors from Validatelength and CInt failures on non-numeric catalog codes, is rethrown
    ''' with the line number, group number, RFC and last tag in its message.
    ''' </summary>
    Public Function ImportDocument(ByVal txtPath As String, ByRef BookDataSet As CLS_BookDataset) As String
        ' GroupCounter counts FE lines seen so far, so the first FE is group 1; it, RowIdentifier
        ' and LineCounter, which counts every physical line including ignored ones, only feed
        ' messages.
        Dim GroupCounter As Integer = 0
        Dim RowIdentifier As String = String.Empty

        Dim LineCounter As Integer = 0

        Try
            ' Encoding.Default decides how bytes become characters, and its code page depends on
            ' the runtime and machine, so accented letters are read under that setting before
            ' cleaning.
            Using sr As System.IO.StreamReader = New System.IO.StreamReader(txtPath, System.Text.Encoding.Default)
            ' The incoming BookDataSet is replaced, so whatever the caller passed in is discarded.
            BookDataSet = New CLS_BookDataset("eRecibos", "1>2")
            Dim myRow As DataRow
            NameFile = txtPath.Split("\"c).Last
            ' This first row is never added to the table; each movement case creates its own row
            ' before filling it.
            myRow = BookDataSet.HeaderTable.NewRow()
            ' Cabecera collects group-level values keyed by column name and is copied into every
            ' movement row of the group; Detalles holds the extras of one DP or DD line and is
            ' replaced after each such row.
            Dim Cabecera As New Hashtable
            Dim Detalles As New Hashtable
            Dim BitacoraBal As New CLS_BitacoraBAL
            ' One log id is reserved before any line is read; it is stamped into IdBitacora of
            ' every row and later used to fetch the log entry, and it is taken even when the
            ' import ends early.
            Dim Cnomina = BitacoraBal.GetNextIdBitacora

            ' Peek returns -1 at the end of the stream, so the loop runs through the last line.
            While sr.Peek() >= 0
                Dim line As String = String.Empty
                Dim Split(0) As String
                ' Each raw line is cleaned with the given character pattern before splitting, and
                ' fields are then taken by position from the pipe-separated pieces.
                Dim aux = LORVAVEX.PROCNASA.BusinessLayer.CLS_RegEx.CleanDiacritics(sr.ReadLine(), "[&^_@|a-zA-Z0-9 ,./-]")
                LineCounter += 1
                ' Split(0) is the record tag. A blank line yields a single empty piece that
                ' matches no case, so it is skipped.
                Split = aux.Split("|"c)
                ' Tags are matched case-sensitively, and lines whose tag is not listed below are
                ' ignored without any message.
                Select Case Split(0)
                    Case "FE"
                        ' Each FE opens a new group. Cabecera must have been cleared by an FR line
                        ' before it, because Hashtable.Add throws on a key already present and
                        ' that exception aborts the whole import.
                        GroupCounter += 1
                        RowIdentifier = Split(0)
                        ' Validatelength throws unless an FE line has exactly 25 pieces, so past
                        ' this point indexes 1 through 24 all exist.
                        If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                        RFC = Split(9).Trim

                        ' A missing RFC ends the import: Return leaves the Using block, closing
                        ' the reader, with no rows logged and the reserved log entry untouched.
                        If String.IsNullOrWhiteSpace(RFC) Then
                            ErroMessage = "El bloque FE no contiene RFC."
                            Return Nothing
                        End If

                        ' Optional header fields such as Serie, NoExterior and Municipio are
                        ' simply left out when blank; FillRow then reads them as absent keys.
                        If IsValid(Split(1)) Then
                            Cabecera.Add("Serie", Split(1).Trim)
                        End If

                        Cabecera.Add("Sucursal", Split(2).Trim)
                        If IsValid(Split(3)) Then
                            Cabecera.Add("Moneda", Split(3).Trim)
                        Else
                            ' Each missing required field appends one message in the same pattern,
                            ' with the earlier text placed at {0}, so messages accumulate in file
                            ' order.
                            ErroMessage = String.Format("{0} (El campo Moneda del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        ' A blank exchange rate defaults to 1; otherwise the trimmed text is
                        ' stored as given.
                        Cabecera.Add("TipodeCambio", IIf(String.IsNullOrWhiteSpace(Split(4)), 1, Split(4).Trim))
                        If IsValid(Split(5)) Then
                            Cabecera.Add("NoControl", Split(5).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo No control del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(6)) Then
                            Cabecera.Add("MetodoPago", Split(6).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Metodo de pago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(7)) Then
                            Cabecera.Add("CondicionesDePago", Split(7).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Condiciones de pago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(8)) Then
                            Cabecera.Add("FormaPago", Split(8).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Forma de Pago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        ' ValidateField returns Nothing when the RFC is not exactly 13 characters,
                        ' so the RFC column can end up empty while messages still quote the raw
                        ' value held in the RFC field.
                        Cabecera.Add("RFC", ValidateField(Split(9).Trim, "RFC"))
                        If IsValid(Split(10)) Then
                            Cabecera.Add("RazonSocial", Split(10).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Razon Social del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(11)) Then
                            Cabecera.Add("Calle", Split(11).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Calle del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(12)) Then
                            Cabecera.Add("NoExterior", Split(12).Trim)
                        End If
                        ' NoInterior stores DBNull when blank, while Referencia, Localidad and
                        ' Email fall back to an empty string, so these columns differ in how an
                        ' absent value is kept.
                        Cabecera.Add("NoInterior", IIf(String.IsNullOrWhiteSpace(Split(13)), DBNull.Value, Split(13).Trim))
                        Cabecera.Add("Referencia", IIf(String.IsNullOrWhiteSpace(Split(14)), String.Empty, Split(14).Trim))
                        If IsValid(Split(15)) Then
                            Cabecera.Add("Colonia", Split(15).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Colonia del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        Cabecera.Add("Localidad", IIf(String.IsNullOrWhiteSpace(Split(16)), String.Empty, Split(16).Trim))
                        If IsValid(Split(17)) Then
                            Cabecera.Add("Municipio", Split(17).Trim)
                        End If
                        If IsValid(Split(18)) Then
                            Cabecera.Add("Estado", Split(18).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Estado del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(19)) Then
                            Cabecera.Add("Pais", Split(19).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Pais del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(20)) Then
                            Cabecera.Add("CodigoPostal", Split(20).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Codigo postal del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        Cabecera.Add("Email", IIf(String.IsNullOrWhiteSpace(Split(21)), String.Empty, Split(21).Trim))
                        '   'valor monetario 
                        If IsValid(Split(22)) Then
                            ' Val reads only the leading number and ignores the rest, so "1234.50"
                            ' gives 1234.5 but "1,234.50" gives 1 because the comma stops parsing;
                            ' amounts must be written without thousands separators.
                            Cabecera.Add("Subtotal", Val(Split(22)))
                        Else
                            ErroMessage = String.Format("{0} (El campo Subtotal del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        '    'valor monetario 
                        If IsValid(Split(23)) Then
                            ' IVAImporte is kept as trimmed text here; FillRow applies Val to it,
                            ' like Subtotal and Total, so all three columns get numbers.
                            Cabecera.Add("IVAImporte", Split(23).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo IvaImporte del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        'valor monetario 
                        If IsValid(Split(24)) Then
                            Cabecera.Add("Total", Val(Split(24)))
                        Else
                            ErroMessage = String.Format("{0} (El campo Total del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If

                    ' FD must have exactly two pieces and contributes only the payment concept of
                    ' the group.
                    Case "FD"
                        RowIdentifier = Split(0)
                        If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                        If IsValid(Split(1)) Then
                            Cabecera.Add("ConceptoPago", Split(1).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo ConceptoPago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                    ' GT must have exactly 22 pieces and contributes the employee data of the
                    ' group.
                    Case "GT"
                        RowIdentifier = Split(0)
                        If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                        If IsValid(Split(1)) Then
                            Cabecera.Add("RegistroPatronal", Split(1).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Registro patronal del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(2)) Then
                            Cabecera.Add("NumEmpleado", Split(2).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo NumEmpleado del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(3)) Then
                            Cabecera.Add("CURP", Split(3).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo Curp del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(4)) Then
                            ' ValidateField converts the regime code with CInt, so a non-numeric
                            ' value throws and aborts the import, while an unknown numeric code
                            ' only adds a message and stores Nothing; accepted codes are
                            ' left-padded to three digits.
                            Cabecera.Add("TipoRegimen", ValidateField(Split(4).Trim, "TipoRegimen"))
                            'Validar que el valor venga del catalogo 
                        Else
                            ErroMessage = String.Format("{0} (El campo TipoRegimen del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        If IsValid(Split(5)) Then
                            Cabecera.Add("NumSeguridadSocial", Split(5).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo NumSeguridadSocial del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If

                        If IsValid(Split(6)) Then
                            ' Payment dates go through CLS_DateTime.ParseExact and are stored as
                            ' text; FillRow turns them back into dates with GetDate.
                            Cabecera.Add("FechaPago", LORVAVEX.PROCNASA.BusinessLayer.CLS_DateTime.ParseExact(Split(6)).ToString)
                        Else
                            ErroMessage = String.Format("{0} (El campo FechaPago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)

                        End If

                        If IsValid(Split(7)) Then
                            Cabecera.Add("FechaInicialPago", LORVAVEX.PROCNASA.BusinessLayer.CLS_DateTime.ParseExact(Split(7)).ToString)
                        Else
                            ErroMessage = String.Format("{0} (El campo FechaInicialPago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)

                        End If
                        If IsValid(Split(8)) Then
                            Cabecera.Add("FechaFinalPago", LORVAVEX.PROCNASA.BusinessLayer.CLS_DateTime.ParseExact(Split(8)).ToString)
                        Else
                            ErroMessage = String.Format("{0} (El campo Fecha final pago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)

                        End If
                        If IsValid(Split(9)) Then
                            ' NumDiasPagados is stored as written, without trimming.
                            Cabecera.Add("NumDiasPagados", Split(9))
                        Else
                            ErroMessage = String.Format("{0} (El campo NumDiasPagados del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)
                        End If
                        ' Departamento, Antiguedad, Puesto, TipoContrato, TipoJornada and the two
                        ' salary fields are stored without checks and may be blank.
                        Cabecera.Add("Departamento", Split(10).Trim)
                        ' A present CLABE must be exactly 18 characters; a blank one is stored as
                        ' Nothing with no message.
                        Cabecera.Add("CLABE", ValidateField(Split(11).Trim, "CLABE"))
                        ' Bank codes are padded to three digits before the catalog lookup, so "2"
                        ' is checked and stored as "002"; a blank code gives Nothing with no
                        ' message.
                        Cabecera.Add("Banco", ValidateField(Split(12).Trim, "Banco"))
                        If IsValid(Split(13)) Then
                            ' FechaInicioRelLaboral is added only when present; FillRow writes
                            ' DBNull when the key is absent.
                            Cabecera.Add("FechaInicioRelLaboral", LORVAVEX.PROCNASA.BusinessLayer.CLS_DateTime.ParseExact(Split(13).ToString))

                        End If
                        Cabecera.Add("Antiguedad", Split(14).Trim)
                        Cabecera.Add("Puesto", Split(15).Trim)
                        Cabecera.Add("TipoContrato", Split(16).Trim)
                        Cabecera.Add("TipoJornada", Split(17).Trim)
                        If IsValid(Split(18)) Then
                            Cabecera.Add("PeriodicidadPago", Split(18).Trim)
                        Else
                            ErroMessage = String.Format("{0} (El campo PeriodicidadPago del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)

                        End If
                        Cabecera.Add("SalarioBaseCotApor", Split(19).Trim)
                        ' RiesgoPuesto is passed untrimmed. A blank value gives Nothing with no
                        ' message; otherwise CInt must succeed, and an accepted code is padded to
                        ' three digits.
                        Cabecera.Add("RiesgoPuesto", ValidateField(Split(20), "RiesgoPuesto"))
                        Cabecera.Add("SalarioDiarioIntegrado", Split(21).Trim)
                        ' The payroll key is built only when the employee number and both period
                        ' dates are present: RFC, employee number as written, then the start and
                        ' end dates as yyyyMMdd. With a 13-character RFC and employee number "15"
                        ' the key is 13 + 2 + 8 + 8 = 31 characters.
                        If IsValid(Split(2)) AndAlso IsValid(Split(7)) AndAlso IsValid(Split(8)) Then
                            Cabecera.Add("ClaveNomina", RFC & Split(2) & CDate(Split(7)).ToString("yyyyMMdd") & CDate(Split(8)).ToString("yyyyMMdd"))
                        End If


                    Case "DE"
                        RowIdentifier = Split(0)
                        ' Validatelength accepts a DE line of any length, yet this block reads up
                        ' to Split(20). Missing trailing fields are treated as blank.
                        If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                        Split = PadFields(Split, 21)
                        ' After padding, indexes 1 to 10 feed the numeric header extras through
                        ' Val and indexes 11 to 20 the header observation texts; blank ones are
                        ' left out of Cabecera.
                        If IsValid(Split(1)) Then
                            Cabecera.Add("EncExtraNumerico1", Val(Split(1)))
                        End If
                        If IsValid(Split(2)) Then
                            Cabecera.Add("EncExtraNumerico2", Val(Split(2)))
                        End If
                        If IsValid(Split(3)) Then
                            Cabecera.Add("EncExtraNumerico3", Val(Split(3)))
                        End If
                        If IsValid(Split(4)) Then
                            Cabecera.Add("EncExtraNumerico4", Val(Split(4)))
                        End If
                        If IsValid(Split(5)) Then
                            Cabecera.Add("EncExtraNumerico5", Val(Split(5)))
                        End If
                        If IsValid(Split(6)) Then
                            Cabecera.Add("EncExtraNumerico6", Val(Split(6)))
                        End If
                        If IsValid(Split(7)) Then
                            Cabecera.Add("EncExtraNumerico7", Val(Split(7)))
                        End If
                        If IsValid(Split(8)) Then
                            Cabecera.Add("EncExtraNumerico8", Val(Split(8)))
                        End If
                        If IsValid(Split(9)) Then
                            Cabecera.Add("EncExtraNumerico9", Val(Split(9)))
                        End If
                        If IsValid(Split(10)) Then
                            Cabecera.Add("EncExtraNumerico10", Val(Split(10)))
                        End If
                        If IsValid(Split(11)) Then
                            Cabecera.Add("EncObservaciones1", Split(11))
                        End If
                        If IsValid(Split(12)) Then
                            Cabecera.Add("EncObservaciones2", Split(12))
                        End If

                        If IsValid(Split(13)) Then
                            Cabecera.Add("EncObservaciones3", Split(13))
                        End If
                        If IsValid(Split(14)) Then
                            Cabecera.Add("EncObservaciones4", Split(14))
                        End If
                        If IsValid(Split(15)) Then
                            Cabecera.Add("EncObservaciones5", Split(15))
                        End If
                        If IsValid(Split(16)) Then
                            Cabecera.Add("EncObservaciones6", Split(16))
                        End If
                        If IsValid(Split(17)) Then
                            Cabecera.Add("EncObservaciones7", Split(17))
                        End If
                        If IsValid(Split(18)) Then
                            Cabecera.Add("EncObservaciones8", Split(18))
                        End If
                        If IsValid(Split(19)) Then
                            Cabecera.Add("EncObservaciones9", Split(19))
                        End If

                        If IsValid(Split(20)) Then
                            Cabecera.Add("EncObservaciones10", Split(20))
                        End If

                    Case "DP"
                        RowIdentifier = Split(0)
                        ' Validatelength only requires the tag plus 5 fields, but this block reads
                        ' up to Split(25). Missing trailing fields are treated as blank.
                        If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                        Split = PadFields(Split, 26)
                        ' A new row for each DP line. It is filled from Cabecera as it stands at
                        ' this moment, so header lines that come later in the group do not reach
                        ' this row.
                        myRow = BookDataSet.HeaderTable.NewRow()

                        ' Indexes 6 to 15 are numeric extras parsed with Val and 16 to 25 are
                        ' observation texts; blank values are left out of Detalles.
                        If IsValid(Split(6)) Then
                            Detalles.Add("DetExtraNumerico1", Val(Split(6)))
                        End If
                        If IsValid(Split(7)) Then
                            Detalles.Add("DetExtraNumerico2", Val(Split(7)))
                        End If
                        If IsValid(Split(8)) Then
                            Detalles.Add("DetExtraNumerico3", Val(Split(8)))
                        End If
                        If IsValid(Split(9)) Then
                            Detalles.Add("DetExtraNumerico4", Val(Split(9)))
                        End If
                        If IsValid(Split(10)) Then
                            Detalles.Add("DetExtraNumerico5", Val(Split(10)))
                        End If
                        If IsValid(Split(11)) Then
                            Detalles.Add("DetExtraNumerico6", Val(Split(11)))
                        End If
                        If IsValid(Split(12)) Then
                            Detalles.Add("DetExtraNumerico7", Val(Split(12)))
                        End If
                        If IsValid(Split(13)) Then
                            Detalles.Add("DetExtraNumerico8", Val(Split(13)))
                        End If
                        If IsValid(Split(14)) Then
                            Detalles.Add("DetExtraNumerico9", Val(Split(14)))
                        End If
                        If IsValid(Split(15)) Then
                            Detalles.Add("DetExtraNumerico10", Val(Split(15)))
                        End If
                        '-----------------DetObservaciones
                        If IsValid(Split(16)) Then
                            Detalles.Add("DetObservaciones1", Split(16))
                        End If
                        If IsValid(Split(17)) Then
                            Detalles.Add("DetObservaciones2", Split(17))
                        End If
                        If IsValid(Split(18)) Then
                            Detalles.Add("DetObservaciones3", Split(18))
                        End If
                        If IsValid(Split(19)) Then
                            Detalles.Add("DetObservaciones4", Split(19))
                        End If
                        If IsValid(Split(20)) Then
                            Detalles.Add("DetObservaciones5", Split(20))
                        End If
                        If IsValid(Split(21)) Then
                            Detalles.Add("DetObservaciones6", Split(21))
                        End If
                        If IsValid(Split(22)) Then
                            Detalles.Add("DetObservaciones7", Split(22))
                        End If
                        If IsValid(Split(23)) Then
                            Detalles.Add("DetObservaciones8", Split(23))
                        End If
                        If IsValid(Split(24)) Then
                            Detalles.Add("DetObservaciones9", Split(24))
                        End If
                        If IsValid(Split(25)) Then
                            Detalles.Add("DetObservaciones10", Split(25))
                        End If
                        ' FillRow writes the header values first and then the detail extras; the
                        ' movement-specific columns set below come after it.
                        FillRow(myRow, Cabecera, Detalles, Cnomina)

                        If IsValid(Split(1)) Then
                            ' The type code is padded to three digits and checked in the catalog;
                            ' an unknown code adds a message and leaves Nothing in the column.
                            myRow("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim, "TipoPercepcion_Deduccion")
                        Else
                            ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)

                        End If
                        ' Clave is only padded to three digits, with no catalog check, and
                        ' Concepto is stored as given.
                        myRow("Clave") = ValidateField(Split(2).Trim, "Clave")
                        myRow("Concepto") = Split(3).Trim
                        ' Blank amounts become DBNull rather than zero. IIf evaluates both
                        ' branches, which does no harm here because Val of a blank string is 0.
                        myRow("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim), DBNull.Value, Val(Split(4)))
                        myRow("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim), DBNull.Value, Val(Split(5)))
                        myRow("TipoMovimiento") = "P"

                        BookDataSet.HeaderTable.Rows.Add(myRow)
                        ' Detalles is replaced after each row so the extras of one line never
                        ' carry into the next.
                        Detalles = New Hashtable
                    Case "DD"
                        RowIdentifier = Split(0)
                        ' Same rule as DP: the check allows the tag plus 5 fields, and missing
                        ' fields up to Split(25) are treated as blank.
                        If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                        Split = PadFields(Split, 26)

                        myRow = BookDataSet.HeaderTable.NewRow()

                        If IsValid(Split(6)) Then
                            ' Unlike DP, the DD extras are stored as text; FillRow applies Val to
                            ' every DetExtraNumerico key, so the resulting column values come out
                            ' the same.
                            Detalles.Add("DetExtraNumerico1", Split(6))
                        End If
                        If IsValid(Split(7)) Then
                            Detalles.Add("DetExtraNumerico2", Split(7))
                        End If
                        If IsValid(Split(8)) Then
                            Detalles.Add("DetExtraNumerico3", Split(8))
                        End If
                        If IsValid(Split(9)) Then
                            Detalles.Add("DetExtraNumerico4", Split(9))
                        End If
                        If IsValid(Split(10)) Then
                            Detalles.Add("DetExtraNumerico5", Split(10))
                        End If
                        If IsValid(Split(11)) Then
                            Detalles.Add("DetExtraNumerico6", Split(11))
                        End If
                        If IsValid(Split(12)) Then
                            Detalles.Add("DetExtraNumerico7", Split(12))
                        End If
                        If IsValid(Split(13)) Then
                            Detalles.Add("DetExtraNumerico8", Split(13))
                        End If
                        If IsValid(Split(14)) Then
                            Detalles.Add("DetExtraNumerico9", Split(14))
                        End If
                        If IsValid(Split(15)) Then
                            Detalles.Add("DetExtraNumerico10", Split(15))
                        End If
                        '-----------------DetObservaciones
                        If IsValid(Split(16)) Then
                            Detalles.Add("DetObservaciones1", Split(16))
                        End If
                        If IsValid(Split(17)) Then
                            Detalles.Add("DetObservaciones2", Split(17))
                        End If
                        If IsValid(Split(18)) Then
                            Detalles.Add("DetObservaciones3", Split(18))
                        End If
                        If IsValid(Split(19)) Then
                            Detalles.Add("DetObservaciones4", Split(19))
                        End If
                        If IsValid(Split(20)) Then
                            Detalles.Add("DetObservaciones5", Split(20))
                        End If
                        If IsValid(Split(21)) Then
                            Detalles.Add("DetObservaciones6", Split(21))
                        End If
                        If IsValid(Split(22)) Then
                            Detalles.Add("DetObservaciones7", Split(22))
                        End If
                        If IsValid(Split(23)) Then
                            Detalles.Add("DetObservaciones8", Split(23))
                        End If
                        If IsValid(Split(24)) Then
                            Detalles.Add("DetObservaciones9", Split(24))
                        End If
                        If IsValid(Split(25)) Then
                            Detalles.Add("DetObservaciones10", Split(25))
                        End If
                        FillRow(myRow, Cabecera, Detalles, Cnomina)

                        If IsValid(Split(1)) Then
                            myRow("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim, "TipoPercepcion_Deduccion")
                        Else
                            ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbCrLf, ErroMessage, RFC, GroupCounter)

                        End If
                        myRow("Clave") = ValidateField(Split(2).Trim, "Clave")
                        myRow("Concepto") = Split(3).Trim
                        myRow("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim), DBNull.Value, Val(Split(4)))
                        myRow("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim), DBNull.Value, Val(Split(5)))
                        myRow("TipoMovimiento") = "D"

                        BookDataSet.HeaderTable.Rows.Add(myRow)
                        Detalles = New Hashtable
                    Case "DI"
                        RowIdentifier = Split(0)

                        ' Exactly four pieces are required, so indexes 1 to 3 exist without
                        ' padding.
                        If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While

                        myRow = BookDataSet.HeaderTable.NewRow()

                        ' DI uses the header-only overload, so the detail extra columns of this
                        ' row are not set.
                        FillRow(myRow, Cabecera, Cnomina)
                        ' DiasIncapacidad and TipoIncapacidad keep the raw field text, while
                        ' DescuentoIncapacidad is parsed with Val; blank values become DBNull.
                        myRow("DiasIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(1).Trim), DBNull.Value, Split(1))
                        myRow("TipoIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(2).Trim), DBNull.Value, Split(2))
                        myRow("DescuentoIncapacidad") = IIf(String.IsNullOrWhiteSpace(Split(3).Trim), DBNull.Value, Val(Split(3)))
                        myRow("TipoMovimiento") = "I"

                        BookDataSet.HeaderTable.Rows.Add(myRow)
                    Case "DH"
                        RowIdentifier = Split(0)

                        ' Exactly five pieces are required, so indexes 1 to 4 exist without
                        ' padding.
                        If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While

                        myRow = BookDataSet.HeaderTable.NewRow()

                        FillRow(myRow, Cabecera, Cnomina)
                        ' Only DOBLES and TRIPLES, in any letter case and with any surrounding
                        ' spaces, are rewritten to Dobles and Triples; any other value passes
                        ' through unchanged, spaces included.
                        If Not String.IsNullOrWhiteSpace(Split(2).Trim) Then
                            Select Case Split(2).ToUpper.Trim
                                Case "DOBLES"
                                    Split(2) = "Dobles"
                                Case "TRIPLES"
                                    Split(2) = "Triples"
                            End Select
                        End If

                        myRow("DiasHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(1).Trim), DBNull.Value, Split(1))
                        myRow("TipoHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(2).Trim), DBNull.Value, Split(2))
                        myRow("HorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(3).Trim), DBNull.Value, Split(3))
                        ' Only the amount is parsed with Val; days, type and hours keep their
                        ' text.
                        myRow("ImportePagadoHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim), DBNull.Value, Val(Split(4)))
                        myRow("TipoMovimiento") = "H"

                        BookDataSet.HeaderTable.Rows.Add(myRow)
                    Case "FR"
                        ' FR closes a group by replacing both tables, which also lets the next FE
                        ' add its keys without colliding with those of the previous group.
                        Cabecera = New Hashtable
                        Detalles = New Hashtable
                        ClaveNomina = String.Empty
                End Select

            End While

            ' Nothing is logged when no movement rows were produced, so a file with header lines
            ' only leaves the reserved log entry untouched.
            If BookDataSet IsNot Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then

                ' The rows are saved under the file name alone, the last segment after a
                ' backslash.
                BitacoraBal.Save(BookDataSet.HeaderTable, txtPath.Split("\"c).Last)
                Dim Bitacora As New EntityLayer.CLS_BitacoraInfo
                ' The log entry is fetched by the id reserved before reading and marked with
                ' HasError whenever any message was collected, even though the rows themselves
                ' were already saved.
                Bitacora = BitacoraBal.GetentityObject(Cnomina)

                If Bitacora IsNot Nothing Then
                    If Not String.IsNullOrWhiteSpace(ErroMessage) Then
                        Bitacora.HasError = True
                    Else
                        Bitacora.HasError = False
                    End If
                    ' The updated flag is written back through a second Save call.
                    BitacoraBal.Save(Bitacora)

                End If
            End If
            End Using

        Catch ex As Exception
            ' The new message gives the line count, group number, current RFC and last tag seen,
            ' followed by the original message and stack trace.
            Throw New Exception($"EL error fue en la linea {LineCounter}del grupo: {GroupCounter} en el RFC {RFC} el registro {RowIdentifier}{vbCrLf} " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes the dataset through its Update method, and only when the table holds at least one
    ''' row; a Nothing or empty dataset is skipped.
    ''' </summary>
    Public Sub Save(ByRef BookDataSet As CLS_BookDataset)
        If BookDataSet IsNot Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then BookDataSet.Update()
    End Sub
    ''' <summary>
    ''' Copies each header key into the column of the same name; a key missing from the table reads
    ''' as Nothing from the Hashtable indexer. Amount and salary columns go through Val, so text
    ''' amounts kept in Cabecera become numbers here.
    ''' </summary>
    Private Sub FillRow(ByRef Row As DataRow, ByVal HashTable As Hashtable, CNomina As Integer)
        Row("Serie") = HashTable("Serie")
        Row("Sucursal") = HashTable("Sucursal")
        Row("Moneda") = HashTable("Moneda")
        Row("TipodeCambio") = HashTable("TipodeCambio")
        Row("NoControl") = HashTable("NoControl")
        Row("MetodoPago") = HashTable("MetodoPago")
        Row("CondicionesDePago") = HashTable("CondicionesDePago")
        Row("FormaPago") = HashTable("FormaPago")
        Row("RFC") = HashTable("RFC")
        Row("RazonSocial") = HashTable("RazonSocial")
        Row("Calle") = HashTable("Calle")
        Row("NoExterior") = HashTable("NoExterior")
        Row("NoInterior") = HashTable("NoInterior")
        Row("Referencia") = HashTable("Referencia")
        Row("Colonia") = HashTable("Colonia")
        Row("Localidad") = HashTable("Localidad")
        Row("Municipio") = HashTable("Municipio")
        Row("Estado") = HashTable("Estado")
        Row("Pais") = HashTable("Pais")
        Row("CodigoPostal") = HashTable("CodigoPostal")
        Row("Email") = HashTable("Email")
        Row("Subtotal") = Val(HashTable("Subtotal"))
        Row("IVAImporte") = Val(HashTable("IVAImporte"))
        ' IdBitacora links each row to the log entry reserved at the start of the import.
        Row("IdBitacora") = CNomina
        Row("Total") = Val(HashTable("Total"))
        Row("ConceptoPago") = HashTable("ConceptoPago")
        Row("RegistroPatronal") = HashTable("RegistroPatronal")
        Row("NumEmpleado") = HashTable("NumEmpleado")
        Row("CURP") = HashTable("CURP")
        Row("TipoRegimen") = HashTable("TipoRegimen")
        Row("NumSeguridadSocial") = HashTable("NumSeguridadSocial")
        ' A missing payment date makes GetDate return Nothing, which for a Date is its default
        ' minimum value rather than DBNull.
        Row("FechaPago") = GetDate(HashTable("FechaPago"))
        Row("FechaInicialPago") = GetDate(HashTable("FechaInicialPago"))
        Row("FechaFinalPago") = GetDate(HashTable("FechaFinalPago"))
        Row("NumDiasPagados") = HashTable("NumDiasPagados")
        Row("Departamento") = HashTable("Departamento")
        Row("CLABE") = HashTable("CLABE")
        Row("Banco") = HashTable("Banco")
        ' FechaInicioRelLaboral alone gets DBNull when absent. IIf still calls GetDate on the
        ' missing key, which returns the default date and is then discarded.
        Row("FechaInicioRelLaboral") = IIf(HashTable("FechaInicioRelLaboral") IsNot Nothing, GetDate(HashTable("FechaInicioRelLaboral")), DBNull.Value)
        Row("Antiguedad") = HashTable("Antiguedad")
        Row("Puesto") = HashTable("Puesto")
        Row("TipoContrato") = HashTable("TipoContrato")
        Row("TipoJornada") = HashTable("TipoJornada")
        Row("PeriodicidadPago") = HashTable("PeriodicidadPago")
        ' ClaveNomina is Nothing in the table when the GT line lacked the employee number or
        ' either period date.
        Row("ClaveNomina") = HashTable("ClaveNomina")

        Row("SalarioBaseCotApor") = Val(HashTable("SalarioBaseCotApor"))
        Row("RiesgoPuesto") = HashTable("RiesgoPuesto")
        Row("SalarioDiarioIntegrado") = Val(HashTable("SalarioDiarioIntegrado"))
        ' Every row is marked with Version 2.
        Row("Version") = "2"
        Row("EncExtraNumerico1") = Val(HashTable("EncExtraNumerico1"))
        Row("EncExtraNumerico2") = Val(HashTable("EncExtraNumerico2"))
        Row("EncExtraNumerico3") = Val(HashTable("EncExtraNumerico3"))
        Row("EncExtraNumerico4") = Val(HashTable("EncExtraNumerico4"))
        Row("EncExtraNumerico5") = Val(HashTable("EncExtraNumerico5"))
        Row("EncExtraNumerico6") = Val(HashTable("EncExtraNumerico6"))
        Row("EncExtraNumerico7") = Val(HashTable("EncExtraNumerico7"))
        Row("EncExtraNumerico8") = Val(HashTable("EncExtraNumerico8"))
        Row("EncExtraNumerico9") = Val(HashTable("EncExtraNumerico9"))
        Row("EncExtraNumerico10") = Val(HashTable("EncExtraNumerico10"))
        Row("EncObservaciones1") = HashTable("EncObservaciones1")
        Row("EncObservaciones2") = HashTable("EncObservaciones2")
        Row("EncObservaciones3") = HashTable("EncObservaciones3")
        Row("EncObservaciones4") = HashTable("EncObservaciones4")
        Row("EncObservaciones5") = HashTable("EncObservaciones5")
        Row("EncObservaciones6") = HashTable("EncObservaciones6")
        Row("EncObservaciones7") = HashTable("EncObservaciones7")
        Row("EncObservaciones8") = HashTable("EncObservaciones8")
        Row("EncObservaciones9") = HashTable("EncObservaciones9")
        Row("EncObservaciones10") = HashTable("EncObservaciones10")
    End Sub

    ''' <summary>
    ''' Fills the header columns through the other overload, then the ten numeric and ten text
    ''' detail extras from the second table; used for DP and DD rows.
    ''' </summary>
    Private Sub FillRow(ByRef Row As DataRow, ByVal HT1 As Hashtable, ByVal Hashtable As Hashtable, Cnomina As Integer)
        FillRow(Row, HT1, Cnomina)
        Row("DetExtraNumerico1") = Val(Hashtable("DetExtraNumerico1"))
        Row("DetExtraNumerico2") = Val(Hashtable("DetExtraNumerico2"))
        Row("DetExtraNumerico3") = Val(Hashtable("DetExtraNumerico3"))
        Row("DetExtraNumerico4") = Val(Hashtable("DetExtraNumerico4"))
        Row("DetExtraNumerico5") = Val(Hashtable("DetExtraNumerico5"))
        Row("DetExtraNumerico6") = Val(Hashtable("DetExtraNumerico6"))
        Row("DetExtraNumerico7") = Val(Hashtable("DetExtraNumerico7"))
        Row("DetExtraNumerico8") = Val(Hashtable("DetExtraNumerico8"))
        Row("DetExtraNumerico9") = Val(Hashtable("DetExtraNumerico9"))
        Row("DetExtraNumerico10") = Val(Hashtable("DetExtraNumerico10"))
        Row("DetObservaciones1") = Hashtable("DetObservaciones1")
        Row("DetObservaciones2") = Hashtable("DetObservaciones2")
        Row("DetObservaciones3") = Hashtable("DetObservaciones3")
        Row("DetObservaciones4") = Hashtable("DetObservaciones4")
        Row("DetObservaciones5") = Hashtable("DetObservaciones5")
        Row("DetObservaciones6") = Hashtable("DetObservaciones6")
        Row("DetObservaciones7") = Hashtable("DetObservaciones7")
        Row("DetObservaciones8") = Hashtable("DetObservaciones8")
        Row("DetObservaciones9") = Hashtable("DetObservaciones9")
        Row("DetObservaciones10") = Hashtable("DetObservaciones10")
    End Sub


    ''' <summary>
    ''' Parses the text with CDate under the current culture, then rebuilds a Date from its year,
    ''' month and day written with the invariant culture, so any time part is dropped: a value
    ''' carrying 14:30 comes back at midnight of the same day. Null or empty input returns Nothing,
    ''' the default Date.
    ''' </summary>
    Private Function GetDate(Fecha As String) As Date
        If Not String.IsNullOrEmpty(Fecha) Then
            Dim myDate As Date = CDate(Fecha)
            Dim parts() As String
            Dim newDate As String
            newDate = myDate.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture)
            parts = newDate.Split("/"c)
            myDate = New Date(CInt(parts(0)), CInt(parts(1)), CInt(parts(2)))
            Return myDate
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' True when the value, turned into text if it is not already a string, has any non-whitespace
    ''' character. GetType is called first, so a Nothing argument throws; the split and padded
    ''' fields passed here are never Nothing.
    ''' </summary>
    Private Function IsValid(value As Object) As Boolean
        If (value.GetType IsNot GetType(String)) Then
            value = value.ToString
        End If
        If Not String.IsNullOrWhiteSpace(CStr(value)) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Checks one field by name and returns the value to store, or Nothing. A failed check appends
    ''' a message naming the field, the RFC and the value to ErroMessage without stopping the
    ''' import; only CInt on a non-numeric TipoRegimen or RiesgoPuesto throws. A field name not
    ''' listed also yields Nothing.
    ''' </summary>
    Private Function ValidateField(Value As String, FieldName As String) As String
        Select Case FieldName
            Case "TipoRegimen"
                ' The numeric check uses CInt, so "7" and "007" both test as 7; the stored value
                ' is then padded to three digits.
                If CLS_TipoRegimen.VerifyCode(CInt(Value)) Then
                    Value = FillValues(Value)
                    Return Value

                Else
                    ErroMessage = String.Format("{0} (Verificar el campo TipoRegimen del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de TipoRegimen.)" & vbCrLf & " ", ErroMessage)
                End If
            Case "Banco"
                ' Blank bank codes are accepted quietly as Nothing.
                If String.IsNullOrWhiteSpace(Value) Then Return Nothing
                Value = FillValues(Value)
                If CLS_Bancos.VerifyCode(Value) Then
                    Return Value
                Else
                    ErroMessage = String.Format("{0} (Verificar el campo Banco del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de bancos.)" & vbCrLf & " ", ErroMessage)
                End If
            Case "RiesgoPuesto"
                If String.IsNullOrWhiteSpace(Value) Then Return Nothing
                If CLS_RiesgoPuesto.VerifyCode(CInt(Value)) Then
                    Value = FillValues(Value)
                    Return Value
                Else
                    ErroMessage = String.Format("{0} (Verificar el campo RiesgoPuesto del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de RiesgoPuesto.)" & vbCrLf & " ", ErroMessage)
                End If
            Case "TipoPercepcion_Deduccion"
                ' Padding happens before the lookup, so a code written as "1" is checked and
                ' stored as "001".
                Value = FillValues(Value)
                If Not CLS_TipoPercepcion_Deduccion.VerifyCode(Value) Then
                    ErroMessage = String.Format("{0} (Verificar el campo TipoPercepcion_Deduccion del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de TipoPercepcion_Deduccion. " & vbCrLf & "", ErroMessage)
                    Return Nothing
                Else
                    Return Value
                End If
            Case "CLABE"
                If String.IsNullOrWhiteSpace(Value) Then Return Nothing
                ' Only the length is checked; any 18 characters pass.
                If Value.Length <> 18 Then
                    ErroMessage = String.Format("{0} (Verificar el campo CLABE del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbCrLf & " ", ErroMessage)
                Else
                    Return Value
                End If
            Case "Clave"
                Value = FillValues(Value)
                Return Value
            Case "Curp"
                If Value.Length <> 18 Then
                    ErroMessage = String.Format("{0} (Verificar el campo Curp del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbCrLf & " ", ErroMessage)
                Else
                    Return Value
                End If
            Case "RFC"
                ' Exactly 13 characters are required; any other length adds a message and falls
                ' through to Return Nothing.
                If Value.Length <> 13 Then
                    ErroMessage = String.Format("{0} (Verificar el campo RFC del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 13 digitos.)" & vbCrLf & " ", ErroMessage)
                Else
                    Return Value
                End If
        End Select
        ' Reached after any failed check and for field names not listed above.
        Return Nothing
    End Function


    ''' <summary>
    ''' Trims the value and left-pads it with zeros to at least three characters: "1" becomes "001",
    ''' "45" becomes "045", and "1234" is returned unchanged. A blank value becomes "000".
    ''' </summary>
    Private Function FillValues(Value As String) As String
        Dim autocompleted As String = String.Empty
        autocompleted = Value.Trim()

        If autocompleted.Length < 3 Then
            ' Each pass prepends one zero until the length reaches three.
            While autocompleted.Length < 3
                autocompleted = String.Format("0{0}", autocompleted)
            End While
        End If

        Return autocompleted
    End Function

    ''' <summary>
    ''' Returns the same array when it already has Count or more elements; otherwise a new array of
    ''' exactly Count that keeps the existing fields and fills the rest with empty strings. Six DP
    ''' pieces padded to 26 leave indexes 6 to 25 empty, so IsValid rejects them and those extras
    ''' are skipped.
    ''' </summary>
    Friend Shared Function PadFields(Fields() As String, Count As Integer) As String()
        If Fields.Length >= Count Then Return Fields
        Dim padded(Count - 1) As String
        For i As Integer = 0 To Count - 1
            padded(i) = If(i < Fields.Length, Fields(i), String.Empty)
        Next
        Return padded
    End Function
    ''' <summary>
    ''' Checks the piece count of a tagged line, tag included: exactly 25 for FE, 2 for FD, 22 for
    ''' GT, 4 for DI and 5 for DH, at least 6 for DP and DD, and any count for DE. A mismatch throws
    ''' with a message that counts positions without the tag, and the caller's handler adds line and
    ''' group context. False is returned only for a tag not listed here.
    ''' </summary>
    Private Function Validatelength(Split() As String, Grupo As Integer, LineCounter As Integer) As Boolean
        Try
            ' The tag is compared after ToUpper, while ImportDocument dispatches only on exact
            ' uppercase tags.
            Select Case Split(0).ToString.ToUpper
                Case "FE"
                    If Split.Length = 25 Then
                        Return True
                    Else
                        Throw New Exception($"Linea: {LineCounter}: la longitud del apartado FE en el grupo {Grupo} debe ser de 24 posiciones. favor de verificarlo.")
                    End If
                Case "FD"
                    If Split.Length = 2 Then
                        Return True
                    Else
                        Throw New Exception($"Linea: {LineCounter}: La longitud del apartado FD en el grupo {Grupo} debe ser de 1 posicion. Favor de verificarlo")
                    End If
                Case "GT"
                    If Split.Length = 22 Then
                        Return True
                    Else
                        Throw New Exception($"Linea: {LineCounter}: La longitud del apartado GT en el grupo {Grupo} debe ser de 21 posiciones. Favor de verificarlos. ")
                    End If
                Case "DE"
                    Return True
                Case "DP"
                    If Split.Length >= 6 Then
                        Return True
                    Else
                        Throw New Exception($"Linea: {LineCounter}: La longitud del apartado DP en el grupo {Grupo} debe ser de minimo 5 posiciones. Favor de verificarlos. ")
                    End If
                Case "DD"
                    If Split.Length >= 6 Then
                        Return True
                    Else
                        Throw New Exception($"Linea: {LineCounter}: La longitud del apartado DD en el grupo {Grupo} debe ser de minimo 6 posiciones. Favor de verificarlos. ")
                    End If
                Case "DI"
                    If Split.Length = 4 Then
                        Return True
                    Else
                        Throw New Exception($"Linea: {LineCounter}: La longitud del apartado DI en el grupo {Grupo} debe ser de 3 posiciones. Favor de verificarlos. ")
                    End If
                Case "DH"
                    If Split.Length = 5 Then
                        Return True
                    Else
                        Throw New Exception($"Linea: {LineCounter}: La longitud del apartado DH en el grupo {Grupo} debe ser de 4 posiciones. Favor de verificarlos. ")
                    End If
            End Select
        Catch ex As Exception
            ' Rethrows so the error reaches the handler in ImportDocument.
            Throw ex

        End Try
        Return False
    End Function
End Class
End Namespace
