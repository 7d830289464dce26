''' <summary>
''' Stores a window handle and a message number. Post queues that message with zero wParam and
''' lParam through user32 PostMessage and does nothing when the handle is 0.
''' </summary>
Class clsAscentMsg
  '--------------------------------------------------------------------------------'
  ' Private DECLARATIONS:                                                          '
  '--------------------------------------------------------------------------------'

  Private m_lWindowHandle As Integer
  Private m_lMessageNum As Integer

  ''' <summary>
  ''' As a Sub, the declaration discards PostMessage's result, so a failed post goes unreported.
  ''' PostMessage returns without waiting for the window to handle the message.
  ''' </summary>
  Private Declare Unicode Sub PostMessage Lib "user32" Alias "PostMessage" (ByVal hwnd As Integer, ByVal msg As Integer, ByVal wp As Integer, ByVal lp As Integer)

  '--------------------------------------------------------------------------------'
  ' Public DECLARATIONS:                                                           '
  '--------------------------------------------------------------------------------'

  Public ReadOnly Property WindowHandle() As Integer
    Get
      WindowHandle = m_lWindowHandle
    End Get
  End Property

  Public ReadOnly Property MessageNum() As Integer
    Get
      MessageNum = m_lMessageNum
    End Get
  End Property


  Public Sub Post()
    ' A zero handle would make PostMessage post to the calling thread's queue instead, so it is
    ' skipped.
    If WindowHandle <> 0 Then
      Dim lLpNull As Integer = 0
      PostMessage(WindowHandle, MessageNum, 0, lLpNull)
    End If

  End Sub

  '--------------------------------------------------------------------------------'
  ' Class Initialization:                                                          '
  '--------------------------------------------------------------------------------'

  Sub New(ByVal windowHandle As Integer, ByVal messageNum As Integer)
    m_lWindowHandle = windowHandle
    m_lMessageNum = messageNum
  End Sub
End Class
