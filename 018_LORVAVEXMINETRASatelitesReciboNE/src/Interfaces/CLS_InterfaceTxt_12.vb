' Reads a pipe-delimited payroll text file line by line and turns it into rows of a
' CLS_BookDataset header table, with one log id from CLS_BitacoraBAL on every row. The first field
' of each line is a record tag. FE, FD, GR, DE, EM and RE lines add header values to one shared
' Hashtable. Each detail line (DP, DD, DH, DI, DS, DJ, DO) copies those values, plus its own, into
' a new row through FillRow; XX stamps four columns on all rows built so far, and FR clears the
' header state for the next group. Validatelength checks each tagged line's field count and throws
' on a mismatch, while ValidateField checks values against the catalog business objects and format
' rules and appends problems to ErroMessage rather than stopping. After the loop the log entry is
' saved and flagged by whether ErroMessage holds text; writing the dataset itself is left to Save.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text.RegularExpressions

Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace Interfaces

    Public Class CLS_InterfaceTxt_12

#Region "variables"

        ''' <summary>
        ''' Receiver RFC from field 9 of the current FE line. It is assigned before any other FE
        ''' field is read, so every message built later in the group can quote it, including those
        ''' from ValidateField and the Catch block. FR does not clear it, so it keeps the last
        ''' group's value until the next FE line.
        ''' </summary>
        Private RFC As String = String.Empty
        ''' <summary>
        ''' Employee number taken from field 9 of the last RE line, used only to label ValidateField
        ''' messages. FR does not reset it, so messages raised in a later group before that group's
        ''' RE line still name the previous employee.
        ''' </summary>
        Private NumEmpleado As String = String.Empty
        ''' <summary>
        ''' Holds the part of the input path after the last backslash, which is the bare file name
        ''' when the path uses Windows separators.
        ''' </summary>
        Private NameFile As String = String.Empty
        ''' <summary>
        ''' Cleared at each FR line. The key actually written to rows is kept under "ClaveNomina" in
        ''' the header Hashtable and is built during GR and RE processing.
        ''' </summary>
        Private ClaveNomina As String = String.Empty

        'BusinessLayer para el manejo de los catalogos
        Private SatBancosBAL As CLS_SATBancosBAL
        ''' <summary>
        ''' Each catalog business object in this block starts as Nothing. ValidateField creates it
        ''' the first time a field of that kind is checked and reuses it for the rest of this
        ''' instance's life, so catalogs are only set up for fields that actually occur in the file.
        ''' </summary>
        Private SatEstadosBAL As CLS_SATEstadosBAL
        Private SatOrigenRecursoBAL As CLS_SATOrigenRecursoBAL
        Private SatPeriodicidadPagoBAL As CLS_SATPeriodicidadPagoBAL
        Private SatRiesgoPuestoBAL As CLS_SATRiesgoPuestoBAL
        Private SatTipoContratoBAL As CLS_SATTipoContratoBAL
        Private SatTipoDeduccionBAL As CLS_SATTipoDeduccionBAL
        Private SatTipoPercepcionBAL As CLS_SATTipoPercepcionBAL
        Private SatTipoHorasExtraBAL As CLS_SATTipoHorasBAL
        Private SatTipoIncapacidadBAL As CLS_SATTipoIncapacidadBAL
        Private SatTipoJornadaBAL As CLS_SATTipoJornadaBAL
        Private SatTipoOtroPagoBAL As CLS_SATTipoOtroPagoBAL
        Private SatTipoNominaBAL As CLS_SATTipoNominaBAL
        Private SatTipoRegimenBAL As CLS_SATTipoRegimenBAL

#End Region

#Region "Properties"
        ''' <summary>
        ''' Collects validation messages, each one ending with a line break. ImportDocument and
        ''' ValidateField append to the existing text without clearing it first; only the
        ''' missing-RFC exit in FE replaces it outright. After the read loop, non-blank text here
        ''' marks the log entry as HasError.
        ''' </summary>
        Public Property ErroMessage() As String = String.Empty
#End Region

