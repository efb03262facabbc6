' The custom tools run as the host runs them: through IVsSingleFileGenerator, with a site that
' serves the project's CodeDomProvider and a progress sink.
Public Class GeneratorTests

    Private Class Site
        Implements IServiceProvider

        Public Provider As CodeDomProvider

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType Is GetType(CodeDomProvider), Provider, Nothing)
        End Function
    End Class

    Private Class Sink
        Implements IVsGeneratorProgress

        Public ReadOnly Reports As New List(Of String)
        Public ReadOnly Steps As New List(Of String)

        Public Function GeneratorError(fWarning As Integer, dwLevel As UInteger, bstrError As String, dwLine As UInteger, dwColumn As UInteger) As Integer Implements IVsGeneratorProgress.GeneratorError
            Reports.Add(String.Join(" ", fWarning, dwLevel, dwLine, dwColumn, bstrError))
            Return 0
        End Function

        Public Function Progress(nComplete As UInteger, nTotal As UInteger) As Integer Implements IVsGeneratorProgress.Progress
            Steps.Add(nComplete & "/" & nTotal)
            Return 0
        End Function
    End Class

    Private Class ScriptProvider
        Inherits CodeDomProvider

        Public Overrides ReadOnly Property FileExtension As String = "js"

        Public Overrides Function CreateCompiler() As ICodeCompiler
            Return Nothing
        End Function

        Public Overrides Function CreateGenerator() As ICodeGenerator
            Return Nothing
        End Function
    End Class

    Private Shared ReadOnly Model As String =
        <edmx:Edmx xmlns:edmx="http://schemas.microsoft.com/ado/2007/06/edmx">
            <edmx:Runtime>
                <edmx:ConceptualModels>
                    <Schema Namespace="Shop" xmlns="http://schemas.microsoft.com/ado/2006/04/edm" xmlns:a="http://tempuri.org/SampleAnnotations" xmlns:g="http://alvelia.com/edmx/Annotations">
                        <EntityContainer Name="ShopEntities">
                            <EntitySet Name="Products" EntityType="Shop.Product"/>
                        </EntityContainer>
                        <EntityType Name="Product" a:ClrAttributes="System.ComponentModel.Browsable(false)">
                            <Key><PropertyRef Name="Name"/></Key>
                            <Property Name="Name" Type="String" Nullable="false"/>
                            <Property Name="Quantity" Type="Int32" a:ClrAttributes="Range(1,10);Flag(true);Label(5.0)"/>
                            <Property Name="Fax" Type="String" g:Instructions="NoDataMemberAttribute"/>
                        </EntityType>
                        <EntityType Name="Note">
                            <Property Name="Shape" Type="Geometry"/>
                        </EntityType>
                    </Schema>
                </edmx:ConceptualModels>
            </edmx:Runtime>
        </edmx:Edmx>.ToString()

    Private Shared Function Run(tool As IVsSingleFileGenerator, provider As CodeDomProvider, input As String, sink As Sink) As String
        CObj(tool).SetSite(New Site With {.Provider = provider})
        Dim output(0) As IntPtr
        Dim size As UInteger
        tool.Generate("Model.edmx", input, "", output, size, sink)
        If size = 0 Then Return Nothing
        Dim bytes(CInt(size) - 1) As Byte
        Marshal.Copy(output(0), bytes, 0, bytes.Length)
        Marshal.FreeCoTaskMem(output(0))
        Return Text.Encoding.UTF8.GetString(bytes)
    End Function

    ' The attribute block above the declaration of property Fax.
    Private Shared Function FaxAttributes(code As String) As String
        Dim before As String = code.Substring(0, code.IndexOf(" Fax"))
        Return before.Substring(before.LastIndexOf(If(code.Contains("End Property"), "End Property", "}")))
    End Function

    <Fact>
    Public Sub FailuresGiveOneErrorAndNoOutput()
        Dim noCsdl As String = Model.Replace("ado/2006/04/edm", "ado/2008/09/edm")
        For Each failure In {({noCsdl, New VBCodeProvider(), "0 4 1 1 No CSDL content in input file"}),
                             ({"<edmx:Edmx", New VBCodeProvider(), Nothing}),
                             ({Model, New ScriptProvider(), "0 4 1 1 Unsupported project language. Only C# and VB are supported."})}
            Dim sink As New Sink()
            Assert.Null(Run(New MyTestGenerator(), failure(1), failure(0), sink))
            Assert.Single(sink.Reports)
            If failure(2) IsNot Nothing Then Assert.Equal(failure(2), sink.Reports(0))
        Next
    End Sub

    <Fact>
    Public Sub DefaultExtensionFollowsProjectLanguage()
        Dim tool As New SpecificAttributeGenerator()
        Dim extension As String = Nothing
        tool.SetSite(New Site With {.Provider = New VBCodeProvider()})
        tool.DefaultExtension(extension)
        Assert.Equal(".Designer.vb", extension)
        tool.SetSite(New Site With {.Provider = New CSharpCodeProvider()})
        tool.DefaultExtension(extension)
        Assert.Equal(".Designer.cs", extension)
    End Sub

    <Theory>
    <InlineData("vb")>
    <InlineData("cs")>
    Public Sub SpecificAttributeGeneratorAddsAnnotatedAttributesAndDropsDataMember(language As String)
        Dim sink As New Sink()
        Dim provider As CodeDomProvider = If(language = "vb", New VBCodeProvider(), CType(New CSharpCodeProvider(), CodeDomProvider))
        Dim code As String = Run(New SpecificAttributeGenerator(), provider, Model, sink)
        Dim open As String = If(language = "vb", "<", "[")
        Dim close As String = If(language = "vb", ">", "]")

        Assert.Contains("System.ComponentModel.Browsable(false)" & close, code)
        For Each attribute In {"Range(1, 10)", "Flag(true)", "Label(""5.0"")"}
            Assert.Contains(attribute, code)
        Next
        Dim fax As String = FaxAttributes(code)
        Assert.DoesNotContain("DataMemberAttribute", fax)
        Assert.Contains(open & "EdmScalarPropertyAttribute()" & close, fax)
        Assert.Equal(2, code.Split({"DataMemberAttribute()"}, StringSplitOptions.None).Length - 1)
        Assert.Equal({"33/100", "66/100", "100/100"}, sink.Steps)

        ' Attributes on one line: only DataMember and the marker go, the mapping attribute stays.
        Dim languageOption = If(language = "vb", System.Data.Entity.Design.LanguageOption.GenerateVBCode, System.Data.Entity.Design.LanguageOption.GenerateCSharpCode)
        Dim oneLine As String = open & "EdmScalarPropertyAttribute(), DataMemberAttribute(), GenerationControlRemoveDataMemberAttribute()" & close & Environment.NewLine & "Fax"
        Assert.Equal(open & "EdmScalarPropertyAttribute()" & close & Environment.NewLine & "Fax" & Environment.NewLine, New SpecificAttributeGenerator().AlterStream(oneLine, languageOption))
    End Sub

    <Fact>
    Public Sub MyTestGeneratorWritesPlainClassesAndReportsSchemaErrors()
        Dim sink As New Sink()
        Dim code As String = Run(New MyTestGenerator(), New VBCodeProvider(), Model, sink)

        Assert.Contains("DataMemberAttribute()", FaxAttributes(code))
        Assert.DoesNotContain("Browsable", code)
        Assert.DoesNotContain("Range(", code)
        Assert.Contains("Public Class Note", code)
        Assert.DoesNotContain("Shape", code)
        Assert.Equal(2, sink.Reports.Count)
        Assert.Contains(sink.Reports, Function(report) report.StartsWith("1 0 ") AndAlso report.Contains("Note"))
        Assert.Contains(sink.Reports, Function(report) report.StartsWith("0 4 ") AndAlso report.Contains("Geometry"))
    End Sub
End Class
