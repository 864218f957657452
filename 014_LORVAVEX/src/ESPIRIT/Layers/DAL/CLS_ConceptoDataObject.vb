' Reads the concept catalogue from dbo.dbENC49 through the inherited ExecuteDatatable and renames
' the columns to the names GetConceptosCollection reads.
Imports LORVAVEX.PROCNASA.DataLayer

Namespace ESPIRIT.Layers.DAL
    ''' <summary>
    ''' Clase que define una interfaz para la manipulación de conceptos
    ''' </summary>
    Public Class CLS_ConceptoDataObject
        Inherits CLS_BaseDataLayer

        Public Sub New()
            MyBase.New()
        End Sub

        Public Function GetCatalogoConceptos() As DataTable
            ' Only rows whose cve95 is V in either letter case and whose num_doc is positive are
            ' returned, ordered by cve93. Each flag column becomes 1 when its text is SI in any
            ' case and 0 otherwise, so NULL also gives 0: cve98 = 'si' gives impresion 1, while
            ' 'No' gives 0.
            Dim sqlstr As String = "select CONVERT(nvarchar(10), cve93) as CLAVE_CONCEPTO, " +
                                   "txt79 as descripcion," +
                                   "txt80 as texto_cap1," +
                                   "txt81 as texto_cap2," +
                                   "txt82 as texto_cap3," +
                                   "cve94 as concepto_pdc," +
                                   "num340 as ordeninsert," +
                                   "CONVERT(numeric(18,0), cve99) as reglamento," +
                                   "(CASE WHEN UPPER(cve98)='SI' THEN 1 ELSE 0 END) as impresion," +
                                   "(CASE WHEN UPPER(cve350)='SI' THEN 1 ELSE 0 END) as totaliza," +
                                   "(CASE WHEN UPPER(cve344)='SI' THEN 1 ELSE 0 END) as maneja_saldo," +
                                   "(CASE WHEN UPPER(cve345)='SI' THEN 1 ELSE 0 END) as resta_saldo " +
                                   "from   dbo.dbENC49 C where  " +
                                   "(UPPER(cve95)='V') and (num_doc>0) " +
                                   "order by cve93"
            Dim R_Table As DataTable = Me.ExecuteDatatable(sqlstr)
            Return R_Table
        End Function
    End Class
End Namespace
