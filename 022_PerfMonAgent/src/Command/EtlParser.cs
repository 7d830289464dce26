/*
 * Replays an ETW trace file into two results: total I/O time per file name for two named
 * processes, and a tree of regen timings from a provider's Regen/Start and Regen/End events.
 * Callbacks on an ETWTraceEventSource accumulate both in static fields, which ParseEtlFile clears
 * first, so each call replaces the previous call's data. File events feed processEvent and
 * operation-end events close pending requests; regen events nest on a stack, and finished
 * top-level nodes are merged into one tree returned through the out parameter.
 */
using System;
using System.Collections.Generic;
using Microsoft.Diagnostics.Tracing;
using Microsoft.Diagnostics.Tracing.Parsers;
using Microsoft.Diagnostics.Tracing.Parsers.Kernel;
using PerfMonAgent.Utility;
using System.IO;

using System.Xml;
using System.Globalization;

namespace PerfMonAgent.Command
{
  class EtlParser
  {
    /// <summary>
    /// Relative timestamp in ms of the last file I/O event seen from any process; it is set before
    /// the process-name filter runs.
    /// </summary>
    public static double duration = 0;
    /// <summary>
    /// Per file name, the I/O time gathered so far and the requests still open.
    /// </summary>
    static Dictionary<string, FileTimeData> eventData = new Dictionary<string, FileTimeData>();
    /// <summary>
    /// Regens started but not yet ended, innermost on top; finished ones go to the list below only
    /// when nothing else is open.
    /// </summary>
    static Stack<RegenEntry> entityRegenStack = new Stack<RegenEntry>();
    static List<RegenEntry> completedEntityRegens = new List<RegenEntry>();
    /// <summary>
    /// One node of the regen tree, with times in ms; regenStart holds the open start time and is
    /// reset to 0 when the matching end is seen.
    /// </summary>
    public class RegenEntry
    {
      public string blockName = "";
      public double regenStart;
      public double regenTime;
      public int regenCount;
      public List<RegenEntry> children = new List<RegenEntry>();

      /// <summary>
      /// Merge r2.children into the children node that has the same blockName.
      /// If not found, add r2.children to the node.
      /// Update the children node's regenTime and regenCount from r2
      /// </summary>
      /// <param name="r2"></param>
      public void MergeChildsAndSelf(RegenEntry r2)
      {
        // Children are matched by blockName; a match is merged recursively, otherwise r2's child
        // object itself is added. E.g. this has 'A' at 40 ms and r2 has 'A' at 30 ms plus 'B': 'A'
        // becomes 70 ms and 'B' is appended.
        foreach(RegenEntry regenEntry in r2.children)
        {
          bool found = false;

          foreach(RegenEntry targetEntry in children)
          {
            if(regenEntry.blockName == targetEntry.blockName)
            {
              targetEntry.MergeChildsAndSelf(regenEntry);
              found = true;
              break;
            }
          }

          if(found == false)
          {
            children.Add(regenEntry);
          }
        }

        regenTime += r2.regenTime;
        regenCount += r2.regenCount;
      }

      /// <summary>
      /// Stream the regenNode and its children into given XML stream
      /// </summary>
      /// <param name="writer">write XML to this stream</param>
      public void ToXML(XmlWriter writer, CultureInfo culture)
      {
        // Skip if the node takes 100ms or less
        if(regenTime <= 100)
          return;

        writer.WriteStartElement("RegenNode");

        #region Block Name
        if(blockName != "")
        {
          writer.WriteStartElement("Name");
          writer.WriteCData(blockName);
          writer.WriteEndElement();
        }
        #endregion

        #region Regen Time
        writer.WriteStartElement("Time");
        // Times are kept in ms and written in seconds with two decimals; with a culture whose
        // group separator is a comma, 1234567 ms gives '1,234.57', and the Replace turns it into
        // '1234.57'.
        double timeInSec = regenTime / 1000.0;
        writer.WriteCData(timeInSec.ToString("N2", culture).Replace(",", ""));
        writer.WriteEndElement();
        #endregion

        #region Regen Count
        writer.WriteStartElement("Count");
        writer.WriteCData(regenCount.ToString());
        writer.WriteEndElement();
        #endregion

        #region Children
        if(children != null)
        {
          foreach(RegenEntry child in children)
          {
            // Children at 100 ms or less are skipped by their own check, and their subtrees go
            // with them.
            child.ToXML(writer, culture);
          }
        }
        #endregion
        writer.WriteEndElement();
      }
    }
    /// <summary>
    /// cumulativeTime is the I/O time in ms for one file; dataItems maps each open request pointer
    /// to the timestamp at which it was last seen.
    /// </summary>
    class FileTimeData
    {
      public double cumulativeTime = 0;
      public Dictionary<UInt64, Double> dataItems = new Dictionary<UInt64, Double>();
    };

