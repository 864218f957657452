Imports LORVAVEX.MINETRA

Namespace BusinessLayer
''' <summary>
''' Libro "Condicionales para consultar" (las condiciones con que se consultan los acumulados mensuales; campos de
''' CLS_CondicionalesAcum_M_Espirit_INFO.FieldNames) para los instaladores (GetDefaultBookStruct de CLS_CHKVeltaRixBAL
''' y CLS_CHKEspiritBAL), y su carga desde el catálogo Condicionales_Mensuales_Espirit de los recursos
''' (UpdateCondicinalEspirit, InsertProcessDefault de CLS_CHKVeltaRixBAL). Espirit y Zalbeno son el mismo nombre:
''' CLS_CondicionalesAcum_M_Espirit_BAL es esta clase (Import en GarreVel.vbproj).
''' </summary>
Public Class CLS_CondicionalesAcum_M_Zalbeno_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = "Condicionales para consultar"

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, GarreVel.DataLayer.CLS_CondicionalesAcum_M_Espirit_DAL.HeaderTableName, GarreVel.DataLayer.CLS_CondicionalesAcum_M_Espirit_DAL.DetailTableName, TemplateVersion, Campos)
    End Function

    ''' <summary>
    ''' Reemplaza las condiciones del libro con las del catálogo (columna Condicional), como UpdateReglasConceptosEspirit
    ''' con las reglas: lee primero y vacía el libro (folio a 1) sólo si el catálogo trae renglones.
    ''' </summary>
    Public Sub UpdateCondicinalEspirit()
        Try
            Dim Catalogo As DataTable = ModLibros.LeeCatalogo("Condicionales_Mensuales_Espirit.xlsx", My.Resources.Condicionales_Mensuales_Espirit)
            If Catalogo Is Nothing OrElse Catalogo.Rows.Count = 0 Then Return
            Dim DAL As New GarreVel.DataLayer.CLS_CondicionalesAcum_M_Espirit_DAL()
            DAL.TrucateBook()
            For Each Renglon As DataRow In Catalogo.Rows
                Dim Condicional As String = ModLibros.Celda(Renglon, GarreVel.EntityObjects.CLS_CondicionalesAcum_M_Espirit_INFO.FieldNames.Condicional)
                If Condicional = String.Empty Then Continue For
                DAL.Insert(New GarreVel.EntityObjects.CLS_CondicionalesAcum_M_Espirit_INFO With {.Condicional = Condicional})
            Next
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CondicionalesAcum_M_Espirit_BAL.UpdateCondicinalEspirit: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Sub

    Private Shared ReadOnly Campos(,) As String = {
        {"Condicional", "TEXTO", "E"}}
End Class
End Namespace
