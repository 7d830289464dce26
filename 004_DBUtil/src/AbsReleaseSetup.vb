Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' The release setup of a document class: the connect string and the folders that the images,
    ''' the OCR full text and the PDF files are released to. A value that is set is written at once,
    ''' within the session's transaction, and only while the session allows batch class updates.
    ''' </summary>
    Public Class AbsReleaseSetup

        Private ReadOnly m_oSession As AbsOpsSession
        Private ReadOnly m_nID As Integer
        Private m_strConnectString As String
        Private m_strReleaseDir As String
        Private m_strTextFileDir As String
        Private m_strPDFDir As String

        Friend Sub New(ByVal oSession As AbsOpsSession, ByVal nID As Integer, ByVal strConnectString As String, ByVal strReleaseDir As String, ByVal strTextFileDir As String, ByVal strPDFDir As String)
            m_oSession = oSession
            m_nID = nID
            m_strConnectString = strConnectString
            m_strReleaseDir = strReleaseDir
            m_strTextFileDir = strTextFileDir
            m_strPDFDir = strPDFDir
        End Sub

        Public Property ConnectString As String
            Get
                Return m_strConnectString
            End Get
            Set(ByVal value As String)
                Write("ConnectString", value)
                m_strConnectString = value
            End Set
        End Property

        Public Property ReleaseDir As String
            Get
                Return m_strReleaseDir
            End Get
            Set(ByVal value As String)
                Write("ReleaseDir", value)
                m_strReleaseDir = value
            End Set
        End Property

        Public Property TextFileDir As String
            Get
                Return m_strTextFileDir
            End Get
            Set(ByVal value As String)
                Write("TextFileDir", value)
                m_strTextFileDir = value
            End Set
        End Property

        Public Property GaltarixPDFDir As String
            Get
                Return m_strPDFDir
            End Get
            Set(ByVal value As String)
                Write("PDFDir", value)
                m_strPDFDir = value
            End Set
        End Property

        Private Sub Write(ByVal strColumn As String, ByVal strValue As String)
            If Not m_oSession.AllowBatchClassUpdates Then
                Throw KdoErrors.Create(KdoErrors.General, "The session does not allow batch class updates.")
            End If
            m_oSession.Database.ExecuteParameters("UPDATE ReleaseSetup SET " & strColumn & " = @p0 WHERE ReleaseSetupID = @p1", strValue, m_nID)
        End Sub

    End Class

End Namespace
