/*
 * Exposes static handlers that the home page's JavaScript calls by name; each takes a JSON string
 * argument and answers with a JSON result that ConverterUtils.ToJSONResult builds from a
 * ReturnCode and a message or payload. Drawing, event and sync work goes through the one
 * HomePageInterop object held in the static Interop property, so every handler acts on the same
 * instance. Other handlers read MRU template lists, the help base URL and waypoints, or write test
 * results to a temp folder. Several handlers catch exceptions and turn them into an error code, so
 * the page gets a reply instead of an exception.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using CollaborationUtils;
using Newtonsoft.Json.Linq;
using CollaborationInterop;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using CollaborationJavaScript.Utils;

namespace CollaborationJavaScript
{
    public class HomePageJS
    {
        /// <summary>
        /// Settable, and every handler reads it at call time, so assigning another HomePageInterop
        /// redirects all later calls.
        /// </summary>
        public static HomePageInterop Interop { get; set; } = new HomePageInterop();

        /// <summary>
        /// The argument is ignored. Success carries an empty message; a thrown exception's message
        /// comes back under InternalError. The unbindHomePageEvents handler below follows the same
        /// pattern.
        /// </summary>
        [JavaScriptCallback("bindHomePageEvents")]
        public static string BindHomePageEvents(string args)
        {
            try
            {
                Interop.BindEvents();
                return ConverterUtils.ToJSONResult(ReturnCode.Success, string.Empty);
            }
            catch (System.Exception ex)
            {
                return ConverterUtils.ToJSONResult(ReturnCode.InternalError, ex.Message);
            }
        }

        [JavaScriptCallback("unbindHomePageEvents")]
        public static string UnbindHomePageEvents(string args)
        {
            try
            {
                Interop.UnbindEvents();
                return ConverterUtils.ToJSONResult(ReturnCode.Success, string.Empty);
            }
            catch (System.Exception ex)
            {
                return ConverterUtils.ToJSONResult(ReturnCode.InternalError, ex.Message);
            }
        }

        [JavaScriptCallback("acLogin")]
        public static string AcLogin(string args)
        {
            try
            {
                // Sign-in is attempted only when the current login is not valid, so an already
                // valid session returns Success without prompting.
                bool ret = WSUtils.IsLoginValid();
                if(!ret)
                    ret = WSUtils.Login();
                // A failed sign-in is reported as InternalError with an empty message. Thrown
                // errors carry their message instead.
                return ConverterUtils.ToJSONResult(ret ? ReturnCode.Success : ReturnCode.InternalError, string.Empty);
            }
            catch (System.Exception ex)
            {
                return ConverterUtils.ToJSONResult(ReturnCode.InternalError, ex.Message);
            }
        }

        [JavaScriptCallback("openDrawing")]
        public static string OpenDrawing(string args)
        {
            try
            {
                // The anonymous object only gives the deserializer the expected field names and
                // types for the JSON argument.
                var argsData = new { fileName = "", forReadOnly = false };
                var jsonData = Newtonsoft.Json.JsonConvert.DeserializeAnonymousType(args, argsData);
                // The value from Interop.OpenDrawing is passed on directly as the ReturnCode, so
                // its codes reach the page unchanged.
                return ConverterUtils.ToJSONResult(Interop.OpenDrawing(jsonData.fileName, jsonData.forReadOnly), string.Empty);
            }
            catch (System.Exception ex)
            {
                // Every failure while parsing or opening is reported as FailedOpenFileError, not
                // InternalError.
                return ConverterUtils.ToJSONResult(ReturnCode.FailedOpenFileError, ex.Message);
            }
        }

        [JavaScriptCallback("createDrawingFromTemplateDlg")]
        public static string CreateDrawingFromTemplateDlg(string argsMsg)
        {
            // Both outcomes report Success and only the message differs, so the page does not
            // treat a false return as an error. On success, the updateMRUTemplates handler is
            // called directly. Its JSON result is discarded, so an MRU update failure does not
            // change this reply.
            bool success = Interop.CreateDrawingFromTemplate();
            if(success)
            {
                UpdateMRUTemplates("");
                return ConverterUtils.ToJSONResult(ReturnCode.Success, "Drawing created.");
            }
            else
            {
                return ConverterUtils.ToJSONResult(ReturnCode.Success, "Aborted by user.");
            }            
        }

        [JavaScriptCallback("getMRUTemplates")]
        public static string GetMRUTemplates(string argsMsg)
        {
            var mruList = MRUTemplates.GetList();
            // A null list means the MRU could not be read. An empty list still gives Success with
            // an empty array.
            if (mruList == null) return ConverterUtils.ToJSONResult(ReturnCode.InternalError, "Failed to read templates from MRU");
            // Paths no longer on disk are dropped. Each remaining path becomes {name, fullPath};
            // for example, C:\T\a.dwt gives name "a.dwt".
            var result = new JArray(
                mruList
                .Where(w => File.Exists(w))
                .Select(s =>
                {
                    return new JObject {
                        new JProperty("name", Path.GetFileName(s)),
                        new JProperty("fullPath", s),
                    };
                }));

            return ConverterUtils.ToJSONResult(ReturnCode.Success, result);
        }

        [JavaScriptCallback("getSharedMRUTemplates")]
        public static string GetSharedMRUTemplates(string argsMsg)
        {
            // Same shape and filtering as getMRUTemplates, but reads the shared list.
            var mruList = MRUTemplates.GetSharedList();
            if (mruList == null) return ConverterUtils.ToJSONResult(ReturnCode.InternalError, "Failed to read templates from MRU");
            var result = new JArray(
                mruList
                .Where(w => File.Exists(w))
                .Select(s =>
                {
                    return new JObject {
                        new JProperty("name", Path.GetFileName(s)),
                        new JProperty("fullPath", s),
                    };
                }));

            return ConverterUtils.ToJSONResult(ReturnCode.Success, result);
        }
        
        [JavaScriptCallback("updateMRUTemplates")]
        public static string UpdateMRUTemplates(string argsMsg = "")
        {
            // The message from TryUpdate is shown only on failure; on success a fixed text
            // replaces it.
            var ret = CollaborationInterop.MRUTemplates.TryUpdate(out string msg);
            var result = ret ? ReturnCode.Success : ReturnCode.InternalError;
            return ConverterUtils.ToJSONResult(result, result == ReturnCode.Success ? "Template has been added to MRU List" : msg);
        }

        /// <summary>
        /// Gets the base URL of online help.
        /// </summary>
        /// <param name="argsMsg">Ignored.</param>
        /// <returns>JSON wrapped results: {url:&lt;base url&gt;}</returns>
        [JavaScriptCallback("getHelpBaseUrl")]
        public static string GetHelpBaseUrl(string argsMsg)
        {
            string re = CollaborationInterop.RegistryUtils.GetHelpBaseUrl();
            // Adds a trailing slash so the page can append relative paths. For example, ".../help"
            // becomes ".../help/", while a URL already ending in "/" is left unchanged.
            if (!re.EndsWith("/", StringComparison.Ordinal)) re += "/";
            var w = new JObject();
            w.Add(new JProperty("url", re));
            return ConverterUtils.ToJSONResult(ReturnCode.Success, w);
        }

        /// <summary>
        /// Marks a waypoint as reached
        /// </summary>
        [JavaScriptCallback("waypointReached")]
        public static string WaypointReached(string args)
        {
            try
            {
                // Parse reports failure through a non-empty message rather than an exception, so
                // the waypoint is marked reached only when the message is empty.
                var waypoint = WayPointUtils.Parse(args, out string message);
                if (string.IsNullOrEmpty(message))
                {
                    waypoint.reached();
                }
                else
                {
                    return ConverterUtils.ToJSONResult(ReturnCode.InternalError, message);
                }
                return ConverterUtils.ToJSONResult(ReturnCode.Success, string.Empty);
            }
            catch (System.Exception ex)
            {
                return ConverterUtils.ToJSONResult(ReturnCode.InternalError, ex.Message);
            }
        }

        /// <summary>
        /// Write testcase result to file
        /// Its used by front-end JST to report results to outside test project
        /// </summary>
        /// <param name="args"> test case JObject {fileName, append, testResult}</param>
        [JavaScriptCallback("writeTestResult")]
        public static string WriteTestResult(string args)
        {
            // Parsed as dynamic so that fileName, append and testResult can be read as properties
            // of the JSON object.
            dynamic testCase = JObject.Parse(args);

            var resultDir = Path.Combine(Path.GetTempPath(), @"JSTestHomePage\\logs");
            if (!Directory.Exists(resultDir)) Directory.CreateDirectory(resultDir);
            // Path.GetFileName strips any directories from the given name, so the file always
            // lands in the temp logs folder; for example, "sub/run1.json" becomes "run1.json".
            var resultPath = Path.Combine(resultDir, Path.GetFileName(testCase.fileName.ToString()));
            bool append = testCase.append;

            try
            {
                JArray result;
                // When append is true and the file exists, the array already in it is extended.
                // Otherwise a new array holding only this result overwrites the file.
                if (File.Exists(resultPath) && append)
                {
                    result = JArray.Parse(File.ReadAllText(resultPath));
                }
                else
                {
                    result = new JArray();
                }
                result.Add(JObject.FromObject(testCase.testResult));
                File.WriteAllText(resultPath, result.ToString());
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                ConverterUtils.ToJSONResult(ReturnCode.InternalError, ex.Message);
            }
            return ConverterUtils.ToJSONResult(ReturnCode.Success, string.Empty);
        }
        /// <summary>
        /// Not a JavaScript callback. It lets C# callers reach the shared Interop's sync directly.
        /// </summary>
        public static void syncIfFileInDocDrives(string fileName, bool forceSync)
        {
            Interop.syncIfFileInDocDrives(fileName, forceSync);
        }
    }
}
