' Turns EDMX file text into generated entity source for a Visual Studio generator host.
' GenerateCode pulls the CSDL schema out of the input and picks C# or VB from the project's code
' provider. It then lets the subclass attach handlers to a new EntityClassGenerator, runs it, and
' reports schema errors back to the host. Finally it passes the text through the overridable
' AlterStream and returns it as UTF-8 bytes. IncludeClrAttributes lets subclasses turn a custom
' annotation on metadata items into CodeDom attribute declarations.
Imports System.CodeDom
Imports System.Collections.Generic
Imports System.Data.Entity.Design
Imports System.Data.Metadata.Edm
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports Microsoft.Samples.VisualStudio.GeneratorSample

Public MustInherit Class MyEdmxCodeGeneratorBase
    Inherits BaseCodeGeneratorWithSite

    ''' <summary>
    ''' Full annotation name as it appears on a MetadataProperty: the namespace and local name
    ''' joined by a colon.
    ''' </summary>
    Private Const ClrAttributeName As String = "http://tempuri.org/SampleAnnotations:ClrAttributes"


    ''' <summary>
    ''' Hook that receives the finished generated source and its language before UTF-8 encoding. The
    ''' default returns the text unchanged.
    ''' </summary>
    Public Overridable Function AlterStream(code As String, language As LanguageOption) As String
        Return code
    End Function

    ''' <summary>
    ''' Called once per generation on a freshly created generator, before GenerateCode runs, so that
    ''' subclasses can subscribe to its events.
    ''' </summary>
    Protected MustOverride Sub AttachHandlers(classGenerator As EntityClassGenerator)

#Region "Overrides"
    Protected Overrides Function GetDefaultExtension() As String
        ' With a base extension of ".cs" the output file ends in ".Designer.cs".
        Return ".Designer" & MyBase.GetDefaultExtension()
    End Function

    Protected Overrides Function GenerateCode(inputFileContent As String) As Byte()
        Dim outputFileContents As Byte() = Nothing

        Try
            ' This is where the whole generation work is done.
            ' The outherwork of the classes in this file basically
            ' are used to produce the input to this method and to
            ' cope with the bytes that are returned from this method.

            ' extract the CSDL content to use as the input
            '
            Dim csdlContent As XElement = CsdlExtraction.ExtractContent(inputFileContent)
            If csdlContent Is Nothing Then
                Throw New InvalidOperationException("No CSDL content in input file")
            End If

            ' feed an XmlReader to the Entity code generator
            '
            Using reader As XmlReader = csdlContent.CreateReader()
                Using writer As New StringWriter(CultureInfo.InvariantCulture)

                    Dim language As LanguageOption = GetLanguageOption()

                    ' Progress steps are 33, 66 and 100 out of a total of 100.
                    ReportProgress(CodeGeneratorProgress, 33)
                    Dim codegen As New EntityClassGenerator(language)

                    AttachHandlers(codegen)

                    ReportProgress(CodeGeneratorProgress, 66)
                    Dim errors As IList(Of EdmSchemaError) = codegen.GenerateCode(reader, writer)

                    ' report any errors coming back from the code generator
                    '
                    ReportErrors(errors)
                    ' Runs after errors are reported, so subclasses still get the output text when
                    ' the schema produced errors or warnings.
                    Dim alteredCode As String = AlterStream(writer.ToString(), language)
                    outputFileContents = Encoding.UTF8.GetBytes(alteredCode)

                    ReportProgress(CodeGeneratorProgress, 100)
                End Using
            End Using
        Catch ex As Exception
            ' Any exception is reported as a single error at position 1,1, including missing CSDL
            ' and an unsupported language. Returning Nothing gives the host no output rather than
            ' partial bytes.
            GeneratorError(4, ex.Message, 1, 1)
            outputFileContents = Nothing
        End Try

        Return outputFileContents
    End Function

#End Region

