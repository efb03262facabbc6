' COM-visible generator with a fixed GUID that runs the base EDMX pipeline unchanged and attaches
' no handlers.
Imports System.Data.Entity.Design
Imports System.Runtime.InteropServices

<Guid("F209B5DB-787D-4925-AFBA-7E73938FAE42")>
<ComVisible(True)>
Public Class MyTestGenerator
    Inherits MyEdmxCodeGeneratorBase

#Region "Overrides"
    Protected Overrides Sub AttachHandlers(classGenerator As EntityClassGenerator)
    End Sub

#End Region


End Class
