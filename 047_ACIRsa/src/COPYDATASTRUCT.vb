Imports System.Runtime.InteropServices

''' <summary>
''' Represents the structure of data passed to the other instance in WM_COPYDATA
''' message.
''' </summary>
''' <remarks></remarks>
<StructLayout(LayoutKind.Sequential)> Public Structure COPYDATASTRUCT

    ''' <summary>
    ''' Any value.
    ''' </summary>
    ''' <remarks></remarks>
    Public dwData As IntPtr

    ''' <summary>
    ''' The size, in bytes, of the data pointed to by the lpData member.
    ''' </summary>
    ''' <remarks></remarks>
    Public cbData As Integer

    ''' <summary>
    ''' Pointer to data to be passed to the receiving application.
    ''' </summary>
    ''' <remarks></remarks>
    Public lpData As IntPtr
End Structure
