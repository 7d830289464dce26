/*
 * Supplies one lazily built ErrorInfo per Desktop Connector failure kind, each cached in its own
 * static field. Every getter takes the same path: on first use it asks Proxy.Instance.GetErrorInfo
 * for the matching ReturnCode, and if that yields null it builds a fallback from the strings
 * resources. Either result is stored, so Proxy is asked at most once per message and later calls
 * return the same instance. DesktopConnectorException maps its codes to these properties and sends
 * the forced-update code to the requires-update message.
 */
using DesktopConnectorInterop.Resources;

namespace CollaborationUtils
{
    public static class ErrorMessagesResouces
    {
        /// <summary>
        /// Null means not yet resolved. It becomes non-null on the first get and stays so, because
        /// the fallback is always a new object.
        /// </summary>
        private static ErrorInfo desktopConnectorApiRequiresUpdateMessage = null;
        static public ErrorInfo DesktopConnectorApiRequiresUpdateMessage
        {
            get
            {
                if (desktopConnectorApiRequiresUpdateMessage == null)
                {
                    // Proxy's answer takes priority over the built-in resource text.
                    desktopConnectorApiRequiresUpdateMessage = Proxy.Instance.GetErrorInfo(ReturnCode.DesktopConnectorApiRequiresUpdateError);
                    // A null from Proxy is the only trigger for the resource fallback; a non-null
                    // ErrorInfo with empty fields is kept as is.
                    if (desktopConnectorApiRequiresUpdateMessage == null)
                    {
                        // Only this fallback rewrites its Text with string.Replace to widen a
                        // product name; if the resource text lacks that exact substring, the text
                        // passes through unchanged.
                        desktopConnectorApiRequiresUpdateMessage = new ErrorInfo()
                        {
                            Title = strings.DESKTOPCONNECTOR_EXCEPTION_APIREQUIRESUPDATE_TITLE,
                            Text = strings.DESKTOPCONNECTOR_EXCEPTION_APIREQUIRESUPDATE_TEXT.Replace("Civil 3D", "AutoCAD (or Civil 3D)"),
                            HelpText = strings.DESKTOPCONNECTOR_EXCEPTION_APIREQUIRESUPDATE_FOOTTEXT,
                            HelpLink = strings.DESKTOPCONNECTOR_EXCEPTION_APIREQUIRESUPDATE_FOOTLINK
                        };
                    }
                }
                // The cached instance is shared by all callers, and ErrorInfo has public setters,
                // so changing a property on it changes what every later caller sees.
                return desktopConnectorApiRequiresUpdateMessage;
            }
        }
        private static ErrorInfo desktopConnectorRequireUpdateMessage = null;
        static public ErrorInfo DesktopConnectorRequireUpdateMessage
        {
            get
            {
                if (desktopConnectorRequireUpdateMessage == null)
                {
                    // This message is also returned for the forced-update code, because
                    // DesktopConnectorException maps both codes here.
                    desktopConnectorRequireUpdateMessage = Proxy.Instance.GetErrorInfo(ReturnCode.DesktopConnectorRequiresUpdateError);
                    if (desktopConnectorRequireUpdateMessage == null)
                    {
                        desktopConnectorRequireUpdateMessage = new ErrorInfo()
                        {
                            Title = strings.DESKTOPCONNECTOR_EXCEPTION_REQUIRESUPDATE_TITLE,
                            Text = strings.DESKTOPCONNECTOR_EXCEPTION_REQUIRESUPDATE_TEXT,
                            HelpText = strings.DESKTOPCONNECTOR_EXCEPTION_REQUIRESUPDATE_FOOTTEXT,
                            HelpLink = strings.DESKTOPCONNECTOR_EXCEPTION_REQUIRESUPDATE_FOOTLINK
                        };
                    }
                }
                return desktopConnectorRequireUpdateMessage;
            }
        }
        private static ErrorInfo desktopConnectorNotRunningMessage = null;
        static public ErrorInfo DesktopConnectorNotRunningMessage
        {
            get
            {
                if (desktopConnectorNotRunningMessage == null)
                {
                    // Same resolve-then-fallback order as above, keyed on the not-running code.
                    desktopConnectorNotRunningMessage = Proxy.Instance.GetErrorInfo(ReturnCode.DesktopConnectorNotRunningError);
                    if (desktopConnectorNotRunningMessage == null)
                    {
                        desktopConnectorNotRunningMessage = new ErrorInfo()
                        {
                            Title = strings.DESKTOPCONNECTOR_EXCEPTION_NOTRUNNING_TITLE,
                            Text = strings.DESKTOPCONNECTOR_EXCEPTION_NOTRUNNING_TEXT,
                            HelpText = strings.DESKTOPCONNECTOR_EXCEPTION_NOTRUNNING_FOOTTEXT,
                            HelpLink = strings.DESKTOPCONNECTOR_EXCEPTION_NOTRUNNING_FOOTLINK
                        };
                    }
                }
                return desktopConnectorNotRunningMessage;
            }
        }

