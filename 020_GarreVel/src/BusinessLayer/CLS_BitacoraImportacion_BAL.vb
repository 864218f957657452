Imports LORVAVEX.MINETRA
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects

Namespace BusinessLayer
''' <summary>
''' Libro "BitacoraImportacion" (bitácora de las importaciones de XML): estructura del libro para el
''' instalador y las consultas de CLS_BitacoraImportacion_DAL.
''' </summary>
Public Class CLS_BitacoraImportacion_BAL
    Public Const TemplateVersion As String = "1.0.0.1"
    Public Const BookName As String = CLS_BitacoraImportacion_DAL.BookName

    Public Function GetBookStructure(ByVal AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return ModLibros.Estructura(AssemblyName, BookName, BookName, BookName & "Det", TemplateVersion, Campos)
    End Function

    ''' <summary>Los campos que CLS_BitacoraImportacion_DAL.Save escribe, en ese orden.</summary>
    Private Shared ReadOnly Campos(,) As String = {{"Fecha", "FECHA", "E"}, {"TipoImportacion", "TEXTO", "E"}, {"OrigenDato", "TEXTO", "E"},
            {"Estatus", "TEXTO", "E"}, {"Meses", "TEXTO", "E"}, {"anio", "NUMERO", "E"}, {"IdProyecto", "NUMERO", "E"},
            {"UsuarioLogin", "TEXTO", "E"}, {"Proceso", "TEXTO", "E"}, {"Progreso", "NUMERO", "E"},
            {"TotalComprobantes", "NUMERO", "E"}, {"TotalTrabajadores", "NUMERO", "E"}, {"DiasImportacion", "NUMERO", "E"}}

    Public Function Save(Bitacora As CLS_BitacoraImportacion_INFO) As Integer
        Return New CLS_BitacoraImportacion_DAL().Save(Bitacora)
    End Function

    Public Function GetBitacoraCI() As Boolean
        Return New CLS_BitacoraImportacion_DAL().GetBitacoraCI()
    End Function

    Public Function GetBitacoraALL() As DataTable
        Return New CLS_BitacoraImportacion_DAL().GetHistoryBitacoraALL()
    End Function

    Public Function GetMonthsBitacora(Origen As String, Idproyecto As Integer) As DataTable
        Return New CLS_BitacoraImportacion_DAL().MonthsBitacora(Origen, Idproyecto)
    End Function

    ''' <summary>Da de baja las cargas iniciales terminadas (la siguiente importación vuelve a ser carga inicial).</summary>
    Public Sub ActiveCargaInit()
        Call New CLS_BitacoraImportacion_DAL().ActiveCargaInit()
    End Sub

    Public Function GetmonthsComprobante() As DataTable
        Return New CLS_BitacoraImportacion_DAL().MonthsComprobante()
    End Function
End Class
End Namespace
