' Stands in for the metadata types of the .NET Framework's System.Data.Entity.Design (namespace
' System.Data.Metadata.Edm), with only the members that the generators call.
Namespace Global.System.Data.Metadata.Edm

    ''' <summary>
    ''' The CSDL element that a generated type or property comes from.
    ''' </summary>
    Public Class MetadataItem
        Private ReadOnly properties As New List(Of MetadataProperty)

        Friend Sub New(element As XElement)
            For Each attribute As XAttribute In element.Attributes()
                Dim name As XName = attribute.Name
                properties.Add(New MetadataProperty(If(name.NamespaceName = "", name.LocalName, name.NamespaceName & ":" & name.LocalName), attribute.Value))
            Next
        End Sub

        Public ReadOnly Property MetadataProperties As IEnumerable(Of MetadataProperty)
            Get
                Return properties
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One XML attribute of a CSDL element.
    ''' </summary>
    Public Class MetadataProperty
        Friend Sub New(name As String, value As Object)
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Object
    End Class

    Public Enum EdmSchemaErrorSeverity
        Warning
        [Error]
    End Enum

    Public Class EdmSchemaError
        Friend Sub New(message As String, element As IXmlLineInfo, severity As EdmSchemaErrorSeverity)
            Me.Message = message
            Line = element.LineNumber
            Column = element.LinePosition
            Me.Severity = severity
        End Sub

        Public ReadOnly Property Message As String
        Public ReadOnly Property Line As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property Severity As EdmSchemaErrorSeverity
    End Class
End Namespace
