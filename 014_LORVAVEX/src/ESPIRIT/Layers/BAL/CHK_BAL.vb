' Fetches the concept catalogue through the data layer and turns it into CLS_ConceptoInfo objects;
' it also prepares the client background image and passes table and field updates on to the data
' layer. CLS_CHKEspiritBAL writes an embedded JPEG to the working directory and then hands that
' path to the client configuration. It sends table updates straight to CLS_CHKEspiritDAL.
' CLS_ConceptoBusinessObject creates a new CLS_ConceptoDataObject on every call, so calls share no
' connection or result, and GetConceptosCollection maps each row to a concept whose captured
' amounts start at zero.
Imports LORVAVEX.ESPIRIT.Layers.Interfases
Imports LORVAVEX.ESPIRIT.Layers.DAL
Imports LORVAVEX.ESPIRIT.DataLayer
Imports System
Imports System.IO
Imports LORVAVEX.PROCNASA.BusinessLayer
Namespace ESPIRIT.Layers.BAL
    Partial Public Class CLS_CHKEspiritBAL
        Inherits LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_AssemblyStructure

        Private Function InstallBackgroundImage() As Boolean
            Const BANKNASABG As String = "Fondo_EspiritJPG.jpg"
            Dim ImageFilePath As String
            ' Environment.CurrentDirectory is the process working directory, which need not be the
            ' executable's folder, so the image is written wherever the process was started from.
            ImageFilePath = Path.Combine(Environment.CurrentDirectory, BANKNASABG)
            Try
                ' A file that already has this name is kept as it is and never overwritten; only a
                ' missing file is recreated from the embedded resource.
                If Not File.Exists(ImageFilePath) Then
                    Dim imageBytes As Byte() = CLS_Image.ConvertImageToByteArray(My.Resources.Fondo_EspiritJPG, Drawing.Imaging.ImageFormat.Jpeg)
                    CLS_FileAccess.WriteFile(ImageFilePath, imageBytes)
                End If
                Dim config As New LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_ClientConfiguration
                config.InstallBackgroundImage(ImageFilePath)
                ' The function has no False path: it either returns True or throws.
                Return True
            Catch ex As Exception
                ' The new exception carries the path and the original message only, not the
                ' original exception as an inner exception.
                Throw New Exception(String.Format("InstallBackgroundImage : Error al intentar instalar [{0}]: {1}", ImageFilePath, ex.Message))
            End Try
        End Function

        Public Sub ActualizaTablasCamposEspirit()
            Try
                Dim DAO1 As New CLS_CHKEspiritDAL
                DAO1.ActualizaTablasCamposEspirit()
            Catch ex As Exception
                Dim mensaje As String = String.Format("CLS_CHKEspiritBAL.ActualizaTablasCamposEspirit: {0}", ex.Message)
                ' The message goes to the console before the rethrow, so it appears even if the
                ' caller swallows the exception.
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Clase que define una interfaz para la manipulación de conceptos 
    ''' </summary>
    Public Class CLS_ConceptoBusinessObject

#Region "Variables"
        Private m_ConceptoDAO As CLS_ConceptoDataObject
#End Region

#Region "Métodos"

        ''' <summary>
        ''' Obtiene todos los conceptos de la estructura de conceptos del BBDD de conceptos.
        ''' </summary>
        Public Function GetConceptosCollection() As CLS_ConceptosCollection
            Try
                ' The field is replaced on every call, so it only ever refers to the data object
                ' of the latest call.
                m_ConceptoDAO = New CLS_ConceptoDataObject
                Dim estructuraDt As DataTable = m_ConceptoDAO.GetCatalogoConceptos()
                Dim Conceptos As CLS_ConceptosCollection
                Dim CpoInfo As CLS_ConceptoInfo
                Dim row As DataRow
                ' ExecuteDatatable always returns a table object, so this branch runs even when
                ' there are no rows, and zero rows give an empty collection; a Nothing table would
                ' leave Conceptos unassigned and return Nothing.
                If Not estructuraDt Is Nothing Then
                    Conceptos = New CLS_ConceptosCollection
                    For Each row In estructuraDt.Rows
                        CpoInfo = New CLS_ConceptoInfo
                        CpoInfo.Clave = row.Item("CLAVE_CONCEPTO")
                        CpoInfo.Descripcion = row.Item("descripcion")
                        ' The query returns no captured amounts, so the four capture slots and
                        ' Total start at zero for the caller to fill.
                        CpoInfo.Cap1 = 0
                        CpoInfo.Cap2 = 0
                        CpoInfo.Cap3 = 0
                        CpoInfo.Cap4 = 0
                        CpoInfo.Total = 0
                        CpoInfo.TipoConcepto = row.Item("concepto_pdc")
                        CpoInfo.Orden = row.Item("ordeninsert")
                        ' totaliza, impresion, maneja_saldo and resta_saldo arrive as 0 or 1 from
                        ' the query's CASE expressions and convert implicitly to Boolean, with 1
                        ' giving True.
                        CpoInfo.Totaliza = row.Item("totaliza")
                        CpoInfo.Impresion = row.Item("impresion")
                        ' IIf evaluates both branches before it chooses one; the DBNull check
                        ' gives reglamento 0 when the CONVERT in the query yields NULL.
                        CpoInfo.Reglamento = IIf(Not IsDBNull(row.Item("reglamento")), row.Item("reglamento"), 0)
                        CpoInfo.IsManejaSaldo = IIf(Not IsDBNull(row.Item("maneja_saldo")), row.Item("maneja_saldo"), False)
                        CpoInfo.IsRestaSaldo = IIf(Not IsDBNull(row.Item("resta_saldo")), row.Item("resta_saldo"), True)
                        Conceptos.Add(CpoInfo)
                    Next
                End If
                Return Conceptos
            Catch ex As Exception
                ' Throw without an argument rethrows the same exception and keeps its stack trace.
                Throw
            End Try
        End Function

        Public Function GetCatalogoConceptos() As DataTable
            Try
                m_ConceptoDAO = New CLS_ConceptoDataObject
                Dim estructuraDt As DataTable = m_ConceptoDAO.GetCatalogoConceptos()
                Return estructuraDt
            Catch ex As Exception
                Throw
            End Try
        End Function

#End Region

    End Class
End Namespace
