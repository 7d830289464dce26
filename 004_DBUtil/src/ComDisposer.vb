Option Explicit On
Option Strict On


Imports System.Runtime.InteropServices

''' <summary>
''' Releases a COM object at the end of a Using block. Clearing the reference makes a second Dispose
''' do nothing.
''' </summary>
Friend Class ComDisposer
    Implements IDisposable

    Private comObject As Object

    Public Sub New(comObject As System.Object)
        Me.comObject = comObject
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Me.comObject IsNot Nothing Then
            ' Only a COM object has a reference count to release; a plain .NET object is left to the GC.
            If Marshal.IsComObject(comObject) Then Marshal.ReleaseComObject(comObject)
            Me.comObject = Nothing
        End If
    End Sub
End Class
