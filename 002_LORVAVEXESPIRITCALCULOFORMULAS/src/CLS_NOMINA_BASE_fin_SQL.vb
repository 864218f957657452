' Runs a payroll calculation for one worker by loading the calculation concepts configured for
' payroll type 5 and passing them, with the worker, period, concept, balance, overtime and annual
' collections, to the inherited ProcesarCalculo.
Imports System.data.SqlClient
Imports LORVAVEX.Consoft
Imports LORVAVEX.MINETRA.LOGIC
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_NOMINA_BASE_SQL

Imports LORVAVEX.Zalbeno.BusinessLayer

Partial Public Class CLS_NOMINA_BASE_fin_SQL
    Inherits CLS_NOMINA_BASE_SQL

    ''' <summary>
    ''' Proceso principal para el Calculo de Finiquito
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            Dim COL_CONCEPTOSCALCULO As New GarreVel.BusinessLayer.CLS_ConceptosCalculoBAL

            Dim COLL As New List(Of GarreVel.EntityObjects.CLS_ConceptosCalculoInfo)
            COLL = COL_CONCEPTOSCALCULO.GetConceptosCalculo(5) 'TIPO DE NÓMINA FINIQUITO


            ' The loaded concept list sets which concepts the shared routine evaluates, and the
            ' caller's collections are forwarded as received.
            Me.ProcesarCalculo(COLL, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)

        Catch ex As Exception
            ' Failures while loading or calculating are shown to the user and not rethrown, so
            ' callers cannot tell whether the calculation finished.
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoNomina : " & ex.Message)
        End Try
    End Sub

End Class