#Region "Meta Data explicit helper functions"

    ''' <summary>
    ''' Each matching annotation holds a semicolon-separated list. For example,
    ''' "Serializable;DefaultValue(true,5,abc)" yields Serializable with no arguments and
    ''' DefaultValue with arguments True, 5 and "abc". A null item returns an empty list.
    ''' </summary>
    Protected Function IncludeClrAttributes(item As MetadataItem) As IList(Of CodeAttributeDeclaration)
        Dim attributes As New List(Of CodeAttributeDeclaration)()

        If item IsNot Nothing Then
            Dim annotations = item.MetadataProperties.Where(Function(prop) prop.Name = ClrAttributeName)

            For Each annotation As MetadataProperty In annotations
                Dim value As String = CStr(annotation.Value)

                If String.IsNullOrEmpty(value) Then
                    Continue For
                End If

                Dim clrAttributes As String() = value.Split(New Char() {";"}, StringSplitOptions.RemoveEmptyEntries)

                For Each clrAttribute As String In clrAttributes
                    Dim attributeName As String = clrAttribute
                    Dim parts As String() = New String() {}
                    ' Entries without "(" keep the whole text as the name and get no arguments.
                    ' Text inside parentheses is not trimmed, so a part like " x" stays a string
                    ' with its leading space.
                    If clrAttribute.Contains("(") Then
                        parts = clrAttribute.Split(New Char() {"(", ",", ")"}, StringSplitOptions.RemoveEmptyEntries)
                        attributeName = parts(0)
                    End If

                    Dim attributeValues As New List(Of Object)()
                    For Each part As String In parts.Skip(1)
                        Dim attributeValue As Object = Nothing
                        Dim boolValue As Boolean = False
                        Dim intValue As Integer = 0

                        ' Each argument is tried as Boolean first, then Integer, and otherwise
                        ' kept as the raw string.
                        If Boolean.TryParse(part, boolValue) Then
                            attributeValue = boolValue

                        ElseIf Integer.TryParse(part, intValue) Then
                            attributeValue = intValue
                        Else
                            attributeValue = part
                        End If

                        attributeValues.Add(attributeValue)
                    Next

                    attributes.Add(GetNewClrAttribute(attributeName, attributeValues.ToArray()))
                Next
            Next
        End If

        Return attributes
    End Function

    ''' <summary>
    ''' Every parameter becomes a positional argument written as a primitive literal.
    ''' </summary>
    Protected Function GetNewClrAttribute(name As String, ParamArray params As Object()) As CodeAttributeDeclaration
        Dim attribute As New CodeAttributeDeclaration(name)

        For Each param As Object In params
            attribute.Arguments.Add(New CodeAttributeArgument(New CodePrimitiveExpression(param)))
        Next

        Return attribute
    End Function

#End Region

#Region "Helper Methods"
    Private Function GetLanguageOption() As LanguageOption
        ' For example, a provider extension of "vb" or ".vb" becomes ".vb" and selects VB code. An
        ' empty extension matches neither case and ends in the exception.
        Dim extension As String = GetCodeProvider().FileExtension

        If Not String.IsNullOrEmpty(extension) Then
            ' ensure dot present as it isn't in all cases
            '
            extension = "." & extension.TrimStart(".".ToCharArray())
        End If

        If extension.EndsWith(".vb", StringComparison.InvariantCultureIgnoreCase) Then
            Return LanguageOption.GenerateVBCode
        ElseIf extension.EndsWith(".cs", StringComparison.InvariantCultureIgnoreCase) Then
            Return LanguageOption.GenerateCSharpCode
        End If

        Throw New InvalidOperationException("Unsupported project language. Only C# and VB are supported.")
    End Function

    ' handy helper function consolidating the code the calls back into the shell
    '
    Private Sub ReportErrors(errors As IList(Of EdmSchemaError))
        If errors IsNot Nothing Then
            For Each err As EdmSchemaError In errors
                ' EdmSchemaError positions are 1-based and the host expects 0-based ones. A 0 is
                ' kept as 0 so the subtraction never goes negative before CUInt.
                Dim line As Integer = If(err.Line = 0, 0, err.Line - 1)
                Dim column As Integer = If(err.Column = 0, 0, err.Column - 1)

                If err.Severity = EdmSchemaErrorSeverity.Warning Then
                    GeneratorWarning(0, err.Message, CUInt(line), CUInt(column))
                Else
                    GeneratorError(4, err.Message, CUInt(line), CUInt(column))
                End If
            Next
        End If
    End Sub
#End Region
End Class
