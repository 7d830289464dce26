''' <summary>
''' Contains arguments for events that will update UI.
''' </summary>
''' <remarks></remarks>
Public Class UpdateUIEventArgs
    Inherits EventArgs

    Private m_oEventType As EventTypeEnum
    Private m_oEventValue As Object
    ''' <summary>
    ''' This stays 0 when the two-argument constructor is used, and 0 matches no ControlID member.
    ''' </summary>
    Private m_oControlID As ControlID

    ''' <summary>
    ''' Gets type of the event.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property EventType() As EventTypeEnum
        Get
            Return m_oEventType
        End Get
    End Property

    ''' <summary>
    ''' Gets event value.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property EventValue() As Object
        Get
            ' The type of this value depends on EventType, so callers must cast it to match.
            Return m_oEventValue
        End Get
    End Property

    ''' <summary>
    ''' Gets ID of the control.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    ReadOnly Property Control() As ControlID
        Get
            Return m_oControlID
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of this class.
    ''' </summary>
    ''' <param name="eventType">Type of the event.</param>
    ''' <param name="eventValue">Value of the event.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal eventType As EventTypeEnum, ByVal eventValue As Object)
        m_oEventType = eventType
        m_oEventValue = eventValue
    End Sub

    ''' <summary>
    ''' Creates a new instance of this class.
    ''' </summary>
    ''' <param name="eventType">Type of the event.</param>
    ''' <param name="ctrlID">ID of the control.</param>
    ''' <param name="eventValue">Value of the event.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal eventType As EventTypeEnum, ByVal ctrlID As ControlID, ByVal eventValue As Object)
        m_oEventType = eventType
        m_oControlID = ctrlID
        m_oEventValue = eventValue
    End Sub

End Class
