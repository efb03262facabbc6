' Adds the CLR attributes declared in the model to generated types and properties, and lets a
' model annotation strip the DataMember attribute from a property. Generation runs in two passes.
' The handlers attached in AttachHandlers add attribute declarations, including a marker attribute
' on flagged properties. AlterStream then rewrites the emitted source text: it buffers each run of
' attribute lines, and when the marker appears in a run it removes the marker and the DataMember
' attributes, then repairs the brackets of the lines left.
Imports System.Data.Entity.Design
Imports System.Data.Metadata.Edm
Imports System.Runtime.InteropServices
Imports AlveLia.EFCodeGeneration

''' <summary>
''' Adds the CLR attributes declared in the EDMX file to generated classes and properties, and removes the DataMember attribute from properties whose Instructions annotation is NoDataMemberAttribute.
''' </summary>
<Guid("EBBBDCCF-00A5-4e15-8028-8DC313DEA6CE")>
<ComVisible(True)>
Public Class SpecificAttributeGenerator
  Inherits MyEdmxCodeGeneratorBase

  ''' <summary>
  ''' Marker name added to flagged properties by NoDataMember and then searched for as plain text in
  ''' AlterStream, so both passes depend on this one constant.
  ''' </summary>
  Private Const RemoveDataMemberClrAttributeName As String = "GenerationControlRemoveDataMemberAttribute"

  ''' <summary>
  ''' Annotation name as it appears in MetadataProperties, with the namespace and local name joined
  ''' by a colon.
  ''' </summary>
  Private Const InstructionsEdmxAttributeName As String = "http://alvelia.com/edmx/Annotations:Instructions"
  Private Const InstructionNoDataMember As String = "NoDataMemberAttribute"
  Private Const DataMemberAttributeName As String = "DataMemberAttribute()"
  ''' <summary>
  ''' Matches the marker itself as well as any namespace-qualified DataMemberAttribute() written
  ''' with empty parentheses.
  ''' </summary>
  Private Const DataMemberPattern As String = "[\w.]*DataMemberAttribute\(\)"

  Protected Overrides Sub AttachHandlers(classGenerator As EntityClassGenerator)
    AddHandler classGenerator.OnTypeGenerated, AddressOf OnTypeGenerated
    AddHandler classGenerator.OnPropertyGenerated, AddressOf OnPropertyGenerated
  End Sub

  Private Sub OnTypeGenerated(sender As Object, eventArgs As TypeGeneratedEventArgs)
    eventArgs.AdditionalAttributes.AddRange(Me.IncludeClrAttributes(eventArgs.TypeSource))
  End Sub

  Private Sub OnPropertyGenerated(sender As Object, eventArgs As PropertyGeneratedEventArgs)
    eventArgs.AdditionalAttributes.AddRange(Me.IncludeClrAttributes(eventArgs.PropertySource))
    eventArgs.AdditionalAttributes.AddRange(Me.NoDataMember(eventArgs.PropertySource))
  End Sub

  Private Function NoDataMember(item As MetadataItem) As IList(Of CodeDom.CodeAttributeDeclaration)
    Dim attributes As New List(Of CodeDom.CodeAttributeDeclaration)
    If item IsNot Nothing Then
      ' Matches only when the annotation's value text equals the instruction exactly; null values
      ' are skipped, and several matching annotations still yield one marker.
      Dim instruction = item.MetadataProperties.Where(Function(prop) prop.Name = InstructionsEdmxAttributeName AndAlso prop.Value IsNot Nothing AndAlso prop.Value.ToString = InstructionNoDataMember)
      If instruction.Count > 0 Then
        attributes.Add(GetNewClrAttribute(RemoveDataMemberClrAttributeName))
      End If
    End If
    Return attributes
  End Function

  Public Overrides Function AlterStream(code As String, language As LanguageOption) As String
    Dim sw As New Stopwatch
    sw.Start()
    Dim sr As New IO.StringReader(code)
    Dim result = New Text.StringBuilder(code.Length)
    Dim OpenBrackets As String = If(language = LanguageOption.GenerateCSharpCode, "[", "<")
    Dim CloseBrackets As String = If(language = LanguageOption.GenerateCSharpCode, "]", ">")
    Dim currentLine = sr.ReadLine
    Dim tempStrings As New List(Of String)
    Dim hasBufferedAttributes As Boolean = False
    Dim removeAttribute As Boolean = False
    Dim inMultiLine As Boolean = False
    Do Until currentLine Is Nothing
      ' Any language other than C# is treated as VB, so it uses angle brackets.
      If currentLine.Trim.StartsWith(OpenBrackets) Or inMultiLine Then
        hasBufferedAttributes = True
        ' C# attribute lines each begin with "[", so only a VB block can continue onto a line that
        ' does not start with a bracket, after a " _" line whose bracket is still open.
        inMultiLine = language = LanguageOption.GenerateVBCode AndAlso Not currentLine.Contains(CloseBrackets) AndAlso currentLine.Trim.EndsWith(" _")
        tempStrings.Add(currentLine)
        If currentLine.Contains(RemoveDataMemberClrAttributeName) Then
          removeAttribute = True
        End If
      Else
        If hasBufferedAttributes Then
          Dim tempList As New List(Of String)
          For Each item In tempStrings
            ' Substring match, so any buffered line holding only "DataMemberAttribute()" attributes
            ' (the marker among them) is dropped when the marker is present; from a line shared
            ' with other attributes only those attributes and one separator each are taken out.
            If item.Contains(DataMemberAttributeName) Then
              If Not removeAttribute Then
                tempList.Add(item)
              ElseIf Text.RegularExpressions.Regex.Replace(item, DataMemberPattern, "").Any(AddressOf Char.IsLetterOrDigit) Then
                tempList.Add(Text.RegularExpressions.Regex.Replace(item, DataMemberPattern & ", *|, *" & DataMemberPattern, ""))
              End If
            Else
              tempList.Add(item)
            End If
          Next
          ' Only dropped lines change the count; a line that was merely edited leaves the brackets
          ' as they are.
          Dim hasFilteredAttribute = tempStrings.Count <> tempList.Count
          For Each attributeLine In tempList
            If hasFilteredAttribute Then
              If attributeLine = tempList.First AndAlso Not attributeLine.TrimStart.StartsWith(OpenBrackets) Then
                Dim whitespace = GetStartingWhitespace(attributeLine)
                ' When the line holding the opening bracket was dropped, the next line gets the
                ' bracket after its indentation.
                attributeLine = whitespace & OpenBrackets & attributeLine.TrimStart
              End If
              ' Example: "<Foo(), _" followed by two dropped DataMember lines ends the block with
              ' no closing bracket, so its last ", " becomes "> " and gives "<Foo()> _".
              If attributeLine = tempList.Last AndAlso Not attributeLine.Contains(CloseBrackets) Then ' trim , or add if we need 
                Dim index = attributeLine.LastIndexOf(", ")
                attributeLine = attributeLine.Substring(0, index) & CloseBrackets & attributeLine.Substring(index + 1)
              End If
            End If
            result.AppendLine(attributeLine)
          Next
          ' Resetting here stops the marker in one block from affecting the next block.
          hasBufferedAttributes = False
          removeAttribute = False
          tempStrings.Clear()
        End If
        ' The line that ended the block follows the flushed attribute lines, so the original order
        ' is kept.
        result.AppendLine(currentLine)
      End If
      currentLine = sr.ReadLine
    Loop
    sw.Stop()
    ' Elapsed milliseconds are written to the console on every call.
    Console.WriteLine(sw.ElapsedMilliseconds)
    Return result.ToString
  End Function

  Private Function GetStartingWhitespace(s As String) As String
    Dim trimmedAmount As Integer = s.Length - s.TrimStart.Length
    Return s.Substring(0, trimmedAmount)
  End Function

End Class
