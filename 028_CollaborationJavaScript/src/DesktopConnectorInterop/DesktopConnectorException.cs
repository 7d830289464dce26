using System;
using CollaborationUtils;

namespace DesktopConnectorInterop
{
    /// <summary>
    /// This is the exception raise when an error is return from the API
    /// </summary>
    public class DesktopConnectorException : Exception
    {
        public ReturnCode Code { get; set; }

        public ErrorInfo Error { get; private set; }

        /// <summary>
        /// Maps each known code to its shared cached message; codes without a case get a new empty
        /// ErrorInfo whose fields are all null, so callers must handle a missing title and text.
        /// </summary>
        private static ErrorInfo GetErrorInfo(ReturnCode errorCode)
        {
            ErrorInfo error = null;
            switch (errorCode)
            {
                case ReturnCode.DesktopConnectorApiRequiresUpdateError:
                    error = ErrorMessagesResouces.DesktopConnectorApiRequiresUpdateMessage;
                    break;
                case ReturnCode.DesktopConnectorRequiresUpdateError:
                    error = ErrorMessagesResouces.DesktopConnectorRequireUpdateMessage;
                    break;
                // A forced update shows the same message as an ordinary required update; there is
                // no separate text for it.
                case ReturnCode.DesktopConnectorForcedUpdateError:
                    error = ErrorMessagesResouces.DesktopConnectorRequireUpdateMessage;
                    break;
                case ReturnCode.DesktopConnectorNotRunningError:
                    error = ErrorMessagesResouces.DesktopConnectorNotRunningMessage;
                    break;
                case ReturnCode.DesktopConnectorNotInstalledError:
                    error = ErrorMessagesResouces.DesktopConnectorNotInstalledMessage;
                    break;
                case ReturnCode.DesktopConnectorApiError:
                    error = ErrorMessagesResouces.DesktopConnectorApiErrorMessage;
                    break;
                case ReturnCode.NoInternetConnectionError:
                    error = ErrorMessagesResouces.NoInternetConnectionErrorMessage;
                    break;
                case ReturnCode.UserNotEntitled:
                    error = ErrorMessagesResouces.UserNotEntitledMessage;
                    break;
                default:
                    error = new ErrorInfo();
                    break;
            }
            return error;
        }

        /// <summary>
        /// Create a DesktopConnectorException from an error code
        /// </summary>
        /// <param name="errorCode">the error code information</param>
        public DesktopConnectorException(ReturnCode errorCode)
            : base()
        {
            Code = errorCode;
            Error = GetErrorInfo(errorCode);
        }

        /// <summary>
        /// Create a DesktopConnectorException from an error code and a message
        /// </summary>
        /// <param name="errorCode">the error code information</param>
        /// <param name="message">the error message</param>
        public DesktopConnectorException(ReturnCode errorCode, string message)
            : base(message)
        {
            Code = errorCode;
            Error = GetErrorInfo(errorCode);
        }

        /// <summary>
        /// Create a DesktopConnectorException from an error code and an inner an exception
        /// </summary>
        /// <param name="errorCode">the error code information</param>
        /// <param name="innerException">the inner exception</param>
        public DesktopConnectorException(ReturnCode errorCode, Exception innerException)
            : base(innerException.Message, innerException)
        {
            Code = errorCode;
            Error = GetErrorInfo(errorCode);
        }
    }
}
