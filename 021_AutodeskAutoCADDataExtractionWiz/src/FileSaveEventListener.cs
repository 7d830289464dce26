/*
 * Watches one AutoCAD document's command events and reacts only to SAVEAS. When that command ends,
 * fails or is cancelled, the listener unhooks all three handlers. After a successful end, it also
 * queues the data extraction command, but only if the drawing now has a title. Passing a document
 * to the constructor is what subscribes the handlers; a null document leaves the object inert.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DataExtractionWizard;

public class FileSaveEventListener
{
    private Document m_doc;

    public FileSaveEventListener(Document doc)
    {
        if (doc == null)
        {
            return;
        }
        m_doc = doc;
        // All three outcomes are hooked because each one, if it is SAVEAS, has to end the
        // subscription.
        m_doc.CommandCancelled += doc_CommandCancelled;
        m_doc.CommandEnded += doc_CommandEnded;
        m_doc.CommandFailed += doc_CommandFailed;
    }

    private void doc_CommandEnded(object sender, CommandEventArgs e)
    {
        if (string.Compare(e.GlobalCommandName, "Saveas", StringComparison.OrdinalIgnoreCase) == 0)
        {
            // Unhooks first, so this listener fires for only one SAVEAS.
            Remove();
            // The system variable is cast to short; a nonzero DWGTITLED means the drawing now has
            // a name.
            if ((short)Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("DWGTITLED") != 0)
            {
                LaunchDxCommand();
            }
        }
    }

    private void doc_CommandFailed(object sender, CommandEventArgs e)
    {
        if (string.Compare(e.GlobalCommandName, "Saveas", StringComparison.OrdinalIgnoreCase) == 0)
        {
            Remove();
        }
    }

    private void doc_CommandCancelled(object sender, CommandEventArgs e)
    {
        if (string.Compare(e.GlobalCommandName, "Saveas", StringComparison.OrdinalIgnoreCase) == 0)
        {
            Remove();
        }
    }

    private void Remove()
    {
        if (m_doc == null)
        {
            return;
        }
        m_doc.CommandCancelled -= doc_CommandCancelled;
        m_doc.CommandEnded -= doc_CommandEnded;
        m_doc.CommandFailed -= doc_CommandFailed;
    }

    private void LaunchDxCommand()
    {
        if (m_doc == null)
        {
            return;
        }
        // The trailing newline submits the command as if it were typed; echoCommand false keeps it
        // off the command line.
        m_doc.SendStringToExecute("_dataextraction\n", activate: true, wrapUpInactiveDoc: false, echoCommand: false);
    }
}
