/*
 * Adds connection-point properties to the cursor tooltip while the pointer hovers over entities.
 * TurnOn attaches PointMonitorHandler to the editor of every open document. It also hooks document
 * creation and destruction, so documents opened later get the handler and closing ones drop it.
 * TurnOff undoes each of these subscriptions. On each point-monitor event, the handler takes the
 * first object id of each picked path. If that object is a block reference that
 * ConnectionPointReferenceUtil reports as valid, it appends a header and one line per visible
 * property.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
namespace Autodesk.Interop.ConnectionPoint
{
    class Tooltips
    {
        /// <summary>
        /// This flag makes TurnOn and TurnOff idempotent; a repeated += would fire the handler
        /// twice per cursor move.
        /// </summary>
        private static bool m_bIsOn = false;
        public static bool IsOn { get { return m_bIsOn; } }

        public static void TurnOn()
        {
            if (m_bIsOn) return;

            foreach (Document doc in Application.DocumentManager)
            {
                doc.Editor.PointMonitor += new PointMonitorEventHandler(PointMonitorHandler);
            }

            // Documents opened after TurnOn are covered here rather than by the loop above.
            Application.DocumentManager.DocumentCreated += new DocumentCollectionEventHandler(DocumentCreateHandler);
            Application.DocumentManager.DocumentToBeDestroyed += new DocumentCollectionEventHandler(DocumentToBeDestroyedHandler);

            m_bIsOn = true;
        }

        public static void TurnOff()
        {
            if (!m_bIsOn) return;

            foreach (Document doc in Application.DocumentManager)
            {
                // A freshly created delegate still removes the earlier one, because delegate
                // equality compares the target method and both point to the same static method.
                doc.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitorHandler);
            }
            Application.DocumentManager.DocumentCreated -= new DocumentCollectionEventHandler(DocumentCreateHandler);
            Application.DocumentManager.DocumentToBeDestroyed -= new DocumentCollectionEventHandler(DocumentToBeDestroyedHandler);

            m_bIsOn = false;
        }

        static void DocumentCreateHandler(object sender, DocumentCollectionEventArgs args)
        {
            args.Document.Editor.PointMonitor += new PointMonitorEventHandler(PointMonitorHandler);
        }

        static void DocumentToBeDestroyedHandler(object sender, DocumentCollectionEventArgs args)
        {
            args.Document.Editor.PointMonitor -= new PointMonitorEventHandler(PointMonitorHandler);
        }

        static void PointMonitorHandler(object sender, PointMonitorEventArgs args)
        {
            FullSubentityPath[] paths = args.Context.GetPickedEntities();

            if (paths.Length != 0)
            {
                using (Transaction trans = Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction())
                {
                    try
                    {
                        foreach (FullSubentityPath path in paths)
                        {
                            // Only the first id of each path is checked, so a block nested inside
                            // another reference is tested through that first container.
                            BlockReference br = trans.GetObject(path.GetObjectIds()[0], OpenMode.ForRead) as BlockReference;

                            if (br != null)
                            {
                                ConnectionPointReferenceUtil cpRefUtil = new ConnectionPointReferenceUtil(br);
                                if (cpRefUtil.IsValid)
                                {
                                    string strTooltips = LocalResources.IDS_ABC_TOOLTIP;

                                    // Keys in this list are skipped when building the tooltip
                                    // text.
                                    StringCollection hiddenProperties = ConnectorUtils.GetHiddenProperties();
                                    foreach (KeyValuePair<string, string> item in cpRefUtil.GetProperties())
                                    {
                                        if (hiddenProperties.Contains(item.Key)) continue;
                                        // For example, a property "Pipe Size" with value "4" adds
                                        // a new line reading "Pipe Size:  4".
                                        strTooltips += string.Format("\n{0}:  {1}", item.Key, item.Value);
                                    }
                                    args.AppendToolTipText(strTooltips);
                                }
                            }
                        }
                    }
                    catch
                    {
                    }
                    finally
                    {
                        // Exceptions are swallowed so an error never escapes the point-monitor
                        // event, and the read-only transaction is committed either way.
                        trans.Commit();
                    }
                }
            }
        }
    }
}
