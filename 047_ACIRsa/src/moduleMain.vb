' Declares Win32 window-handling entry points (GetWindow, ShowWindow, GetWindowText, IsIconic)
' with their command constants, plus a shared flag recording whether the module runs from the
' command line. Everything here except that flag is private, so the declarations are reachable
' only inside this module.
Imports System.Runtime.InteropServices

Module moduleMain

#Region " Private Constants "

    ''' <summary>
    ''' GW_ values are GetWindow relationship commands; GW_MAX repeats the highest valid one, 5.
    ''' </summary>
    Private Const GW_HWNDFIRST As Short = &H0S
    Private Const GW_HWNDLAST As Short = &H1S
    Private Const GW_HWNDNEXT As Short = &H2S
    Private Const GW_HWNDPREV As Short = &H3S
    Private Const GW_OWNER As Short = &H4S
    Private Const GW_CHILD As Short = &H5S
    Private Const GW_MAX As Short = &H5S

    ''' <summary>
    ''' SW_ values are ShowWindow show states; some share a number, e.g. SW_MAXIMIZE and
    ''' SW_SHOWMAXIMIZED are both 3, and SW_MAX equals the largest, 10.
    ''' </summary>
    Private Const SW_HIDE As Short = 0
    Private Const SW_SHOWNORMAL As Short = 1
    Private Const SW_SHOWMINIMIZED As Short = 2
    Private Const SW_SHOWMAXIMIZED As Short = 3
    Private Const SW_MAXIMIZE As Short = 3
    Private Const SW_SHOWNOACTIVATE As Short = 4
    Private Const SW_SHOW As Short = 5
    Private Const SW_MINIMIZE As Short = 6
    Private Const SW_SHOWMINNOACTIVE As Short = 7
    Private Const SW_SHOWNA As Short = 8
    Private Const SW_RESTORE As Short = 9
    Private Const SW_SHOWDEFAULT As Short = 10
    Private Const SW_MAX As Short = 10

#End Region 'Private Constants

#Region " Private Declarations "

    Private Declare Function GetWindow Lib "User32" (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer
    Private Declare Function ShowWindow Lib "User32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    ''' <summary>
    ''' Uses the ANSI entry point, so the caller passes a preallocated String of cch characters that
    ''' receives the text, and the return is the copied length.
    ''' </summary>
    Private Declare Function GetWindowText Lib "User32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    ''' <summary>
    ''' Takes an IntPtr handle through DllImport, unlike the Declare statements above, which pass
    ''' Integer handles.
    ''' </summary>
    <DllImport("user32", EntryPoint:="IsIconic")>
    Private Function IsIconic(ByVal hwnd As IntPtr) As Boolean
    End Function
#End Region 'Private Declarations

#Region " Public Fields "

    '''	<summary>
    '''	Indicates whether ACIRSA module is executed from the command line.
    '''	</summary>
    '''	<remarks></remarks>
    Public g_bFromCommandLine As Boolean

#End Region 'Public Fields

End Module
