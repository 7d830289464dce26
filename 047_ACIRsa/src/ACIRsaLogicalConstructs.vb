' Decodes this process's role from a /task or -task command-line switch and exposes it through
' lazily parsed properties, alongside Win32 message imports, verbose logging helpers, a help
' launcher and a local-memory wrapper. The first read of MainProcessId, IsChildProcess,
' MainProcessHandle or TaskType while its backing field is unset runs ParseParam, which fills all
' four fields at once. The switch value passes as hex text through ConvertHexString2String, then
' through EncryptDecrypt in decrypt mode, and is finally split into a task letter, a handle and a
' process id. ConvertString2HexString is the inverse of the hex step.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.KHelpFinder

#Region "Globals_Renamed"
Module Globals_Renamed
    Public Const WM_MOUSEMOVE As Short = &H200S
    Public Const WM_LBUTTONDBLCLK As Short = &H203S
    Public Const WM_RBUTTONUP As Short = &H205S
    Public Const WM_COPYDATA As Short = &H4AS

    ''' <summary>
    ''' Evaluates to 1045.
    ''' </summary>
    Public Const WM_CHECK_ACISTATUS As Short = 115 + 930
    Public Const ACISTATUS_PROCESSERROR As Short = 10
    Public Const ERROR_INSUFFICIENT_BUFFER As Short = 122
    Public Const ERROR_TIMEOUT As Short = 1460
    Public Const ERROR_INVALID_WINDOW_HANDLE As Short = 1400
    Public Const ERROR_INVALID_PARAMETER As Short = 87
    <DllImport("user32.dll", EntryPoint:="SendMessage", SetLastError:=True)>
    Public Function SendMessage(
                               ByVal hWnd As System.IntPtr,
                               ByVal Msg As Integer,
                               ByVal wParam As System.IntPtr,
                               ByVal lParam As System.IntPtr) As System.IntPtr
    End Function
    ' The SendMessageTimeout function sends a message to a window but returns immediately
    ' if the message has no reply within a specified timeout.
    <DllImport("user32.dll", EntryPoint:="SendMessageTimeout", SetLastError:=True)>
    Public Function SendMessageTimeout(
                                                ByVal hWnd As System.IntPtr,
                                                ByVal Msg As Integer,
                                                ByVal wParam As System.IntPtr,
                                                ByVal lParam As System.IntPtr,
                                                ByVal fuFlags As System.UInt32,
                                                ByVal uTimeout As System.UInt32,
                                                ByRef lpMsgResult As System.UIntPtr) As System.IntPtr
    End Function
    ''' <summary>
    ''' Only the zero flag is declared; its value is meant for the fuFlags parameter of
    ''' SendMessageTimeout.
    ''' </summary>
    Public Enum SendMessageTimeoutFlags As UInteger
        SMTO_NORMAL = 0
    End Enum
    Public Declare Auto Function RegisterWindowMessage Lib "user32.dll" (
                            ByVal strMsg As String) As Integer

    <DllImport("user32.dll", EntryPoint:="PostMessage", SetLastError:=True)>
    Public Function PostMessage(
                                                ByVal hWnd As System.IntPtr,
                                                ByVal Msg As Integer,
                                                ByVal wParam As System.IntPtr,
                                                ByVal lParam As System.IntPtr) As System.IntPtr
    End Function
    <DllImport("kernel32.dll", EntryPoint:="SetLastError", SetLastError:=True)>
    Public Sub SetLastError(
                                    ByVal errorCode As Int32)
    End Sub
    ' Brings the thread that created the specified window into the foreground and
    ' activates the window. Furthermore, in this case keyboard input is directed to
    ' the window. The window is displayed, moved to the top of the Z order, and given
    ' the focus.
    ' If the specified window is the active window that received a mouse interaction but
    ' does not contain the focus, SetForegroundWindow() shifts the focus within the same window.
    Public Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As System.IntPtr) As Integer

#Region "VariableDefinition"
    ''' <summary>
    ''' Fixed key passed on every EncryptDecrypt call, in both directions.
    ''' </summary>
    Private cm_strInit As String = "p#obst%er9"
    ''' <summary>
    ''' The index of a character in this string equals its hex value, which ConvertHexString2String
    ''' relies on when decoding.
    ''' </summary>
    Private cm_strHexDigit As String = "0123456789ABCDEF"
    Private m_hMainProcessHandle As System.IntPtr = IntPtr.Zero
    Private m_sMainProcessId As String = String.Empty
    ''' <summary>
    ''' Unset until ParseParam runs; the IsChildProcess, MainProcessId and MainProcessHandle getters
    ''' use it as their already-parsed marker.
    ''' </summary>
    Private m_bIsChildProcess As System.Nullable(Of Boolean)
    ''' <summary>
    ''' TaskType checks only this marker, so assigning IsChildProcess does not stop a later TaskType
    ''' read from parsing and overwriting all four fields.
    ''' </summary>
    Private m_nTaskType As System.Nullable(Of ACITaskType)
