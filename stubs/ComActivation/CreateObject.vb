' Stands in for Windows' COM activation (there is no COM here): Visual Basic's CreateObject(progId)
' makes the class of the program (this assembly and the assemblies beside it) whose ProgId attribute
' or full name is progId. Compiled into each Visual Basic project that calls CreateObject, where it
' takes the place of Microsoft.VisualBasic.Interaction.CreateObject.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Friend Module ComActivation

    Friend Function CreateObject(ByVal ProgId As String) As Object
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        For Each strFile As String In Directory.GetFiles(strFolder, "*.dll").Concat(Directory.GetFiles(strFolder, "*.exe"))
            Dim aoTypes As Type()
            Try
                aoTypes = Assembly.LoadFrom(strFile).GetExportedTypes()
            Catch ex As Exception
                ' No .NET assembly, or one whose references are not beside it.
                Continue For
            End Try
            For Each oType As Type In aoTypes
                Dim oProgId As ProgIdAttribute = oType.GetCustomAttribute(Of ProgIdAttribute)()
                If String.Equals(oType.FullName, ProgId, StringComparison.OrdinalIgnoreCase) OrElse
                    (oProgId IsNot Nothing AndAlso String.Equals(oProgId.Value, ProgId, StringComparison.OrdinalIgnoreCase)) Then
                    Return Activator.CreateInstance(oType)
                End If
            Next
        Next
        Throw New Exception("Cannot create ActiveX component.")
    End Function

End Module
