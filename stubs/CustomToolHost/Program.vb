' Stands in for Visual Studio running a custom tool on a project item: creates the tool, gives it
' a site with the project's code provider, and writes its output beside the input file.
' Usage: CustomToolHost <generator assembly> <custom tool class> <input file> <vb|cs>
Module Program

    Private Class Site
        Implements IServiceProvider

        Public Provider As CodeDom.Compiler.CodeDomProvider

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType Is GetType(CodeDom.Compiler.CodeDomProvider), Provider, Nothing)
        End Function
    End Class

    Private Class Progress
        Implements IVsGeneratorProgress

        Public Failed As Boolean

        Public Function GeneratorError(fWarning As Integer, dwLevel As UInteger, bstrError As String, dwLine As UInteger, dwColumn As UInteger) As Integer Implements IVsGeneratorProgress.GeneratorError
            Failed = Failed OrElse fWarning = 0
            Console.WriteLine("{0} (level {1}, line {2}, column {3}): {4}", If(fWarning = 0, "error", "warning"), dwLevel, dwLine, dwColumn, bstrError)
            Return 0
        End Function

        Public Function Progress(nComplete As UInteger, nTotal As UInteger) As Integer Implements IVsGeneratorProgress.Progress
            Console.WriteLine("progress {0} of {1}", nComplete, nTotal)
            Return 0
        End Function
    End Class

    Function Main(args As String()) As Integer
        Dim tool As Object = Activator.CreateInstance(Assembly.LoadFrom(args(0)).GetType(args(1), True))
        tool.SetSite(New Site With {.Provider = If(args(3) = "cs", CType(New CSharpCodeProvider(), CodeDom.Compiler.CodeDomProvider), New VBCodeProvider())})
        Dim generator = CType(tool, IVsSingleFileGenerator)
        Dim extension As String = Nothing
        generator.DefaultExtension(extension)

        Dim input As String = Path.GetFullPath(args(2))
        Dim output(0) As IntPtr
        Dim size As UInteger
        Dim sink As New Progress()
        generator.Generate(input, File.ReadAllText(input), "", output, size, sink)
        If output(0) <> IntPtr.Zero Then
            Dim bytes(CInt(size) - 1) As Byte
            Marshal.Copy(output(0), bytes, 0, bytes.Length)
            Marshal.FreeCoTaskMem(output(0))
            Dim outputPath As String = Path.Combine(Path.GetDirectoryName(input), Path.GetFileNameWithoutExtension(input) & extension)
            File.WriteAllBytes(outputPath, bytes)
            Console.WriteLine(outputPath)
        End If
        Return If(sink.Failed, 1, 0)
    End Function
End Module
