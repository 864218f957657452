' Reads a pipe-delimited payroll text file line by line and turns it into rows of the dataset's
' header table. The first field of each line is a record tag. Group-level tags (FE, FD, GR, DE,
' EM, RE) add values to one hashtable per group. Each detail tag (DP, DD, DH, DI, DS, DJ, DO)
' creates a row that FillRow fills from that hashtable, plus a per-line detail hashtable. FR
' clears both for the next group, and XX stamps four columns on rows already added. Validatelength
' throws on a wrong field count; ValidateField normalizes codes, checks them against the CLS_SAT
' catalog objects, and appends problems to ErroMessage without stopping. At the end the rows go to
' the log business object, and the log entry's error flag is set from whether any message was
' collected.
#Region " Imports "

Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Linq
Imports System.Data
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices
Imports LORVAVEX.PROCNASA.BusinessLayer


Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer


#End Region


Namespace Interfaces
    Public Class CLS_InterfaceTxt_12


#Region " Fields "

        ''' <summary>
        ''' Collects every validation message as text joined with line breaks. ImportDocument
        ''' appends to it and never clears it, so messages pile up for the life of the instance. A
        ''' non-empty value when the import ends marks the log entry as having errors.
        ''' </summary>
        Private _ErroMessage As String = String.Empty

        ''' <summary>
        ''' RFC of the current group, taken raw from the FE line before its length is checked. It
        ''' feeds error texts and the ClaveNomina prefix. It keeps its value across FR lines until
        ''' the next FE overwrites it.
        ''' </summary>
        Private RFC As String = String.Empty
        ''' <summary>
        ''' Employee number from the current RE line. It is set before that line's fields are
        ''' checked, so catalog messages raised for the same line can name the employee.
        ''' </summary>
        Private NumEmpleado As String = String.Empty
        Private NameFile As String = String.Empty
        Private ClaveNomina As String = String.Empty
        '-- Fields Catalogos SAT
        Private SatBancosBAL As CLS_SATBancosBAL
        ''' <summary>
        ''' Each catalog object starts as Nothing and is created by ValidateField the first time its
        ''' field is checked. It is then reused for every later line, and for later imports on this
        ''' same instance.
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
        ''' Get or Set the Error messages in the Importation process
        ''' </summary>
        Public Property ErroMessage() As String
            Get
                Return _ErroMessage
            End Get
            Set(ByVal value As String)
                _ErroMessage = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Realiza la importacion del archivo de texto
        ''' </summary>
        ''' <param name="txtPath">Ruta donde se localiza el archivo </param>
        ''' <param name="BookDataSet">Objeto DataSet donde se almacenará el archivo </param>
        Public Function ImportDocument(ByVal txtPath As String, ByRef BookDataSet As CLS_BookDataset) As String

            ' Counts FE lines, so it numbers the groups named in error messages; FR does not reset
            ' it.
            Dim GroupCounter As Integer = 0
            ' Tag of the last record line handled, quoted in the exception built by the catch
            ' block. EM and RE do not set it, so a failure on those lines reports the tag that
            ' came before.
            Dim RegistroDetalle As String = String.Empty
            ' Counts every line read, blank ones included, starting at 1 for the first line.
            ' Length errors and the wrapped exception quote it.
            Dim LineCounter As Int32 = 0
            Try


                Dim NamesField(0) As String
                Dim AccountingFields As String = String.Concat("DS||Clave|Concepto", _
                                                               "|ImporteGravado", _
                                                               "|ImporteExento", _
                                                               "|DetExtraNumerico1", _
                                                               "|DetExtraNumerico2", _
                                                               "|DetExtraNumerico3", _
                                                               "|DetExtraNumerico4", _
                                                               "|DetExtraNumerico5", _
                                                               "|DetExtraNumerico6", _
                                                               "|DetExtraNumerico7", _
                                                               "|DetExtraNumerico8", _
                                                               "|DetExtraNumerico9", _
                                                               "|DetExtraNumerico10", _
                                                               "|DetObservaciones1", _
                                                               "|DetObservaciones2", _
                                                               "|DetObservaciones3", _
                                                               "|DetObservaciones4", _
                                                               "|DetObservaciones5", _
                                                               "|DetObservaciones6", _
                                                               "|DetObservaciones7", _
                                                               "|DetObservaciones8", _
                                                               "|DetObservaciones9", _
                                                               "|DetObservaciones10", _
                                                               "|SeparacionTotalPagado", _
                                                                "|SeparacionNumAniosServicio", _
                                                                "|SeparacionUltimoSueldoMensOrd", _
                                                                "|SeparacionIngresoAcumulable", _
                                                                "|SeparacionIngresoNoAcumulable")
                NamesField = AccountingFields.Split("|"c)


                ' The file is decoded with Encoding.Default. Leaving the Using block disposes the
                ' reader, including on the early return for a missing RFC and when an exception is
                ' thrown.
                Using sr As New StreamReader(txtPath, Encoding.Default)

                ' Replaces whatever dataset the caller passed in. The parameter is ByRef, so the
                ' caller holds this new dataset even when the import later throws.
                BookDataSet = New CLS_BookDataset("eRecibos", "1>2")
                ' Keeps only the text after the last backslash: "dir\sub\file.txt" gives
                ' "file.txt". A path without backslashes stays whole.
                NameFile = txtPath.Split("\"c).Last

                ' Placeholder row only; every detail case replaces it with a fresh NewRow before
                ' filling.
                Dim Row As DataRow = BookDataSet.HeaderTable.NewRow()

                ' Header values of the current group, keyed by column name. FE through RE add to
                ' it, and FR replaces it. Hashtable.Add throws when the key already exists, so a
                ' second FE, or any repeated header tag, inside one group makes the whole import
                ' fail.
                Dim Hashtable As New Hashtable
                ' Extra values of one detail line. Each detail case fills it, FillRow copies it
                ' into the row, and it is replaced right after the row is added so values never
                ' leak into the next row.
                Dim HashTableDetalle As New Hashtable

                Dim nExtras As New CLS_BitacoraBAL
                ' One log id is reserved before reading starts. FillRow writes it as IdBitacora on
                ' every row, and after the loop it is used to load the log entry whose error flag
                ' gets set.
                Dim unCorteId As Integer = nExtras.GetNextIdBitacora()

                '-- Leemos el archivo
                While (sr.Peek() >= 0)

                    Dim Line As String = String.Empty
                    Dim Split(0) As String
                    '-- Realizamos la lectura de cada linea
                    Line = sr.ReadLine()

                    '-- Reemplazar Caracteres especiales y acentos y tildes
                    If Line <> Nothing Then
                        ' VB compares a string with Nothing as if it were an empty string, so the
                        ' If above also skips cleaning for blank lines. The allowed-character
                        ' pattern keeps the pipe, which the split below relies on.
                        Line = LORVAVEX.PROCNASA.BusinessLayer.CLS_RegEx.CleanDiacritics(Line, "[^_@|a-zA-Z0-9 ,./-]")
                    End If

                    ' Incremented before the tag is looked at, so blank or unknown lines still
                    ' count toward the line number in messages.
                    LineCounter += 1
                    ' A blank line splits into a single empty element. That matches no case and is
                    ' skipped; unknown tags are skipped the same way.
                    Split = Line.Split("|"c)

                    ' Upper-casing the tag makes tags case-insensitive, so "fe" is handled exactly
                    ' like "FE".
                    Dim GrupoNomina As String = Split(0).ToUpper()

                    Select Case GrupoNomina

                        ' FE opens a group and must have exactly 25 fields: the tag plus 24
                        ' values. Index 9 is the receiver RFC, indexes 11–21 are the address and
                        ' email, and indexes 22–24 are the amounts.
                        Case "FE"
                            GroupCounter += 1
                            RegistroDetalle = Split(0)

                            ' Validatelength throws on a wrong field count instead of returning
                            ' False. The outer catch then reports the line and stops the import,
                            ' so Continue While here is only a fallback.
                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While

                            RFC = Split(9).Trim()

                            ' A blank RFC ends the whole import at once with Nothing. Rows already
                            ' added are neither saved nor logged, and the message replaces the
                            ' accumulated text rather than appending to it.
                            If String.IsNullOrWhiteSpace(RFC) Then
                                ErroMessage = "El bloque FE no contiene RFC."
                                Return Nothing
                            End If

                            ' Optional keys such as Serie are added only when the field has
                            ' content. FillRow later reads a missing key as Nothing.
                            If IsValid(Split(1)) Then : Hashtable.Add("Serie", Split(1).Trim()) : End If
                            Hashtable.Add("Sucursal", Split(2).Trim())
                            ' Blank fields get fixed defaults: Moneda becomes "MXN", MetodoPago
                            ' becomes "NA", CondicionesDePago becomes an empty string, and
                            ' FormaPago gets the single-payment text.
                            If IsValid(Split(3)) Then : Hashtable.Add("Moneda", Split(3).Trim()) : Else : Hashtable.Add("Moneda", "MXN") : End If
                            ' A blank exchange rate is stored as the number 1; any other value is
                            ' stored as its trimmed text. FillRow copies either form as it is.
                            Hashtable.Add("TipodeCambio", IIf(String.IsNullOrWhiteSpace(Split(4)), 1, Split(4).Trim()))
                            Hashtable.Add("NoControl", Split(5).Trim())
                            If IsValid(Split(6)) Then : Hashtable.Add("MetodoPago", Split(6).Trim()) : Else : Hashtable.Add("MetodoPago", "NA") : End If
                            If IsValid(Split(7)) Then : Hashtable.Add("CondicionesDePago", Split(7).Trim()) : Else : Hashtable.Add("CondicionesDePago", "") : End If
                            If IsValid(Split(8)) Then : Hashtable.Add("FormaPago", Split(8).Trim()) : Else : Hashtable.Add("FormaPago", "En una sola exhibición") : End If

                            '-- datos del Receptor
                            Hashtable.Add("RFC", ValidateField(Split(9).Trim, "RFC", Split))
                            ' A missing required field only appends a message; the line keeps
                            ' being processed. One import can therefore report many problems at
                            ' once. The key stays absent, so FillRow writes Nothing for it.
                            If IsValid(Split(10)) Then : Hashtable.Add("RazonSocial", Split(10).Trim()) : Else : ErroMessage = $"{ErroMessage} (El campo Razon Social del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            If IsValid(Split(11)) Then : Hashtable.Add("Calle", Split(11).Trim()) : Else : Hashtable.Add("Calle", "") : End If
                            If IsValid(Split(12)) Then : Hashtable.Add("NoExterior", Split(12).Trim()) : End If
                            ' A blank NoInterior is stored as DBNull.Value. FillRow's IIf only
                            ' tests for Nothing, so DBNull passes through unchanged.
                            Hashtable.Add("NoInterior", IIf(String.IsNullOrWhiteSpace(Split(13)), DBNull.Value, Split(13).Trim()))

                            ' Referencia, Localidad and Email are stored as empty strings when
                            ' blank. The key therefore always exists and FillRow's DBNull fallback
                            ' never applies to them.
                            Hashtable.Add("Referencia", IIf(String.IsNullOrWhiteSpace(Split(14)), String.Empty, Split(14).Trim()))

                            If IsValid(Split(15)) Then : Hashtable.Add("Colonia", Split(15).Trim()) : Else : Hashtable.Add("Colonia", "") : End If

                            Hashtable.Add("Localidad", IIf(String.IsNullOrWhiteSpace(Split(16)), String.Empty, Split(16).Trim()))

                            If IsValid(Split(17)) Then : Hashtable.Add("Municipio", Split(17).Trim()) : End If
                            Hashtable.Add("Estado", Split(18).Trim())
                            If IsValid(Split(19)) Then : Hashtable.Add("Pais", Split(19).Trim()) : Else : ErroMessage = $"{ErroMessage} (El campo Pais del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            If IsValid(Split(20)) Then : Hashtable.Add("CodigoPostal", Split(20).Trim()) : Else : ErroMessage = $"{ErroMessage} (El campo Codigo postal del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            Hashtable.Add("Email", IIf(String.IsNullOrWhiteSpace(Split(21)), String.Empty, Split(21).Trim()))

                            ' Val reads characters until the first one it cannot use and always
                            ' treats a period as the decimal point. "1500.75" gives 1500.75, but
                            ' "1,500.75" gives 1, so amounts must come without thousands
                            ' separators.
                            If IsValid(Split(22)) Then : Hashtable.Add("Subtotal", Val(Split(22))) : Else : ErroMessage = $"{ErroMessage} (El campo Subtotal del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            ' Iva is the numeric reading of index 23. The hashtable keeps the
                            ' trimmed text instead, and FillRow passes that text through Val
                            ' again.
                            Dim Iva As Double = Val(Split(23))
                            If IsValid(Iva.ToString()) Then : Hashtable.Add("IVAImporte", Split(23).Trim()) : Else : ErroMessage = $"{ErroMessage} (El campo IvaImporte del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            If IsValid(Split(24)) Then : Hashtable.Add("Total", Val(Split(24))) : Else : ErroMessage = $"{ErroMessage} (El campo Total del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If

                        ' FD must have exactly two fields. A blank payment concept falls back to
                        ' the default payroll text.
                        Case "FD"
                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                            If IsValid(Split(1)) Then : Hashtable.Add("ConceptoPago", Split(1).Trim()) : Else : Hashtable.Add("ConceptoPago", "Pago de nómina") : End If

                        ' GR must have exactly six fields. Each date is parsed with
                        ' CLS_DateTime.ParseExact and stored as text through ToString in the
                        ' current culture. GetDate later turns that text back into a date with
                        ' CDate in the same culture, so the round trip holds within one run.
                        Case "GR"
                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                            If IsValid(Split(1)) Then
                                Hashtable.Add("TipoNomina", ValidateField(Split(1).Trim, "TipoNomina", Split))
                            Else
                                ErroMessage = $"{ErroMessage} (El campo Tipo de Nomina del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If
                            If IsValid(Split(2)) Then
                                Hashtable.Add("FechaPago", CLS_DateTime.ParseExact(Split(2)).ToString())
                            Else
                                ErroMessage = $"{ErroMessage} (El campo FechaPago del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If
                            If IsValid(Split(3)) Then
                                Hashtable.Add("FechaInicialPago", CLS_DateTime.ParseExact(Split(3)).ToString())
                            Else
                                ErroMessage = $"{ErroMessage} (El campo FechaInicialPago del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If
                            If IsValid(Split(4)) Then
                                Hashtable.Add("FechaFinalPago", CLS_DateTime.ParseExact(Split(4)).ToString())
                            Else
                                ErroMessage = $"{ErroMessage} (El campo Fecha final pago del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If
                            If IsValid(Split(5)) Then
                                ' Any value whose Val is zero or below is replaced by "1": "0" and
                                ' "abc" both become "1". A positive value such as "15" is kept as
                                ' its original text.
                                Hashtable.Add("NumDiasPagados", IIf(Val(Split(5)) > 0, Split(5), "1"))
                            Else
                                ErroMessage = $"{ErroMessage} (El campo NumDiasPagados del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If

                            ' ClaveNomina is built only when TipoNomina and both period dates are
                            ' present. It joins the RFC, the literal marker "@NumEmp", and the
                            ' start and end dates as yyyyMMdd. It reads the dates just stored
                            ' above, so it must follow those Adds. The RE line later swaps the
                            ' marker for the employee number.
                            If IsValid(Split(1)) AndAlso IsValid(Split(3)) AndAlso IsValid(Split(4)) Then
                                Hashtable.Add("ClaveNomina", String.Format("{0}@NumEmp{1}{2}", RFC, CDate(Hashtable("FechaInicialPago")).ToString("yyyyMMdd"), CDate(Hashtable("FechaFinalPago")).ToString("yyyyMMdd"), Hashtable("ConceptoPago".ToString())))
                            End If

                        ' DE must have exactly 21 fields: ten numeric extras read with Val at
                        ' indexes 1–10 and ten text notes at indexes 11–20. Only non-blank values
                        ' are added, and FillRow writes 0 for the missing numerics.
                        Case "DE"

                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While

                            If IsValid(Split(1)) Then : Hashtable.Add("EncExtraNumerico1", Val(Split(1))) : End If
                            If IsValid(Split(2)) Then : Hashtable.Add("EncExtraNumerico2", Val(Split(2))) : End If
                            If IsValid(Split(3)) Then : Hashtable.Add("EncExtraNumerico3", Val(Split(3))) : End If
                            If IsValid(Split(4)) Then : Hashtable.Add("EncExtraNumerico4", Val(Split(4))) : End If
                            If IsValid(Split(5)) Then : Hashtable.Add("EncExtraNumerico5", Val(Split(5))) : End If
                            If IsValid(Split(6)) Then : Hashtable.Add("EncExtraNumerico6", Val(Split(6))) : End If
                            If IsValid(Split(7)) Then : Hashtable.Add("EncExtraNumerico7", Val(Split(7))) : End If
                            If IsValid(Split(8)) Then : Hashtable.Add("EncExtraNumerico8", Val(Split(8))) : End If
                            If IsValid(Split(9)) Then : Hashtable.Add("EncExtraNumerico9", Val(Split(9))) : End If
                            If IsValid(Split(10)) Then : Hashtable.Add("EncExtraNumerico10", Val(Split(10))) : End If

                            If IsValid(Split(11)) Then : Hashtable.Add("EncObservaciones1", Split(11)) : End If
                            If IsValid(Split(12)) Then : Hashtable.Add("EncObservaciones2", Split(12)) : End If
                            If IsValid(Split(13)) Then : Hashtable.Add("EncObservaciones3", Split(13)) : End If
                            If IsValid(Split(14)) Then : Hashtable.Add("EncObservaciones4", Split(14)) : End If
                            If IsValid(Split(15)) Then : Hashtable.Add("EncObservaciones5", Split(15)) : End If
                            If IsValid(Split(16)) Then : Hashtable.Add("EncObservaciones6", Split(16)) : End If
                            If IsValid(Split(17)) Then : Hashtable.Add("EncObservaciones7", Split(17)) : End If
                            If IsValid(Split(18)) Then : Hashtable.Add("EncObservaciones8", Split(18)) : End If
                            If IsValid(Split(19)) Then : Hashtable.Add("EncObservaciones9", Split(19)) : End If
                            If IsValid(Split(20)) Then : Hashtable.Add("EncObservaciones10", Split(20)) : End If

                        ' EM must have exactly six fields and has to come before RE, because RE's
                        ' TipoContrato check reads the RegistroPatronal stored here. OrigenRecurso
                        ' is checked against its catalog, and Nothing is stored when the value is
                        ' not found.
                        Case "EM"

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                            If IsValid(Split(1)) Then : Hashtable.Add("EmisorCurp", Split(1)) : End If
                            If IsValid(Split(2)) Then : Hashtable.Add("RegistroPatronal", Split(2)) : End If
                            If IsValid(Split(3)) Then : Hashtable.Add("RfcPatronOrigen", Split(3)) : End If
                            If IsValid(Split(4)) Then : Hashtable.Add("OrigenRecurso", ValidateField(Split(4), "OrigenRecurso", Split)) : End If
                            If IsValid(Split(5)) Then : Hashtable.Add("MontoRecursoPropio", Val(Split(5))) : End If

                        ' RE must have exactly 21 fields of employee data. Several of them are
                        ' cross-checked against each other and against earlier lines through
                        ' ValidateField.
                        Case "RE"

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                            ' Set first, so every ValidateField message raised for this line can
                            ' name the employee.
                            NumEmpleado = Split(9).Trim()
                            If IsValid(Split(1)) Then : Hashtable.Add("CURP", Split(1)) : Else : ErroMessage = $"{ErroMessage} (El campo Curp del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            If IsValid(Split(2)) Then : Hashtable.Add("NumSeguridadSocial", Split(2)) : End If
                            If IsValid(Split(3)) Then : Hashtable.Add("FechaInicioRelLaboral", CLS_DateTime.ParseExact(Split(3)).ToString()) : Else : ErroMessage = $"{ErroMessage} (El campo FechaPago del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            ' Removes zero parts from the seniority text. "P0Y5M2D" becomes
                            ' "P5M2D", "P2Y0M10D" becomes "P2Y10D", and "P1Y2M0D" becomes "P1Y2M".
                            ' Only these three exact substrings are replaced.
                            If IsValid(Split(4)) Then : Hashtable.Add("Antiguedad", Split(4).Replace("P0Y", "P").Replace("Y0M", "Y").Replace("M0D", "M")) : End If
                            If IsValid(Split(5)) Then
                                ' Passes the RegistroPatronal stored from EM as Clave. If EM did
                                ' not supply it, Clave is Nothing and ValidateField treats it as
                                ' blank.
                                Hashtable.Add("TipoContrato", ValidateField(Split(5), "TipoContrato", Split, Hashtable("RegistroPatronal")))
                            Else
                                ErroMessage = $"{ErroMessage} (El campo TipoContrato del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If
                            If IsValid(Split(6)) Then : Hashtable.Add("Sindicalizado", Split(6)) : End If
                            If IsValid(Split(7)) Then : Hashtable.Add("TipoJornada", ValidateField(Split(7), "TipoJornada", Split)) : End If
                            If IsValid(Split(8)) Then
                                ' Passes the TipoContrato just stored, already zero-padded to two
                                ' characters, so the regime can be cross-checked against it.
                                Hashtable.Add("TipoRegimen", ValidateField(Split(8), "TipoRegimen", Split, Hashtable("TipoContrato")))
                            Else
                                ErroMessage = $"{ErroMessage} (El campo TipoRegimen del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If
                            If IsValid(Split(9)) Then : Hashtable.Add("NumEmpleado", Split(9)) : Else : ErroMessage = $"{ErroMessage} (El campo NumEmpleado del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            If IsValid(Split(10)) Then : Hashtable.Add("Departamento", Split(10)) : End If
                            If IsValid(Split(11)) Then : Hashtable.Add("Puesto", Split(11)) : End If
                            If IsValid(Split(12)) Then : Hashtable.Add("RiesgoPuesto", ValidateField(Split(12), "RiesgoPuesto", Split)) : End If
                            If IsValid(Split(13)) Then
                                Hashtable.Add("PeriodicidadPago", ValidateField(Split(13), "PeriodicidadPago", Split))
                            Else
                                ErroMessage = $"{ErroMessage} (El campo PeriodicidadPago del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If
                            ' Banco is added even when blank. ValidateField returns Nothing for a
                            ' blank or unknown code, and FillRow then writes DBNull.Value. The
                            ' whole line is passed so the bank rule can inspect the account at
                            ' index 15.
                            Hashtable.Add("Banco", ValidateField(Split(14), "Banco", Split))
                            ' The account is normalized by ValidateField: one shorter than 10
                            ' characters comes back zero-padded to 11.
                            If IsValid(Split(15)) Then : Hashtable.Add("CuentaBancaria", ValidateField(Split(15).Trim, "CuentaBancaria", Split)) : End If
                            If IsValid(Split(16)) Then : Hashtable.Add("SalarioBaseCotApor", Val(Split(16))) : End If
                            If IsValid(Split(17)) Then : Hashtable.Add("SalarioDiarioIntegrado", Val(Split(17))) : End If
                            If IsValid(Split(18)) Then
                                Hashtable.Add("ClaveEntFed", ValidateField(Split(18), "ClaveEntFed", Split))
                            Else
                                ErroMessage = $"{ErroMessage} (El campo ClaveEntFed del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf
                            End If

                            If IsValid(Split(19)) Then : Hashtable.Add("SubRFCLabora", Split(19)) : End If
                            If IsValid(Split(20)) Then : Hashtable.Add("SubPorcentajeTiempo", Split(20)) : End If

                            ' Finishes the ClaveNomina started by GR by replacing the marker with
                            ' this line's raw employee field. If RE comes before GR, the key does
                            ' not exist yet and nothing changes.
                            If Hashtable("ClaveNomina") IsNot Nothing Then
                                Hashtable("ClaveNomina") = Hashtable("ClaveNomina").ToString().Replace("@NumEmp", Split(9))
                            End If

                        ' DP accepts exactly 9 or 28 fields. The split is then passed through
                        ' PadFields with 28, and indexes up to 27 are read: extras at 8–17 and
                        ' notes at 18–27.
                        Case "DP"
                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                            Split = CLS_InterfaceTxt_1.PadFields(Split, 28)

                            Row = BookDataSet.HeaderTable.NewRow()

                            If Split.Length > 8 Then

                                If IsValid(Split(8)) Then : HashTableDetalle.Add("DetExtraNumerico1", Val(Split(8))) : End If
                                If IsValid(Split(9)) Then : HashTableDetalle.Add("DetExtraNumerico2", Val(Split(9))) : End If
                                If IsValid(Split(10)) Then : HashTableDetalle.Add("DetExtraNumerico3", Val(Split(10))) : End If
                                If IsValid(Split(11)) Then : HashTableDetalle.Add("DetExtraNumerico4", Val(Split(11))) : End If
                                If IsValid(Split(12)) Then : HashTableDetalle.Add("DetExtraNumerico5", Val(Split(12))) : End If
                                If IsValid(Split(13)) Then : HashTableDetalle.Add("DetExtraNumerico6", Val(Split(13))) : End If
                                If IsValid(Split(14)) Then : HashTableDetalle.Add("DetExtraNumerico7", Val(Split(14))) : End If
                                If IsValid(Split(15)) Then : HashTableDetalle.Add("DetExtraNumerico8", Val(Split(15))) : End If
                                If IsValid(Split(16)) Then : HashTableDetalle.Add("DetExtraNumerico9", Val(Split(16))) : End If
                                If IsValid(Split(17)) Then : HashTableDetalle.Add("DetExtraNumerico10", Val(Split(17))) : End If

                                If IsValid(Split(18)) Then : HashTableDetalle.Add("DetObservaciones1", Split(18)) : End If
                                If IsValid(Split(19)) Then : HashTableDetalle.Add("DetObservaciones2", Split(19)) : End If
                                If IsValid(Split(20)) Then : HashTableDetalle.Add("DetObservaciones3", Split(20)) : End If
                                If IsValid(Split(21)) Then : HashTableDetalle.Add("DetObservaciones4", Split(21)) : End If
                                If IsValid(Split(22)) Then : HashTableDetalle.Add("DetObservaciones5", Split(22)) : End If
                                If IsValid(Split(23)) Then : HashTableDetalle.Add("DetObservaciones6", Split(23)) : End If
                                If IsValid(Split(24)) Then : HashTableDetalle.Add("DetObservaciones7", Split(24)) : End If
                                If IsValid(Split(25)) Then : HashTableDetalle.Add("DetObservaciones8", Split(25)) : End If
                                If IsValid(Split(26)) Then : HashTableDetalle.Add("DetObservaciones9", Split(26)) : End If
                                If IsValid(Split(27)) Then : HashTableDetalle.Add("DetObservaciones10", Split(27)) : End If

                            End If

                            ' FillRow first copies the group's header values and this line's
                            ' extras into the row. It does not write the columns set below, so
                            ' those values are not overwritten.
                            FillRow(Row, Hashtable, HashTableDetalle, unCorteId)

                            ' The income type code is padded to three characters and checked
                            ' against its catalog. The value is stored even when it is not found,
                            ' because that ValidateField case returns it regardless.
                            If IsValid(Split(1)) Then : Row("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim, "TipoPercepcion", Split) : Else : ErroMessage = $"{ErroMessage} (El campo TipoPercepcion_Deduccion del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            ' The key is left-padded with zeros to at least three characters: "7"
                            ' becomes "007", and "1234" stays as it is.
                            Row("Clave") = ValidateField(Split(2).Trim, "Clave", Split)
                            ' Runs of whitespace collapse into a single space, so "SUELDO   BASE"
                            ' becomes "SUELDO BASE".
                            Row("Concepto") = Regex.Replace(Split(3).Trim, "\s+", " ")
                            ' Blank amounts are written as DBNull.Value rather than 0, so an empty
                            ' field stays distinguishable from a zero.
                            Row("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                            Row("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim()), DBNull.Value, Val(Split(5)))
                            Row("AccionValorMercado") = IIf(String.IsNullOrWhiteSpace(Split(6).Trim()), DBNull.Value, Val(Split(6)))
                            Row("AccionPrecioAlOtorgarse") = IIf(String.IsNullOrWhiteSpace(Split(7).Trim()), DBNull.Value, Val(Split(7)))
                            ' TipoMovimiento marks the kind of row: P here, and D, H, I, S, J and
                            ' O in the other detail cases.
                            Row("TipoMovimiento") = "P"

                            BookDataSet.HeaderTable.Rows.Add(Row)
                            ' A fresh detail table is created after each row is added, so extras
                            ' from this line never carry into the next detail row.
                            HashTableDetalle = New Hashtable

                        ' DD needs at least five fields. Padding to 25 happens only when there are
                        ' more than five, so a five-field line reads only indexes 1–4. Extras are
                        ' stored as text here, and FillRow's Val turns them into numbers.
                        Case "DD"
                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While

                            Row = BookDataSet.HeaderTable.NewRow()
                            If Split.Length > 5 Then
                                Split = CLS_InterfaceTxt_1.PadFields(Split, 25)

                                If IsValid(Split(5)) Then : HashTableDetalle.Add("DetExtraNumerico1", Split(5)) : End If
                                If IsValid(Split(6)) Then : HashTableDetalle.Add("DetExtraNumerico2", Split(6)) : End If
                                If IsValid(Split(7)) Then : HashTableDetalle.Add("DetExtraNumerico3", Split(7)) : End If
                                If IsValid(Split(8)) Then : HashTableDetalle.Add("DetExtraNumerico4", Split(8)) : End If
                                If IsValid(Split(9)) Then : HashTableDetalle.Add("DetExtraNumerico5", Split(9)) : End If
                                If IsValid(Split(10)) Then : HashTableDetalle.Add("DetExtraNumerico6", Split(10)) : End If
                                If IsValid(Split(11)) Then : HashTableDetalle.Add("DetExtraNumerico7", Split(11)) : End If
                                If IsValid(Split(12)) Then : HashTableDetalle.Add("DetExtraNumerico8", Split(12)) : End If
                                If IsValid(Split(13)) Then : HashTableDetalle.Add("DetExtraNumerico9", Split(13)) : End If
                                If IsValid(Split(14)) Then : HashTableDetalle.Add("DetExtraNumerico10", Split(14)) : End If

                                If IsValid(Split(15)) Then : HashTableDetalle.Add("DetObservaciones1", Split(15)) : End If
                                If IsValid(Split(16)) Then : HashTableDetalle.Add("DetObservaciones2", Split(16)) : End If
                                If IsValid(Split(17)) Then : HashTableDetalle.Add("DetObservaciones3", Split(17)) : End If
                                If IsValid(Split(18)) Then : HashTableDetalle.Add("DetObservaciones4", Split(18)) : End If
                                If IsValid(Split(19)) Then : HashTableDetalle.Add("DetObservaciones5", Split(19)) : End If
                                If IsValid(Split(20)) Then : HashTableDetalle.Add("DetObservaciones6", Split(20)) : End If
                                If IsValid(Split(21)) Then : HashTableDetalle.Add("DetObservaciones7", Split(21)) : End If
                                If IsValid(Split(22)) Then : HashTableDetalle.Add("DetObservaciones8", Split(22)) : End If
                                If IsValid(Split(23)) Then : HashTableDetalle.Add("DetObservaciones9", Split(23)) : End If
                                If IsValid(Split(24)) Then : HashTableDetalle.Add("DetObservaciones10", Split(24)) : End If

                            End If

                            FillRow(Row, Hashtable, HashTableDetalle, unCorteId)

                            ' Deduction codes are padded to three characters. An unknown code
                            ' gives Nothing here, unlike the income-type case, which keeps the
                            ' value.
                            If IsValid(Split(1)) Then : Row("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim, "TipoDeduccion", Split) : Else : ErroMessage = $"{ErroMessage} (El campo TipoPercepcion_Deduccion del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            Row("Clave") = ValidateField(Split(2).Trim, "Clave", Split)
                            Row("Concepto") = Regex.Replace(Split(3).Trim, "\s+", " ")
                            Row("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                            Row("TipoMovimiento") = "D"


                            BookDataSet.HeaderTable.Rows.Add(Row)
                            HashTableDetalle = New Hashtable

                        ' DH needs at least five fields and is padded with PadFields to 32.
                        ' Overtime data sits at indexes 28–31, after the usual extras and notes.
                        Case "DH"

                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While
                            Split = CLS_InterfaceTxt_1.PadFields(Split, 32)


                            Row = BookDataSet.HeaderTable.NewRow()

                            If IsValid(Split(1)) Then : Row("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim, "TipoPercepcion", Split) : Else : ErroMessage = $"{ErroMessage} (El campo TipoPercepcion_Deduccion del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                            Row("Clave") = ValidateField(Split(2).Trim, "Clave", Split)
                            Row("Concepto") = Split(3).Trim()
                            Row("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                            Row("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim()), DBNull.Value, Val(Split(5)))
                            Row("TipoMovimiento") = "H"

                            If Split.Length > 8 Then

                                If IsValid(Split(8)) Then : HashTableDetalle.Add("DetExtraNumerico1", Val(Split(8))) : End If
                                If IsValid(Split(9)) Then : HashTableDetalle.Add("DetExtraNumerico2", Val(Split(9))) : End If
                                If IsValid(Split(10)) Then : HashTableDetalle.Add("DetExtraNumerico3", Val(Split(10))) : End If
                                If IsValid(Split(11)) Then : HashTableDetalle.Add("DetExtraNumerico4", Val(Split(11))) : End If
                                If IsValid(Split(12)) Then : HashTableDetalle.Add("DetExtraNumerico5", Val(Split(12))) : End If
                                If IsValid(Split(13)) Then : HashTableDetalle.Add("DetExtraNumerico6", Val(Split(13))) : End If
                                If IsValid(Split(14)) Then : HashTableDetalle.Add("DetExtraNumerico7", Val(Split(14))) : End If
                                If IsValid(Split(15)) Then : HashTableDetalle.Add("DetExtraNumerico8", Val(Split(15))) : End If
                                If IsValid(Split(16)) Then : HashTableDetalle.Add("DetExtraNumerico9", Val(Split(16))) : End If
                                If IsValid(Split(17)) Then : HashTableDetalle.Add("DetExtraNumerico10", Val(Split(17))) : End If

                                If IsValid(Split(18)) Then : HashTableDetalle.Add("DetObservaciones1", Split(18)) : End If
                                If IsValid(Split(19)) Then : HashTableDetalle.Add("DetObservaciones2", Split(19)) : End If
                                If IsValid(Split(20)) Then : HashTableDetalle.Add("DetObservaciones3", Split(20)) : End If
                                If IsValid(Split(21)) Then : HashTableDetalle.Add("DetObservaciones4", Split(21)) : End If
                                If IsValid(Split(22)) Then : HashTableDetalle.Add("DetObservaciones5", Split(22)) : End If
                                If IsValid(Split(23)) Then : HashTableDetalle.Add("DetObservaciones6", Split(23)) : End If
                                If IsValid(Split(24)) Then : HashTableDetalle.Add("DetObservaciones7", Split(24)) : End If
                                If IsValid(Split(25)) Then : HashTableDetalle.Add("DetObservaciones8", Split(25)) : End If
                                If IsValid(Split(26)) Then : HashTableDetalle.Add("DetObservaciones9", Split(26)) : End If
                                If IsValid(Split(27)) Then : HashTableDetalle.Add("DetObservaciones10", Split(27)) : End If

                            End If

                            FillRow(Row, Hashtable, HashTableDetalle, unCorteId)
                            ' DiasHorasExtra and HorasExtra are kept as text, while the paid
                            ' amount goes through Val. TipoHorasExtra is padded to two characters
                            ' and becomes Nothing when it is not in its catalog.
                            Row("DiasHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(28).Trim()), DBNull.Value, Split(28))
                            Row("TipoHorasExtra") = ValidateField(Split(29).Trim, "TipoHorasExtra", Split)
                            Row("HorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(30).Trim()), DBNull.Value, Split(30))
                            Row("ImportePagadoHorasExtra") = IIf(String.IsNullOrWhiteSpace(Split(31).Trim()), DBNull.Value, Val(Split(31)))
                            BookDataSet.HeaderTable.Rows.Add(Row)
                            HashTableDetalle = New Hashtable

                        ' DI comes in three shapes: 31, 11 or 5 fields. Anything longer than five
                        ' fields takes the long branch and is padded to 31; a five-field line
                        ' takes the short branch.
                        Case "DI"

                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While


                            Row = BookDataSet.HeaderTable.NewRow()
                            If Split.Length > 5 Then
                                ' In both branches the type code "014" is checked against the
                                ' income-type catalog and any other code against the deduction
                                ' catalog.
                                Split = CLS_InterfaceTxt_1.PadFields(Split, 31)

                                '-- Validar y Agregar el campo TipoPercepcion_Deduccion
                                If (IsValid(Split(1))) Then : Row("TipoPercepcion_Deduccion") = IIf(Split(1) = "014", ValidateField(Split(1).Trim, "TipoPercepcion", Split), ValidateField(Split(1).Trim, "TipoDeduccion", Split)) : Else : ErroMessage = $"{ErroMessage} (El campo TipoPercepcion_Deduccion del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                                Row("Clave") = ValidateField(Split(2).Trim, "Clave", Split)
                                Row("Concepto") = Split(3).Trim()
                                Row("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                                Row("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim()), DBNull.Value, Val(Split(5)))
                                Row("TipoMovimiento") = "I"

                                If Split.Length > 8 Then

                                    If IsValid(Split(8)) Then : HashTableDetalle.Add("DetExtraNumerico1", Val(Split(8))) : End If
                                    If IsValid(Split(9)) Then : HashTableDetalle.Add("DetExtraNumerico2", Val(Split(9))) : End If
                                    If IsValid(Split(10)) Then : HashTableDetalle.Add("DetExtraNumerico3", Val(Split(10))) : End If
                                    If IsValid(Split(11)) Then : HashTableDetalle.Add("DetExtraNumerico4", Val(Split(11))) : End If
                                    If IsValid(Split(12)) Then : HashTableDetalle.Add("DetExtraNumerico5", Val(Split(12))) : End If
                                    If IsValid(Split(13)) Then : HashTableDetalle.Add("DetExtraNumerico6", Val(Split(13))) : End If
                                    If IsValid(Split(14)) Then : HashTableDetalle.Add("DetExtraNumerico7", Val(Split(14))) : End If
                                    If IsValid(Split(15)) Then : HashTableDetalle.Add("DetExtraNumerico8", Val(Split(15))) : End If
                                    If IsValid(Split(16)) Then : HashTableDetalle.Add("DetExtraNumerico9", Val(Split(16))) : End If
                                    If IsValid(Split(17)) Then : HashTableDetalle.Add("DetExtraNumerico10", Val(Split(17))) : End If

                                    If IsValid(Split(18)) Then : HashTableDetalle.Add("DetObservaciones1", Split(18)) : End If
                                    If IsValid(Split(19)) Then : HashTableDetalle.Add("DetObservaciones2", Split(19)) : End If
                                    If IsValid(Split(20)) Then : HashTableDetalle.Add("DetObservaciones3", Split(20)) : End If
                                    If IsValid(Split(21)) Then : HashTableDetalle.Add("DetObservaciones4", Split(21)) : End If
                                    If IsValid(Split(22)) Then : HashTableDetalle.Add("DetObservaciones5", Split(22)) : End If
                                    If IsValid(Split(23)) Then : HashTableDetalle.Add("DetObservaciones6", Split(23)) : End If
                                    If IsValid(Split(24)) Then : HashTableDetalle.Add("DetObservaciones7", Split(24)) : End If
                                    If IsValid(Split(25)) Then : HashTableDetalle.Add("DetObservaciones8", Split(25)) : End If
                                    If IsValid(Split(26)) Then : HashTableDetalle.Add("DetObservaciones9", Split(26)) : End If
                                    If IsValid(Split(27)) Then : HashTableDetalle.Add("DetObservaciones10", Split(27)) : End If

                                End If

                                FillRow(Row, Hashtable, HashTableDetalle, unCorteId)

                                ' The incapacity fields are checked with the row's type code as
                                ' Clave; their rules apply when that code, padded to three
                                ' characters, is "014". DiasIncapacidad and DescuentoIncapacidad
                                ' use CInt, so non-numeric text throws and stops the import.
                                Row("DiasIncapacidad") = ValidateField(Split(28).Trim, "DiasIncapacidad", Split, Row("TipoPercepcion_Deduccion").ToString())
                                Row("TipoIncapacidad") = ValidateField(Split(29).Trim, "TipoIncapacidad", Split, Row("TipoPercepcion_Deduccion").ToString())
                                Row("DescuentoIncapacidad") = ValidateField(Split(30).Trim, "DescuentoIncapacidad", Split, Row("TipoPercepcion_Deduccion").ToString())

                            Else

                                ' In the short form the concept is fixed to "INCAPACIDAD". Index 2
                                ' feeds both Clave and DiasIncapacidad, index 3 feeds
                                ' TipoIncapacidad, and index 4 feeds both ImporteExento and
                                ' DescuentoIncapacidad. No detail extras are used here.
                                If (IsValid(Split(1))) Then : Row("TipoPercepcion_Deduccion") = IIf(Split(1) = "014", ValidateField(Split(1).Trim, "TipoPercepcion", Split), ValidateField(Split(1).Trim, "TipoDeduccion", Split)) : Else : ErroMessage = $"{ErroMessage} (El campo TipoPercepcion_Deduccion del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                                Row("Clave") = ValidateField(Split(2).Trim, "Clave", Split)
                                Row("Concepto") = "INCAPACIDAD"
                                Row("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                                Row("TipoMovimiento") = "I"
                                Row("DiasIncapacidad") = ValidateField(Split(2).Trim, "DiasIncapacidad", Split, Row("TipoPercepcion_Deduccion").ToString())
                                Row("TipoIncapacidad") = ValidateField(Split(3).Trim, "TipoIncapacidad", Split, Row("TipoPercepcion_Deduccion").ToString())
                                Row("DescuentoIncapacidad") = ValidateField(Split(4).Trim, "DescuentoIncapacidad", Split, Row("TipoPercepcion_Deduccion").ToString())
                                ' FillRow runs last in this branch. It does not touch the columns
                                ' set above, so the order of these steps does not change the
                                ' result.
                                FillRow(Row, Hashtable, unCorteId)

                            End If
                            BookDataSet.HeaderTable.Rows.Add(Row)
                            HashTableDetalle = New Hashtable

                        ' DS accepts 6 fields, or 13 or more; anything from 7 to 12 fields throws.
                        ' Longer lines are padded to 33, with the severance amounts at indexes
                        ' 28–32.
                        Case "DS"

                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While

                            Row = BookDataSet.HeaderTable.NewRow()
                            If Split.Length > 6 Then
                                Split = CLS_InterfaceTxt_1.PadFields(Split, 33)
                                If IsValid(Split(1)) Then : Row("TipoPercepcion_Deduccion") = ValidateField(Split(1).Trim, "TipoPercepcion", Split) : Else : ErroMessage = $"{ErroMessage} (El campo TipoPercepcion_Deduccion del RFC {RFC} en el grupo {GroupCounter} es obligatorio)" & vbCrLf : End If
                                Row("Clave") = ValidateField(Split(2).Trim, "Clave", Split)
                                Row("Concepto") = Split(3).Trim()
                                Row("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                                Row("ImporteExento") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim()), DBNull.Value, Val(Split(5)))
                                Row("TipoMovimiento") = "S"


                                If Split.Length > 8 Then

                                    If IsValid(Split(8)) Then : HashTableDetalle.Add("DetExtraNumerico1", Val(Split(8))) : End If
                                    If IsValid(Split(9)) Then : HashTableDetalle.Add("DetExtraNumerico2", Val(Split(9))) : End If
                                    If IsValid(Split(10)) Then : HashTableDetalle.Add("DetExtraNumerico3", Val(Split(10))) : End If
                                    If IsValid(Split(11)) Then : HashTableDetalle.Add("DetExtraNumerico4", Val(Split(11))) : End If
                                    If IsValid(Split(12)) Then : HashTableDetalle.Add("DetExtraNumerico5", Val(Split(12))) : End If
                                    If IsValid(Split(13)) Then : HashTableDetalle.Add("DetExtraNumerico6", Val(Split(13))) : End If
                                    If IsValid(Split(14)) Then : HashTableDetalle.Add("DetExtraNumerico7", Val(Split(14))) : End If
                                    If IsValid(Split(15)) Then : HashTableDetalle.Add("DetExtraNumerico8", Val(Split(15))) : End If
                                    If IsValid(Split(16)) Then : HashTableDetalle.Add("DetExtraNumerico9", Val(Split(16))) : End If
                                    If IsValid(Split(17)) Then : HashTableDetalle.Add("DetExtraNumerico10", Val(Split(17))) : End If

                                    If IsValid(Split(18)) Then : HashTableDetalle.Add("DetObservaciones1", Split(18)) : End If
                                    If IsValid(Split(19)) Then : HashTableDetalle.Add("DetObservaciones2", Split(19)) : End If
                                    If IsValid(Split(20)) Then : HashTableDetalle.Add("DetObservaciones3", Split(20)) : End If
                                    If IsValid(Split(21)) Then : HashTableDetalle.Add("DetObservaciones4", Split(21)) : End If
                                    If IsValid(Split(22)) Then : HashTableDetalle.Add("DetObservaciones5", Split(22)) : End If
                                    If IsValid(Split(23)) Then : HashTableDetalle.Add("DetObservaciones6", Split(23)) : End If
                                    If IsValid(Split(24)) Then : HashTableDetalle.Add("DetObservaciones7", Split(24)) : End If
                                    If IsValid(Split(25)) Then : HashTableDetalle.Add("DetObservaciones8", Split(25)) : End If
                                    If IsValid(Split(26)) Then : HashTableDetalle.Add("DetObservaciones9", Split(26)) : End If
                                    If IsValid(Split(27)) Then : HashTableDetalle.Add("DetObservaciones10", Split(27)) : End If

                                End If

                                FillRow(Row, Hashtable, HashTableDetalle, unCorteId)

                                Row("SepTotalPagado") = IIf(String.IsNullOrWhiteSpace(Split(28).Trim()), DBNull.Value, Val(Split(28)))
                                Row("SepNumAniosServicio") = IIf(String.IsNullOrWhiteSpace(Split(29).Trim()), DBNull.Value, Val(Split(29)))
                                Row("SepUltimoSueldoMensOrd") = IIf(String.IsNullOrWhiteSpace(Split(30).Trim()), DBNull.Value, Val(Split(30)))
                                Row("SepIngresoAcumulable") = IIf(String.IsNullOrWhiteSpace(Split(31).Trim()), DBNull.Value, Val(Split(31)))
                                Row("SepIngresoNoAcumulable") = IIf(String.IsNullOrWhiteSpace(Split(32).Trim()), DBNull.Value, Val(Split(32)))

                            Else
                                '-- Sin percepciones
                                Row("Concepto") = "SEPARACION"
                                ' The short form carries only the five severance amounts, at
                                ' indexes 1–5, and gets a fixed concept with no type, key or
                                ' extras. A blank amount is written as DBNull.Value.
                                Row("TipoMovimiento") = "S"
                                Row("SepTotalPagado") = IIf(String.IsNullOrWhiteSpace(Split(1).Trim()), DBNull.Value, Val(Split(1)))
                                Row("SepNumAniosServicio") = IIf(String.IsNullOrWhiteSpace(Split(2).Trim()), DBNull.Value, Val(Split(2)))
                                Row("SepUltimoSueldoMensOrd") = IIf(String.IsNullOrWhiteSpace(Split(3).Trim()), DBNull.Value, Val(Split(3)))
                                Row("SepIngresoAcumulable") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                                Row("SepIngresoNoAcumulable") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim()), DBNull.Value, Val(Split(5)))
                                FillRow(Row, Hashtable, unCorteId)

                            End If

                            BookDataSet.HeaderTable.Rows.Add(Row)
                            HashTableDetalle = New Hashtable

                        ' DJ must have exactly six fields, with the retirement amounts at indexes
                        ' 1–5. It uses no detail extras, so the detail table is not replaced after
                        ' this row.
                        Case "DJ"

                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While

                            Row = BookDataSet.HeaderTable.NewRow()
                            FillRow(Row, Hashtable, unCorteId)

                            Row("JubTotalPagado") = IIf(String.IsNullOrWhiteSpace(Split(1).Trim()), DBNull.Value, Val(Split(1)))
                            Row("JubTotalParcialidad") = IIf(String.IsNullOrWhiteSpace(Split(2).Trim()), DBNull.Value, Val(Split(2)))
                            Row("JubMontoDiario") = IIf(String.IsNullOrWhiteSpace(Split(3).Trim()), DBNull.Value, Val(Split(3)))
                            Row("JubIngresoAcumulable") = IIf(String.IsNullOrWhiteSpace(Split(4).Trim()), DBNull.Value, Val(Split(4)))
                            Row("JubIngresoNoAcumulable") = IIf(String.IsNullOrWhiteSpace(Split(5).Trim()), DBNull.Value, Val(Split(5)))
                            Row("TipoMovimiento") = "J"
                            BookDataSet.HeaderTable.Rows.Add(Row)

                        ' DO must have exactly nine fields. TipoOtroPago becomes Nothing when it
                        ' is blank, zero, or not in its catalog. The checks after it receive that
                        ' stored type as text in Clave.
                        Case "DO"

                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While


                            Row = BookDataSet.HeaderTable.NewRow()
                            FillRow(Row, Hashtable, unCorteId)
                            Row("TipoOtroPago") = ValidateField(Split(1).Trim, "TipoOtroPago", Split)
                            Row("OtroPagoClave") = ValidateField(Split(2).Trim, "OtroPagoClave", Split)
                            Row("OtroPagoConcepto") = ValidateField(Split(3).Trim, "OtroPagoConcepto", Split, Row("TipoOtroPago").ToString())
                            Row("OtroPagoImporte") = ValidateField(Split(4).Trim, "OtroPagoImporte", Split, Row("TipoOtroPago").ToString())
                            Row("OtroPagoSubsidioCausado") = ValidateField(Split(5).Trim, "OtroPagoSubsidioCausado", Split, Row("TipoOtroPago").ToString())
                            Row("CompensacionSaldoAFavor") = ValidateField(Split(6).Trim, "CompensacionSaldoAFavor", Split, Row("TipoOtroPago").ToString())
                            Row("CompensacionAnio") = ValidateField(Split(7).Trim, "CompensacionAnio", Split, Row("TipoOtroPago").ToString())
                            ' The remaining balance is written as DBNull.Value when blank and
                            ' otherwise read with Val.
                            Row("CompensacionRemanenteSalFav") = IIf(String.IsNullOrWhiteSpace(Split(8).Trim()), DBNull.Value, Val(Split(8)))
                            Row("TipoMovimiento") = "O"
                            BookDataSet.HeaderTable.Rows.Add(Row)

                        ' XX must have exactly five fields. It writes four values to every row
                        ' already in the table, across all groups read so far. Rows added later do
                        ' not get them from the group hashtable, which never holds those keys, so
                        ' XX has to follow the rows it labels.
                        Case "XX"
                            RegistroDetalle = Split(0)

                            If Not Validatelength(Split, GroupCounter, LineCounter) Then Continue While

                            For Each reg As DataRow In BookDataSet.HeaderTable.Rows
                                reg("espirit_empresa") = Split(1)
                                reg("espirit_sucursal") = Split(2)
                                reg("espirit_periodo") = Split(3)
                                reg("espirit_tiponomina") = Split(4)
                            Next

                        ' FR closes a group. Fresh header and detail tables let the next FE add
                        ' the same keys again. RFC and NumEmpleado keep their old values until the
                        ' next FE or RE overwrites them.
                        Case "FR"

                            Hashtable = New Hashtable
                            HashTableDetalle = New Hashtable
                            ClaveNomina = String.Empty

                    End Select

                End While

                If BookDataSet IsNot Nothing Then

                    ' A file that produced no rows saves nothing and leaves the log entry
                    ' untouched.
                    If BookDataSet.HeaderTable.Rows.Count > 0 Then

                        ' Hands the table and the file name, taken as the last path segment, to
                        ' the log business object's Save.
                        nExtras.Save(BookDataSet.HeaderTable, txtPath.Split("\"c).Last)

                        '' Actualizando el objeto de bitacora
                        Dim objBitacora As New CLS_BitacoraInfo
                        ' Loads the log entry by the id reserved before reading started.
                        objBitacora = nExtras.GetentityObject(unCorteId)

                        If objBitacora IsNot Nothing Then
                            ' The flag depends on any accumulated text, including messages left
                            ' over from earlier imports on the same instance.
                            If Not String.IsNullOrWhiteSpace(ErroMessage) Then
                                objBitacora.HasError = True
                            Else
                                objBitacora.HasError = False
                            End If
                            nExtras.Save(objBitacora)
                        End If

                    End If

                End If

                End Using

            Catch ex As Exception

                ' Wraps any failure, including those thrown by Validatelength, with the line
                ' number, group count, current RFC and last tag. The original message and stack
                ' trace are added as text, because no inner exception is attached.
                Throw New Exception(String.Format("El error fue en la linea " & LineCounter & " del grupo: " & GroupCounter & " en el RFC " & RFC & " el registro {0}{1} ", RegistroDetalle, vbCrLf) & ex.Message & vbCrLf & ex.StackTrace)

            End Try

            ' Both normal completion and the missing-RFC exit return Nothing. Results reach the
            ' caller only through the ByRef dataset and ErroMessage.
            Return Nothing

        End Function

        ''' <summary>
        ''' Actualiza el objeto BookDataset
        ''' </summary>
        ''' <param name="BookDataSet">Objeto DataSet a Actualizar</param>
        Public Sub Save(ByRef BookDataSet As CLS_BookDataset)
            ' Calls BookDataSet.Update only when the header table has rows. A Nothing dataset is
            ' ignored.
            If BookDataSet IsNot Nothing Then
                If BookDataSet.HeaderTable.Rows.Count > 0 Then
                    BookDataSet.Update()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Lee el row de la cabecera y lo rellena con la informacion que se tiene
        ''' en los hashTable
        ''' </summary>
        Private Sub FillRow(ByRef Row As DataRow, ByVal HashTable As Hashtable, ByVal CNomina As Integer)

            ' The Hashtable indexer returns Nothing for a missing key, so header values the group
            ' never supplied come out as Nothing. Columns wrapped in IIf get DBNull.Value instead,
            ' and numeric columns go through Val, so missing ones become 0.
            Row("Serie") = HashTable("Serie")
            Row("Sucursal") = IIf(HashTable("Sucursal") Is Nothing, DBNull.Value, HashTable("Sucursal"))
            Row("Moneda") = HashTable("Moneda")
            Row("TipodeCambio") = IIf(HashTable("TipodeCambio") Is Nothing, DBNull.Value, HashTable("TipodeCambio"))
            Row("NoControl") = HashTable("NoControl")
            Row("MetodoPago") = HashTable("MetodoPago")
            Row("CondicionesDePago") = HashTable("CondicionesDePago")
            Row("FormaPago") = HashTable("FormaPago")
            Row("RFC") = HashTable("RFC")
            Row("RazonSocial") = HashTable("RazonSocial")
            Row("Calle") = HashTable("Calle")
            Row("NoExterior") = HashTable("NoExterior")
            Row("NoInterior") = IIf(HashTable("NoInterior") Is Nothing, DBNull.Value, HashTable("NoInterior"))
            Row("Referencia") = IIf(HashTable("Referencia") Is Nothing, DBNull.Value, HashTable("Referencia"))
            Row("Colonia") = HashTable("Colonia")
            Row("Localidad") = IIf(HashTable("Localidad") Is Nothing, DBNull.Value, HashTable("Localidad"))
            Row("Municipio") = HashTable("Municipio")
            Row("Estado") = HashTable("Estado")
            Row("Pais") = HashTable("Pais")
            Row("CodigoPostal") = HashTable("CodigoPostal")
            Row("Email") = IIf(HashTable("Email") Is Nothing, DBNull.Value, HashTable("Email"))
            ' Val turns either stored text or stored numbers into a Double. A missing key gives 0.
            Row("Subtotal") = Val(HashTable("Subtotal"))
            Row("IVAImporte") = Val(HashTable("IVAImporte"))

            ' Every row of one import carries the same log id, the one reserved before reading
            ' started.
            Row("IdBitacora") = CNomina
            Row("Total") = Val(HashTable("Total"))
            Row("ConceptoPago") = HashTable("ConceptoPago")
            Row("TipoNomina") = HashTable("TipoNomina")
            ' The dates stored as text by GR are parsed back by GetDate. A missing key makes
            ' GetDate return DateTime's default value rather than DBNull.
            Row("FechaPago") = GetDate(HashTable("FechaPago"))
            Row("FechaInicialPago") = GetDate(HashTable("FechaInicialPago"))
            Row("FechaFinalPago") = GetDate(HashTable("FechaFinalPago"))
            Row("NumDiasPagados") = HashTable("NumDiasPagados")
            Row("ClaveNomina") = HashTable("ClaveNomina")

            ' Campos Extras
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

            Row("CURP") = HashTable("CURP")
            Row("RegistroPatronal") = HashTable("RegistroPatronal")
            Row("RfcPatronOrigen") = HashTable("RfcPatronOrigen")
            Row("OrigenRecurso") = HashTable("OrigenRecurso")
            Row("MontoRecursoPropio") = IIf(HashTable("MontoRecursoPropio") Is Nothing, DBNull.Value, HashTable("MontoRecursoPropio"))

            Row("CURP") = HashTable("CURP")
            Row("NumSeguridadSocial") = HashTable("NumSeguridadSocial")
            ' Only this date column uses IIf to write DBNull.Value when RE supplied no start date.
            ' The other dates fall back to DateTime's default value.
            Row("FechaInicioRelLaboral") = IIf(HashTable("FechaInicioRelLaboral") IsNot Nothing, GetDate(HashTable("FechaInicioRelLaboral")), DBNull.Value)
            Row("Antiguedad") = HashTable("Antiguedad")
            Row("TipoContrato") = HashTable("TipoContrato")
            Row("Sindicalizado") = IIf(HashTable("Sindicalizado") Is Nothing, DBNull.Value, HashTable("Sindicalizado"))
            Row("TipoJornada") = HashTable("TipoJornada")
            Row("TipoRegimen") = HashTable("TipoRegimen")
            Row("NumEmpleado") = HashTable("NumEmpleado")
            Row("Departamento") = IIf(HashTable("Departamento") Is Nothing, DBNull.Value, HashTable("Departamento"))
            Row("Puesto") = HashTable("Puesto")
            Row("RiesgoPuesto") = HashTable("RiesgoPuesto")
            Row("PeriodicidadPago") = HashTable("PeriodicidadPago")
            Row("Banco") = IIf(HashTable("Banco") Is Nothing, DBNull.Value, HashTable("Banco"))
            Row("CuentaBancaria") = IIf(HashTable("CuentaBancaria") Is Nothing, DBNull.Value, HashTable("CuentaBancaria"))
            ' ImportDocument never adds a "CLABE" key, so this column always receives DBNull.Value
            ' from here.
            Row("CLABE") = IIf(HashTable("CLABE") Is Nothing, DBNull.Value, HashTable("CLABE"))
            Row("SalarioBaseCotApor") = Val(HashTable("SalarioBaseCotApor"))
            Row("SalarioDiarioIntegrado") = Val(HashTable("SalarioDiarioIntegrado"))
            Row("ClaveEntFed") = HashTable("ClaveEntFed")
            Row("SubRFCLabora") = HashTable("SubRFCLabora")
            Row("SubPorcentajeTiempo") = IIf(HashTable("SubPorcentajeTiempo") Is Nothing, DBNull.Value, HashTable("SubPorcentajeTiempo"))
            ' Every row is tagged with the fixed version text "2".
            Row("Version") = "2"
            ' ImportDocument adds none of these espirit keys to the group hashtable. Their values
            ' come only from a later XX line, which writes directly to rows already in the table.
            Row("espirit_empresa") = HashTable("espirit_empresa")
            Row("espirit_sucursal") = HashTable("espirit_sucursal")
            Row("espirit_periodo") = HashTable("espirit_periodo")
            Row("espirit_tiponomina") = HashTable("espirit_tiponomina")

        End Sub

        ''' <summary>
        ''' Lee el row de la cabecera y lo rellena con la informacion que se tiene
        ''' en los hashTable
        ''' </summary>
        Private Sub FillRow(ByRef Row As DataRow, ByVal HT1 As Hashtable, ByVal Hashtable As Hashtable, ByVal Cnomina As Integer)

            ' Fills the header columns first through the three-argument overload, then the detail
            ' extras. A missing numeric extra becomes 0 through Val, and a missing note becomes
            ' Nothing.
            FillRow(Row, HT1, Cnomina)

            ' Val here also converts the extras that DD stored as raw text.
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
        ''' CDate parses the text with the current culture. The result is formatted as yyyy/MM/dd
        ''' with the invariant culture, split, and rebuilt, which drops the time of day: a value at
        ''' 14:30 comes back at 00:00. Empty input returns Nothing, which for DateTime means
        ''' DateTime.MinValue. Text that cannot be parsed throws.
        ''' </summary>
        Private Function GetDate(ByVal Fecha As String) As DateTime

            If (Not String.IsNullOrEmpty(Fecha)) Then
                Dim dateFormat As DateTime = CDate(Fecha)
                Dim fcha As String() = dateFormat.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture).Split("/"c)
                dateFormat = New DateTime(CInt(fcha(0)), CInt(fcha(1)), CInt(fcha(2)))


                Return dateFormat
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Devuelve True o False 
        ''' </summary>
        Private Function IsValid(ByVal value As Object) As Boolean

            ' A non-string argument is first converted with ToString. Elements produced by
            ' String.Split are never Nothing, so GetType always has an object to work on for the
            ' calls in this class.
            If (Not value.[GetType]() Is GetType(System.String)) Then
                value = value.ToString()
            End If

            ' Whitespace-only text counts as missing, so a field holding "   " is treated like an
            ' empty one.
            If Not String.IsNullOrWhiteSpace(value) Then
                Return True
            End If
            Return False

        End Function


#Region "Validaciones"

        ''' <summary>
        ''' Dispatches on FieldName, trimmed and upper-cased. Line is the whole split line, and only
        ''' the bank rule reads it. Clave carries a related value from another field for
        ''' cross-checks. Most catalog cases return Nothing on failure, while TipoContrato,
        ''' TipoPercepcion, TipoRegimen and several length checks log the message and still return
        ''' the value. Unknown names and cases that fall through return Nothing at the end.
        ''' </summary>
        Private Function ValidateField(ByVal Value As String, ByVal FieldName As String, ByVal Line() As String, Optional ByVal Clave As String = Nothing) As String

            Select Case FieldName.Trim().ToUpper()

                Case "BANCO"

                    If Not String.IsNullOrWhiteSpace(Value) Then
                        ' The bank code is padded or cut to three characters: "2" becomes "002",
                        ' and "1234" becomes "234".
                        Value = AjustaCaracteres(Value.Trim, 3)
                        If SatBancosBAL Is Nothing Then
                            SatBancosBAL = New CLS_SATBancosBAL()
                        End If

                        If SatBancosBAL.ExisteEnCatalogo(Value) = False Then
                            ErroMessage = $"{ErroMessage} (Verificar el campo Banco del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de bancos.)" & vbCrLf & " "
                            Return Nothing
                        End If

                        Return Value
                    Else
                        ' With no bank code, an account at index 15 whose length is not 10
                        ' requires a bank. A blank bank with an empty or 10-character account
                        ' passes silently and returns Nothing.
                        If String.IsNullOrEmpty(Value) AndAlso Not String.IsNullOrEmpty(Line(15)) AndAlso Line(15).Length <> 10 Then
                            ErroMessage = $"{ErroMessage} (Verificar el campo Banco del NumEmpleado [" & NumEmpleado & "], ha especificado una cuenta bancaria por lo que debe especificar la clave del banco.)" & vbCrLf & " "
                            Return Nothing
                        End If
                    End If

                Case "CLAVEENTFED"

                    ' The state code is checked exactly as given, without trimming or padding.
                    If SatEstadosBAL Is Nothing Then
                        SatEstadosBAL = New CLS_SATEstadosBAL()
                    End If

                    If Not SatEstadosBAL.ExisteEnCatalogo(Value) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo Estados del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de Estados.)" & vbCrLf & " "
                        Return Nothing
                    Else
                        Return Value
                    End If

                Case "ORIGENRECURSO"

                    ' A blank OrigenRecurso skips the catalog check and falls through to Nothing.
                    If Not String.IsNullOrWhiteSpace(Value) Then

                        If SatOrigenRecursoBAL Is Nothing Then
                            SatOrigenRecursoBAL = New CLS_SATOrigenRecursoBAL()
                        End If

                        If Not SatOrigenRecursoBAL.ExisteEnCatalogo(Value) Then
                            ErroMessage = $"{ErroMessage} (Verificar el campo OrigenRecurso del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de OrigenRecurso.)" & vbCrLf & " "
                            Return Nothing
                        Else
                            Return Value
                        End If

                    End If

                Case "PERIODICIDADPAGO"

                    ' The code is padded to two characters before the catalog check: "4" becomes
                    ' "04".
                    Value = AjustaCaracteres(Value, 2)

                    If SatPeriodicidadPagoBAL Is Nothing Then
                        SatPeriodicidadPagoBAL = New CLS_SATPeriodicidadPagoBAL()
                    End If

                    If Not SatPeriodicidadPagoBAL.ExisteEnCatalogo(Value) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo PeriodicidadPago del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de PeriodicidadPago.)" & vbCrLf & " "
                        Return Nothing
                    Else
                        Return Value
                    End If

                Case "RIESGOPUESTO"

                    ' A blank RiesgoPuesto skips the check and falls through to Nothing.
                    If Not String.IsNullOrWhiteSpace(Value) Then

                        If SatRiesgoPuestoBAL Is Nothing Then
                            SatRiesgoPuestoBAL = New CLS_SATRiesgoPuestoBAL()
                        End If

                        If Not SatRiesgoPuestoBAL.ExisteEnCatalogo(Value) Then
                            ErroMessage = $"{ErroMessage} (Verificar el campo RiesgoPuesto del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de RiesgoPuesto.)" & vbCrLf & " "
                            Return Nothing
                        Else
                            Return Value
                        End If

                    End If

                Case "TIPOCONTRATO"

                    ' Padded to two characters. The value is returned even when the catalog does
                    ' not contain it; only a message is added.
                    Value = AjustaCaracteres(Value, 2)

                    If SatTipoContratoBAL Is Nothing Then
                        SatTipoContratoBAL = New CLS_SATTipoContratoBAL()
                    End If

                    If Not SatTipoContratoBAL.ExisteEnCatalogo(Value) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoContrato del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de TipoContrato.)" & vbCrLf & " "
                    End If

                    ' Clave holds RegistroPatronal. A non-blank registration with contract 09, 10
                    ' or 99 is flagged, and a blank one with 01 through 08 is flagged. Other
                    ' contract codes get no cross-check.
                    If Not String.IsNullOrWhiteSpace(Clave) Then
                        Select Case Value
                            Case "09", "10", "99"
                                ErroMessage = $"{ErroMessage} (Verificar el campo RegistroPatronal del NumEmpleado [" & NumEmpleado & "] debe ir vacío si el TipoContrato es 09, 10, 99.)" & vbCrLf & " "
                        End Select
                    Else
                        Select Case Value
                            Case "01", "02", "03", "04", "05", "06", "07", "08"
                                ErroMessage = $"{ErroMessage} (Verificar el campo RegistroPatronal del NumEmpleado [" & NumEmpleado & "] no debe ir vacío si el TipoContrato es entre 01 y 08.)" & vbCrLf & " "
                        End Select
                    End If

                    Return Value

                Case "TIPOPERCEPCION"

                    ' Padded to three characters: "1" becomes "001". The value is returned even
                    ' when it is not in the catalog.
                    Value = AjustaCaracteres(Value, 3)

                    If SatTipoPercepcionBAL Is Nothing Then
                        SatTipoPercepcionBAL = New CLS_SATTipoPercepcionBAL()
                    End If

                    If Not SatTipoPercepcionBAL.ExisteEnCatalogo(Value) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoPercepcion_Deduccion del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de TipoPercepcion.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "TIPODEDUCCION"

                    ' Padded to three characters. Unlike the income-type case, an unknown
                    ' deduction code returns Nothing.
                    Value = AjustaCaracteres(Value, 3)

                    If SatTipoDeduccionBAL Is Nothing Then
                        SatTipoDeduccionBAL = New CLS_SATTipoDeduccionBAL()
                    End If

                    If Not SatTipoDeduccionBAL.ExisteEnCatalogo(Value) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoPercepcion_Deduccion del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de TipoDeduccion.)" & vbCrLf & " "
                        Return Nothing
                    Else
                        Return Value
                    End If

                Case "TIPOHORASEXTRA"

                    ' Padded to two characters. An unknown code returns Nothing, which DH writes
                    ' into TipoHorasExtra.
                    Value = AjustaCaracteres(Value, 2)

                    If SatTipoHorasExtraBAL Is Nothing Then
                        SatTipoHorasExtraBAL = New CLS_SATTipoHorasBAL()
                    End If

                    If Not SatTipoHorasExtraBAL.ExisteEnCatalogo(Value) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoHorasExtra del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de TipoHorasExtra.)" & vbCrLf & " "
                        Return Nothing
                    Else
                        Return Value
                    End If

                Case "TIPOINCAPACIDADES"

                    If Not String.IsNullOrWhiteSpace(Value) Then
                        Value = AjustaCaracteres(Value, 2)
                        If SatTipoIncapacidadBAL Is Nothing Then
                            SatTipoIncapacidadBAL = New CLS_SATTipoIncapacidadBAL()
                        End If
                        If Not SatTipoIncapacidadBAL.ExisteEnCatalogo(Value) Then
                            ErroMessage = $"{ErroMessage} (Verificar el campo TipoIncapacidad del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de TipoIncapacidad.)" & vbCrLf & " "
                            Return Nothing
                        Else
                            Return Value
                        End If
                    End If

                Case "DIASINCAPACIDAD"
                    ' A blank value is always flagged. A value of zero or below is flagged only
                    ' when Clave, padded to three characters, is "014": "0" with Clave "14" is
                    ' flagged. CInt throws on non-numeric text. The value is returned unchanged.
                    If String.IsNullOrWhiteSpace(Value) OrElse (CInt(Value) <= 0 AndAlso AjustaCaracteres(Clave, 3) = "014") Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo DiasIncapacidad del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " debe ser mayor a 0 cuando TipoPercepcion_Deduccion sea 014.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "DESCUENTOINCAPACIDAD"
                    ' Same test as the incapacity days: blank is always flagged, and zero or less
                    ' is flagged only when the padded Clave is "014".
                    If String.IsNullOrWhiteSpace(Value) OrElse (CInt(Value) <= 0 AndAlso AjustaCaracteres(Clave, 3) = "014") Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo DescuentoIncapacidad del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no deber ir vacío cuando TipoPercepcion_Deduccion sea 014.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "TIPOINCAPACIDAD"

                    ' Flags only a blank type when the padded Clave is "014"; the value is
                    ' returned as it is.
                    If String.IsNullOrWhiteSpace(Value) AndAlso AjustaCaracteres(Clave, 3) = "014" Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoIncapacidad del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no deber ir vacío cuando TipoPercepcion_Deduccion sea 014.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "TIPOJORNADA"

                    ' A blank TipoJornada, or one not in the catalog, falls through to Nothing. A
                    ' valid one comes back padded to two characters.
                    If Not String.IsNullOrWhiteSpace(Value) Then
                        Value = AjustaCaracteres(Value, 2)

                        If SatTipoJornadaBAL Is Nothing Then
                            SatTipoJornadaBAL = New CLS_SATTipoJornadaBAL()
                        End If
                        If Not SatTipoJornadaBAL.ExisteEnCatalogo(Value) Then
                            ErroMessage = $"{ErroMessage} (Verificar el campo TipoJornada del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de TipoJornada.)" & vbCrLf & " "
                        Else
                            Return Value
                        End If
                    End If

                Case "TIPONOMINA"

                    ' TipoNomina is checked as given, without padding; a value that is not found
                    ' falls through to Nothing.
                    If SatTipoNominaBAL Is Nothing Then
                        SatTipoNominaBAL = New CLS_SATTipoNominaBAL()
                    End If

                    If Not SatTipoNominaBAL.ExisteEnCatalogo(Value) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoNomina del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de TipoNomina.)" & vbCrLf & " "
                    Else
                        Return Value
                    End If

                Case "TIPOOTROPAGO"

                    ' CInt must succeed on any non-blank value. Blank or zero returns Nothing
                    ' without a message. Otherwise the code is padded to three characters and
                    ' checked.
                    If Not String.IsNullOrWhiteSpace(Value) AndAlso CInt(Value) > 0 Then

                        Value = AjustaCaracteres(Value, 3)

                        If SatTipoOtroPagoBAL Is Nothing Then
                            SatTipoOtroPagoBAL = New CLS_SATTipoOtroPagoBAL()
                        End If

                        If Not SatTipoOtroPagoBAL.ExisteEnCatalogo(Value) Then
                            ErroMessage = $"{ErroMessage} (Verificar el campo TipoOtroPago del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de TipoOtroPago.)" & vbCrLf & " "
                        Else
                            Return Value
                        End If
                    End If

                Case "OTROPAGOCLAVE"

                    ' A non-blank key must be 3 to 15 characters long. It is returned either way.
                    If Not String.IsNullOrWhiteSpace(Value) Then
                        If Value.Length < 3 OrElse Value.Length > 15 Then
                            ErroMessage = $"{ErroMessage} (Verificar el campo OtroPagoClave del RFC " & RFC & " el valor " & Value & " debe tener una longitud entre 3 y 15 caracteres.)" & vbCrLf & " "
                        End If
                    End If

                    Return Value

                Case "OTROPAGOCONCEPTO"

                    ' A blank concept is flagged only when the TipoOtroPago text passed as Clave
                    ' reads as a number above zero.
                    If String.IsNullOrWhiteSpace(Value) AndAlso Not String.IsNullOrWhiteSpace(Clave) AndAlso Val(Clave.ToString().Trim()) > 0 Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo OtroPagoConcepto del NumEmpleado [" & NumEmpleado & "] no debe ir vacío.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "OTROPAGOIMPORTE"

                    ' A blank amount is flagged whenever any TipoOtroPago text was passed in
                    ' Clave.
                    If String.IsNullOrWhiteSpace(Value) AndAlso Not String.IsNullOrWhiteSpace(Clave) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo OtroPagoImporte del NumEmpleado [" & NumEmpleado & "] no debe ir vacío.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "OTROPAGOSUBSIDIOCAUSADO"

                    ' CInt("0.00") gives 0, so a zero subsidy is never flagged. Any positive value
                    ' with a type other than "002" is flagged.
                    If Not String.IsNullOrWhiteSpace(Value) AndAlso CInt(Value) > 0 AndAlso Clave <> "002" Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo OtroPagoSubsidioCausado del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " debe ser 0.00 cuando TipoOtroPago sea diferente de 002.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "COMPENSACIONSALDOAFAVOR"

                    ' A zero balance is flagged only when the type is exactly "004". Blank values
                    ' skip the CInt call entirely.
                    If Not String.IsNullOrWhiteSpace(Value) AndAlso CInt(Value) = 0 AndAlso Clave = "004" Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo CompensacionSaldoAFavor del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " debe ser mayor a 0.00 cuando TipoOtroPago sea 004.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "COMPENSACIONANIO"

                    ' Same rule for the year: a zero value is flagged only when the type is "004".
                    If Not String.IsNullOrWhiteSpace(Value) AndAlso CInt(Value) = 0 AndAlso Clave = "004" Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo CompensacionAnio del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " debe ser mayor a 0.00 cuando TipoOtroPago sea 004.)" & vbCrLf & " "
                    End If

                    Return Value

                Case "TIPOREGIMEN"

                    ' Clave holds the padded TipoContrato. Regimes 02–04 clash with contracts 09,
                    ' 10 and 99, while regimes 05–11 and 99 clash with contracts 01–08. For
                    ' example, regime "2" becomes "02" and is flagged with contract "09". The
                    ' value is returned in every case.
                    Value = AjustaCaracteres(Value, 2)

                    If SatTipoRegimenBAL Is Nothing Then
                        SatTipoRegimenBAL = New CLS_SATTipoRegimenBAL()
                    End If

                    If Not SatTipoRegimenBAL.ExisteEnCatalogo(Value) Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoRegimen del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " no existe en el catalogo de TipoRegimen.)" & vbCrLf & " "
                    Else
                        Select Case Value
                            Case "02", "03", "04"
                                Select Case AjustaCaracteres(Clave, 2)
                                    Case "09", "10", "99"
                                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoRegimen del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " sólo es válido si TipoContrato tiene un valor entre 01 y 08.)" & vbCrLf & " "
                                End Select
                            Case "05", "06", "07", "08", "09", "10", "11", "99"
                                Select Case AjustaCaracteres(Clave, 2)
                                    Case "01", "02", "03", "04", "05", "06", "07", "08"
                                        ErroMessage = $"{ErroMessage} (Verificar el campo TipoRegimen del NumEmpleado [" & NumEmpleado & "] el valor " & Value & " sólo es válido si TipoContrato tiene un valor entre 09 y 99.)" & vbCrLf & " "
                                End Select
                        End Select
                    End If

                    Return Value

                Case "CUENTABANCARIA"

                    ' An account shorter than 10 characters is zero-padded to 11: "12345" becomes
                    ' "00000012345". Lengths 10, 11, 15, 16 and 18 are kept, and 18-character
                    ' values have their check digit verified by CLS_Banco. Any other length is
                    ' flagged and returns Nothing, and a blank account also returns Nothing.
                    If Not String.IsNullOrWhiteSpace(Value) Then
                        If Value.Length < 10 Then
                            Return AjustaCaracteres(Value, 11)
                        ElseIf Value.Length = 10 OrElse Value.Length = 11 OrElse Value.Length = 15 OrElse Value.Length = 16 OrElse Value.Length = 18 Then
                            If Value.ToString().Trim().Length = 18 AndAlso Not (New CLS_Banco().EsDigitoVerificadorClabeCorrecto(Value.ToString().Trim().ToCharArray())) Then

                                ErroMessage = $"{ErroMessage} (Verificar el campo CuentaBancaria del NumEmpleado [" & NumEmpleado & "] el dígito de control de la CLABE es incorrecto.)" & vbCrLf & " "

                            End If
                            Return Value
                        Else
                            ErroMessage = $"{ErroMessage} (Verificar el campo CuentaBancaria del NumEmpleado [" & NumEmpleado & "] la longitud del valor " & Value & " debe ser de 11, 15, 16 o 18 digitos.)" & vbCrLf & " "
                        End If
                    End If

                Case "CLABE"

                    ' A blank value returns Nothing without a message. Any other value must be
                    ' exactly 18 characters long.
                    If String.IsNullOrWhiteSpace(Value) Then
                        Return Nothing
                    End If

                    If Value.Length <> 18 Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo CLABE del NumEmpleado [" & NumEmpleado & "] la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbCrLf & " "
                        Return Nothing
                    Else
                        Return Value
                    End If

                Case "CLAVE"
                    ' Keys are left-padded with zeros to at least three characters through
                    ' FillValues; they are never cut.
                    Value = FillValues(Value)
                    Return Value

                Case "CURP"

                    ' The value must be exactly 18 characters long; otherwise a message is added
                    ' and Nothing is returned.
                    If Value.Length <> 18 Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo Curp del NumEmpleado [" & NumEmpleado & "] la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbCrLf & " "
                        Return Nothing
                    Else
                        Return Value
                    End If

                Case "RFC"

                    ' The RFC must be exactly 13 characters long. Otherwise a message is added and
                    ' Nothing is stored under the RFC key, while the RFC field keeps the raw text
                    ' for later messages.
                    If Value.Length <> 13 Then
                        ErroMessage = $"{ErroMessage} (Verificar el campo RFC del NumEmpleado [" & NumEmpleado & "] la longitud del valor " & Value & " Debe ser de 13 digitos.)" & vbCrLf & " "
                    Else
                        Return Value
                    End If

            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' Left-pads with zeros to three characters and never cuts: "5" becomes "005", and "1234"
        ''' stays "1234". AjustaCaracteres differs by trimming longer values to their rightmost
        ''' characters.
        ''' </summary>
        Private Function FillValues(ByVal Value As String) As String

            Dim newValue As String = String.Empty

            newValue = Value.Trim()

            If newValue.Length < 3 Then
                While newValue.Length < 3
                    newValue = $"0{newValue}"
                End While
            End If

            Return newValue
        End Function

        ''' <summary>
        ''' The field counts here include the tag, while the messages count positions without it: FE
        ''' needs 25 fields but reports "24 posiciones". For the listed tags it returns True or
        ''' throws. False is returned only for other tags, and no caller passes one.
        ''' </summary>
        Private Function Validatelength(ByVal Split() As String, ByVal Grupo As Integer, ByVal LineCounter As Integer) As Boolean
            Try
                Select Case Split(0).ToString().ToUpper()

                    Case "FE"
                        If Split.Length = 25 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": la longitud del apartado FE en el grupo " & Grupo & " debe ser de 24 posiciones. Favor de verificarlo.")
                        End If

                    Case "FD"
                        If Split.Length = 2 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado FD en el grupo " & Grupo & " debe ser de 1 posicion. Favor de verificarlo")
                        End If

                    Case "GR"
                        If Split.Length = 6 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado GR en el grupo " & Grupo & " debe ser de 5 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DE"
                        If Split.Length = 21 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DE en el grupo " & Grupo & " debe ser de 20 posiciones. Favor de verificarlos. ")
                        End If

                    Case "EM"
                        If Split.Length = 6 Then
                            Return True
                        Else
                            Throw New Exception("La longitud del apartado EM en el grupo " & Grupo & " debe ser de mínimo 2 posiciones. Favor de verificarlos. ")
                        End If

                    Case "RE"
                        If Split.Length = 21 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado RE en el grupo " & Grupo & " debe ser de 20 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DP"
                        ' DP needs exactly 9 or 28 fields; any other count throws.
                        If Split.Length = 9 Or Split.Length = 28 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DP en el grupo " & Grupo & " debe ser mínimo 8 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DH"
                        ' DH needs at least five fields; the rest are supplied by padding in
                        ' ImportDocument.
                        If Split.Length >= 5 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DH en el grupo " & Grupo & " debe ser de 9 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DJ"
                        If Split.Length = 6 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DJ en el grupo " & Grupo & " debe ser de 5 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DS"
                        ' DS accepts a 6-field short form or at least 13 fields; 7 to 12 fields
                        ' throw.
                        If Split.Length >= 13 OrElse Split.Length = 33 OrElse Split.Length = 6 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DS en el grupo " & Grupo & " debe ser de mínimo 12 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DD"
                        ' DD needs at least five fields.
                        If Split.Length >= 5 OrElse Split.Length = 25 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DD en el grupo " & Grupo & " debe ser de mínimo 4 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DO"
                        If Split.Length = 9 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DO en el grupo " & Grupo & " debe ser de 8 posiciones. Favor de verificarlos. ")
                        End If

                    Case "DI"
                        ' DI accepts exactly 31, 11 or 5 fields, matching the long and short
                        ' branches in ImportDocument.
                        If Split.Length = 31 OrElse Split.Length = 11 OrElse Split.Length = 5 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DI en el grupo " & Grupo & " debe ser mímino 11 posiciones. Favor de verificarlos. ")
                        End If

                    Case "XX"
                        If Split.Length = 5 Then
                            Return True
                        Else
                            Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado XX en el grupo " & Grupo & " debe ser de 4 posiciones.    " & Split(0).ToString().ToUpper() & "   " & Split.Length & "Favor de verificarlos. ")
                        End If

                End Select

            Catch ex As Exception
                ' Rethrows to ImportDocument's catch, which adds the line, group and RFC context.
                Throw ex
            End Try

            Return False

        End Function

#End Region

#Region "Funciones"

        ''' <summary>
        ''' Left-pads with zeros up to the given length, or keeps only the rightmost characters when
        ''' the input is longer: ("7", 3) gives "007", and ("12345", 3) gives "345". An empty or
        ''' Nothing input, or a length of zero or less, comes back unchanged.
        ''' </summary>
        Public Function AjustaCaracteres(ByVal Cadena As String, ByVal NumeroDeCaracteres As Integer) As String
            Dim CadenaEnviar As String = Cadena
            If Not String.IsNullOrEmpty(Cadena) AndAlso NumeroDeCaracteres > 0 Then
                If Cadena.Length < NumeroDeCaracteres Then
                    CadenaEnviar = New String("0"c, NumeroDeCaracteres - Cadena.Length) & Cadena
                Else
                    CadenaEnviar = Cadena.Substring(Cadena.Length - NumeroDeCaracteres)
                End If
            End If

            Return CadenaEnviar
        End Function

#End Region

#End Region


    End Class

End Namespace
