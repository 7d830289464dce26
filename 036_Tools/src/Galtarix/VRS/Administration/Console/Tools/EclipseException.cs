/*
 * Base for exceptions whose message is built on first read by the subclass's CreateMessage and
 * then cached.
 */
using System;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public abstract class EclipseException : Exception
    {
        protected string m_message = null;

        protected EclipseException(Exception cause)
            : base(null, cause)
        {
        }

        protected EclipseException()
            : base()
        {
        }

        public override string Message
        {
            get
            {
                if (m_message == null)
                {
                    m_message = CreateMessage();
                }

                return m_message;
            }
        }

        protected abstract string CreateMessage();
    }
}
