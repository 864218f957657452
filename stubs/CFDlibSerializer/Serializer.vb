' Stand-in for CFDlibSerializer (outside CFDI 4.0 serializer): Serializer.V40 reads a CFDI 4.0 XML into
' Entities.Cfd40.Comprobante with XmlSerializer.
Namespace Serializer

    ''' <summary>Lectura de comprobantes CFDI 4.0.</summary>
    Public NotInheritable Class V40

        Private Shared ReadOnly m_Serializer As New XmlSerializer(GetType(Entities.Cfd40.Comprobante))

        Private Sub New()
        End Sub

        ''' <summary>Comprobante del texto XML dado.</summary>
        Public Shared Function Deserialize(ByVal Xml As String) As Entities.Cfd40.Comprobante
            Using Lector As New StringReader(Xml)
                Return CType(m_Serializer.Deserialize(Lector), Entities.Cfd40.Comprobante)
            End Using
        End Function

        ''' <summary>Comprobante del archivo XML dado (la codificación la declara el propio XML).</summary>
        Public Shared Function DeserializeFromFile(ByVal FileName As String) As Entities.Cfd40.Comprobante
            Using Flujo As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Return CType(m_Serializer.Deserialize(Flujo), Entities.Cfd40.Comprobante)
            End Using
        End Function

    End Class

End Namespace
