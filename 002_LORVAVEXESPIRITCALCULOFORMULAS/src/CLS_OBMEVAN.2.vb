' Two payroll formula steps fill concept entries of the shared mCONCEPTOS collection in place. The
' first turns captured pending days into a payment that is all taxable and adds it into running
' totals. The second marks a captured amount as all exempt. Both show any exception in a message
' box and return Nothing.
Option Strict Off
Option Explicit On
Imports ESPIRIT.FW
Imports MINETRA.FW
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_OBMEVAN
  Implements I_FORMULARIO

  Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As FW.CLS_PERIODO, _
                           ByVal mCONCEPTOS As FW.CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As FW.CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements FW.I_FORMULARIO.p_05_DiasPendientes
    Try
      With mCONCEPTOS
        ' Reset first, so an uncaptured or zero capture adds nothing to DIASPA below.
        .Item("DPEND").Total = 0
        If .Item("DPEND").Capturado Then
          If Not .Item("DPEND").Cap1 = 0 Then
            .Item("DPEND").Total = .Item("DPEND").Cap1
            .Item("05").Cap1 = .Item("DPEND").Total
            ' Example: 3 captured days at a daily wage of 250 give a 05 total of 750.
            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
          End If
        End If

        .Item("DIASPA").Total += .Item("DPEND").Total
        ' Added even when no days were captured, so any 05 total already present still flows into
        ' PGR1.
        .Item("PGR1").Total += .Item("05").Total
        .Item("05").Exento = 0
        .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
    End Try
    Return Nothing
  End Function
  Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As FW.CLS_PERIODO, _
                                         ByVal mCONCEPTOS As FW.CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As FW.CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements FW.I_FORMULARIO.p_06_RembolsoInfonavit
    Try
      With mCONCEPTOS
        ' Without a capture, the 06 total already in the collection is kept and counted as exempt.
        If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
        .Item("06").Exento = .Item("06").Total

        .Item("06").Gravado = 0
      End With
    Catch ex As Exception
      MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
    End Try
    Return Nothing
  End Function
End Class
