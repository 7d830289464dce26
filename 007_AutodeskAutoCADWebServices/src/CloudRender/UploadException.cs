/*
 * Exception subclass with no members of its own; its constructors pass an optional message and
 * inner exception to Exception.
 */
using System;

namespace Autodesk.AutoCAD.WebServices.CloudRender
{
    public class UploadException : Exception
    {
        public UploadException()
        {
           
        }

        public UploadException(string errMsg) : base(errMsg)
        { 
        
        }

        public UploadException(string errMsg, Exception innerException) : base(errMsg, innerException)
        {

        } 
    
    }
}
