/*
 * A plain holder for an error's title, body text, and optional help text and link.
 */
using System;

namespace CollaborationUtils
{
    public class  ErrorInfo
    {
        public String Title {get; set;}
        public String Text {get; set;}
        public String HelpText {get; set;}
        public String HelpLink {get; set;}
    }
}