#End Region

#Region "MethodDefinition"
    ''' <summary>
    ''' String values are wrapped in angle brackets so empty or whitespace values stay visible, e.g.
    ''' an empty string logs as "x = &lt;&gt;"; other values, including Nothing, go through
    ''' String.Format unwrapped.
    ''' </summary>
    Friend Sub LogVariable(ByVal strName As String, ByVal oValue As Object)
        If TypeOf oValue Is String Then
            My.Application.Log.WriteEntry(String.Format("{0} {1} = <{2}>", Date.Now(), strName, oValue), TraceEventType.Verbose)
        Else
            My.Application.Log.WriteEntry(String.Format("{0} {1} = {2}", Date.Now(), strName, oValue), TraceEventType.Verbose)
        End If
    End Sub

    Friend Sub LogMessage(ByVal strMsg As String)
        My.Application.Log.WriteEntry(strMsg, TraceEventType.Verbose)
    End Sub
#End Region

#Region "PropertyDefinition"
    ''' <summary>
    ''' Setting this does not mark the arguments as parsed, so a later get with the child flag still
    ''' unset runs ParseParam and replaces the assigned value.
    ''' </summary>
    Public Property MainProcessId As String
        Get
            If Not m_bIsChildProcess.HasValue Then
                ParseParam()
            End If
            Return m_sMainProcessId
        End Get
        Set(value As String)
            m_sMainProcessId = value
        End Set
    End Property

    Public Property IsChildProcess As Boolean
        Get
            If Not m_bIsChildProcess.HasValue Then
                ParseParam()
            End If
            Return m_bIsChildProcess.Value
        End Get
        Set(value As Boolean)
            m_bIsChildProcess = value
        End Set
    End Property

    Public Property MainProcessHandle As System.IntPtr
        Get
            ' A zero handle parses only while the child flag is still unset, so a main process
            ' keeps its zero handle without parsing again.
            If m_hMainProcessHandle = IntPtr.Zero AndAlso Not m_bIsChildProcess.HasValue Then
                ParseParam()
            End If
            Return m_hMainProcessHandle
        End Get
        Set(value As System.IntPtr)
            m_hMainProcessHandle = value
        End Set
    End Property

    Public ReadOnly Property TaskType As ACITaskType
        Get
            If Not m_nTaskType.HasValue Then
                ParseParam()
            End If
            Return m_nTaskType.Value
        End Get
    End Property

    Private Sub ParseParam()
        ' Matches /task or -task, an optional colon, then word characters, ignoring case; with no
        ' match the process is treated as the main process.
        Dim mainMatch As Match = Regex.Match(Command(), "[/-]task:?(?<task>\w+)", RegexOptions.IgnoreCase)
        If mainMatch.Success Then
            Dim ret As String = EncryptDecrypt(ConvertHexString2String(mainMatch.Groups.Item("task").Value), False)
            ' Decrypted text is a letter, a handle, an underscore, then a process id: for
            ' "d1234_5678" IndexOf gives 5, so the handle is Substring(1, 4) = "1234" and the id
            ' is Substring(6) = "5678". Without an underscore the length becomes -2 and Substring
            ' throws.
            Dim mainHandle As String = ret.Substring(1, ret.IndexOf("_") - 1)
            Dim mainProcessId As String = ret.Substring(mainHandle.Length + 2)
            m_bIsChildProcess = True
            ' Only a leading "d" selects the download task; any other first character means upload.
            m_nTaskType = If(ret(0) = "d", ACITaskType.DownloadingProcess, ACITaskType.UploadingProcess)
            ' Int32.Parse throws on a non-numeric handle, leaving the child flag and task type
            ' already set but the handle and id unchanged.
            m_hMainProcessHandle = CType(Int32.Parse(mainHandle), System.IntPtr)
            m_sMainProcessId = mainProcessId
        Else
            ' All four fields are reset so every lazy getter sees a consistent main-process state
            ' and none of them parses again.
            m_bIsChildProcess = False
            m_nTaskType = ACITaskType.MainProcess
            m_hMainProcessHandle = IntPtr.Zero
            m_sMainProcessId = String.Empty
        End If
    End Sub

    Public Function EncryptDecrypt(ByVal strSrouce As String, ByVal bIsEncrypt As Boolean) As String
        ' A new configuration utility is created per call; mode 1 encrypts and mode 0 decrypts,
        ' always with the fixed key.
        Dim oCfgUtil As New Galtarix.ACConfiguration.ACConfigUtil
        Return oCfgUtil.ACUtilExtended(CInt(If(bIsEncrypt, 1, 0)), cm_strInit, strSrouce)
    End Function
    ''' <summary>
    ''' Emits two uppercase hex digits per UTF-8 byte, e.g. "é" becomes "C3A9"; an empty string
    ''' gives an empty result.
    ''' </summary>
    Public Function ConvertString2HexString(ByVal strSrc As String) As String
        Dim enc As New System.Text.UTF8Encoding()
        ' Get the byte array.
        Dim bytes() As Byte = enc.GetBytes(strSrc)
        Dim values As String = String.Empty
        For Each value As Byte In bytes
            values += String.Format("{0:X2}", value)
        Next
        Return values
    End Function
    Public Function ConvertHexString2String(ByVal strHexValue As String) As String
        Dim enc As New System.Text.UTF8Encoding()
        ' Half the input length, rounded down; an empty input gives an empty array and therefore
        ' an empty result.
        Dim bytes(((strHexValue.Length >> 1) - 1)) As Byte
        Dim strRet As String = String.Empty
        ' An odd-length input makes the last Chars(i + 1) read past the end and throw.
        For i As Int32 = 0 To strHexValue.Length - 1 Step 2
            ' ToUpperInvariant lets lowercase digits match, so "4a" and "4A" both give hi 4, lo 10
            ' and the byte 0x4A.
            Dim hi As Int32 = cm_strHexDigit.IndexOf(Char.ToUpperInvariant(strHexValue.Chars(i)))
            Dim lo As Int32 = cm_strHexDigit.IndexOf(Char.ToUpperInvariant(strHexValue.Chars(i + 1)))
            If hi < 0 OrElse lo < 0 Then
                Throw New ArgumentException("The string contains an invalid digit.", "s")
            End If
            bytes(i >> 1) = CType(((hi << 4) Or lo), Byte)
        Next
        strRet = enc.GetString(bytes)
        Return strRet
    End Function
#End Region

End Module
#End Region

Module Help
    ''' <summary>
    ''' Creates a help object per call, shows help for the given context id using this assembly's
    ''' path, then fully releases the object when it is a COM object.
    ''' </summary>
    Public Sub Show(ByVal contextId As Integer)
        Dim helpFinder As KChmHlp = New KChmHlpClass()
        CType(helpFinder, IKChmHlp).ShowHelp(System.Reflection.Assembly.GetExecutingAssembly().Location, contextId)
        If System.Runtime.InteropServices.Marshal.IsComObject(helpFinder) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(helpFinder)
    End Sub

    ''' <summary>
    ''' Each read creates and releases its own help object, so the value is fetched anew every time.
    ''' </summary>
    Public ReadOnly Property ServicePack() As String
        Get
            Dim helpFinder As KChmHlp = New KChmHlpClass()
            Dim v As String = CType(helpFinder, IKChmHlp).ServicePack
            If System.Runtime.InteropServices.Marshal.IsComObject(helpFinder) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(helpFinder)
            Return v
        End Get
    End Property
