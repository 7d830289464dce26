/*
 * Carries the render job that changed status or was removed to RenderJobManager's event handlers,
 * and rejects a null job when constructed.
 */
using System;
using Autodesk.AutoCAD.WebServices.Clients.RaaS;
using Autodesk.AutoCAD.WebServices.CloudRender.Data;

namespace Autodesk.AutoCAD.WebServices.CloudRender
{
    public class RenderJobEventArgs : System.EventArgs
    {
        public RenderJob RenderJob
        {
            get;
            private set;
        }

        public RenderJobEventArgs(RenderJob job)
        {
            if (null == job)
            {
                throw new ArgumentNullException("job");
            }
            RenderJob = job;
        }
    }
}
