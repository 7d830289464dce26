''' <summary>
''' Handles events that will update UI.
''' </summary>
''' <typeparam name="TEventArgs">Type of event arguments passed to this delegate.</typeparam>
''' <param name="e">Event arguments.</param>
''' <remarks></remarks>
Public Delegate Sub UpdateUIEventHandler(Of TEventArgs As EventArgs)(ByVal e As TEventArgs)