    static void
    processEvent(double ts, UInt64 ip, string filename)
    {
      if(filename == "" || filename == "*") return;

      if(!eventData.ContainsKey(filename))
      {
        eventData.Add(filename, new FileTimeData());
      }

      // A pointer seen again for the same file closes its earlier interval: seen at 5 ms and again
      // at 8 ms adds 3 ms, then the pointer is reopened at 8 ms.
      if(eventData[filename].dataItems.ContainsKey(ip))
      {
        Double e = ts - eventData[filename].dataItems[ip];

        eventData[filename].dataItems.Remove(ip);
        eventData[filename].cumulativeTime += e;
      }

      eventData[filename].dataItems.Add(ip, ts);
    }

    public static List<KeyValuePair<string, double>>
    ParseEtlFile(string fileName, out RegenEntry entityRegenResult)
    {
      entityRegenResult = null;
      List<KeyValuePair<string, double>> fileList = new List<KeyValuePair<string, double>>();

      try
      {
        entityRegenStack.Clear();
        completedEntityRegens.Clear();
        eventData.Clear();
        duration = 0;
        ETWTraceEventSource? source = null;
        using(source = new ETWTraceEventSource(fileName))
        {
          #region Define Events
          source.Kernel.AddCallbackForEvents<FileIOReadWriteTraceData>(delegate (FileIOReadWriteTraceData data)
        {
          duration = data.TimeStampRelativeMSec;
          // Events from processes other than the two named ones are ignored, after duration has
          // been updated.
          if(data.ProcessName != "acad" && data.ProcessName != "acadlt") return;

          processEvent(data.TimeStampRelativeMSec, data.IrpPtr, data.FileName);
        });

          source.Kernel.AddCallbackForEvents<FileIODirEnumTraceData>(delegate (FileIODirEnumTraceData data)
        {
          duration = data.TimeStampRelativeMSec;
          if(data.ProcessName != "acad" && data.ProcessName != "acadlt") return;

          processEvent(data.TimeStampRelativeMSec, data.IrpPtr, data.FileName);
        });

          source.Kernel.AddCallbackForEvents<FileIOCreateTraceData>(delegate (FileIOCreateTraceData data)
        {
          duration = data.TimeStampRelativeMSec;
          if(data.ProcessName != "acad" && data.ProcessName != "acadlt") return;

          processEvent(data.TimeStampRelativeMSec, data.IrpPtr, data.FileName);
        });

          source.Kernel.AddCallbackForEvents<FileIOSimpleOpTraceData>(delegate (FileIOSimpleOpTraceData data)
        {
          duration = data.TimeStampRelativeMSec;
          if(data.ProcessName != "acad" && data.ProcessName != "acadlt") return;

          processEvent(data.TimeStampRelativeMSec, data.IrpPtr, data.FileName);
        });

          source.Kernel.AddCallbackForEvents<FileIOInfoTraceData>(delegate (FileIOInfoTraceData data)
        {
          duration = data.TimeStampRelativeMSec;
          if(data.ProcessName != "acad" && data.ProcessName != "acadlt") return;

          processEvent(data.TimeStampRelativeMSec, data.IrpPtr, data.FileName);
        });

          source.Kernel.AddCallbackForEvents<FileIOOpEndTraceData>(delegate (FileIOOpEndTraceData data)
        {
          duration = data.TimeStampRelativeMSec;
          if(data.ProcessName != "acad" && data.ProcessName != "acadlt") return;

          double ts = data.TimeStampRelativeMSec;
          UInt64 ip = data.IrpPtr;
          // Only the first file holding this request pointer is credited, and only this request
          // is cleared from that file's pending requests.
          foreach(var item in eventData)
          {
            if(item.Value.dataItems.ContainsKey(ip))
            {
              // E.g. a request opened at 10.0 ms and ended at 12.5 ms adds 2.5 ms to that file.
              Double e = ts - item.Value.dataItems[ip];
              item.Value.dataItems.Remove(ip);
              item.Value.cumulativeTime += e;
              break;
            }
          }
        });
          #endregion
          #region Custom Events
          source.Dynamic.AddCallbackForProviderEvent("Autodesk-AutoCAD", "Regen/Start",
          delegate (TraceEvent data)
        {
          string blockName = "";

          // Data1 and data2 should be the block name and layout name seperately
          if(data.EventDataLength != 0)
          {
            try
            {
              // Payload fields are read by name through dynamic binding; if they are missing, the
              // exception is swallowed and whatever blockName holds by then is kept.
              dynamic dynamicData = data;
              blockName = dynamicData.data1;
              string layoutName = dynamicData.data2;

              if(layoutName != "")
              {
                // E.g. 'Door' and 'Model' give 'Door (Model)'; an empty layout name leaves the
                // block name alone.
                blockName = blockName + " (" + layoutName + ")";
              }
            }
            catch(Exception e)
            {
              // The version of AutoCAD doesn't support this feature
            }
          }

          RegenEntry regenEntry = new RegenEntry() { regenStart = data.TimeStampRelativeMSec, blockName = blockName };
          entityRegenStack.Push(regenEntry);
        });

          source.Dynamic.AddCallbackForProviderEvent("Autodesk-AutoCAD", "Regen/End",
              delegate (TraceEvent data)
              {
                // Each end closes the most recently started regen, so starts and ends pair as a
                // nested sequence.
                RegenEntry entry = entityRegenStack.Pop();
                entry.regenCount++;
                entry.regenTime += data.TimeStampRelativeMSec - entry.regenStart;
                entry.regenStart = 0;

                // With nothing left open the regen is top level; otherwise it becomes a child of
                // the regen now on top.
                if(entityRegenStack.Count == 0)
                {
                  completedEntityRegens.Add(entry);
                }
                else
                {
                  // Check if entry is already in parentEntry's children
                  RegenEntry parentEntry = entityRegenStack.Pop();
                  bool found = false;

                  for(int i = 0; i < parentEntry.children.Count; i++)
                  {
                    // A child with the same name is replaced by this entry after folding in its
                    // totals: an existing 'B' with count 1 and 50 ms plus a new 30 ms 'B' leaves
                    // one 'B' with count 2 and 80 ms.
                    if(parentEntry.children[i].blockName == entry.blockName)
                    {
                      RegenEntry sameChild = parentEntry.children[i];
                      parentEntry.children.RemoveAt(i);
                      entry.regenCount += sameChild.regenCount;
                      entry.regenTime += sameChild.regenTime;
                      break;
                    }
                  }

                  parentEntry.children.Add(entry);

                  // Push the updated record back to the stack
                  entityRegenStack.Push(parentEntry);
                }
              });

          #endregion

          // Process reads the whole file and runs the callbacks above in event order before
          // returning.
          source.Process();
          if(completedEntityRegens.Count > 0)
          {
            // Merge all completed regen nodes into the first one
            // However, the running time of these entries might overlap
            RegenEntry parent = completedEntityRegens[0];

            for(int i = 1; i < completedEntityRegens.Count; i++)
            {
              // Every later top-level regen is folded into the first, so its totals become the sum
              // over all of them.
              parent.MergeChildsAndSelf(completedEntityRegens[i]);
            }

            entityRegenResult = parent;
          }
        }

        foreach(KeyValuePair<string, FileTimeData> entry in eventData)
        {
          fileList.Add(new KeyValuePair<string, double>(entry.Key, entry.Value.cumulativeTime / 1000.0));
        }

        // Sort the entries by the cumulative time and return the list
        fileList.Sort(delegate (KeyValuePair<string, double> x, KeyValuePair<string, double> y)
        {
          // Comparing y to x sorts by descending time, so the busiest file comes first.
          return y.Value.CompareTo(x.Value);
        });

        eventData.Clear();
      }
      catch(Exception e)
      {
        // Exception will be thrown if access/parse issues occur during etl processing
        PerfMonAgent.Utility.Logging.ReportException(e);
      }

      // When an exception is caught, the list is returned as it stood at that point, and
      // entityRegenResult may still be null.
      return fileList;
    }
  }
}
