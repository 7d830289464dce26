// Stand-in for the CAD system's drawing-indexing runtime: the parameters of one indexing job. The
// parameter file (the job's index file) is JSON: {"outputFolder": "...", "extractorTimeout": seconds},
// both optional; a file that isn't there gives the defaults. The job's files go into the output
// folder, by default the folder "output" beside the parameter file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Web.Script.Serialization;

namespace Autodesk.AutoCAD.DwgIndx
{
    public class WorkerParams : IDisposable
    {
        public WorkerParams(string paramFilePath, string mainInputFilePath)
        {
            ParamFilePath = Path.GetFullPath(paramFilePath);
            MainInputFilePath = string.IsNullOrEmpty(mainInputFilePath) ? "" : Path.GetFullPath(mainInputFilePath);
            if (File.Exists(ParamFilePath))
            {
                var values = new JavaScriptSerializer().DeserializeObject(File.ReadAllText(ParamFilePath)) as Dictionary<string, object>;
                if (values == null)
                    throw new InvalidDataException("The parameter file " + ParamFilePath + " is not a JSON object.");
                if (values.TryGetValue("extractorTimeout", out object timeout))
                    IndexParams.ExtractorTimeout = Convert.ToUInt32(timeout);
                if (values.TryGetValue("outputFolder", out object folder))
                    IndexParams.OutputFolder = Convert.ToString(folder);
            }
        }

        public string ParamFilePath { get; }

        public string MainInputFilePath { get; }

        public IndexParams IndexParams { get; } = new IndexParams();

        public string OutputFolderPath => Path.Combine(Path.GetDirectoryName(ParamFilePath), IndexParams.OutputFolder ?? "output");

        public void Dispose()
        {
        }
    }
}
