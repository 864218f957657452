Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.BackgroundTask

Namespace BusinessLayer
''' <summary>
''' Libro "RegimenDeduPerc" (qué percepciones y deducciones SAT admite cada régimen; campos de
''' CLS_RegimenDeduPerc_INFO.FieldNames): su estructura para los instaladores, su carga desde el catálogo
''' RegimenDeduPerc de los recursos (UpDateCatConceptVisorSAt, InsertProcessDefault de CLS_CHKVeltaRixBAL) y la
''' validación de los XML importados contra él (GetValidaXML, pantalla xINC230010, usp_RPT_VALIDAXMLREGIMEN).
''' </summary>
Public Class CLS_RegimenDeduPerc_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "RegimenDeduPerc"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Reemplaza los renglones del libro con los del recurso RegimenDeduPerc. Un catálogo sin renglones deja el libro
    ''' como estaba.
    ''' </summary>
    Public Sub UpDateCatConceptVisorSAt()
        Try
            Dim Catalogo As DataTable = ModLibros.LeeCatalogo("RegimenDeduPerc.xlsx", My.Resources.RegimenDeduPerc)
            If Catalogo Is Nothing OrElse Catalogo.Rows.Count = 0 Then Return
            Dim Conexion As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim Tabla As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, Conexion)
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(String.Format("TRUNCATE TABLE {0}", Tabla), Conexion)
            For Each Renglon As DataRow In Catalogo.Rows
                If String.IsNullOrEmpty(ModLibros.Celda(Renglon, "Clave")) Then Continue For
                Dim Valores As New List(Of CLS_FieldValues)
                For i As Integer = 0 To Campos.GetUpperBound(0)
                    Valores.Add(New CLS_FieldValues(Campos(i, 0), ModLibros.Celda(Renglon, Campos(i, 0))))
                Next
                CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Valores, Nothing, Conexion)
            Next
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_RegimenDeduPerc_BAL.UpDateCatConceptVisorSAt: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Corre la validación en el hilo de CallBack: INIT, LOADDATA con la tabla de usp_RPT_VALIDAXMLREGIMEN y
    ''' FINISHED; ERROR con el mensaje si falla.
    ''' </summary>
    Public Sub GetValidaXML(ByVal CallBack As CLS_BackgroundCallBack, ByVal RFC As String, ByVal Anio As Integer)
        Try
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INIT"})
            Dim Tabla As DataTable = CType(New GarreVel.DataLayer.CLS_RegimenDeduPerc_DAL().GetValidaXML(RFC, Anio), DataTable)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = Tabla})
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED"})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgGral = "Error", .MssgError = ex.Message})
        End Try
    End Sub

    Private Shared ReadOnly Campos(,) As String = {
        {"Clave", "TEXTO", "E"},
        {"Concepto", "TEXTO", "E"},
        {"Tipo", "TEXTO", "E"},
        {"Regimen", "TEXTO", "E"},
        {"Descripcion", "TEXTO", "E"}}
End Class
End Namespace
