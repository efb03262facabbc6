Imports System.Linq
Imports System.Xml.Linq

' Simple helper class consolidating the code used to ectract the
' CSDL content from an EDMX file
'
Public Class CsdlExtraction
    ''' <summary>
    ''' Follows Edmx, Runtime, ConceptualModels and Schema in those exact namespaces and returns
    ''' the first Schema, or Nothing if any step is absent. Malformed XML throws from Parse.
    ''' </summary>
    Public Shared Function ExtractContent(input As String) As XElement
        Dim doc As XDocument = XDocument.Parse(input)

        If doc Is Nothing Then
            Return Nothing
        End If

        Return doc.Elements(XName.Get("Edmx", "http://schemas.microsoft.com/ado/2007/06/edmx")).Elements(XName.Get("Runtime", "http://schemas.microsoft.com/ado/2007/06/edmx")).Elements(XName.Get("ConceptualModels", "http://schemas.microsoft.com/ado/2007/06/edmx")).Elements(XName.Get("Schema", "http://schemas.microsoft.com/ado/2006/04/edm")).FirstOrDefault()
    End Function
End Class
