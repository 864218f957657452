' Reads and writes the concept lines of one termination requisition in the table named by
' BookName, on the system connection string. The constructor refuses to build an object without
' that connection string or without the table, so every method can assume both. Both writes pass
' through Ejecuta, which binds all ten fields of a line as parameters, opens its own connection
' and returns the affected row count. GetEntityObjects copies each row of one requisition onto a
' new line object, keeping the object's defaults wherever a column is null.
Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Data
    ''' <summary>
    ''' The concept lines of a termination requisition (CLS_RequisicionResFiniquitoInfo);
    ''' CLS_RequisicionFiniquitoDAL loads them by header ID and inserts/updates them after its header.
    ''' Columns as CLS_RequisicionResFiniquitoInfo.DataBaseFieldName names them. dbREQRESFINIQUITO is to the header
    ''' dbREQFINIQUITOS what dbRESFINIQUITO is to dbFINIQUITOS (010 CS200010).
    ''' </summary>
    Public Class CLS_RequisicionResFiniquitoDAL
        ''' <summary>
        ''' Joined into every SQL statement and used for the existence check, so changing it points
        ''' the whole class at another table.
        ''' </summary>
        Public Const BookName As String = "dbREQRESFINIQUITO"

        Private m_ConnectionString As String

        ''' <summary>Same connection and table check as CLS_RequisicionFiniquitoDAL.</summary>
        Public Sub New()
            ' Checked before the table lookup, so a missing connection string fails with its own
            ' message instead of a connection error; the table check then runs on every new
            ' instance.
            If String.IsNullOrEmpty(PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST) Then
                Throw New Exception("No recibí la información de la base de datos")
            End If
            m_ConnectionString = PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST
            If Not SqlHelper.TableExists(BookName, m_ConnectionString) Then
                Throw New Exception("No existe la tabla " & BookName & ", favor de contactar a su proveedor.")
            End If
        End Sub

        Private Function Ejecuta(ByVal SQL As String, ByVal Linea As CLS_RequisicionResFiniquitoInfo) As Integer
            Using Conn As New SqlConnection(m_ConnectionString)
                Using Cmd As New SqlCommand(SQL, Conn)
                    With Cmd.Parameters
                        .AddWithValue("@ID", Linea.ID)
                        .AddWithValue("@ID_FINIQUITO", Linea.ID_FINIQUITO)
                        ' A null concept key is stored as an empty string; the other fields go to
                        ' the database as they are.
                        .AddWithValue("@CLAVE_CONCEPTO", If(Linea.CLAVE_CONCEPTO, ""))
                        .AddWithValue("@CAP1", Linea.CAP1)
                        .AddWithValue("@CAP2", Linea.CAP2)
                        .AddWithValue("@CAP3", Linea.CAP3)
                        .AddWithValue("@TOTAL", Linea.TOTAL)
                        .AddWithValue("@EXENTO", Linea.EXENTO)
                        .AddWithValue("@CAPTURADO", Linea.CAPTURADO)
                        .AddWithValue("@ID_PRESTAMO", Linea.ID_PRESTAMO)
                    End With
                    Conn.Open()
                    ' 1 for a stored line, and 0 from Update when no row has that ID.
                    Return Cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

        ''' <summary>The lines of one requisition, in ID order.</summary>
        Public Function GetEntityObjects(ByVal IdFiniquito As Integer) As List(Of CLS_RequisicionResFiniquitoInfo)
            Dim lista As New List(Of CLS_RequisicionResFiniquitoInfo)
            Dim dt As New DataTable
            Using Conn As New SqlConnection(m_ConnectionString)
                Using Cmd As New SqlCommand("SELECT * FROM " & BookName & " WHERE ID_FINIQUITO = @ID_FINIQUITO ORDER BY ID", Conn)
                    Cmd.Parameters.AddWithValue("@ID_FINIQUITO", IdFiniquito)
                    Using Adapter As New SqlDataAdapter(Cmd)
                        Adapter.Fill(dt)
                    End Using
                End Using
            End Using
            ' Rows are read after the connection has closed, from the copy Fill made in dt; with
            ' no matching rows the loop is skipped and an empty list is returned.
            For Each Row As DataRow In dt.Rows
                Dim linea As New CLS_RequisicionResFiniquitoInfo()
                With linea
                    ' Values are converted from Object at run time, so a column whose type does
                    ' not fit its property throws here.
                    If Not IsDBNull(Row("ID")) Then .ID = Row("ID")
                    If Not IsDBNull(Row("ID_FINIQUITO")) Then .ID_FINIQUITO = Row("ID_FINIQUITO")
                    If Not IsDBNull(Row("CLAVE_CONCEPTO")) Then .CLAVE_CONCEPTO = Row("CLAVE_CONCEPTO")
                    If Not IsDBNull(Row("CAP1")) Then .CAP1 = Row("CAP1")
                    If Not IsDBNull(Row("CAP2")) Then .CAP2 = Row("CAP2")
                    If Not IsDBNull(Row("CAP3")) Then .CAP3 = Row("CAP3")
                    If Not IsDBNull(Row("TOTAL")) Then .TOTAL = Row("TOTAL")
                    If Not IsDBNull(Row("EXENTO")) Then .EXENTO = Row("EXENTO")
                    If Not IsDBNull(Row("CAPTURADO")) Then .CAPTURADO = Row("CAPTURADO")
                    If Not IsDBNull(Row("ID_PRESTAMO")) Then .ID_PRESTAMO = Row("ID_PRESTAMO")
                End With
                lista.Add(linea)
            Next
            Return lista
        End Function

        Public Function Insert(ByVal Linea As CLS_RequisicionResFiniquitoInfo) As Integer
            Return Ejecuta("INSERT INTO " & BookName & " (ID_FINIQUITO, CLAVE_CONCEPTO, CAP1, CAP2, CAP3, TOTAL, EXENTO, CAPTURADO, ID_PRESTAMO) " &
                           "VALUES (@ID_FINIQUITO, @CLAVE_CONCEPTO, @CAP1, @CAP2, @CAP3, @TOTAL, @EXENTO, @CAPTURADO, @ID_PRESTAMO)", Linea)
        End Function

        Public Function Update(ByVal Linea As CLS_RequisicionResFiniquitoInfo) As Integer
            ' Rewrites every column including ID_FINIQUITO, so the same call can move a line to
            ' another requisition.
            Return Ejecuta("UPDATE " & BookName & " SET ID_FINIQUITO = @ID_FINIQUITO, CLAVE_CONCEPTO = @CLAVE_CONCEPTO, CAP1 = @CAP1, CAP2 = @CAP2, CAP3 = @CAP3, " &
                           "TOTAL = @TOTAL, EXENTO = @EXENTO, CAPTURADO = @CAPTURADO, ID_PRESTAMO = @ID_PRESTAMO WHERE ID = @ID", Linea)
        End Function

    End Class
End Namespace
