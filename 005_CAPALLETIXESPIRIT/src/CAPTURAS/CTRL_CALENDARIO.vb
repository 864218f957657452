Imports MinetraPresentation.v5
Imports Minetra.Presentacion
Imports Minetra.DataUtils
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports System.Drawing.Color
Imports Minetra.Procesos.CAP_ALLETIX
Imports Minetra.Recursos
Imports Minetra.Procesos.Catalogos
Imports Minetra.Procesos

Namespace CAPTURAS
Public Class CTRL_CALENDARIO
    Inherits System.Windows.Forms.UserControl

    Event InsidenciaSelected(ByVal sender As Object, ByVal e As System.EventArgs)
    Event InsidenciaRemoved(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Const _rows As Integer = 6
    Private Const _cols As Integer = 7
    Private dtAUSENTISMOS As DataTable 'Tabla de datos proveniente del evento del formulario  
    Private dtMOVIMIENTOS As DataTable 'Tabla de datos proveniente del evento del formulario  
    Private dtCATALOGO_AUSE As DataTable 'Tabla de datos provenientes del Catalogo de Dias del Calendario
    Private mDIAS(6, 7) As CTRL_DIA_2 'Objeto del control DIA
    Dim _fecha As Date
    Dim _CLAVE_AUSENTISMO As String 'Cuando se selecciona un dia en el calendario se genera informacion que se utiliza en el formulario.

    Public Property Ausentismos() As DataTable
        Get
            Return dtAUSENTISMOS
        End Get
        Set(ByVal Value As DataTable)
            dtAUSENTISMOS = Value
        End Set
    End Property
    Public Property Movimientos() As DataTable
        Get
            Return dtMOVIMIENTOS
        End Get
        Set(ByVal Value As DataTable)
            If Not IsNothing(dtMOVIMIENTOS) Then
                Me.dtMOVIMIENTOS.Dispose()
                Me.dtMOVIMIENTOS = Nothing
            End If
            'LA IDEA DE ESTO ES ACEPTAR LA TABLA DE MOVIMIENTOS PROVENIENTES DE RH Y FILTRAR SOLAMENTE LOS MOVIMIENTOS VALIDOS PARA EL CALENDARIO
            Me.dtMOVIMIENTOS = Value.Clone
            Dim mRow As DataRow
            For Each mRow In Value.Select("tipo_movimiento='A' Or tipo_movimiento='R' Or tipo_movimiento='B'")
                dtMOVIMIENTOS.ImportRow(mRow)
            Next
        End Set
    End Property

    Public Property Fecha() As Date
        Get
            Return _fecha
        End Get
        Set(ByVal Value As Date)
            _fecha = Value
        End Set
    End Property
    Public Property Incidencia() As String
        Get
            Return _CLAVE_AUSENTISMO
        End Get
        Set(ByVal Value As String)
            _CLAVE_AUSENTISMO = Value
        End Set
    End Property

    Private Sub CTRL_CALENDARIO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _fecha = Date.Now
        SetCatalogosGenerales()
        'Establecimos el titulo del calendario
        lblTitulo.Text = String.Format("{0:MMMM}", _fecha) & " "
        lblTitulo.Text += _fecha.Year.ToString

        InitDias()
        Call SetDias()
    End Sub
    Private Sub CTRL_CALENDARIO_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub
    Private Sub CTRL_CALENDARIO_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
    End Sub

    Private Sub picMesAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMesAnterior.Click
        _fecha = _fecha.AddMonths(-1)
        'Establecimos el titulo del calendario
        lblTitulo.Text = String.Format("{0:MMMM}", _fecha) & " "
        lblTitulo.Text += _fecha.Year.ToString
        Me.SetDias()
        SetInsidencias()
        SetMovimientos()
    End Sub
    Private Sub picMesSiguiente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMesSiguiente.Click
        _fecha = _fecha.AddMonths(1)
        'Establecimos el titulo del calendario
        lblTitulo.Text = String.Format("{0:MMMM}", _fecha) & " "
        lblTitulo.Text += _fecha.Year.ToString
        Me.SetDias()
        SetInsidencias()
        SetMovimientos()
    End Sub

    Private Sub picAnioSiguiente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picAnioSiguiente.Click
        _fecha = _fecha.AddYears(1)
        'Establecimos el titulo del calendario
        lblTitulo.Text = String.Format("{0:MMMM}", _fecha) & " "
        lblTitulo.Text += _fecha.Year.ToString
        Me.SetDias()
        SetInsidencias()
        SetMovimientos()
    End Sub

    Private Sub picAnioAnterior_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picAnioAnterior.Click
        _fecha = _fecha.AddYears(-1)
        'Establecimos el titulo del calendario
        lblTitulo.Text = String.Format("{0:MMMM}", _fecha) & " "
        lblTitulo.Text += _fecha.Year.ToString
        Me.SetDias()
        SetInsidencias()
        SetMovimientos()
    End Sub

    Public Sub Clear()
        Dim i As Integer
        For i = 0 To 41
            Dim mDIA As CTRL_DIA_2
            mDIA = Me.pnlDias.Controls.Item(i)
            mDIA.Insidencia = ""
        Next
    End Sub
    Public Sub Reset()
        'Establecemos la Fecha Actual en el Calendario
        _fecha = Date.Now
        'Establecimos el titulo del calendario
        lblTitulo.Text = String.Format("{0:MMMM}", _fecha) & " "
        lblTitulo.Text += _fecha.Year.ToString
        Me.SetDias()
    End Sub

    Private Sub SetCatalogosGenerales()
        dtCATALOGO_AUSE = CLS_CATALOGOS.GetCatalogoTipoAusentismos()
    End Sub

    Private Sub InitDias()
        Dim mIndice As Integer
        Try
            mIndice = 0
            Dim mColumna As Integer = 0
            Dim mFila As Integer = 0
            Dim mLocation As Point
            Dim cont As Integer = 0
            Dim i As Integer
            For cont = 0 To 5
                For i = 0 To 6
                    mLocation = New Point(mColumna, mFila)
                    'Crea Objetos
                    mDIAS(cont, i) = New CTRL_DIA_2
                    mDIAS(cont, i).Fecha = Nothing
                    mDIAS(cont, i).Enabled = False
                    mDIAS(cont, i).Location = mLocation
                    mDIAS(cont, i).TabIndex = mIndice
                    AddHandler mDIAS(cont, i).KeyPress, AddressOf Dia_KeyPressEvent
                    AddHandler mDIAS(cont, i).MouseDobleClick, AddressOf Dia_MouseDoubleClickEvent
                    pnlDias.Controls.Add(mDIAS(cont, i))
                    mIndice += 1
                    mColumna += 96
                Next
                mColumna = 0
                mFila += 56
            Next
        Catch ex As Exception
            MessageBox.Show("SetDiasCalendario : " & ex.Message)
        End Try

    End Sub

    Private Sub SetDias()
        Try
            'Reestablecee valores
            Dim i As Integer
            For i = 0 To 41
                Dim mDIA As CTRL_DIA_2
                mDIA = Me.pnlDias.Controls.Item(i)
                mDIA.BackColor = Color.White
                mDIA.Fecha = Nothing
                mDIA.Insidencia = ""
                mDIA.Enabled = False
            Next
            'Consulta el dia con el que se inicia el mes y los dias que comprende
            Dim Inicio As String = "1/" & _fecha.Month.ToString & "/" & _fecha.Year.ToString
            Dim ipDate As Date = New Date(_fecha.Year, _fecha.Month, 1)
            Dim iDiasDeMes As Integer = DateTime.DaysInMonth(ipDate.Year, ipDate.Month)
            Dim mDiaInicial As Integer = ipDate.DayOfWeek
            mDiaInicial = IIf(mDiaInicial = 7, 0, mDiaInicial)
            For i = mDiaInicial To (iDiasDeMes + mDiaInicial) - 1
                Dim mDIA As CTRL_DIA_2
                mDIA = Me.pnlDias.Controls.Item(i)
                mDIA.Fecha = ipDate
                mDIA.Enabled = True
                ipDate = ipDate.AddDays(1)
            Next
        Catch ex As Exception
            MessageBox.Show("SetDias : " & ex.Message)
        End Try
    End Sub
    Public Sub SetInsidencias()
        Try
            If Not (dtAUSENTISMOS Is Nothing) Then 'Filtramos que solo los que deben ser tomados
                Dim InicioInsi As Date = New Date(_fecha.Year, _fecha.Month, 1)
                Dim FinInsi As Date = New Date(_fecha.Year, _fecha.Month, DateTime.DaysInMonth(_fecha.Year, _fecha.Month))
                Dim dr As DataRow
                Dim i As Integer
                Dim dRows As DataRow() = dtAUSENTISMOS.Select("fecha_ausentismo>='" + Format(InicioInsi, "dd/MM/yyyy") + "' AND fecha_ausentismo<='" + Format(FinInsi, "dd/MM/yyyy") + "'")
                For Each dr In dRows
                    For i = 0 To 41
                        Dim mdia As CTRL_DIA_2
                        mdia = Me.pnlDias.Controls.Item(i)
                        If mdia.Fecha.Date = dr.Item("fecha_ausentismo") Then
                            mdia.IdInsidencia = dr.Item("ID")
                            mdia.Insidencia = dr.Item("tipo_ausentismo")
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("SetInsidencias : " & ex.Message)
        End Try
    End Sub
    Public Sub SetMovimientos()
        Try
            If Not dtMOVIMIENTOS Is Nothing Then
                Dim Enabled, laborar As Boolean
                Dim mFechaMovimiento As Date
                Dim mIndiceDia As Integer
                Dim mDIA As CTRL_DIA_2
                Dim drTemp As DataRow
                Dim drMovs() As DataRow
                Dim mTipoMovimiento As String
                Dim mINICIO As Date = New Date(_fecha.Year, _fecha.Month, 1)
                Dim mFIN As Date = New Date(_fecha.Year, _fecha.Month, Date.DaysInMonth(_fecha.Year, _fecha.Month))
                Dim iDiasDeMes As Integer = DateTime.DaysInMonth(mINICIO.Year, mINICIO.Month)
                Dim mDiaInicial As Integer = mINICIO.DayOfWeek
                mDiaInicial = IIf(mDiaInicial = 7, 0, mDiaInicial)
                drMovs = dtMOVIMIENTOS.Select("fecha_movimiento<'" + Format(mINICIO, "dd/MM/yyyy") + "'", "fecha_movimiento DESC, tipo_movimiento DESC")
                If drMovs.Length > 0 Then
                    mTipoMovimiento = drMovs(0).Item("tipo_movimiento")
                    Enabled = IIf(mTipoMovimiento.Trim = "B", False, True)
                    laborar = Enabled
                Else
                    Enabled = False
                    laborar = Enabled
                End If

                drMovs = dtMOVIMIENTOS.Select("fecha_movimiento>='" + Format(mINICIO, "dd/MM/yyyy") + "' AND fecha_movimiento<='" + Format(mFIN, "dd/MM/yyyy") + "'", "fecha_movimiento")

                For mIndiceDia = mDiaInicial To (iDiasDeMes + mDiaInicial) - 1
                    mDIA = Me.pnlDias.Controls.Item(mIndiceDia)
                    For Each drTemp In drMovs
                        mFechaMovimiento = drTemp.Item("fecha_movimiento")
                        If mDIA.Fecha.Date = mFechaMovimiento.Date Then 'Es la misma fecha
                            mTipoMovimiento = drTemp.Item("tipo_movimiento")
                            Select Case mTipoMovimiento.ToUpper.Trim
                                Case "A" 'Alta
                                    Enabled = True
                                    laborar = Enabled
                                    mDIA.Enabled = Enabled
                                    mDIA.BackColor = Color.White
                                Case "B" 'Baja
                                    Enabled = False
                                    mDIA.Enabled = Enabled
                                    mDIA.BackColor = Color.White
                                Case "R" 'Reingreso Despues de la baja, los anteriores siguen enabled=false
                                    Enabled = True
                                    laborar = True
                                    mDIA.Enabled = Enabled
                                    mDIA.BackColor = Color.White
                            End Select
                        End If
                    Next
                    'Actualiza Valor
                    mDIA.Enabled = laborar
                    mDIA.BackColor = IIf(laborar = True, mDIA.BackColor, Color.LightGray)
                    laborar = Enabled
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("SetMovimientos : " & ex.Message)
        End Try
    End Sub
    Public Sub FocusDia(ByVal Fecha As Date)
        Dim i As Integer
        Dim mDIA As CTRL_DIA_2
        For i = 0 To 41
            mDIA = Me.pnlDias.Controls.Item(i)
            If mDIA.Fecha.Date = Fecha.Date Then Exit For
        Next
        mDIA.Focus()
    End Sub

    Private Sub Dia_KeyPressEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim mDia As CTRL_DIA_2
        Dim dr As DataRow
        Dim dRows As DataRow()
        Try
            mDia = CType(sender, CTRL_DIA_2)
            If Char.IsLetter(e.KeyChar) Then
                If (UCase(e.KeyChar) <> "I" AndAlso mDia.Insidencia.Trim <> "I") Then
                    dRows = dtCATALOGO_AUSE.Select("CLAVE_AUSENTISMO='" & UCase(e.KeyChar) & "'")
                    If dRows.Length > 0 Then
                        _fecha = mDia.Fecha
                        mDia.Insidencia = UCase(e.KeyChar)
                        RaiseEvent InsidenciaSelected(sender, New System.EventArgs)
                        SendKeys.Send("{TAB}")
                    End If
                Else
                    MessageBox.Show("No es posible Insertar/Modificar INCAPACIDAD desde esta opción.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            ElseIf Char.IsSeparator(e.KeyChar) Then
                If (mDia.Insidencia.Trim <> "I") Then
                    _fecha = mDia.Fecha
                    mDia.Insidencia = ""
                    RaiseEvent InsidenciaRemoved(sender, New System.EventArgs)
                Else
                    MessageBox.Show("No es posible eliminar INCAPACIDAD desde esta opción.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("DiaKey_PressEvent : " & ex.Message)
        End Try
    End Sub

    Private Sub Dia_MouseDoubleClickEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        lContinua = False
        Call ayudaAusentismos(sender)
        lContinua = True
    End Sub
    Dim lContinua As Boolean = True
    Private Sub ayudaAusentismos(ByVal sender As Object)
        Dim mDia As CTRL_DIA_2
        Dim dr As DataRow
        Try
            dr = ayudaF4x_(dtCATALOGO_AUSE, "", "Catálogo de Ausentismos", "CLAVE_AUSENTISMO", "Clave", "descripcion", "Descripcion", "", "", "", "")
            If Not dr Is Nothing Then
                mDia = CType(sender, CTRL_DIA_2)
                _fecha = mDia.Fecha
                mDia.Insidencia = dr("CLAVE_AUSENTISMO")
                RaiseEvent InsidenciaSelected(sender, New System.EventArgs)
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaAusentismos : " & ex.Message)
        End Try
    End Sub

    Function fechaVacaciones(ByVal fecha As Date)
        Me._fecha = fecha

        'Establecimos el titulo del calendario
        lblTitulo.Text = String.Format("{0:MMMM}", fecha) & " "
        lblTitulo.Text += fecha.Year.ToString

        Me.SetDias()
        SetInsidencias()
        SetMovimientos()
    End Function
End Class
End Namespace
