Imports System.Xml

Namespace Galtarix.ACIClient

    ''' <summary>
    ''' The central site's polling schedule for remote sites (intervals in seconds); an attribute
    ''' the server leaves out keeps its default.
    ''' </summary>
    Public Class clsPollingSettings
        ''' <summary>
        ''' These initializers run before the constructor body, so each value here is the fallback
        ''' that the constructor passes to Read when the server leaves the attribute out.
        ''' </summary>
        Public Property RSAPollingInterval As Integer = 3600
        Public Property RSARetryInterval As Integer = 600
        Public Property RSARetryMax As Integer = 1800
        Public Property RSAPollingStart As Date = Date.Today
        Public Property RSAStatusPollingInterval As Integer = 300
        Public Property InteractivePollingInterval As Integer = 10
        Public Property StartTimeDisabled As Boolean

        Friend Sub New(oSettings As XmlElement)
            ' Read returns the attribute's text or the fallback. The Integer, Date and Boolean
            ' fallbacks go in as strings, so every value, given or default, is parsed back by
            ' CInt, Date.Parse or CBool. An attribute that is present but holds no number makes
            ' CInt throw.
            Dim Read = Function(strName As String, strDefault As String) If(oSettings.HasAttribute(strName), oSettings.GetAttribute(strName), strDefault)
            RSAPollingInterval = CInt(Read("RSAPollingInterval", RSAPollingInterval))
            RSARetryInterval = CInt(Read("RSARetryInterval", RSARetryInterval))
            RSARetryMax = CInt(Read("RSARetryMax", RSARetryMax))
            ' The default is written in the sortable "s" pattern and parsed with the invariant
            ' culture, so it comes back unchanged whatever the machine's culture is. A date sent
            ' by the server must parse under the invariant culture too.
            RSAPollingStart = Date.Parse(Read("RSAPollingStart", RSAPollingStart.ToString("s")), Globalization.CultureInfo.InvariantCulture)
            RSAStatusPollingInterval = CInt(Read("RSAStatusPollingInterval", RSAStatusPollingInterval))
            InteractivePollingInterval = CInt(Read("InteractivePollingInterval", InteractivePollingInterval))
            ' When the attribute is absent, the False default goes through CBool and stays False.
            StartTimeDisabled = CBool(Read("StartTimeDisabled", StartTimeDisabled))
        End Sub
    End Class

End Namespace
