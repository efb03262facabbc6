' Extension helpers: an ordinal case-insensitive string comparison, and a progress report that
' does nothing when no progress sink exists and otherwise reports the value out of 100.
Imports Microsoft.VisualBasic.Strings
Imports System.Data.Metadata.Edm

Module Extensions

    <Runtime.CompilerServices.Extension()> _
    Public Function EqualsIgnoreCase(ByVal string1 As String, ByVal string2 As String) As Boolean
        ' Equals is called on string1, so string1 must not be Nothing.
        Return string1.Equals(string2, StringComparison.OrdinalIgnoreCase)
    End Function

    ' handy helper function consolidating the code used to call the generator host
    '
    <Runtime.CompilerServices.Extension()> _
    Public Sub ReportProgress(ByVal progress As Microsoft.VisualStudio.Shell.Interop.IVsGeneratorProgress, ByVal value As UInteger)
        If progress IsNot Nothing Then
            progress.Progress(value, 100)
        End If
    End Sub
End Module
