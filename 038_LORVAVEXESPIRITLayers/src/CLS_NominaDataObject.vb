''' <summary>
''' The current payroll (CLS_NominaBusinessObject calls it): the captures of
''' dbTRABNOMI_ACT with the worker's name, as CLS_ReporteDataObject.GetNominaActual reads them, for every period
''' still in the table.
''' </summary>
Public Class CLS_NominaDataObject
    Inherits CLS_BaseDataLayer

    Public Function GetNominaActualTable() As DataTable
        Return ExecuteDatatable("select nom.ID as ID, nom.clave_empresa, kdx.cve107 as CLAVE_TRABAJADOR, kdx.txt91 as paterno, kdx.txt92 as materno, kdx.txt93 as nombre, " &
                                "nom.CLAVE_PERIODO, nom.CLAVE_CONCEPTO, nom.cap1, nom.cap2, nom.cap3, nom.total, nom.exento, nom.saldo " &
                                "from dbTRABNOMI_ACT nom inner join dbENC77 kdx on nom.CLAVE_TRABAJADOR = kdx.cve107 and nom.clave_empresa = kdx.cve340 " &
                                "order by nom.clave_empresa, nom.CLAVE_PERIODO, kdx.cve107, nom.CLAVE_CONCEPTO", Nothing, Nothing)
    End Function

End Class
