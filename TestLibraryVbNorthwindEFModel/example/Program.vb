' Uses the model library as a caller would: makes customers, writes them as data contracts, and
' shows that a customer without an ID is refused.
Module Program

    Sub Main()
        Dim alfreds As Customers = Customers.CreateCustomers("ALFKI", "Alfreds Futterkiste")
        alfreds.City = "Berlin"
        alfreds.Fax = "030-0076545"
        Dim anaTrujillo As Customers = Customers.CreateCustomers("ANATR", "Ana Trujillo Emparedados y helados")
        anaTrujillo.ContactName = "Ana Trujillo"
        anaTrujillo.Fax = "(5) 555-3745"

        ' Fax carries no DataMember attribute, so it is not written.
        Dim serializer As New DataContractSerializer(GetType(Customers))
        For Each customer As Customers In {alfreds, anaTrujillo}
            Using stream As New MemoryStream()
                serializer.WriteObject(stream, customer)
                Console.WriteLine(Text.Encoding.UTF8.GetString(stream.ToArray()))
            End Using
        Next

        Try
            Customers.CreateCustomers(Nothing, "No ID")
        Catch ex As Exception
            Console.WriteLine("A customer without CustomerID is refused: " & ex.Message)
        End Try
    End Sub
End Module
