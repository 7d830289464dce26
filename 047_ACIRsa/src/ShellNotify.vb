' Manages one notification-area icon, with id 1, through the Win32 Shell_NotifyIcon call. The
' constructor builds the icon data and adds the icon; ModifyToolTip and ModifyIcon change it, and
' Delete removes it. Every call rebuilds an unmanaged buffer from the stored structure and tooltip
' through GetIconDataPtr, and frees it when the shell call returns. The callback message is set to
' WM_MOUSEMOVE in the constructor.
Imports System.Runtime.InteropServices
Imports System.Text

Public Class ShellNotify

    ''' <summary>
    ''' Tooltip capacity in characters; NotifyIconData reserves this many system-default characters
    ''' after the structure in cbSize.
    ''' </summary>
    Private Const c_maxToolTipLen = 64
    Private m_notifyIconData As NotifyIconData
    Private m_toolTip As String

    <DllImport("shell32", EntryPoint:="Shell_NotifyIcon", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Shared Function Shell_NotifyIcon(ByVal dwMessage As TrayConstants, ByVal pnid As IntPtr) As Boolean
    End Function

    Public Sub New(ByVal hIcon As IntPtr, ByVal hWnd As IntPtr, ByVal toolTip As String)
        ' Must be set before the structure is built, because the next line reads it through
        ' CallbackMessage.
        m_callbackMessage = WM_MOUSEMOVE
        m_notifyIconData = New NotifyIconData(hWnd, 1, TrayConstants.NIF_MESSAGE Or TrayConstants.NIF_ICON Or TrayConstants.NIF_TIP, CallbackMessage, hIcon)
        m_toolTip = toolTip
        Using buffer = GetIconDataPtr()
            Shell_NotifyIcon(TrayConstants.NIM_ADD, buffer.ToIntPtr())
        End Using
    End Sub

    Private Function GetIconDataPtr() As Memory
        ' Allocates cbSize bytes, copies the structure in, then writes the tooltip as UTF-16 bytes
        ' directly after the structure's marshalled size.
        Dim tray = New Memory(m_notifyIconData.cbSize)
        Try
            Marshal.StructureToPtr(m_notifyIconData, tray.ToIntPtr(), False)

            Dim b = Encoding.Unicode.GetBytes(m_toolTip)
            Dim p = New IntPtr(tray.ToIntPtr().ToInt64() + Marshal.SizeOf(m_notifyIconData))
            ' The copy is capped at 64 × SystemDefaultCharSize − 1 bytes; with a 2-byte size that
            ' is 127, so a 100-character tooltip (200 bytes) is cut to 127 bytes.
            Marshal.Copy(b, 0, p, Math.Min(b.Length, c_maxToolTipLen * Marshal.SystemDefaultCharSize - 1))
            Return tray
        Catch
            tray.Dispose()
            Throw
        End Try
    End Function

    Public Sub Delete()
        Using buffer = GetIconDataPtr()
            Shell_NotifyIcon(TrayConstants.NIM_DELETE, buffer.ToIntPtr())
        End Using
    End Sub

    Public Sub ModifyToolTip(ByVal toolTip As String)
        m_toolTip = toolTip
        Using buffer = GetIconDataPtr()
            Shell_NotifyIcon(TrayConstants.NIM_MODIFY, buffer.ToIntPtr())
        End Using
    End Sub

    Public Sub ModifyIcon(ByVal hIcon As IntPtr)
        ' Only hIcon changes; the last stored tooltip is sent again with the modify request.
        m_notifyIconData.hIcon = hIcon
        Using buffer = GetIconDataPtr()
            Shell_NotifyIcon(TrayConstants.NIM_MODIFY, buffer.ToIntPtr())
        End Using
    End Sub

    Public ReadOnly Property CallbackMessage() As Integer
        Get
            Return m_callbackMessage
        End Get
    End Property
    Private m_callbackMessage As Integer

    Public Structure NotifyIconData
        Public cbSize As Integer
        Public hwnd As IntPtr
        Public uId As Integer
        Public uFlags As Integer
        Public uCallBackMessage As Integer
        Public hIcon As IntPtr
        Public Sub New(ByVal hwnd As IntPtr, ByVal uId As Integer, ByVal uFlags As Integer, ByVal uCallBackMessage As Integer, ByVal hIcon As IntPtr)
            ' cbSize covers the structure plus the tooltip area; with 2-byte characters that adds
            ' 128 bytes.
            cbSize = Marshal.SizeOf(GetType(NotifyIconData)) + c_maxToolTipLen * Marshal.SystemDefaultCharSize
            Me.hwnd = hwnd
            Me.uId = uId
            Me.uFlags = uFlags
            Me.uCallBackMessage = uCallBackMessage
            Me.hIcon = hIcon
        End Sub
    End Structure

    Public Enum TrayConstants As Integer
        NIM_ADD = &H0
        NIM_MODIFY = &H1
        NIM_DELETE = &H2
        NIF_MESSAGE = &H1
        NIF_ICON = &H2
        NIF_TIP = &H4
        NIF_ALL = NIF_MESSAGE Or NIF_ICON Or NIF_TIP
    End Enum
End Class
