''' <summary>
''' Holds one task's record for the manager's table: its type, a run id, a window handle and a ready
''' flag, each read and written through a plain property with no checks.
''' </summary>
Public Class ACIProcess
  Private m_bIsReady As Boolean
  Private m_nTaskType As ACITaskType
  Private m_hWnd As IntPtr = IntPtr.Zero
  Private m_sId As String = String.Empty

  Public Sub New(ByVal oTaskType As ACITaskType)
    m_nTaskType = oTaskType
    ' A new record starts not ready, with an empty id and a zero handle, until the manager fills
    ' them in.
    m_bIsReady = False
  End Sub

  Public Property Id As String
    Get
      Return m_sId
    End Get
    Set(value As String)
      m_sId = value
    End Set
  End Property

  Public Property Ready As Boolean
    Get
      Return m_bIsReady
    End Get
    Set(value As Boolean)
      m_bIsReady = value
    End Set
  End Property

  Public Property TaskType As ACITaskType
    Get
      Return m_nTaskType
    End Get
    Set(value As ACITaskType)
      m_nTaskType = value
    End Set
  End Property

  Public Property Handle As IntPtr
    Get
      Return m_hWnd
    End Get
    Set(value As IntPtr)
      m_hWnd = value
    End Set
  End Property

End Class
