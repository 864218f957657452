' Holds the state of a Windows Forms partial class: one CLS_CAPACITACION object, ten DataTable
' fields and three strings, all shared by every part of the class.
Imports Microsoft.Win32
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports LORVAVEX.ESPIRIT.COMMON
Imports Microsoft.VisualBasic.ApplicationServices
Imports LORVAVEX.ESPIRIT.DATOS

Namespace ESPIRIT.CAPACITACION
Partial Public Class NC130010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dim at class level declares a Private field, the same access as the Private fields below.
    ''' </summary>
    Dim mCAPACITACION As CLS_CAPACITACION
    ''' <summary>
    ''' Each DataTable stays Nothing until assigned, so reading it earlier throws
    ''' NullReferenceException.
    ''' </summary>
    Dim dtCURSOS As System.Data.DataTable
    Dim dtPROGRAMACION As System.Data.DataTable
    Dim dtINSTRUCTORES_CURSOS As System.Data.DataTable
    Dim dtCURSOS_DEPTOS As System.Data.DataTable
    Dim dtCURSOS_PUESTOS As System.Data.DataTable
    Dim dtPROGRAMACION_TRABAJADORES As System.Data.DataTable
    Dim dtPROGRAMACION_TRABAJADORES_VIGENTES As System.Data.DataTable
    Dim dtPROGRAMACION_RECURSOS As System.Data.DataTable
    Dim dtPROGRAMACION_SESIONES As System.Data.DataTable
    Dim dtEMPRESA As System.Data.DataTable
    Dim cveempresa As String

    Private _descripcionBITA As String
    Private _operacion As String

#Region " Código generado por el Diseñador de Windows Forms "

#End Region

End Class
End Namespace
