Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Empleados Subsidio" para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL y CLS_CHKEspiritBAL):
''' sus campos son los de CLS_EmpleadosSubsidio_INFO.FieldNames.</summary>
Public Class CLS_EmpleadosSubsidio_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = GarreVel.DataLayer.CLS_EmpleadosSubsidio_DAL.BooKName

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Los subsidios al empleo importados del emisor RFC en el año junto a sus recibos, en un hilo aparte: INIT,
    ''' LOADDATA con la tabla, FINISHED; ERROR con el mensaje si falla.
    ''' </summary>
    Public Sub GetImportSubsidio(ByVal CallBack As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack, ByVal RFC As String, ByVal Anio As Integer)
        Try
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "INIT", .MssgGral = "Consultando subsidios", .MssgDet = "Este proceso puede demorar varios minutos ..."})
            Dim Tabla As DataTable = New GarreVel.DataLayer.CLS_EmpleadosSubsidio_DAL().GetImportSubsidio(RFC, Anio)
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = Tabla})
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .MssgGral = "Consultando subsidios", .MssgDet = "Terminado"})
        Catch ex As Exception
            CallBack.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = String.Format("GetImportSubsidio:{0}", ex.Message)})
        End Try
    End Sub

    Private Shared ReadOnly Campos(,) As String = {
        {"RFCEmisor", "TEXTO", "E"},
        {"RFCReceptor", "TEXTO", "E"},
        {"Ejercicio", "TEXTO", "E"},
        {"Periodo", "TEXTO", "E"},
        {"MontosPe", "TEXTO", "E"}}
End Class
End Namespace
