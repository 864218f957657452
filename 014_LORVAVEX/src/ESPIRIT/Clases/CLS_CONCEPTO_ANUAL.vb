' Loads a worker's yearly accumulated amounts for each payroll concept into the full concept
' catalog. CLS_CONCEPTO_ANUAL keeps the annual accumulated, aguinaldo and finiquito amounts in
' three value slots inherited from CLS_CONCEPTO, and GetConceptosAnualesByTrabajador fills them
' from one stored procedure.
Imports System.Data.SqlClient
Imports System.Configuration
Imports LORVAVEX.ESPIRIT
Namespace ESPIRIT.Clases
Public Class CLS_CONCEPTO_ANUAL
    Inherits CLS_CONCEPTO

    ''' <summary>
    ''' These three properties store their values in the inherited fields _cap1, _cap2 and _cap3
    ''' rather than in fields of their own.
    ''' </summary>
    Public Property AcumuladoAnual() As Double
        Get
            Return _cap1
        End Get
        Set(ByVal Value As Double)
            _cap1 = Value
        End Set
    End Property
    Public Property Aguinaldo() As Double
        Get
            Return _cap2
        End Get
        Set(ByVal Value As Double)
            _cap2 = Value
        End Set
    End Property
    Public Property Finiquito() As Double
        Get
            Return _cap3
        End Get
        Set(ByVal Value As Double)
            _cap3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Takes the catalog from CLS_CONCEPTO.GetCatalogoConceptos, tags it with the worker key, then
    ''' for each result row finds the concept through the collection's string indexer, which
    ''' compares keys trimmed and upper-cased, and writes the three amounts, reading NULL as 0.
    ''' Concepts without a row keep whatever values the catalog gave them.
    ''' </summary>
    Public Shared Function GetConceptosAnualesByTrabajador(ByVal ClaveTrabajador As String) As CLS_COLLECTION_CONCEPTOS

        Dim mCxn As SqlClient.SqlConnection
        Dim mCmd As SqlClient.SqlCommand
        Dim mDa As SqlClient.SqlDataAdapter
        Dim mDr As DataRow
        Dim mDt As New DataTable

        Try

            mCxn = New SqlClient.SqlConnection(ConfigurationSettings.AppSettings("ConnectionEspirit"))
            mCxn.Open()
            mCmd = New SqlClient.SqlCommand
            mCmd.Connection = mCxn
            mCmd.CommandTimeout = 30000
            mCmd.CommandType = CommandType.StoredProcedure
            mCmd.CommandText = "sp_CAL_GetAcumuladosAnualesByTrabajador_"
            mCmd.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)

            mDa = New SqlClient.SqlDataAdapter(mCmd)
            mDa.Fill(mDt)

            Dim mConcepto As String
            Dim mConceptoAnual As CLS_CONCEPTO_ANUAL
            Dim mCollection As CLS_COLLECTION_CONCEPTOS = CLS_CONCEPTO.GetCatalogoConceptos

            mCollection.ClaveTrabajador = ClaveTrabajador

            'Cuidado aqui
            If Not mDt Is Nothing Then
                For Each mDr In mDt.Rows

                    'Load Acumulados Anuales

                    mConcepto = Trim(mDr.Item("CLAVE_CONCEPTO"))
                    ' The string indexer returns Nothing when no key matches, which makes the next
                    ' line throw; an entry that is not a CLS_CONCEPTO_ANUAL at run time makes this
                    ' assignment throw.
                    mConceptoAnual = mCollection.Item(mConcepto)
                    mConceptoAnual.AcumuladoAnual = IIf(Not IsDBNull(mDr.Item("acum_anual")), mDr.Item("acum_anual"), 0)
                    mConceptoAnual.Aguinaldo = IIf(Not IsDBNull(mDr.Item("aguinaldo")), mDr.Item("aguinaldo"), 0)
                    mConceptoAnual.Finiquito = IIf(Not IsDBNull(mDr.Item("finiquito")), mDr.Item("finiquito"), 0)

                Next
            End If

            ' Any exception, including those above, falls into the empty Catch, so the caller gets
            ' Nothing instead of a partly filled collection; the Finally block then closes and
            ' disposes the database objects.
            Return mCollection

        Catch ex As Exception
        Finally
            If Not mCxn Is Nothing Then mCxn.Close()
            If Not mCmd Is Nothing Then mCmd.Dispose()
            mDt.Dispose()
            If Not mDa Is Nothing Then mDa.Dispose()
            If Not mCxn Is Nothing Then mCxn.Dispose()
        End Try

    End Function
End Class
End Namespace
