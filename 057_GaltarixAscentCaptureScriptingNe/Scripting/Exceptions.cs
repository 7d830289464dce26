using System;
#if NETSCRIPTING
using IndexField = Galtarix.Capture.CaptureModule.InteropServices.IIndexField;

namespace Galtarix.AscentCapture.NetScripting
#else
using IndexField = Galtarix.AscentCaptureModule.IndexField;

namespace Galtarix.AscentCapture.Scripting
#endif
{
    /// <summary>
    /// Thrown by a script when a value is not valid: the host keeps the user on the active field and
    /// shows the message.
    /// </summary>
    public class ValidationErrorException : Exception
    {
        public ValidationErrorException(string strMessage, IndexField oActiveField = null) : base(strMessage)
        {
            ActiveField = oActiveField;
        }

        public IndexField ActiveField { get; }
    }

    /// <summary>Thrown by a script to reject the document or folder and skip it.</summary>
    public class RejectAndSkipDocumentException : Exception
    {
        public RejectAndSkipDocumentException(string strMessage) : base(strMessage)
        {
        }
    }

    /// <summary>Thrown by a script on an error that ends the batch's processing.</summary>
    public class FatalErrorException : Exception
    {
        public FatalErrorException(string strMessage) : base(strMessage)
        {
        }
    }

    /// <summary>Marks a script class whose field events are not raised when its document is closed.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class SuppressFieldEventsOnDocCloseAttribute : Attribute
    {
        public SuppressFieldEventsOnDocCloseAttribute(bool bSuppress)
        {
            SuppressFieldEventsOnDocClose = bSuppress;
        }

        public bool SuppressFieldEventsOnDocClose { get; }
    }

    /// <summary>Binds a FieldScript variable of a document or folder script to the index field it names.</summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class IndexFieldVariableAttribute : Attribute
    {
        public IndexFieldVariableAttribute(string strName)
        {
            Name = strName;
        }

        public string Name { get; }
    }
}