End Module

''' <summary>
''' Owns one zero-filled fixed block from LocalAlloc; callers use its address and must call Dispose
''' to free it.
''' </summary>
Public Class Memory
    Implements IDisposable
    <DllImport("kernel32", EntryPoint:="LocalAlloc", SetLastError:=True)>
    Private Shared Function LocalAlloc(ByVal uFlags As Integer, ByVal uBytes As Integer) As System.IntPtr
    End Function

    <DllImport("kernel32", EntryPoint:="LocalFree", SetLastError:=True)>
    Private Shared Function LocalFree(ByVal hMem As System.IntPtr) As System.IntPtr
    End Function

    Private Const LMEM_FIXED As Integer = 0
    Private Const LMEM_ZEROINIT As Integer = 64
    Private Const LPTR As Integer = LMEM_FIXED Or LMEM_ZEROINIT

    Private hLocal As System.IntPtr

    Public Sub New(ByVal cb As Integer)
        ' LPTR combines the fixed and zero-init flags; a failed allocation leaves the handle zero,
        ' which Dispose then skips.
        hLocal = LocalAlloc(LPTR, cb)
    End Sub

    ' Returns a pointer to the allocated memory 
    Public Function ToIntPtr() As System.IntPtr
        Return hLocal
    End Function

    ' Returns the address of the pointer as an Integer
    Public Function ToInt32() As Integer
        Return hLocal.ToInt32
    End Function

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Zeroing the handle after LocalFree means repeated Dispose calls free the block only
        ' once.
        If hLocal <> IntPtr.Zero Then
            LocalFree(hLocal)
            hLocal = IntPtr.Zero
        End If
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
