' Contrato de datos CompositeType del servicio AprendizService (la parte que el proxy generado
' de Reference.vb nombra). Nadie llama a
' GetDataUsingDataContract; basta el tipo para que el proxy compile.
Namespace AprendizWebService
    <System.Runtime.Serialization.DataContractAttribute(Name:="CompositeType", [Namespace]:="http://schemas.datacontract.org/2004/07/AprendizService")> _
    Partial Public Class CompositeType
    End Class
End Namespace