#Region "Metodos y Funciones"
        '<summary>
        'Metodo para leer el documento txt
        '</summary>
        '<param name="txtPath"></param>
        '<param name="BookDataSet"></param>
        '<remarks></remarks>
        Public Function ImportDocument(ByVal txtPath As String, ByRef BookDataSet As CLS_BookDataset) As String
            ' GroupCounter advances only on FE lines, so it numbers receipt groups in messages.
            ' LineCounter advances on every line read, blank ones included. Both are declared
            ' outside the Try so the Catch block can report where reading stopped.
            Dim GroupCounter As Integer = 0
            Dim GroupName As String = String.Empty
            Dim LineCounter As Integer = 0
            ' Declared outside the Try so that Finally can close the reader on every exit path:
            ' normal end, the early return for a missing RFC, or a thrown exception.
            Dim reader As StreamReader = Nothing
            Try
                Dim ColumnArray(0) As String
                Dim columns As String = ""
                'AsignandoFormato
                columns = "DS||Clave|Concepto|ImporteGravado|ImporteExento|DetExtraNumerico1" &
                    "|DetExtraNumerico2" &
                    "|DetExtraNumerico3" &
                    "|DetExtraNumerico4" &
                    "|DetExtraNumerico5" &
                    "|DetExtraNumerico6" &
                    "|DetExtraNumerico7" &
                    "|DetExtraNumerico8" &
                    "|DetExtraNumerico9" &
                    "|DetExtraNumerico10" &
                    "|DetObservaciones1" &
                    "|DetObservaciones2" &
                    "|DetObservaciones3" &
                    "|DetObservaciones4" &
                    "|DetObservaciones5" &
                    "|DetObservaciones6" &
                    "|DetObservaciones7" &
                    "|DetObservaciones8" &
                    "|DetObservaciones9" &
                    "|DetObservaciones10" &
                    "|SeparacionTotalPagado" &
                    "|SeparacionNumAniosServicio" &
                    "|SeparacionUltimoSueldoMensOrd" &
                    "|SeparacionIngresoAcumulable" &
                    "|SeparacionIngresoNoAcumulable"

                ColumnArray = columns.Split("|"c)
                'creando lector
                reader = New StreamReader(txtPath, System.Text.Encoding.Default)
                ' The caller's variable is replaced by a new dataset. Every detail row built below
                ' is added to its HeaderTable, and the caller reads the result through this ByRef
                ' argument because the function's return value carries nothing.
                BookDataSet = New CLS_BookDataset("eRecibos", "1>2")
                ' Takes the text after the last backslash of the path; the same expression names
                ' the file when the log is saved after the loop.
                NameFile = txtPath.Split("\"c).Last
                Dim Drow As DataRow = BookDataSet.HeaderTable.NewRow


                ' HashtableRead accumulates header values for the current group, from FE through
                ' RE, and FillRow copies it into every detail row. Hashtable.Add throws on a key
                ' that is already present, so a second FE line before FR fails at "Sucursal",
                ' which FE always adds, and the Catch block ends the import. HashTableDetalle
                ' holds one detail line's extra fields and is replaced after each row that uses
                ' it.
                Dim HashtableRead As New Hashtable
                Dim HashTableDetalle As New Hashtable


                ' One log id is fetched before any line is read, and every detail branch passes it
                ' to FillRow, so all rows built from this file share it in IdBitacora.
                Dim BitacoraBAL = New CLS_BitacoraBAL
                'Obteniendo Id de la Bitacora
                Dim idbitacora As Integer = BitacoraBAL.GetNextIdBitacora()
                ' Peek returns -1 once the stream is exhausted, so the loop runs until the last
                ' line has been read.
                While reader.Peek() >= 0
                    Dim renglon As String = String.Empty
                    Dim array(0) As String

                    renglon = reader.ReadLine
                    ' In VB, comparing a String with Nothing treats Nothing as an empty string, so
                    ' a blank line skips cleaning. It then splits into a single empty field that
                    ' matches no tag, and its only effect is advancing LineCounter.
                    If (renglon <> Nothing) Then
                        ' The line goes through CLS_RegEx.CleanDiacritics with a character-class
                        ' pattern listing letters, digits, space and the symbols _ @ | , . / -.
                        ' The pipe is in that list, and the Split below depends on it to find the
                        ' fields.
                        renglon = CLS_RegEx.CleanDiacritics(renglon, "[^_@|a-zA-Z0-9 ,./-]")
                    End If
                    LineCounter += 1
                    ' Fields are positional. Index 0 is the tag and data fields start at index 1,
                    ' which is why Validatelength expects one more piece than the field count
                    ' quoted in its messages.
                    array = renglon.Split("|"c)

                    ' Tags are upper-cased before matching, so "fe" and "FE" behave alike. A tag
                    ' not listed here falls through silently, and the line is skipped without any
                    ' message.
                    Select Case array(0).ToUpper()
                        Case "FE"
                            ' Only FE lines advance GroupCounter. Detail lines report the group
                            ' number of the most recent FE line, and lines before the first FE
                            ' report group 0.
                            GroupCounter += 1
                            GroupName = array(0)
                            'Verificando que tenga exactamente la misma longitud que el formato.
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                'nuevo encabezado

                                'RFC
                                RFC = array(9).Trim
                                ' A blank RFC aborts the whole import at once. ErroMessage is
                                ' overwritten rather than appended, Finally closes the reader, and
                                ' no log entry is saved. Rows from earlier groups stay in
                                ' BookDataSet, which has already been handed to the caller.
                                If String.IsNullOrWhiteSpace(RFC) Then
                                    ErroMessage = "El bloque FE no contiene RFC."
                                    Return Nothing
                                End If
                                'Serie
                                If Me.IsValid(array(1)) Then
                                    ' Optional fields such as Serie, NoExterior and Municipio are
                                    ' left out of the Hashtable when blank. The Hashtable indexer
                                    ' then yields Nothing for them, and FillRow copies that
                                    ' Nothing into the row.
                                    HashtableRead.Add("Serie", array(1).Trim)
                                End If
                                HashtableRead.Add("Sucursal", array(2).Trim)
                                'Moneda
                                If Me.IsValid(array(3)) Then
                                    HashtableRead.Add("Moneda", array(3).Trim)
                                Else
                                    ' A blank currency is stored as MXN instead of being reported,
                                    ' so every FE row has a currency value.
                                    HashtableRead.Add("Moneda", "MXN")   'Se asigna un valor default para guardarlo como MXN
                                End If
                                ' A blank exchange rate becomes the Integer 1; otherwise the
                                ' trimmed text is stored unchanged. FillRow copies either value
                                ' into TipodeCambio, so any numeric conversion is left to the
                                ' column.
                                HashtableRead.Add("TipodeCambio", IIf(String.IsNullOrWhiteSpace(array(4)), 1, array(4).Trim))
                                'NoControl
                                HashtableRead.Add("NoControl", array(5).Trim)

                                'Método de pago
                                If Me.IsValid(array(6)) Then
                                    HashtableRead.Add("MetodoPago", array(6).Trim)
                                Else
                                    ' MetodoPago, CondicionesDePago and FormaPago are never
                                    ' reported as missing. Blank input gets "NA", an empty string,
                                    ' and the fixed FormaPago text in the branches below.
                                    HashtableRead.Add("MetodoPago", "NA")
                                End If
                                'Condiciones de pago
                                If Me.IsValid(array(7)) Then
                                    HashtableRead.Add("CondicionesDePago", array(7).Trim)
                                Else
                                    HashtableRead.Add("CondicionesDePago", "")
                                End If

                                If Me.IsValid(array(8)) Then
                                    HashtableRead.Add("FormaPago", array(8).Trim)
                                Else
                                    HashtableRead.Add("FormaPago", "En una sola exhibición")
                                End If


                                'RFC Receptor
                                HashtableRead.Add("RFC", Me.ValidateField(array(9).Trim, "RFC", array))

                                'Razon Social
                                If Me.IsValid(array(10)) Then
                                    HashtableRead.Add("RazonSocial", array(10).Trim)
                                Else
                                    ' A missing required field does not stop the import. A message
                                    ' naming the RFC and group is appended, the key stays out of
                                    ' the Hashtable, and the row column later receives Nothing
                                    ' from FillRow.
                                    ErroMessage = String.Format("{0} (El campo Razon Social del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)

                                End If

                                'Calle
                                If Me.IsValid(array(11)) Then
                                    HashtableRead.Add("Calle", array(11).Trim)
                                Else
                                    HashtableRead.Add("Calle", "")
                                End If

                                'No. Exterior
                                If Me.IsValid(array(12)) Then
                                    HashtableRead.Add("NoExterior", array(12).Trim)
                                End If

                                'No. Interior
                                HashtableRead.Add("NoInterior", IIf(String.IsNullOrWhiteSpace(array(13)), DBNull.Value, array(13).Trim))

                                ' Blank Referencia, Localidad and Email are stored as empty
                                ' strings, while a blank NoInterior gets DBNull.Value. FillRow's
                                ' Is Nothing tests treat neither as missing, so each stored value
                                ' reaches the row unchanged.
                                HashtableRead.Add("Referencia", IIf(String.IsNullOrWhiteSpace(array(14)), String.Empty, array(14).Trim))

                                'Colonia
                                If Me.IsValid(array(15)) Then
                                    HashtableRead.Add("Colonia", array(15).Trim)
                                Else
                                    HashtableRead.Add("Colonia", "")
                                End If

                                HashtableRead.Add("Localidad", IIf(String.IsNullOrWhiteSpace(array(16)), String.Empty, array(16).Trim))

                                'Municipio
                                If Me.IsValid(array(17)) Then
                                    HashtableRead.Add("Municipio", array(17).Trim)
                                End If

                                'Estado
                                HashtableRead.Add("Estado", array(18).Trim)

                                'País
                                If Me.IsValid(array(19)) Then
                                    HashtableRead.Add("Pais", array(19).Trim)
                                Else
                                    ErroMessage = String.Format("{0} (El campo Pais del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                'CodigoPostal
                                If Me.IsValid(array(20)) Then
                                    HashtableRead.Add("CodigoPostal", array(20).Trim)
                                Else
                                    ErroMessage = String.Format("{0} (El campo Codigo postal del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                HashtableRead.Add("Email", IIf(String.IsNullOrWhiteSpace(array(21)), String.Empty, array(21).Trim))

                                'SubTotal
                                If Me.IsValid(array(22)) Then
                                    ' Val reads the leading number and stops at the first
                                    ' character it cannot use, and only the period counts as a
                                    ' decimal point. "1500.75" gives 1500.75, but "1,500.75" gives
                                    ' 1, so amounts must not contain thousands separators.
                                    HashtableRead.Add("Subtotal", CDbl(Val(array(22))))
                                Else
                                    ErroMessage = String.Format("{0} (El campo Subtotal del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                'Importe IVA
                                If Me.IsValid(Val(array(23)).ToString) Then
                                    HashtableRead.Add("IVAImporte", array(23).Trim)
                                Else
                                    ErroMessage = String.Format("{0} (El campo IvaImporte del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                'Importe Total
                                If Me.IsValid(array(24)) Then
                                    HashtableRead.Add("Total", CDbl(Val(array(24))))
                                Else
                                    ErroMessage = String.Format("{0} (El campo Total del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                            End If
                        ' FD supplies ConceptoPago and falls back to the fixed text below when the
                        ' field is blank. FD does not change GroupCounter, so its messages carry
                        ' the number of the current FE group.
                        Case "FD"
                            'ConceptoPago
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                If Me.IsValid(array(1)) Then
                                    HashtableRead.Add("ConceptoPago", array(1).Trim)
                                Else
                                    'Concepto de pago: Pago de nómina
                                    HashtableRead.Add("ConceptoPago", "Pago de nómina")
                                End If


                            End If

                        Case "GR"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                If Me.IsValid(array(1)) Then
                                    ' TipoNomina is checked against its catalog. When the check
                                    ' fails, ValidateField returns Nothing, so the key is still
                                    ' added but holds Nothing, and a message has already been
                                    ' appended.
                                    HashtableRead.Add("TipoNomina", Me.ValidateField(array(1).Trim, "TipoNomina", array))
                                Else
                                    ErroMessage = String.Format("{0} (El campo Tipo de Nomina del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                If Me.IsValid(array(2)) Then
                                    ' Dates pass through CLS_DateTime.ParseExact and are stored as
                                    ' text. GetDate and the ClaveNomina step below convert that
                                    ' text back to a Date with CDate, which uses the current
                                    ' culture.
                                    HashtableRead.Add("FechaPago", CLS_DateTime.ParseExact(array(2)).ToString)
                                Else
                                    ErroMessage = String.Format("{0} (El campo FechaPago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                If Me.IsValid(array(3)) Then
                                    HashtableRead.Add("FechaInicialPago", CLS_DateTime.ParseExact(array(3)).ToString)
                                Else
                                    ErroMessage = String.Format("{0} (El campo FechaInicialPago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                If Me.IsValid(array(4)) Then
                                    HashtableRead.Add("FechaFinalPago", CLS_DateTime.ParseExact(array(4)).ToString)
                                Else
                                    ErroMessage = String.Format("{0} (El campo Fecha final pago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                If Me.IsValid(array(5)) Then
                                    ' A days value above zero is kept as the original text, and
                                    ' anything else becomes "1". "2.5" stays "2.5", while "0",
                                    ' "-3" and "abc" (which Val reads as 0) all become "1".
                                    HashtableRead.Add("NumDiasPagados", IIf(Val(array(5)) > 0, array(5), "1"))
                                Else
                                    ErroMessage = String.Format("{0} (El campo NumDiasPagados del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                ' ClaveNomina is built only when TipoNomina and both period dates
                                ' are present. It is the RFC, the literal placeholder @NumEmp,
                                ' then the start and end dates as yyyyMMdd, so for RFC R it reads
                                ' R@NumEmp followed by two eight-digit dates. RE later swaps the
                                ' placeholder for the employee number, so GR must come before RE
                                ' for the key to be completed.
                                If Me.IsValid(array(1)) AndAlso Me.IsValid(array(3)) AndAlso Me.IsValid(array(4)) Then
                                    HashtableRead.Add("ClaveNomina",
                                                      String.Format("{0}@NumEmp{1}{2}", RFC, CDate(HashtableRead("FechaInicialPago")).ToString("yyyyMMdd"), CDate(HashtableRead("FechaFinalPago")).ToString("yyyyMMdd"),
                                                                    HashtableRead("ConceptoPago".ToString)))
                                End If


                            End If

                        ' DE fills up to ten numeric extras, converted with Val, and up to ten
                        ' text extras kept untrimmed. Blank positions are skipped, and FillRow
                        ' later passes the numeric keys through Val again.
                        Case "DE"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then

                                If Me.IsValid(array(1)) Then
                                    HashtableRead.Add("EncExtraNumerico1", Val(array(1)))
                                End If
                                If Me.IsValid(array(2)) Then
                                    HashtableRead.Add("EncExtraNumerico2", Val(array(2)))
                                End If
                                If Me.IsValid(array(3)) Then
                                    HashtableRead.Add("EncExtraNumerico3", Val(array(3)))
                                End If
                                If Me.IsValid(array(4)) Then
                                    HashtableRead.Add("EncExtraNumerico4", Val(array(4)))
                                End If
                                If Me.IsValid(array(5)) Then
                                    HashtableRead.Add("EncExtraNumerico5", Val(array(5)))
                                End If
                                If Me.IsValid(array(6)) Then
                                    HashtableRead.Add("EncExtraNumerico6", Val(array(6)))
                                End If
                                If Me.IsValid(array(7)) Then
                                    HashtableRead.Add("EncExtraNumerico7", Val(array(7)))
                                End If
                                If Me.IsValid(array(8)) Then
                                    HashtableRead.Add("EncExtraNumerico8", Val(array(8)))
                                End If
                                If Me.IsValid(array(9)) Then
                                    HashtableRead.Add("EncExtraNumerico9", Val(array(9)))
                                End If
                                If Me.IsValid(array(10)) Then
                                    HashtableRead.Add("EncExtraNumerico10", Val(array(10)))
                                End If
                                If Me.IsValid(array(11)) Then
                                    HashtableRead.Add("EncObservaciones1", array(11))
                                End If
                                If Me.IsValid(array(12)) Then
                                    HashtableRead.Add("EncObservaciones2", array(12))
                                End If
                                If Me.IsValid(array(13)) Then
                                    HashtableRead.Add("EncObservaciones3", array(13))
                                End If
                                If Me.IsValid(array(14)) Then
                                    HashtableRead.Add("EncObservaciones4", array(14))
                                End If
                                If Me.IsValid(array(15)) Then
                                    HashtableRead.Add("EncObservaciones5", array(15))
                                End If
                                If Me.IsValid(array(16)) Then
                                    HashtableRead.Add("EncObservaciones6", array(16))
                                End If
                                If Me.IsValid(array(17)) Then
                                    HashtableRead.Add("EncObservaciones7", array(17))
                                End If
                                If Me.IsValid(array(18)) Then
                                    HashtableRead.Add("EncObservaciones8", array(18))
                                End If
                                If Me.IsValid(array(19)) Then
                                    HashtableRead.Add("EncObservaciones9", array(19))
                                End If
                                If Me.IsValid(array(20)) Then
                                    HashtableRead.Add("EncObservaciones10", array(20))
                                End If

                            End If

                        ' EM lines carry employer data. Neither EM nor RE updates GroupName, so an
                        ' exception on either line is reported under the tag of the last line that
                        ' did. RE's TipoContrato check reads the RegistroPatronal stored here, so
                        ' EM is expected before RE.
                        Case "EM"
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                If Me.IsValid(array(1)) Then
                                    HashtableRead.Add("EmisorCurp", array(1))
                                End If
                                If Me.IsValid(array(2)) Then
                                    HashtableRead.Add("RegistroPatronal", array(2))
                                End If
                                If Me.IsValid(array(3)) Then
                                    HashtableRead.Add("RfcPatronOrigen", array(3))
                                End If
                                If Me.IsValid(array(4)) Then
                                    HashtableRead.Add("OrigenRecurso", Me.ValidateField(array(4), "OrigenRecurso", array))
                                End If
                                If Me.IsValid(array(5)) Then
                                    ' MontoRecursoPropio is stored as a Double. When the field is
                                    ' blank the key is absent, and FillRow writes DBNull.Value for
                                    ' it.
                                    HashtableRead.Add("MontoRecursoPropio", CDbl(Val(array(5))))
                                End If


                            End If

                        Case "RE"
                            ' NumEmpleado is assigned before any field of this line is checked, so
                            ' every ValidateField message raised for the line names this employee
                            ' even if the number itself is later reported as missing.
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                'Obligatorio 
                                NumEmpleado = array(9).Trim


                                If Me.IsValid(array(1)) Then
                                    HashtableRead.Add("CURP", array(1))
                                Else
                                    ErroMessage = String.Format("{0} (El campo Curp del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)

                                End If
                                If Me.IsValid(array(2)) Then
                                    HashtableRead.Add("NumSeguridadSocial", array(2))
                                End If

                                'Obligatorio 
                                If Me.IsValid(array(3)) Then
                                    HashtableRead.Add("FechaInicioRelLaboral", CLS_DateTime.ParseExact(array(3)).ToString)
                                Else
                                    ErroMessage = String.Format("{0} (El campo FechaPago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                'Obligatorio 
                                If Me.IsValid(array(4)) Then
                                    ' Zero parts of the seniority duration are dropped by plain
                                    ' text replacement. "P0Y3M0D" becomes "P3M", and "P1Y0M5D"
                                    ' becomes "P1Y5D".
                                    HashtableRead.Add("Antiguedad",
                                                      array(4).Replace("P0Y", "P").Replace("Y0M", "Y").Replace("M0D", "M"))
                                End If
                                If Me.IsValid(array(5)) Then
                                    ' TipoContrato is checked with EM's RegistroPatronal as its
                                    ' Clave. If EM left that key absent, CStr yields no text, and
                                    ' ValidateField then applies its rules for an empty
                                    ' RegistroPatronal.
                                    HashtableRead.Add("TipoContrato", Me.ValidateField(array(5), "TipoContrato", array, CStr(HashtableRead("RegistroPatronal"))))
                                Else
                                    ErroMessage = String.Format("{0} (El campo TipoContrato del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                If Me.IsValid(array(6)) Then
                                    HashtableRead.Add("Sindicalizado", array(6))
                                End If
                                If Me.IsValid(array(7)) Then
                                    HashtableRead.Add("TipoJornada", Me.ValidateField(array(7), "TipoJornada", array))
                                End If

                                If Me.IsValid(array(8)) Then
                                    ' TipoRegimen is checked against the TipoContrato value stored
                                    ' a few lines above, so the order of these two steps matters.
                                    ' If TipoContrato was missing, the regimen's contract-range
                                    ' checks find no match and add nothing.
                                    HashtableRead.Add("TipoRegimen", Me.ValidateField(array(8), "TipoRegimen", array, CStr(HashtableRead("TipoContrato"))))
                                Else
                                    ErroMessage = String.Format("{0} (El campo TipoRegimen del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                If Me.IsValid(array(9)) Then
                                    HashtableRead.Add("NumEmpleado", array(9))
                                Else
                                    ErroMessage = String.Format("{0} (El campo NumEmpleado del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                If Me.IsValid(array(10)) Then
                                    HashtableRead.Add("Departamento", array(10))
                                End If
                                If Me.IsValid(array(11)) Then
                                    HashtableRead.Add("Puesto", array(11))
                                End If

                                If Me.IsValid(array(12)) Then
                                    HashtableRead.Add("RiesgoPuesto", Me.ValidateField(array(12), "RiesgoPuesto", array))
                                End If
                                'Obligatorio 
                                If Me.IsValid(array(13)) Then
                                    HashtableRead.Add("PeriodicidadPago", Me.ValidateField(array(13), "PeriodicidadPago", array))
                                Else
                                    ErroMessage = String.Format("{0} (El campo PeriodicidadPago del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                ' Banco is validated even when blank. For a blank bank,
                                ' ValidateField only checks the raw account field at position 15
                                ' and returns Nothing, which FillRow turns into DBNull.Value.
                                HashtableRead.Add("Banco", Me.ValidateField(array(14), "Banco", array, Nothing))
                                If Me.IsValid(array(15)) Then
                                    ' The trimmed account passes through the CUENTABANCARIA rules.
                                    ' The value may come back zero-padded, or as Nothing when its
                                    ' length is rejected.
                                    HashtableRead.Add("CuentaBancaria", Me.ValidateField(array(15).Trim, "CuentaBancaria", array))
                                End If

                                If Me.IsValid(array(16)) Then
                                    HashtableRead.Add("SalarioBaseCotApor", CDbl(Val(array(16))))
                                End If


                                If Me.IsValid(array(17)) Then
                                    HashtableRead.Add("SalarioDiarioIntegrado", CDbl(Val(array(17))))
                                End If

                                If Me.IsValid(array(18)) Then
                                    ' ClaveEntFed is checked against the states catalog as given,
                                    ' without zero-padding. A value not in the catalog is stored
                                    ' as Nothing.
                                    HashtableRead.Add("ClaveEntFed", ValidateField(array(18), "ClaveEntFed", array))
                                Else
                                    ErroMessage = String.Format("{0} (El campo ClaveEntFed del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If

                                If Me.IsValid(array(19)) Then
                                    HashtableRead.Add("SubRFCLabora", array(19))
                                End If
                                If Me.IsValid(array(20)) Then
                                    HashtableRead.Add("SubPorcentajeTiempo", array(20))

                                End If

                                ' The placeholder from GR is replaced in place. For RFC R and
                                ' employee 45, R@NumEmp plus the two dates becomes R45 plus the
                                ' two dates. Without a prior GR the key is absent and this step is
                                ' skipped.
                                If HashtableRead("ClaveNomina") IsNot Nothing Then
                                    HashtableRead("ClaveNomina") = HashtableRead("ClaveNomina").ToString.Replace("@NumEmp", array(9))
                                End If

                            End If
                        Case "DP"
                            GroupName = array(0)
                            ' DP accepts 9 or 28 pieces. The line is then widened by
                            ' CLS_InterfaceTxt_1.PadFields, and the code below reads indices up to
                            ' 27 from the result.
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                array = CLS_InterfaceTxt_1.PadFields(array, 28)
                                Drow = BookDataSet.HeaderTable.NewRow
                                If array.Length > 8 Then
                                    'Grupo32
                                    If Me.IsValid(array(8)) Then

                                        ' Positions 8 to 17 become DetExtraNumerico1 to 10 as
                                        ' Doubles, and positions 18 to 27 become DetObservaciones1
                                        ' to 10 as raw text. Blank positions are left out, so
                                        ' FillRow reads Nothing for them.
                                        HashTableDetalle.Add("DetExtraNumerico1", CDbl(Val(array(8))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(9)) Then

                                        HashTableDetalle.Add("DetExtraNumerico2", CDbl(Val(array(9))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(10)) Then

                                        HashTableDetalle.Add("DetExtraNumerico3", CDbl(Val(array(10))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(11)) Then

                                        HashTableDetalle.Add("DetExtraNumerico4", CDbl(Val(array(11))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(12)) Then

                                        HashTableDetalle.Add("DetExtraNumerico5", CDbl(Val(array(12))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(13)) Then

                                        HashTableDetalle.Add("DetExtraNumerico6", CDbl(Val(array(13))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(14)) Then

                                        HashTableDetalle.Add("DetExtraNumerico7", CDbl(Val(array(14))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(15)) Then

                                        HashTableDetalle.Add("DetExtraNumerico8", CDbl(Val(array(15))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(16)) Then

                                        HashTableDetalle.Add("DetExtraNumerico9", CDbl(Val(array(16))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(17)) Then

                                        HashTableDetalle.Add("DetExtraNumerico10", CDbl(Val(array(17))))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(18)) Then

                                        HashTableDetalle.Add("DetObservaciones1", array(18))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(19)) Then

                                        HashTableDetalle.Add("DetObservaciones2", array(19))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(20)) Then

                                        HashTableDetalle.Add("DetObservaciones3", array(20))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(21)) Then

                                        HashTableDetalle.Add("DetObservaciones4", array(21))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(22)) Then

                                        HashTableDetalle.Add("DetObservaciones5", array(22))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(23)) Then

                                        HashTableDetalle.Add("DetObservaciones6", array(23))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(24)) Then

                                        HashTableDetalle.Add("DetObservaciones7", array(24))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(25)) Then

                                        HashTableDetalle.Add("DetObservaciones8", array(25))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(26)) Then

                                        HashTableDetalle.Add("DetObservaciones9", array(26))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(27)) Then

                                        HashTableDetalle.Add("DetObservaciones10", array(27))
                                    End If


                                End If

                                ' FillRow copies the group's header values and this line's extras.
                                ' It writes none of TipoPercepcion_Deduccion, Clave, Concepto, the
                                ' amounts or TipoMovimiento, so setting those after the call loses
                                ' nothing.
                                Me.FillRow(Drow, HashtableRead, HashTableDetalle, idbitacora)

                                If Me.IsValid(array(1)) Then
                                    ' The type code is zero-padded or cut to three characters
                                    ' before the perception catalog check, so "1" is checked as
                                    ' "001". It is stored even when the check fails.
                                    Drow.Item("TipoPercepcion_Deduccion") = Me.ValidateField(array(1).Trim, "TipoPercepcion", array)
                                Else
                                    ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                ' Clave is trimmed and left-padded with zeros to at least three
                                ' characters: "7" becomes "007", while "1234" stays as it is.
                                Drow.Item("Clave") = Me.ValidateField(array(2).Trim, "Clave", array)
                                ' Runs of whitespace inside the concept collapse to one space, so
                                ' "SUELDO   BASE" is stored as "SUELDO BASE".
                                Drow.Item("Concepto") = Regex.Replace(array(3).Trim, "\s+", " ")
                                ' Blank amounts become DBNull.Value rather than 0, which keeps an
                                ' absent amount apart from a zero one. Non-blank text goes through
                                ' Val, with the same comma caveat as Subtotal.
                                Drow.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(array(4).Trim), DBNull.Value, Val(array(4)))
                                Drow.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(array(5).Trim), DBNull.Value, Val(array(5)))
                                Drow.Item("AccionValorMercado") = IIf(String.IsNullOrWhiteSpace(array(6).Trim), DBNull.Value, Val(array(6)))
                                Drow.Item("AccionPrecioAlOtorgarse") = IIf(String.IsNullOrWhiteSpace(array(7).Trim), DBNull.Value, Val(array(7)))
                                ' TipoMovimiento marks the record kind of each row: P here, then
                                ' D, H, I, S, J and O in the branches below.
                                Drow.Item("TipoMovimiento") = "P"
                                BookDataSet.HeaderTable.Rows.Add(Drow)
                                ' A fresh detail table for the next line. Without it, the next
                                ' detail line's Add calls would throw on keys that are already
                                ' present, and extras from one line would appear on the next row.
                                HashTableDetalle = New Hashtable
                            End If

                        Case "DD"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                ' DD accepts any line of five or more pieces. Only longer lines
                                ' are padded to 25; the five-piece form reads only positions 1 to
                                ' 4 and skips the extras block.
                                If array.Length > 5 Then array = CLS_InterfaceTxt_1.PadFields(array, 25)
                                Drow = BookDataSet.HeaderTable.NewRow

                                If array.Length > 5 Then
                                    'Grupo32
                                    If Me.IsValid(array(5)) Then

                                        ' The DD extras are stored as raw text rather than
                                        ' Doubles. The detail FillRow runs every DetExtraNumerico
                                        ' key through Val, so the row still receives numbers.
                                        HashTableDetalle.Add("DetExtraNumerico1", array(5))
                                    End If
                                    If Me.IsValid(array(6)) Then

                                        HashTableDetalle.Add("DetExtraNumerico2", array(6))
                                    End If
                                    If Me.IsValid(array(7)) Then

                                        HashTableDetalle.Add("DetExtraNumerico3", array(7))
                                    End If
                                    If Me.IsValid(array(8)) Then

                                        HashTableDetalle.Add("DetExtraNumerico4", array(8))
                                    End If
                                    If Me.IsValid(array(9)) Then

                                        HashTableDetalle.Add("DetExtraNumerico5", array(9))
                                    End If
                                    If Me.IsValid(array(10)) Then

                                        HashTableDetalle.Add("DetExtraNumerico6", array(10))
                                    End If
                                    If Me.IsValid(array(11)) Then

                                        HashTableDetalle.Add("DetExtraNumerico7", array(11))
                                    End If
                                    If Me.IsValid(array(12)) Then

                                        HashTableDetalle.Add("DetExtraNumerico8", array(12))
                                    End If
                                    If Me.IsValid(array(13)) Then

                                        HashTableDetalle.Add("DetExtraNumerico9", array(13))
                                    End If
                                    If Me.IsValid(array(14)) Then

                                        HashTableDetalle.Add("DetExtraNumerico10", array(14))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(15)) Then

                                        HashTableDetalle.Add("DetObservaciones1", array(15))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(16)) Then

                                        HashTableDetalle.Add("DetObservaciones2", array(16))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(17)) Then

                                        HashTableDetalle.Add("DetObservaciones3", array(17))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(18)) Then

                                        HashTableDetalle.Add("DetObservaciones4", array(18))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(19)) Then

                                        HashTableDetalle.Add("DetObservaciones5", array(19))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(20)) Then

                                        HashTableDetalle.Add("DetObservaciones6", array(20))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(21)) Then

                                        HashTableDetalle.Add("DetObservaciones7", array(21))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(22)) Then

                                        HashTableDetalle.Add("DetObservaciones8", array(22))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(23)) Then

                                        HashTableDetalle.Add("DetObservaciones9", array(23))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(24)) Then

                                        HashTableDetalle.Add("DetObservaciones10", array(24))
                                    End If
                                End If

                                Me.FillRow(Drow, HashtableRead, HashTableDetalle, idbitacora)
                                If Me.IsValid(array(1)) Then
                                    ' Deduction lines are checked against the deduction catalog.
                                    ' Unlike the perception case, a failed check returns Nothing,
                                    ' so the column is left without a value.
                                    Drow.Item("TipoPercepcion_Deduccion") = Me.ValidateField(array(1).Trim, "TipoDeduccion", array)
                                Else
                                    ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                Drow.Item("Clave") = Me.ValidateField(array(2).Trim, "Clave", array)
                                Drow.Item("Concepto") = Regex.Replace(array(3).Trim, "\s+", " ")
                                ' DD rows carry a single amount in ImporteGravado. ImporteExento
                                ' is not set on this branch.
                                Drow.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(array(4).Trim), DBNull.Value, Val(array(4)))
                                Drow.Item("TipoMovimiento") = "D"
                                BookDataSet.HeaderTable.Rows.Add(Drow)
                                HashTableDetalle = New Hashtable
                            End If

                        Case "DH"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                ' DH accepts five or more pieces and is padded to 32, because the
                                ' overtime fields are read at positions 28 to 31 after the extras
                                ' block.
                                array = CLS_InterfaceTxt_1.PadFields(array, 32)
                                Drow = BookDataSet.HeaderTable.NewRow
                                If Me.IsValid(array(1)) Then
                                    Drow.Item("TipoPercepcion_Deduccion") = Me.ValidateField(array(1).Trim, "TipoPercepcion", array)
                                Else
                                    ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                End If
                                Drow.Item("Clave") = Me.ValidateField(array(2).Trim, "Clave", array)
                                Drow.Item("Concepto") = array(3).Trim
                                Drow.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(array(4).Trim), DBNull.Value, Val(array(4)))
                                Drow.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(array(5).Trim), DBNull.Value, Val(array(5)))
                                Drow.Item("TipoMovimiento") = "H"

                                If array.Length > 8 Then
                                    'Grupo32
                                    If Me.IsValid(array(8)) Then

                                        HashTableDetalle.Add("DetExtraNumerico1", CDbl(Val(array(8))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(9)) Then

                                        HashTableDetalle.Add("DetExtraNumerico2", CDbl(Val(array(9))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(10)) Then

                                        HashTableDetalle.Add("DetExtraNumerico3", CDbl(Val(array(10))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(11)) Then

                                        HashTableDetalle.Add("DetExtraNumerico4", CDbl(Val(array(11))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(12)) Then

                                        HashTableDetalle.Add("DetExtraNumerico5", CDbl(Val(array(12))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(13)) Then

                                        HashTableDetalle.Add("DetExtraNumerico6", CDbl(Val(array(13))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(14)) Then

                                        HashTableDetalle.Add("DetExtraNumerico7", CDbl(Val(array(14))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(15)) Then

                                        HashTableDetalle.Add("DetExtraNumerico8", CDbl(Val(array(15))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(16)) Then

                                        HashTableDetalle.Add("DetExtraNumerico9", CDbl(Val(array(16))))
                                    End If
                                    'Grupo32
                                    If Me.IsValid(array(17)) Then

                                        HashTableDetalle.Add("DetExtraNumerico10", CDbl(Val(array(17))))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(18)) Then

                                        HashTableDetalle.Add("DetObservaciones1", array(18))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(19)) Then

                                        HashTableDetalle.Add("DetObservaciones2", array(19))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(20)) Then

                                        HashTableDetalle.Add("DetObservaciones3", array(20))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(21)) Then

                                        HashTableDetalle.Add("DetObservaciones4", array(21))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(22)) Then

                                        HashTableDetalle.Add("DetObservaciones5", array(22))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(23)) Then

                                        HashTableDetalle.Add("DetObservaciones6", array(23))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(24)) Then

                                        HashTableDetalle.Add("DetObservaciones7", array(24))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(25)) Then

                                        HashTableDetalle.Add("DetObservaciones8", array(25))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(26)) Then

                                        HashTableDetalle.Add("DetObservaciones9", array(26))
                                    End If
                                    'Grupo63
                                    If Me.IsValid(array(27)) Then

                                        HashTableDetalle.Add("DetObservaciones10", array(27))
                                    End If
                                End If
                                Me.FillRow(Drow, HashtableRead, HashTableDetalle, idbitacora)
                                HashTableDetalle = New Hashtable
                                ' Overtime days and hours are kept as text, and blank ones become
                                ' DBNull.Value. The paid amount alone goes through Val.
                                Drow.Item("DiasHorasExtra") = IIf(String.IsNullOrWhiteSpace(array(28).Trim), DBNull.Value, array(28))
                                ' TipoHorasExtra is padded or cut to two characters and checked
                                ' against its catalog. A failed check stores Nothing and appends a
                                ' message.
                                Drow.Item("TipoHorasExtra") = Me.ValidateField(array(29).Trim, "TipoHorasExtra", array)
                                Drow.Item("HorasExtra") = IIf(String.IsNullOrWhiteSpace(array(30).Trim), DBNull.Value, array(30))
                                Drow.Item("ImportePagadoHorasExtra") = IIf(String.IsNullOrWhiteSpace(array(31).Trim), DBNull.Value, Val(array(31)))
                                BookDataSet.HeaderTable.Rows.Add(Drow)
                            End If

                        Case "DI"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                Drow = BookDataSet.HeaderTable.NewRow
                                ' DI comes in a long form of 11 or 31 pieces, padded to 31 and
                                ' handled here, and a five-piece short form handled in the Else
                                ' branch.
                                If array.Length > 5 Then
                                    array = CLS_InterfaceTxt_1.PadFields(array, 31)
                                    If Me.IsValid(array(1)) Then
                                        ' The raw code is compared with "014" exactly. That value
                                        ' is checked against the perception catalog, and any other
                                        ' code against the deduction catalog.
                                        Drow.Item("TipoPercepcion_Deduccion") = If(array(1) = "014", Me.ValidateField(array(1).Trim, "TipoPercepcion", array), Me.ValidateField(array(1).Trim, "TipoDeduccion", array))
                                    Else
                                        ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                    Drow.Item("Clave") = Me.ValidateField(array(2).Trim, "Clave", array)
                                    Drow.Item("Concepto") = array(3).Trim
                                    Drow.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(array(4).Trim), DBNull.Value, Val(array(4)))
                                    Drow.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(array(5).Trim), DBNull.Value, Val(array(5)))
                                    Drow.Item("TipoMovimiento") = "I"

                                    If array.Length > 8 Then
                                        'Grupo32
                                        If Me.IsValid(array(8)) Then

                                            HashTableDetalle.Add("DetExtraNumerico1", CDbl(Val(array(8))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(9)) Then

                                            HashTableDetalle.Add("DetExtraNumerico2", CDbl(Val(array(9))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(10)) Then

                                            HashTableDetalle.Add("DetExtraNumerico3", CDbl(Val(array(10))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(11)) Then

                                            HashTableDetalle.Add("DetExtraNumerico4", CDbl(Val(array(11))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(12)) Then

                                            HashTableDetalle.Add("DetExtraNumerico5", CDbl(Val(array(12))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(13)) Then

                                            HashTableDetalle.Add("DetExtraNumerico6", CDbl(Val(array(13))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(14)) Then

                                            HashTableDetalle.Add("DetExtraNumerico7", CDbl(Val(array(14))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(15)) Then

                                            HashTableDetalle.Add("DetExtraNumerico8", CDbl(Val(array(15))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(16)) Then

                                            HashTableDetalle.Add("DetExtraNumerico9", CDbl(Val(array(16))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(17)) Then

                                            HashTableDetalle.Add("DetExtraNumerico10", CDbl(Val(array(17))))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(18)) Then

                                            HashTableDetalle.Add("DetObservaciones1", array(18))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(19)) Then

                                            HashTableDetalle.Add("DetObservaciones2", array(19))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(20)) Then

                                            HashTableDetalle.Add("DetObservaciones3", array(20))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(21)) Then

                                            HashTableDetalle.Add("DetObservaciones4", array(21))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(22)) Then

                                            HashTableDetalle.Add("DetObservaciones5", array(22))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(23)) Then

                                            HashTableDetalle.Add("DetObservaciones6", array(23))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(24)) Then

                                            HashTableDetalle.Add("DetObservaciones7", array(24))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(25)) Then

                                            HashTableDetalle.Add("DetObservaciones8", array(25))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(26)) Then

                                            HashTableDetalle.Add("DetObservaciones9", array(26))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(27)) Then

                                            HashTableDetalle.Add("DetObservaciones10", array(27))
                                        End If
                                    End If
                                    Me.FillRow(Drow, HashtableRead, HashTableDetalle, idbitacora)
                                    HashTableDetalle = New Hashtable
                                    ' The three incapacity columns are checked with the row's
                                    ' TipoPercepcion_Deduccion as Clave, so that column has to be
                                    ' set first. DiasIncapacidad and DescuentoIncapacidad run CInt
                                    ' on non-blank text, so a non-numeric value throws, and the
                                    ' Catch block ends the import.
                                    Drow.Item("DiasIncapacidad") = Me.ValidateField(array(28).Trim, "DiasIncapacidad", array, Drow.Item("TipoPercepcion_Deduccion").ToString)
                                    Drow.Item("TipoIncapacidad") = Me.ValidateField(array(29).Trim, "TipoIncapacidad", array, Drow.Item("TipoPercepcion_Deduccion").ToString)
                                    Drow.Item("DescuentoIncapacidad") = Me.ValidateField(array(30).Trim, "DescuentoIncapacidad", array, Drow.Item("TipoPercepcion_Deduccion").ToString)

                                Else
                                    'INCAPACIDAD
                                    If Me.IsValid(array(1)) Then
                                        Drow.Item("TipoPercepcion_Deduccion") = If(array(1) = "014", Me.ValidateField(array(1).Trim, "TipoPercepcion", array), Me.ValidateField(array(1).Trim, "TipoDeduccion", array))
                                    Else
                                        ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                    Drow.Item("Clave") = Me.ValidateField(array(2).Trim, "Clave", array)
                                    ' In the short form the concept is fixed text, and the single
                                    ' amount at position 4 goes to ImporteExento.
                                    Drow.Item("Concepto") = "INCAPACIDAD"
                                    Drow.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(array(4).Trim), DBNull.Value, Val(array(4)))
                                    Drow.Item("TipoMovimiento") = "I"
                                    Drow.Item("DiasIncapacidad") = Me.ValidateField(array(2).Trim, "DiasIncapacidad", array, Drow.Item("TipoPercepcion_Deduccion").ToString)
                                    Drow.Item("TipoIncapacidad") = Me.ValidateField(array(3).Trim, "TipoIncapacidad", array, Drow.Item("TipoPercepcion_Deduccion").ToString)
                                    Drow.Item("DescuentoIncapacidad") = Me.ValidateField(array(4).Trim, "DescuentoIncapacidad", array, Drow.Item("TipoPercepcion_Deduccion").ToString)
                                    ' The short form uses the FillRow overload without detail
                                    ' values, so no Det column is written for this row.
                                    Me.FillRow(Drow, HashtableRead, idbitacora)

                                End If
                                ' Both DI forms add their row here, after all of their columns
                                ' have been set.
                                BookDataSet.HeaderTable.Rows.Add(Drow)
                            End If

                        Case "DS"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                Drow = BookDataSet.HeaderTable.NewRow
                                ' DS with six pieces takes the short Else branch. Thirteen or more
                                ' pieces are padded to 33 so the separation fields at positions 28
                                ' to 32 can be read.
                                If array.Length > 6 Then
                                    array = CLS_InterfaceTxt_1.PadFields(array, 33)
                                    If Me.IsValid(array(1)) Then
                                        Drow.Item("TipoPercepcion_Deduccion") = Me.ValidateField(array(1).Trim, "TipoPercepcion", array)
                                    Else
                                        ErroMessage = String.Format("{0} (El campo TipoPercepcion_Deduccion del RFC {1} en el grupo {2} es obligatorio)" & vbNewLine, ErroMessage, RFC, GroupCounter)
                                    End If
                                    Drow.Item("Clave") = Me.ValidateField(array(2).Trim, "Clave", array)
                                    Drow.Item("Concepto") = array(3).Trim
                                    Drow.Item("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(array(4).Trim), DBNull.Value, Val(array(4)))
                                    Drow.Item("ImporteExento") = IIf(String.IsNullOrWhiteSpace(array(5).Trim), DBNull.Value, Val(array(5)))
                                    Drow.Item("TipoMovimiento") = "S"

                                    If array.Length > 8 Then
                                        'Grupo32
                                        If Me.IsValid(array(8)) Then

                                            HashTableDetalle.Add("DetExtraNumerico1", CDbl(Val(array(8))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(9)) Then

                                            HashTableDetalle.Add("DetExtraNumerico2", CDbl(Val(array(9))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(10)) Then

                                            HashTableDetalle.Add("DetExtraNumerico3", CDbl(Val(array(10))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(11)) Then

                                            HashTableDetalle.Add("DetExtraNumerico4", CDbl(Val(array(11))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(12)) Then

                                            HashTableDetalle.Add("DetExtraNumerico5", CDbl(Val(array(12))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(13)) Then

                                            HashTableDetalle.Add("DetExtraNumerico6", CDbl(Val(array(13))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(14)) Then

                                            HashTableDetalle.Add("DetExtraNumerico7", CDbl(Val(array(14))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(15)) Then

                                            HashTableDetalle.Add("DetExtraNumerico8", CDbl(Val(array(15))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(16)) Then

                                            HashTableDetalle.Add("DetExtraNumerico9", CDbl(Val(array(16))))
                                        End If
                                        'Grupo32
                                        If Me.IsValid(array(17)) Then

                                            HashTableDetalle.Add("DetExtraNumerico10", CDbl(Val(array(17))))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(18)) Then

                                            HashTableDetalle.Add("DetObservaciones1", array(18))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(19)) Then

                                            HashTableDetalle.Add("DetObservaciones2", array(19))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(20)) Then

                                            HashTableDetalle.Add("DetObservaciones3", array(20))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(21)) Then

                                            HashTableDetalle.Add("DetObservaciones4", array(21))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(22)) Then

                                            HashTableDetalle.Add("DetObservaciones5", array(22))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(23)) Then

                                            HashTableDetalle.Add("DetObservaciones6", array(23))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(24)) Then

                                            HashTableDetalle.Add("DetObservaciones7", array(24))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(25)) Then

                                            HashTableDetalle.Add("DetObservaciones8", array(25))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(26)) Then

                                            HashTableDetalle.Add("DetObservaciones9", array(26))
                                        End If
                                        'Grupo63
                                        If Me.IsValid(array(27)) Then

                                            HashTableDetalle.Add("DetObservaciones10", array(27))
                                        End If
                                    End If
                                    Me.FillRow(Drow, HashtableRead, HashTableDetalle, idbitacora)
                                    HashTableDetalle = New Hashtable

                                    ' Each separation amount becomes DBNull.Value when blank;
                                    ' otherwise it is Val of the text.
                                    Drow.Item("SepTotalPagado") = IIf(String.IsNullOrWhiteSpace(array(28).Trim), DBNull.Value, Val(array(28)))
                                    Drow.Item("SepNumAniosServicio") =
                                        IIf(String.IsNullOrWhiteSpace(array(29).Trim), DBNull.Value, Val(array(29)))
                                    Drow.Item("SepUltimoSueldoMensOrd") =
                                        IIf(String.IsNullOrWhiteSpace(array(30).Trim), DBNull.Value, Val(array(30)))
                                    Drow.Item("SepIngresoAcumulable") =
                                        IIf(String.IsNullOrWhiteSpace(array(31).Trim), DBNull.Value, Val(array(31)))
                                    Drow.Item("SepIngresoNoAcumulable") =
                                        IIf(String.IsNullOrWhiteSpace(array(32).Trim), DBNull.Value, Val(array(32)))

                                Else
                                    'SEPARACION
                                    Drow.Item("Concepto") = "SEPARACION"
                                    ' The short form sets no TipoPercepcion_Deduccion or Clave.
                                    ' Positions 1 to 5 hold the five separation amounts directly,
                                    ' and FillRow runs without detail values.
                                    Drow.Item("TipoMovimiento") = "S"
                                    Drow.Item("SepTotalPagado") =
                                        IIf(String.IsNullOrWhiteSpace(array(1).Trim), DBNull.Value, Val(array(1)))
                                    Drow.Item("SepNumAniosServicio") =
                                        IIf(String.IsNullOrWhiteSpace(array(2).Trim), DBNull.Value, Val(array(2)))
                                    Drow.Item("SepUltimoSueldoMensOrd") =
                                        IIf(String.IsNullOrWhiteSpace(array(3).Trim), DBNull.Value, Val(array(3)))
                                    Drow.Item("SepIngresoAcumulable") =
                                        IIf(String.IsNullOrWhiteSpace(array(4).Trim), DBNull.Value, Val(array(4)))
                                    Drow.Item("SepIngresoNoAcumulable") =
                                        IIf(String.IsNullOrWhiteSpace(array(5).Trim), DBNull.Value, Val(array(5)))
                                    Me.FillRow(Drow, HashtableRead, idbitacora)
                                End If

                                BookDataSet.HeaderTable.Rows.Add(Drow)
                            End If

                        Case "DJ"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                Drow = BookDataSet.HeaderTable.NewRow
                                ' DJ rows take only header values plus five pension amounts from
                                ' positions 1 to 5. A blank amount becomes DBNull.Value.
                                Me.FillRow(Drow, HashtableRead, idbitacora)
                                Drow.Item("JubTotalPagado") = IIf(String.IsNullOrWhiteSpace(array(1).Trim), DBNull.Value, Val(array(1)))
                                Drow.Item("JubTotalParcialidad") = IIf(String.IsNullOrWhiteSpace(array(2).Trim), DBNull.Value, Val(array(2)))
                                Drow.Item("JubMontoDiario") = IIf(String.IsNullOrWhiteSpace(array(3).Trim), DBNull.Value, Val(array(3)))
                                Drow.Item("JubIngresoAcumulable") = IIf(String.IsNullOrWhiteSpace(array(4).Trim), DBNull.Value, Val(array(4)))
                                Drow.Item("JubIngresoNoAcumulable") = IIf(String.IsNullOrWhiteSpace(array(5).Trim), DBNull.Value, Val(array(5)))
                                Drow.Item("TipoMovimiento") = "J"
                                BookDataSet.HeaderTable.Rows.Add(Drow)
                            End If

                        Case "DO"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                Drow = BookDataSet.HeaderTable.NewRow
                                Me.FillRow(Drow, HashtableRead, idbitacora)
                                ' TipoOtroPago is validated first because its result is passed as
                                ' Clave to the dependent checks below. A code of zero or blank
                                ' yields Nothing, which switches off the checks that need a
                                ' positive type.
                                Drow.Item("TipoOtroPago") = Me.ValidateField(array(1).Trim, "TipoOtroPago", array)
                                Drow.Item("OtroPagoClave") = Me.ValidateField(array(2).Trim, "OtroPagoClave", array)
                                Drow.Item("OtroPagoConcepto") = Me.ValidateField(array(3).Trim, "OtroPagoConcepto", array, Drow.Item("TipoOtroPago").ToString)
                                Drow.Item("OtroPagoImporte") = Me.ValidateField(array(4).Trim, "OtroPagoImporte", array, Drow.Item("TipoOtroPago").ToString)
                                Drow.Item("OtroPagoSubsidioCausado") = Me.ValidateField(array(5).Trim, "OtroPagoSubsidioCausado", array, Drow.Item("TipoOtroPago").ToString)
                                Drow.Item("CompensacionSaldoAFavor") = Me.ValidateField(array(6).Trim, "CompensacionSaldoAFavor", array, Drow.Item("TipoOtroPago").ToString)
                                Drow.Item("CompensacionAnio") = Me.ValidateField(array(7).Trim, "CompensacionAnio", array, Drow.Item("TipoOtroPago").ToString)
                                ' The remaining-balance amount is the one DO field that skips
                                ' ValidateField. Blank gives DBNull.Value; otherwise it is Val of
                                ' the text.
                                Drow.Item("CompensacionRemanenteSalFav") =
                                    IIf(String.IsNullOrWhiteSpace(array(8).Trim), DBNull.Value, Val(array(8)))
                                Drow.Item("TipoMovimiento") = "O"
                                BookDataSet.HeaderTable.Rows.Add(Drow)
                            End If

                        Case "XX"
                            GroupName = array(0)
                            If Validatelength(array, GroupCounter, LineCounter) Then
                                ' XX stamps its four values on every row in the dataset, including
                                ' rows from earlier groups, and overwrites values from any earlier
                                ' XX line. Rows added after it get these columns from FillRow's
                                ' Hashtable lookups, and no record here adds those keys.
                                For Each Grow As DataRow In BookDataSet.HeaderTable.Rows
                                    Grow.Item("espirit_empresa") = array(1)
                                    Grow.Item("espirit_sucursal") = array(2)
                                    Grow.Item("espirit_periodo") = array(3)
                                    Grow.Item("espirit_tiponomina") = array(4)
                                Next
                            End If

                        ' FR closes a group. Both tables are replaced so the next FE can Add its
                        ' keys again, but RFC, NumEmpleado, the counters and ErroMessage carry
                        ' over.
                        Case "FR"
                            'fin del nuevo encabezado

                            HashtableRead = New Hashtable
                            HashTableDetalle = New Hashtable
                            ClaveNomina = String.Empty

                    End Select

                End While
                ' The log is written only when at least one row was built. A file without detail
                ' lines leaves no log entry, even when ErroMessage holds text.
                If Not BookDataSet Is Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                    ' The header table is saved together with the bare file name. The log entry
                    ' for idbitacora is then reloaded so its error flag can be set and saved
                    ' again.
                    BitacoraBAL.Save(BookDataSet.HeaderTable, txtPath.Split("\"c).Last)
                    Dim BitacoraInfo As New CLS_BitacoraInfo
                    BitacoraInfo = BitacoraBAL.GetentityObject(idbitacora)
                    If (Not BitacoraInfo Is Nothing) Then
                        ' HasError reflects all of ErroMessage, including any text left from
                        ' earlier calls on this instance, because ImportDocument never clears the
                        ' property.
                        If (Not String.IsNullOrWhiteSpace(ErroMessage)) Then
                            BitacoraInfo.HasError = True
                        Else
                            BitacoraInfo.HasError = False
                        End If
                        BitacoraBAL.Save(BitacoraInfo)
                    End If
                End If
            Catch ex As Exception
                ' The message names the line number, FE group, current RFC and the last tag that
                ' set GroupName, followed by a line break.
                Dim msg As String = String.Format("El error fue en la linea " & LineCounter & " del grupo: " & GroupCounter & " en el RFC " & RFC & " el registro {0}{1} ", GroupName, vbNewLine)
                ' The original exception is folded into the text of a plain Exception, with its
                ' message and stack trace, so callers see a single exception type for any failure.
                Throw New Exception(msg & ex.Message & vbNewLine & ex.StackTrace)
            Finally
                If reader IsNot Nothing Then reader.Close()
            End Try

            ' The result is always Nothing. Rows come back through the ByRef dataset, and
            ' validation problems through ErroMessage.
            Return Nothing
        End Function

        '<summary>
        'Save Method : Salva el DataSet.
        '</summary>
        '<param name="BookDataSet"></param>
        '<remarks></remarks>
        Public Sub Save(ByRef BookDataSet As CLS_BookDataset)
            ' Update is called only when rows exist, so an empty or missing dataset is a no-op.
            ' ImportDocument never calls this itself, so persisting the rows is up to the caller.
            If Not BookDataSet Is Nothing AndAlso BookDataSet.HeaderTable.Rows.Count > 0 Then
                BookDataSet.Update()
            End If
        End Sub

        '<summary>
        'Llena el DataRow con el contenido de la Hashtable
        '</summary>
        '<param name="CNomina">Nos sirve para guardar el numero de la bitacora</param>
        '<remarks></remarks>
        Private Sub FillRow(ByRef Row As DataRow, ByVal HashTable As Hashtable, ByVal CNomina As Integer)
            ' Copies each header key into the column of the same name. Keys absent from the
            ' Hashtable yield Nothing, and the columns wrapped in IIf store DBNull.Value instead.
            ' The Row argument is only modified, never reassigned.
            Row.Item("Serie") = HashTable("Serie")
            Row.Item("Sucursal") = IIf(HashTable("Sucursal") Is Nothing, DBNull.Value, HashTable("Sucursal"))
            Row.Item("Moneda") = HashTable("Moneda")
            Row.Item("TipodeCambio") = IIf(HashTable("TipodeCambio") Is Nothing, DBNull.Value, HashTable("TipodeCambio"))
            Row.Item("NoControl") = HashTable("NoControl")


            Row.Item("MetodoPago") = HashTable("MetodoPago")
            Row.Item("CondicionesDePago") = HashTable("CondicionesDePago")
            Row.Item("FormaPago") = HashTable("FormaPago")

            Row.Item("RFC") = HashTable("RFC")
            Row.Item("RazonSocial") = HashTable("RazonSocial")
            Row.Item("Calle") = HashTable("Calle")
            Row.Item("NoExterior") = HashTable("NoExterior")
            Row.Item("NoInterior") = IIf(HashTable("NoInterior") Is Nothing, DBNull.Value, HashTable("NoInterior"))
            Row.Item("Referencia") = IIf(HashTable("Referencia") Is Nothing, DBNull.Value, HashTable("Referencia"))
            Row.Item("Colonia") = HashTable("Colonia")
            Row.Item("Localidad") = IIf(HashTable("Localidad") Is Nothing, DBNull.Value, HashTable("Localidad"))
            Row.Item("Municipio") = HashTable("Municipio")
            Row.Item("Estado") = HashTable("Estado")
            Row.Item("Pais") = HashTable("Pais")
            Row.Item("CodigoPostal") = HashTable("CodigoPostal")
            Row.Item("Email") = IIf(HashTable("Email") Is Nothing, DBNull.Value, HashTable("Email"))
            ' Amounts are passed through Val again, so text such as the stored IVAImporte string
            ' becomes a Double in the row.
            Row.Item("Subtotal") = CDbl(Val(HashTable("Subtotal")))
            Row.Item("IVAImporte") = CDbl(Val(HashTable("IVAImporte")))

            ' CNomina carries the log id shared by all rows of the import.
            Row.Item("IdBitacora") = CNomina

            Row.Item("Total") = CDbl(Val(HashTable("Total")))
            Row.Item("ConceptoPago") = HashTable("ConceptoPago")

            Row.Item("TipoNomina") = HashTable("TipoNomina")
            ' CStr of a missing date key gives no text, and GetDate returns Date.MinValue for it,
            ' so a group without GR dates gets the minimum date rather than DBNull.
            Row.Item("FechaPago") = GetDate(CStr(HashTable("FechaPago")))
            Row.Item("FechaInicialPago") = GetDate(CStr(HashTable("FechaInicialPago")))
            Row.Item("FechaFinalPago") = GetDate(CStr(HashTable("FechaFinalPago")))
            Row.Item("NumDiasPagados") = HashTable("NumDiasPagados")
            Row.Item("ClaveNomina") = HashTable("ClaveNomina")

            Row.Item("EncExtraNumerico1") = CDbl(Val(HashTable("EncExtraNumerico1")))
            Row.Item("EncExtraNumerico2") = CDbl(Val(HashTable("EncExtraNumerico2")))
            Row.Item("EncExtraNumerico3") = CDbl(Val(HashTable("EncExtraNumerico3")))
            Row.Item("EncExtraNumerico4") = CDbl(Val(HashTable("EncExtraNumerico4")))
            Row.Item("EncExtraNumerico5") = CDbl(Val(HashTable("EncExtraNumerico5")))
            Row.Item("EncExtraNumerico6") = CDbl(Val(HashTable("EncExtraNumerico6")))
            Row.Item("EncExtraNumerico7") = CDbl(Val(HashTable("EncExtraNumerico7")))
            Row.Item("EncExtraNumerico8") = CDbl(Val(HashTable("EncExtraNumerico8")))
            Row.Item("EncExtraNumerico9") = CDbl(Val(HashTable("EncExtraNumerico9")))
            Row.Item("EncExtraNumerico10") = CDbl(Val(HashTable("EncExtraNumerico10")))
            Row.Item("EncObservaciones1") = HashTable("EncObservaciones1")
            Row.Item("EncObservaciones2") = HashTable("EncObservaciones2")
            Row.Item("EncObservaciones3") = HashTable("EncObservaciones3")
            Row.Item("EncObservaciones4") = HashTable("EncObservaciones4")
            Row.Item("EncObservaciones5") = HashTable("EncObservaciones5")
            Row.Item("EncObservaciones6") = HashTable("EncObservaciones6")
            Row.Item("EncObservaciones7") = HashTable("EncObservaciones7")
            Row.Item("EncObservaciones8") = HashTable("EncObservaciones8")
            Row.Item("EncObservaciones9") = HashTable("EncObservaciones9")
            Row.Item("EncObservaciones10") = HashTable("EncObservaciones10")

            Row.Item("CURP") = HashTable("CURP")

            Row.Item("RegistroPatronal") = HashTable("RegistroPatronal")
            Row.Item("RfcPatronOrigen") = HashTable("RfcPatronOrigen")
            Row.Item("OrigenRecurso") = HashTable("OrigenRecurso")
            Row.Item("MontoRecursoPropio") = IIf(HashTable("MontoRecursoPropio") Is Nothing, DBNull.Value, HashTable("MontoRecursoPropio"))
            Row.Item("CURP") = HashTable("CURP")
            Row.Item("NumSeguridadSocial") = HashTable("NumSeguridadSocial")
            ' Here an absent start date becomes DBNull.Value. IIf evaluates both branches, so
            ' GetDate still runs, and on a missing key it just returns Date.MinValue, which is
            ' then discarded.
            Row.Item("FechaInicioRelLaboral") =
                IIf(HashTable("FechaInicioRelLaboral") IsNot Nothing, GetDate(CStr(HashTable("FechaInicioRelLaboral"))),
                    DBNull.Value)
            Row.Item("Antiguedad") = HashTable("Antiguedad")
            Row.Item("TipoContrato") = HashTable("TipoContrato")
            Row.Item("Sindicalizado") = IIf(HashTable("Sindicalizado") Is Nothing, DBNull.Value, HashTable("Sindicalizado"))
            Row.Item("TipoJornada") = HashTable("TipoJornada")
            Row.Item("TipoRegimen") = HashTable("TipoRegimen")
            Row.Item("NumEmpleado") = HashTable("NumEmpleado")
            Row.Item("Departamento") = IIf(HashTable("Departamento") Is Nothing, DBNull.Value, HashTable("Departamento"))
            Row.Item("Puesto") = HashTable("Puesto")
            Row.Item("RiesgoPuesto") = HashTable("RiesgoPuesto")
            Row.Item("PeriodicidadPago") = HashTable("PeriodicidadPago")

            Row.Item("Banco") = IIf(HashTable("Banco") Is Nothing, DBNull.Value, HashTable("Banco"))
            Row.Item("CuentaBancaria") = IIf(HashTable("CuentaBancaria") Is Nothing, DBNull.Value, HashTable("CuentaBancaria"))

            Row.Item("CLABE") = IIf(HashTable("CLABE") Is Nothing, DBNull.Value, HashTable("CLABE"))

            Row.Item("SalarioBaseCotApor") = CDbl(Val(HashTable("SalarioBaseCotApor")))
            Row.Item("SalarioDiarioIntegrado") = CDbl(Val(HashTable("SalarioDiarioIntegrado")))

            Row.Item("ClaveEntFed") = HashTable("ClaveEntFed")

            Row.Item("SubRFCLabora") = HashTable("SubRFCLabora")
            Row.Item("SubPorcentajeTiempo") = IIf(HashTable("SubPorcentajeTiempo") Is Nothing, DBNull.Value, HashTable("SubPorcentajeTiempo"))


            ' Every row built by this class is marked Version "2", whatever the file contains.
            Row.Item("Version") = "2"
            ' These keys are read from the header Hashtable, but no record in ImportDocument adds
            ' them. XX writes the columns directly on rows already in the table instead.
            Row.Item("espirit_empresa") = HashTable("espirit_empresa")
            Row.Item("espirit_sucursal") = HashTable("espirit_sucursal")
            Row.Item("espirit_periodo") = HashTable("espirit_periodo")
            Row.Item("espirit_tiponomina") = HashTable("espirit_tiponomina")

        End Sub

        '<summary>
        'Llena el DataRow con el contenido de la Hashtable mas el Detalle 1
        '</summary>
        '<remarks></remarks>
        Private Sub FillRow(ByRef Row As DataRow, ByVal HT1 As Hashtable, ByVal Hashtable As Hashtable, ByVal Cnomina As Integer)
            ' Header columns are written first through the three-argument overload; the twenty Det
            ' columns then come from the detail table, numerics through Val and texts as stored.
            FillRow(Row, HT1, Cnomina)

            Row.Item("DetExtraNumerico1") = CDbl(Val(Hashtable("DetExtraNumerico1")))
            Row.Item("DetExtraNumerico2") = CDbl(Val(Hashtable("DetExtraNumerico2")))
            Row.Item("DetExtraNumerico3") = CDbl(Val(Hashtable("DetExtraNumerico3")))
            Row.Item("DetExtraNumerico4") = CDbl(Val(Hashtable("DetExtraNumerico4")))
            Row.Item("DetExtraNumerico5") = CDbl(Val(Hashtable("DetExtraNumerico5")))
            Row.Item("DetExtraNumerico6") = CDbl(Val(Hashtable("DetExtraNumerico6")))
            Row.Item("DetExtraNumerico7") = CDbl(Val(Hashtable("DetExtraNumerico7")))
            Row.Item("DetExtraNumerico8") = CDbl(Val(Hashtable("DetExtraNumerico8")))
            Row.Item("DetExtraNumerico9") = CDbl(Val(Hashtable("DetExtraNumerico9")))
            Row.Item("DetExtraNumerico10") = CDbl(Val(Hashtable("DetExtraNumerico10")))
            Row.Item("DetObservaciones1") = Hashtable("DetObservaciones1")
            Row.Item("DetObservaciones2") = Hashtable("DetObservaciones2")
            Row.Item("DetObservaciones3") = Hashtable("DetObservaciones3")
            Row.Item("DetObservaciones4") = Hashtable("DetObservaciones4")
            Row.Item("DetObservaciones5") = Hashtable("DetObservaciones5")
            Row.Item("DetObservaciones6") = Hashtable("DetObservaciones6")
            Row.Item("DetObservaciones7") = Hashtable("DetObservaciones7")
            Row.Item("DetObservaciones8") = Hashtable("DetObservaciones8")
            Row.Item("DetObservaciones9") = Hashtable("DetObservaciones9")
            Row.Item("DetObservaciones10") = Hashtable("DetObservaciones10")
        End Sub

        '<summary>
        'Metodo para verificiar que el campo contenga datos
        '</summary>
        '<param name="value"></param>
        '<returns></returns>
        '<remarks></remarks>
        Private Function IsValid(ByVal value As Object) As Boolean
            ' Non-string values such as the Double from Val are converted to text before the blank
            ' check. A Nothing argument would raise an exception at GetType, but Split never
            ' produces Nothing elements.
            If (Not value.GetType Is GetType(String)) Then
                value = value.ToString
            End If

            ' True for any text with a non-whitespace character, so "0" counts as present and only
            ' empty or blank text is rejected.
            If (Not String.IsNullOrWhiteSpace(CStr(value))) Then
                Return True
            Else
                Return False
            End If
        End Function

        Private Function GetDate(ByVal Fecha As String) As Date
            If (Not String.IsNullOrEmpty(Fecha)) Then
                ' CDate parses with the current culture, so the stored text has to be in a form
                ' that culture reads; text it can't parse throws.
                Dim d As Date = CDate(Fecha)
                ' The date is formatted under the invariant culture and rebuilt from year, month
                ' and day, which drops any time of day: a value at 14:30 comes back at midnight of
                ' the same day.
                Dim sD As String() = d.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture).Split("/"c)
                d = New Date(CInt(sD(0)), CInt(sD(1)), CInt(sD(2)))
                Return d
            End If

            ' Empty or missing text yields Date.MinValue instead of an exception or DBNull.
            Return Date.MinValue
        End Function

        '<summary>
        'Method ValidateField : Metodo que verifica que el campo
        'cumpla con las reglas de catalogo y formato de SAT.
        '</summary>
        '<param name="Value"></param>
        '<param name="FieldName"></param>
        '<param name="Line"></param>
        '<remarks></remarks>
        Private Function ValidateField(ByVal Value As String, ByVal FieldName As String, ByVal Line() As String, Optional ByVal Clave As String = Nothing) As String
            ' Field names match case-insensitively. Most cases return the cleaned value on success
            ' and fall through to Nothing after appending a message. TipoContrato, TipoPercepcion
            ' and the incapacity and OtroPago cases return the value even when they report a
            ' problem, and an unknown name returns Nothing.
            Select Case FieldName.Trim.ToUpper
                Case "BANCO"
                    If (Not String.IsNullOrWhiteSpace(Value)) Then

                        ' The bank code is zero-padded or cut to its last three characters before
                        ' the lookup: "12" becomes "012", and "4012" becomes "012".
                        Value = Me.AjustaCaracteres(Value.Trim, 3)
                        If (SatBancosBAL Is Nothing) Then
                            SatBancosBAL = New CLS_SATBancosBAL
                        End If
                        If (Not SatBancosBAL.ExisteEnCatalogo(Value)) Then
                            ErroMessage = String.Format("{0} (Verificar el campo Banco del NumEmpleado [" & NumEmpleado &
                                                        "] el valor " & Value & " no existe en el catalogo de bancos.)" & vbNewLine & " ",
                                                        ErroMessage)
                        Else
                            Return Value
                        End If
                    Else
                        ' For a blank bank, the raw account at position 15 is checked. An account
                        ' present with a length other than 10 requires a bank code, while a
                        ' 10-character account needs none.
                        If ((String.IsNullOrEmpty(Value)) AndAlso (Not String.IsNullOrEmpty(Line(15))) AndAlso (Not Line(15).Length = 10)) Then
                            ErroMessage = String.Format("{0} (Verificar el campo Banco del NumEmpleado [" & NumEmpleado &
                                                        "], ha especificado una cuenta bancaria por lo que debe especificar la clave del banco.)" & vbNewLine & " ",
                                                        ErroMessage)
                        End If
                    End If
                Case "CLAVEENTFED"
                    If (SatEstadosBAL Is Nothing) Then
                        SatEstadosBAL = New CLS_SATEstadosBAL
                    End If
                    ' Unlike most catalog checks, the state key is looked up exactly as given,
                    ' with no padding or trimming.
                    If (Not SatEstadosBAL.ExisteEnCatalogo(Value)) Then
                        ErroMessage = String.Format("{0} (Verificar el campo Estados del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value & " no existe en el catalogo de Estados.)" & vbNewLine & " ",
                                                    ErroMessage)
                    Else
                        Return Value
                    End If

                Case "ORIGENRECURSO"
                    If (Not String.IsNullOrWhiteSpace(Value)) Then
                        If (SatOrigenRecursoBAL Is Nothing) Then
                            SatOrigenRecursoBAL = New CLS_SATOrigenRecursoBAL
                        End If
                        If (Not SatOrigenRecursoBAL.ExisteEnCatalogo(Value)) Then
                            ErroMessage = String.Format("{0} (Verificar el campo OrigenRecurso del RFC " & RFC &
                                                        " el valor " & Value &
                                                        " no existe en el catalogo de OrigenRecurso.)" & vbNewLine &
                                                        " ", ErroMessage)
                        Else
                            Return Value
                        End If
                    End If

                Case "PERIODICIDADPAGO"
                    ' Two-digit padding lets "4" be looked up as "04". The padded value is stored
                    ' when the catalog has it.
                    Value = Me.AjustaCaracteres(Value, 2)
                    If (SatPeriodicidadPagoBAL Is Nothing) Then
                        SatPeriodicidadPagoBAL = New CLS_SATPeriodicidadPagoBAL
                    End If
                    If (Not SatPeriodicidadPagoBAL.ExisteEnCatalogo(Value)) Then
                        ErroMessage = String.Format("{0} (Verificar el campo PeriodicidadPago del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " no existe en el catalogo de PeriodicidadPago.)" & vbNewLine & " ",
                                                    ErroMessage)
                    Else
                        Return Value
                    End If

                Case "RIESGOPUESTO"
                    If (Not String.IsNullOrWhiteSpace(Value)) Then
                        If (SatRiesgoPuestoBAL Is Nothing) Then
                            SatRiesgoPuestoBAL = New CLS_SATRiesgoPuestoBAL
                        End If
                        If (Not SatRiesgoPuestoBAL.ExisteEnCatalogo(Value)) Then
                            ErroMessage = String.Format("{0} (Verificar el campo RiesgoPuesto del NumEmpleado [" & NumEmpleado &
                                                        "] el valor " & Value &
                                                        " no existe en el catalogo de RiesgoPuesto.)" & vbNewLine & " ",
                                                        ErroMessage)
                        Else
                            Return Value
                        End If
                    End If

                Case "TIPOCONTRATO"
                    Value = Me.AjustaCaracteres(Value, 2)
                    If (SatTipoContratoBAL Is Nothing) Then
                        SatTipoContratoBAL = New CLS_SATTipoContratoBAL
                    End If
                    If (Not SatTipoContratoBAL.ExisteEnCatalogo(Value)) Then
                        ErroMessage = String.Format("{0} (Verificar el campo TipoContrato del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " no existe en el catalogo de TipoContrato.)" & vbNewLine & " ", ErroMessage)
                    End If

                    ' Here Clave is RegistroPatronal. With a RegistroPatronal present, contract
                    ' types 09, 10 and 99 are reported; without one, types 01 to 08 are reported.
                    ' The padded value is returned either way.
                    If (Not String.IsNullOrWhiteSpace(Clave)) Then
                        Select Case Value
                            Case "09", "10", "99"
                                ErroMessage = String.Format("{0} (Verificar el campo RegistroPatronal del NumEmpleado [" & NumEmpleado & "] debe ir vacío si el TipoContrato es 09, 10, 99.)" & vbNewLine & " ", ErroMessage)
                        End Select

                    Else
                        If (String.IsNullOrWhiteSpace(Clave)) Then
                            Select Case Value
                                Case "01", "02", "03", "04", "05", "06", "07", "08"
                                    ErroMessage = String.Format("{0} (Verificar el campo RegistroPatronal del NumEmpleado [" & NumEmpleado & "] no debe ir vacío si el TipoContrato es entre 01 y 08.)" & vbNewLine & " ", ErroMessage)
                            End Select
                        End If
                    End If

                    Return Value

                ' Perception codes are padded to three digits and returned even when the catalog
                ' lacks them, so the row keeps the code and the message flags it.
                Case "TIPOPERCEPCION"
                    Value = Me.AjustaCaracteres(Value, 3)
                    If (SatTipoPercepcionBAL Is Nothing) Then
                        SatTipoPercepcionBAL = New CLS_SATTipoPercepcionBAL
                    End If
                    If (Not SatTipoPercepcionBAL.ExisteEnCatalogo(Value)) Then
                        ErroMessage = String.Format("{0} (Verificar el campo TipoPercepcion_Deduccion del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " no existe en el catalogo de TipoPercepcion.)" & vbNewLine & " ",
                                                    ErroMessage)
                    End If
                    Return Value

                ' Deduction codes are padded the same way, but a failed lookup falls through to
                ' Return Nothing, so the column is left empty instead of keeping the bad code.
                Case "TIPODEDUCCION"
                    Value = Me.AjustaCaracteres(Value, 3)
                    If (SatTipoDeduccionBAL Is Nothing) Then
                        SatTipoDeduccionBAL = New CLS_SATTipoDeduccionBAL
                    End If
                    If (Not SatTipoDeduccionBAL.ExisteEnCatalogo(Value)) Then
                        ErroMessage = String.Format("{0} (Verificar el campo TipoPercepcion_Deduccion del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " no existe en el catalogo de TipoDeduccion.)" & vbNewLine & " ",
                                                    ErroMessage)
                    Else
                        Return Value
                    End If

                Case "TIPOHORASEXTRA"
                    Value = Me.AjustaCaracteres(Value, 2)
                    If (SatTipoHorasExtraBAL Is Nothing) Then
                        SatTipoHorasExtraBAL = New CLS_SATTipoHorasBAL
                    End If
                    If (Not SatTipoHorasExtraBAL.ExisteEnCatalogo(Value)) Then
                        ErroMessage = String.Format("{0} (Verificar el campo TipoHorasExtra del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " no existe en el catalogo de TipoHorasExtra.)" & vbNewLine & " ",
                                                    ErroMessage)
                    Else
                        Return Value
                    End If

                ' This case matches only the exact name TIPOINCAPACIDADES. Calls in this file pass
                ' TipoIncapacidad, which reaches the TIPOINCAPACIDAD case further down.
                Case "TIPOINCAPACIDADES"
                    If (Not String.IsNullOrWhiteSpace(Value)) Then
                        Value = Me.AjustaCaracteres(Value, 2)
                        If (SatTipoIncapacidadBAL Is Nothing) Then
                            SatTipoIncapacidadBAL = New CLS_SATTipoIncapacidadBAL
                        End If
                        If (Not SatTipoIncapacidadBAL.ExisteEnCatalogo(Value)) Then
                            ErroMessage = String.Format("{0} (Verificar el campo TipoIncapacidad del NumEmpleado [" & NumEmpleado &
                                                        "] el valor " & Value &
                                                        " no existe en el catalogo de TipoIncapacidad.)" & vbNewLine & " ",
                                                        ErroMessage)
                        Else
                            Return Value
                        End If
                    End If

                Case "DIASINCAPACIDAD"
                    ' A blank value is always reported. A non-blank value is reported when it is
                    ' zero or below and Clave padded to three characters is 014. CInt throws on
                    ' non-numeric text, which ends the import through the caller's Catch block.
                    ' The value is returned unchanged.
                    If (String.IsNullOrWhiteSpace(Value) OrElse (CInt(Value) <= 0 AndAlso Me.AjustaCaracteres(Clave, 3) = "014")) Then
                        ErroMessage = String.Format("{0} (Verificar el campo DiasIncapacidad del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " debe ser mayor a 0 cuando TipoPercepcion_Deduccion sea 014.)" &
                                                    vbNewLine & " ", ErroMessage)
                    End If

                    Return Value

                Case "DESCUENTOINCAPACIDAD"
                    ' Same rule as DiasIncapacidad: blank is always reported, and a value of zero
                    ' or below is reported only for 014. The text is returned as given.
                    If (String.IsNullOrWhiteSpace(Value) OrElse (CInt(Value) <= 0 AndAlso Me.AjustaCaracteres(Clave, 3) = "014")) Then
                        ErroMessage = String.Format("{0} (Verificar el campo DescuentoIncapacidad del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " no deber ir vacío cuando TipoPercepcion_Deduccion sea 014.)" &
                                                    vbNewLine & " ", ErroMessage)
                    End If

                    Return Value

                Case "TIPOINCAPACIDAD"
                    ' A blank type is reported only when the line's type code, padded to three
                    ' digits, is 014. For any other code a blank type passes silently.
                    If (String.IsNullOrWhiteSpace(Value) AndAlso (Me.AjustaCaracteres(Clave, 3) = "014")) Then
                        ErroMessage = String.Format("{0} (Verificar el campo TipoIncapacidad del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " no deber ir vacío cuando TipoPercepcion_Deduccion sea 014.)" &
                                                    vbNewLine & " ", ErroMessage)
                    End If

                    Return Value


                Case "TIPOJORNADA"
                    If (Not String.IsNullOrWhiteSpace(Value)) Then
                        Value = Me.AjustaCaracteres(Value, 2)
                        If (SatTipoJornadaBAL Is Nothing) Then
                            SatTipoJornadaBAL = New CLS_SATTipoJornadaBAL
                        End If
                        If (Not SatTipoJornadaBAL.ExisteEnCatalogo(Value)) Then
                            ErroMessage = String.Format("{0} (Verificar el campo TipoJornada del NumEmpleado [" & NumEmpleado &
                                                        "] el valor " & Value &
                                                        " no existe en el catalogo de TipoJornada.)" & vbNewLine & " ",
                                                        ErroMessage)
                        Else
                            Return Value
                        End If
                    End If
                Case "TIPONOMINA"
                    If (SatTipoNominaBAL Is Nothing) Then
                        SatTipoNominaBAL = New CLS_SATTipoNominaBAL
                    End If
                    If (Not SatTipoNominaBAL.ExisteEnCatalogo(Value)) Then
                        ErroMessage = String.Format("{0} (Verificar el campo TipoNomina del RFC " & RFC &
                                                    " el valor " & Value &
                                                    " no existe en el catalogo de TipoNomina.)" & vbNewLine &
                                                    " ", ErroMessage)
                    Else
                        Return Value
                    End If

                Case "TIPOOTROPAGO"
                    ' Only a positive code is looked up. "0" or blank skips the check and returns
                    ' Nothing, and that empty result switches off the dependent OtroPago checks.
                    ' CInt throws on non-numeric text.
                    If (Not String.IsNullOrWhiteSpace(Value)) AndAlso (CInt(Value) > 0) Then
                        Value = Me.AjustaCaracteres(Value, 3)
                        If (SatTipoOtroPagoBAL Is Nothing) Then
                            SatTipoOtroPagoBAL = New CLS_SATTipoOtroPagoBAL
                        End If
                        If (Not SatTipoOtroPagoBAL.ExisteEnCatalogo(Value)) Then
                            ErroMessage = String.Format("{0} (Verificar el campo TipoOtroPago del NumEmpleado [" & NumEmpleado &
                                                        "] el valor " & Value &
                                                        " no existe en el catalogo de TipoOtroPago.)" & vbNewLine & " ",
                                                        ErroMessage)
                        Else
                            Return Value
                        End If
                    End If
                Case "OTROPAGOCLAVE"
                    If (Not String.IsNullOrWhiteSpace(Value)) Then
                        ' The clave's length must be 3 to 15 characters. A violation adds a
                        ' message but the value is still returned and stored.
                        If ((Value.Length < 3) OrElse (Value.Length > 15)) Then
                            ErroMessage = String.Format("{0} (Verificar el campo OtroPagoClave del RFC " & RFC &
                                                        " el valor " & Value & " debe tener una longitud entre 3 y 15 caracteres.)" & vbNewLine & " ",
                                                        ErroMessage)
                        End If
                    End If
                    Return Value


                Case "OTROPAGOCONCEPTO"
                    ' Here Clave is the validated TipoOtroPago. A blank concept is reported only
                    ' when that type is a positive number.
                    If String.IsNullOrWhiteSpace(Value) AndAlso (Not String.IsNullOrWhiteSpace(Clave)) AndAlso (Val(Clave.ToString.Trim) > 0) Then
                        ErroMessage = String.Format("{0} (Verificar el campo OtroPagoConcepto del NumEmpleado [" & NumEmpleado &
                                                    "] no debe ir vacío.)" & vbNewLine & " ", ErroMessage)
                    End If

                    Return Value

                Case "OTROPAGOIMPORTE"
                    If (String.IsNullOrWhiteSpace(Value) AndAlso (Not String.IsNullOrWhiteSpace(Clave))) Then
                        ErroMessage = String.Format("{0} (Verificar el campo OtroPagoImporte del NumEmpleado [" & NumEmpleado &
                                                    "] no debe ir vacío.)" & vbNewLine & " ", ErroMessage)
                    End If

                    Return Value
                Case "OTROPAGOSUBSIDIOCAUSADO"
                    If (Not String.IsNullOrWhiteSpace(Value)) AndAlso (CInt(Value) > 0) Then
                        ' A positive subsidy is reported unless TipoOtroPago is exactly "002". The
                        ' comparison is on text, so it relies on the type having been padded to
                        ' three digits.
                        If (Clave <> "002") Then
                            ErroMessage = String.Format("{0} (Verificar el campo OtroPagoSubsidioCausado del NumEmpleado [" &
                                                        NumEmpleado & "] el valor " & Value &
                                                        " debe ser 0.00 cuando TipoOtroPago sea diferente de 002.)" &
                                                        vbNewLine & " ", ErroMessage)
                        End If
                    End If

                    Return Value
                Case "COMPENSACIONSALDOAFAVOR"
                    ' A saldo of exactly zero is reported only when TipoOtroPago is "004". Blank
                    ' and non-zero values pass, and CInt throws on non-numeric text.
                    If ((Not String.IsNullOrWhiteSpace(Value)) AndAlso (CInt(Value) = 0) AndAlso (Clave = "004")) Then
                        ErroMessage = String.Format("{0} (Verificar el campo CompensacionSaldoAFavor del NumEmpleado [" &
                                                    NumEmpleado & "] el valor " & Value &
                                                    " debe ser mayor a 0.00 cuando TipoOtroPago sea 004.)" & vbNewLine &
                                                    " ", ErroMessage)
                    End If

                    Return Value
                Case "COMPENSACIONANIO"
                    If (Not String.IsNullOrWhiteSpace(Value)) AndAlso (CInt(Value) = 0) AndAlso (Clave = "004") Then
                        ErroMessage = String.Format("{0} (Verificar el campo CompensacionAnio del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " debe ser mayor a 0.00 cuando TipoOtroPago sea 004.)" & vbNewLine & " ",
                                                    ErroMessage)
                    End If

                    Return Value

                Case "TIPOREGIMEN"
                    Value = Me.AjustaCaracteres(Value, 2)
                    If (SatTipoRegimenBAL Is Nothing) Then
                        SatTipoRegimenBAL = New CLS_SATTipoRegimenBAL
                    End If
                    If (Not SatTipoRegimenBAL.ExisteEnCatalogo(Value)) Then
                        ErroMessage = String.Format("{0} (Verificar el campo TipoRegimen del NumEmpleado [" & NumEmpleado &
                                                    "] el valor " & Value &
                                                    " no existe en el catalogo de TipoRegimen.)" & vbNewLine & " ",
                                                    ErroMessage)
                    Else

                        ' Here Clave is TipoContrato, padded to two digits. Regimes 02 to 04 are
                        ' reported under contracts 09, 10 or 99, and regimes 05 to 11 or 99 under
                        ' contracts 01 to 08. The regime is returned even when reported.
                        Select Case Value
                            Case "02", "03", "04"
                                Select Case Me.AjustaCaracteres(Clave, 2)
                                    Case "09", "10", "99"
                                        ErroMessage = String.Format("{0} (Verificar el campo TipoRegimen del NumEmpleado [" & NumEmpleado &
                                                                    "] el valor " & Value &
                                                                    " sólo es válido si TipoContrato tiene un valor entre 01 y 08.)" &
                                                                    vbNewLine & " ", ErroMessage)
                                End Select
                            Case "05", "06", "07", "08", "09", "10", "11", "99"
                                Select Case Me.AjustaCaracteres(Clave, 2)
                                    Case "01", "02", "03", "04", "05", "06", "07", "08"
                                        ErroMessage = String.Format("{0} (Verificar el campo TipoRegimen del NumEmpleado [" & NumEmpleado &
                                                                    "] el valor " & Value &
                                                                    " sólo es válido si TipoContrato tiene un valor entre 09 y 99.)" &
                                                                    vbNewLine & " ", ErroMessage)
                                End Select
                        End Select
                    End If

                    Return Value


                Case "CUENTABANCARIA"
                    If Not String.IsNullOrWhiteSpace(Value) Then
                        '11 numerico juntar con cero
                        If (Value.Length < 10) Then
                            ' Accounts shorter than 10 characters are left-padded with zeros to
                            ' 11, so "12345" becomes "00000012345" and is returned at once.
                            Value = Me.AjustaCaracteres(Value, 11)
                            Return Value
                        Else

                            '11, 15 o 16 o 18
                            If Not (Value.Length <> 10 AndAlso Value.Length <> 11 AndAlso Value.Length <> 15 AndAlso Value.Length <> 16) Then
                                ' Lengths 10, 11, 15 and 16 are returned as given. Length 18
                                ' passes on to the CLABE check below, and any other length gets a
                                ' message and ends with Nothing.
                                Return Value
                            ElseIf Value.Length <> 18 Then
                                ErroMessage =
                                    String.Format(
                                        "{0} (Verificar el campo CuentaBancaria del NumEmpleado [" & NumEmpleado & "] la longitud del valor " &
                                         Value & " debe ser de 11, 15, 16 o 18 digitos.)" & vbNewLine & " ",
                                        ErroMessage)
                            End If
                        End If
                    End If

                    ' An 18-character value has its characters passed to
                    ' CLS_Banco.EsDigitoVerificadorClabeCorrecto. A False result appends a
                    ' message, but the value is still returned.
                    If (Value.ToString.Trim.Length() = 18) Then
                        'Aquí se validará el dígito verificador de la cuenta
                        Dim ClsBanco = New CLS_Banco()

                        'Validamos que el dígito verificador sea correcto si existe problema mostrara el mensaje de error
                        If Not ClsBanco.EsDigitoVerificadorClabeCorrecto(Value.ToString.Trim.ToCharArray) Then
                            ErroMessage = String.Format("{0} (Verificar el campo CuentaBancaria del NumEmpleado [" & NumEmpleado &
                                          "] el dígito de control de la CLABE es incorrecto.)" & vbNewLine & " ", ErroMessage)
                        End If
                        Return Value
                    End If
                Case "CLABE"
                    If Not String.IsNullOrWhiteSpace(Value) Then
                        ' A non-blank CLABE must be exactly 18 characters to be returned. Other
                        ' lengths add a message, and blank input returns Nothing silently.
                        If (Not (Value.Length = 18)) Then
                            ErroMessage =
                                String.Format(
                                    "{0} (Verificar el campo CLABE del NumEmpleado [" & NumEmpleado &
                                    "] la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbNewLine & " ",
                                    ErroMessage)
                        Else

                            Return Value
                        End If
                    End If


                Case "CLAVE"
                    ' Clave never fails; it is only trimmed and zero-padded by FillValues.
                    Value = FillValues(Value)
                    Return Value

                Case "CURP"
                    ' A CURP is accepted only at exactly 18 characters, and any other length
                    ' returns Nothing. A Nothing value would throw at Length.
                    If (Not (Value.Length = 18)) Then
                        ErroMessage =
                            String.Format(
                                "{0} (Verificar el campo Curp del NumEmpleado [" & NumEmpleado & "] la longitud del valor " & Value &
                                " Debe ser de 18 digitos.)" & vbNewLine & " ", ErroMessage)
                    Else
                        Return Value
                    End If

                Case "RFC"
                    ' The FE receiver RFC is kept only at exactly 13 characters. A shorter one
                    ' leaves the RFC column Nothing, while the RFC field used in messages still
                    ' holds the text.
                    If (Not (Value.Length = 13)) Then
                        ErroMessage =
                            String.Format(
                                "{0} (Verificar el campo RFC del NumEmpleado [" & NumEmpleado & "] la longitud del valor " & Value &
                                " Debe ser de 13 digitos.)" & vbNewLine & " ", ErroMessage)
                    Else
                        Return Value
                    End If

            End Select

            ' Reached by unknown field names and by every case that reported a failure without
            ' returning.
            Return Nothing
        End Function

        ''' <summary>
        ''' Trims the value and adds leading zeros until it is three characters long: "5" becomes
        ''' "005". Longer values are never cut, so "1234" stays "1234", which differs from
        ''' AjustaCaracteres.
        ''' </summary>
        Private Function FillValues(ByVal Value As String) As String
            Dim claveretorno As String = String.Empty
            claveretorno = Value.Trim()
            If claveretorno.Length < 3 Then
                While claveretorno.Length < 3
                    claveretorno = String.Format("0{0}", claveretorno)
                End While
            End If

            Return claveretorno
        End Function

        ''' <summary>
        ''' Returns True for an accepted piece count and throws a descriptive exception for a
        ''' rejected one, so callers' False branches only run for tags not listed here. Each count
        ''' includes the tag itself.
        ''' </summary>
        Private Function Validatelength(ByVal Split() As String, ByVal Grupo As Integer, ByVal LineCounter As Integer) As Boolean
            Try
                Dim sE As String = Split(0).ToString.ToUpper
                Select Case sE
                    Case "FE"
                        ' FE needs exactly 25 pieces: the tag plus the 24 fields read at indices 1
                        ' to 24.
                        If (Split.Length = 25) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": la longitud del apartado FE en el grupo " & Grupo &
                                                " debe ser de 24 posiciones. Favor de verificarlo.")
                        End If
                    Case ("FD")
                        If (Split.Length = 2) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado FD en el grupo " & Grupo &
                                " debe ser de 1 posicion. Favor de verificarlo")

                        End If

                    Case "GR"
                        'Registro para capturar y validar los datos generales de la nómina.
                        If (Split.Length = 6) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado GR en el grupo " & Grupo &
                                                " debe ser de 5 posiciones. Favor de verificarlos. ")
                        End If
                    Case ("DE")
                        If (Split.Length = 21) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DE en el grupo " & Grupo &
                                                " debe ser de 20 posiciones. Favor de verificarlos. ")
                        End If
                    Case "EM"
                        'Registro de datos comunes a todos los empleados
                        If (Split.Length = 6) Then
                            Return True
                        Else
                            Throw New Exception("La longitud del apartado EM en el grupo " & Grupo &
                                                " debe ser de mínimo 2 posiciones. Favor de verificarlos. ")
                        End If
                    Case ("RE")
                        'Registro de datos únicos de los empleados
                        If (Split.Length = 21) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado RE en el grupo " & Grupo &
                                                " debe ser de 20 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DP"
                        ' DP accepts only the short nine-piece form or the full 28-piece form with
                        ' all extras; counts in between are rejected.
                        If (Split.Length = 9) Or (Split.Length = 28) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DP en el grupo " & Grupo &
                                                " debe ser mínimo 8 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DH"
                        If (Split.Length >= 5) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DH en el grupo " & Grupo &
                                                " debe ser de 9 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DJ"
                        If (Split.Length = 6) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DJ en el grupo " & Grupo &
                                                " debe ser de 5 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DS"
                        'Registro para definir el detalle de la separación-indemnización y las jubilaciones
                        If (Split.Length >= 13) OrElse (Split.Length = 33) OrElse (Split.Length = 6) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DS en el grupo " & Grupo &
                                                " debe ser de mínimo 12 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DD"
                        If (Split.Length >= 5) OrElse (Split.Length = 25) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DD en el grupo " & Grupo &
                                                " debe ser de mínimo 4 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DO"
                        If (Split.Length = 9) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DO en el grupo " & Grupo &
                                            " debe ser de 8 posiciones. Favor de verificarlos. ")
                        End If
                    Case "DI"
                        'Registro de incapacidades
                        If (Split.Length = 31) OrElse (Split.Length = 11) OrElse (Split.Length = 5) Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DI en el grupo " & Grupo &
                                                " debe ser mímino 11 posiciones. Favor de verificarlos. ")
                        End If
                    Case "XX"
                        'Cancelar Nominas
                        If (Split.Length = 5) Then
                            ' XX must have exactly five pieces: the tag and the four values
                            ' written on every row.
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado XX en el grupo " & Grupo &
                                                " debe ser de 4 posiciones.    " & Split(0).ToString.ToUpper() & "   " & Split.Length &
                                                "Favor de verificarlos. ")
                        End If
                End Select


            Catch ex As Exception
                Throw ex
            End Try
            ' Reached only for tags absent from the Select above; every listed tag either returns
            ' True or throws.
            Return False
        End Function

        ''' <summary>
        ''' Fits a code to an exact width: shorter text is left-padded with zeros, and longer text
        ''' keeps only its last characters. Null, empty text or a width of zero or less is returned
        ''' unchanged.
        ''' </summary>
        Public Function AjustaCaracteres(Cadena As String, NumeroDeCaracteres As Integer) As String
            Dim Resultado As String = Cadena

            If (Not String.IsNullOrEmpty(Cadena) AndAlso (Not (NumeroDeCaracteres <= 0))) Then
                If (Cadena.Length < NumeroDeCaracteres) Then
                    ' Padding case: "7" with width 3 gives "007", because two zeros are prefixed.
                    Resultado = (New String("0"c, (NumeroDeCaracteres - Cadena.Length))) & Cadena
                Else
                    ' Cutting case: "12345" with width 2 keeps the last two characters, "45", so
                    ' leading digits are dropped silently.
                    Resultado = Cadena.Substring(Cadena.Length - NumeroDeCaracteres)
                End If
            End If


            Return Resultado
        End Function

#End Region


    End Class


End Namespace
