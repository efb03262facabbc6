' The model library that a custom tool wrote, used as a caller uses it.
Public Class ModelTests

    <Fact>
    Public Sub CustomerIsWrittenWithoutFaxAndNeedsAnId()
        Dim customer As Customers = Customers.CreateCustomers("ALFKI", "Alfreds Futterkiste")
        customer.Fax = "030-0076545"
        Dim written As String
        Using stream As New MemoryStream()
            Call New DataContractSerializer(GetType(Customers)).WriteObject(stream, customer)
            written = Text.Encoding.UTF8.GetString(stream.ToArray())
        End Using

        Assert.Contains("<CustomerID>ALFKI</CustomerID>", written)
        Assert.Contains("<CompanyName>Alfreds Futterkiste</CompanyName>", written)
        Assert.DoesNotContain("Fax", written)
        Assert.ThrowsAny(Of Exception)(Sub() customer.CustomerID = Nothing)
    End Sub
End Class