        private static ErrorInfo desktopConnectorNotInstalledMessage = null;
        static public ErrorInfo DesktopConnectorNotInstalledMessage
        {
            get
            {
                if (desktopConnectorNotInstalledMessage == null)
                {
                    // Same pattern for the not-installed code; the fallback fills all four fields.
                    desktopConnectorNotInstalledMessage = Proxy.Instance.GetErrorInfo(ReturnCode.DesktopConnectorNotInstalledError);
                    if (desktopConnectorNotInstalledMessage == null)
                    {
                        desktopConnectorNotInstalledMessage = new ErrorInfo()
                        {
                            Title = strings.DESKTOPCONNECTOR_EXCEPTION_NOTINSTALLED_TITLE,
                            Text = strings.DESKTOPCONNECTOR_EXCEPTION_NOTINSTALLED_TEXT,
                            HelpText = strings.DESKTOPCONNECTOR_EXCEPTION_NOTINSTALLED_FOOTTEXT,
                            HelpLink = strings.DESKTOPCONNECTOR_EXCEPTION_NOTINSTALLED_FOOTLINK
                        };
                    }
                }
                return desktopConnectorNotInstalledMessage;
            }
        }

        private static ErrorInfo desktopConnectorApiErrorMessage = null;
        static public ErrorInfo DesktopConnectorApiErrorMessage
        {
            get
            {
                if (desktopConnectorApiErrorMessage == null)
                {
                    // The generic API failure message, resolved the same way.
                    desktopConnectorApiErrorMessage = Proxy.Instance.GetErrorInfo(ReturnCode.DesktopConnectorApiError);
                    if (desktopConnectorApiErrorMessage == null)
                    {
                        desktopConnectorApiErrorMessage = new ErrorInfo()
                        {
                            Title = strings.DESKTOPCONNECTOR_EXCEPTION_APIEXCEPTION_TITLE,
                            Text = strings.DESKTOPCONNECTOR_EXCEPTION_APIEXCEPTION_TEXT,
                            HelpText = strings.DESKTOPCONNECTOR_EXCEPTION_APIEXCEPTION_FOOTTEXT,
                            HelpLink = strings.DESKTOPCONNECTOR_EXCEPTION_APIEXCEPTION_FOOTLINK
                        };
                    }
                }
                return desktopConnectorApiErrorMessage;
            }
        }

        private static ErrorInfo noInternetConnectionErrorMessage = null;
        static public ErrorInfo NoInternetConnectionErrorMessage
        {
            get
            {
                if (noInternetConnectionErrorMessage == null)
                {
                    noInternetConnectionErrorMessage = Proxy.Instance.GetErrorInfo(ReturnCode.NoInternetConnectionError);
                    if (noInternetConnectionErrorMessage == null)
                    {
                        // Unlike the other fallbacks, this one sets only Title and Text and leaves
                        // HelpText and HelpLink null, so display code must handle missing help
                        // fields.
                        noInternetConnectionErrorMessage = new ErrorInfo()
                        {
                            Title = strings.DESKTOPCONNECTOR_EXCEPTION_NOTCONNECTED_TITLE,
                            Text = strings.DESKTOPCONNECTOR_EXCEPTION_NOTCONNECTED_TEXT
                        };
                    }
                }
                // Cached like the others, even though its fallback is partial.
                return noInternetConnectionErrorMessage;
            }
        }

        private static ErrorInfo userNotEntitledMessage = null;
        static public ErrorInfo UserNotEntitledMessage
        {
            get
            {
                if (userNotEntitledMessage == null)
                {
                    // Keyed on ReturnCode.UserNotEntitled, which lacks the Error suffix of the
                    // other codes; the caching is identical.
                    userNotEntitledMessage = Proxy.Instance.GetErrorInfo(ReturnCode.UserNotEntitled);
                    if (userNotEntitledMessage == null)
                    {
                        userNotEntitledMessage = new ErrorInfo()
                        {
                            Title = strings.DESKTOPCONNECTOR_USER_NOT_ENTITLED_TITLE,
                            Text = strings.DESKTOPCONNECTOR_USER_NOT_ENTITLED_TEXT,
                            HelpText = strings.DESKTOPCONNECTOR_USER_NOT_ENTITLED_FOOTTEXT,
                            HelpLink = strings.DESKTOPCONNECTOR_USER_NOT_ENTITLED_FOOTLINK
                        };
                    }
                }
                // After the first call this returns the cached object without asking Proxy again.
                return userNotEntitledMessage;
            }
        }
    }
}
