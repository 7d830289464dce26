Imports System.ServiceProcess

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Friend Class ACIRsaService
    Inherits System.ServiceProcess.ServiceBase
    Private components As System.ComponentModel.IContainer
    Private m_oAscView As frmMain

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ServiceName = "ACIS Remote Synchronization Agent"
    End Sub

    Public Sub New(ByVal oAscView As frmMain)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_oAscView = oAscView
        m_oAscView.SyncTimerNeeded = True

        Dim bgWorkerThread As System.Threading.Thread
        ' ServiceBase.Run blocks until the service stops. It runs on its own thread so the
        ' constructor returns and the form keeps working.
        bgWorkerThread = New System.Threading.Thread(AddressOf RunServiceDelegate)
        bgWorkerThread.Start()
    End Sub

    Private Sub RunServiceDelegate()
        ServiceBase.Run(Me)
    End Sub
    ''' <summary> Code be executed when servcie starts.
    ''' </summary>
    ''' <param name="args">Additional command line arguments</param>
    Protected Overrides Sub OnStart(ByVal args() As String)
    End Sub

    ''' <summary> Code be executed when servcie stops
    '''           This sub will be executed when servcie exit.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' OnStop can come before the form has a window. The exit is triggered only once the handle
        ' exists.
        If m_oAscView.IsHandleCreated Then
            m_oAscView.TriggerACIRsaExit()
        End If
    End Sub
End Class
