/*
 * Exposes Desktop Connector drive queries to JavaScript through a single lazily created drive
 * object. Each callback parses its JSON argument on a thread-pool task and runs its query through
 * Execute, which opens a connector wrapper, checks that the connector is available, and turns
 * exceptions into JSON result codes. The listing callbacks pass raw items to
 * ConvertItemsWithExtraInfomation, which fetches properties and lock states in batches. A shared
 * bag of cancellation token sources lets a new folder listing, or a press of Escape, cancel work
 * still in flight. The thumbnail and property callbacks reuse a token from that bag rather than
 * registering their own.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.DesktopConnector.API;
using CollaborationJavaScript.Models;
using CollaborationJavaScript.Utils;
using CollaborationUtils;
using DesktopConnectorInterop;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;

namespace CollaborationJavaScript
{
    /// <summary>
    /// Drive of type BIMDocs whose callbacks all reach the connector through Instance, so they
    /// share one drive and one set of cancellation sources.
    /// </summary>
    public class DocsDriveJS : DesktopConnectorDrive
    {
        /// <summary>
        /// Win32 key-state query: the result is nonzero when the key is down now or was pressed
        /// since the previous call.
        /// </summary>
        [DllImport("User32.dll")]
        public static extern short GetAsyncKeyState(int vKey);

        /// <summary>
        /// Private, so the only instance is the one built by the Lazy below. The drive type it sets
        /// selects the property definitions used by every query.
        /// </summary>
        private DocsDriveJS() : base()
        {
            DriveType = DriveType.BIMDocs;
        }

        /// <summary>
        /// Lazy&lt;T&gt; with the default mode is thread-safe, so concurrent first callbacks still
        /// share a single instance.
        /// </summary>
        private static readonly Lazy<DocsDriveJS> lazy = new Lazy<DocsDriveJS>(() => new DocsDriveJS());
        public static DocsDriveJS Instance { get { return lazy.Value; } }

        #region Methods
        /// <summary>
        /// Returns the connector's web service endpoint and token as JSON. The "ACD" in the
        /// template only fixes the property type for deserialization; when the argument has no
        /// adpPrefix the value is null and the alternate process name is left unchanged.
        /// </summary>
        [JavaScriptCallback("getDesktopConnectorWebServiceInfo")]
        public static async Task<string> getDesktopConnectorWebServiceInfo(string args)
        {
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var obj = JsonConvert.DeserializeAnonymousType(args, new { adpPrefix = "ACD" });
                    if (!string.IsNullOrEmpty(obj.adpPrefix))
                    {
                        dc.setAlternateProcessName(obj.adpPrefix);
                    }

                    var result = dc.GetWebServiceInfo();
                    var jsInfo = new JSWebInfo()
                    {
                        EndPoint = result.Endpoint.ToString(),
                        Token = result.Token
                    };
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, jsInfo.ToJSON());
                });
            });
        }

        /// <summary>
        /// Accounts are the child folders of the drive root. When there is no drive or no root, the
        /// result is still Success, with an empty string as its payload.
        /// </summary>
        [JavaScriptCallback("listAccounts")]
        public static async Task<string> GetAccounts(string args)
        {
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var resultJSON = "";
                    var drive = Instance.Drive;
                    if (drive != null && drive.Root != null)
                    {
                        var accounts = dc.GetChildFolders(drive.Root.Id);
                        resultJSON = Instance.ConvertItemsWithExtraInfomation(dc, accounts).ToJSON();
                    }
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, resultJSON);
                });
            });
        }

        /// <summary>
        /// Returns the drive's workspace location, or an empty string when there is no drive.
        /// </summary>
        [JavaScriptCallback("getWorkspaceRootFolder")]
        public static async Task<string> GetWorkspaceRootFolder(string args)
        {
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var resultJSON = string.Empty;
                    var drive = Instance.Drive;
                    if (drive != null)
                    {
                        resultJSON = drive.WorkspaceLocation;
                    }
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, resultJSON.ToJSON());
                });
            });
        }

        /// <summary>
        /// The id must map to a one-segment path. For example, "Acct" splits into one part and
        /// passes, while "Acct\Proj" splits into two and is rejected with InputParameterInvalid.
        /// </summary>
        [JavaScriptCallback("listProjectsByAccount")]
        public static async Task<string> GetProjectsByAccount(string args)
        {
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var obj = JsonConvert.DeserializeAnonymousType(args, new { id = "" });
                    if (ConverterUtils.ConvertIdToPath(obj.id).Split('\\').Length != 1)
                    {
                        return ConverterUtils.ToJSONResult(ReturnCode.InputParameterInvalid, "Parameter Error: id is not about an account.");
                    }

                    var Projs = dc.GetFolderContents(Instance.Drive.Id, obj.id);
                    var result = Instance.ConvertItemsWithExtraInfomation(dc, Projs);
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, result.ToJSON());
                });
            });
        }

        /// <summary>
        /// Same check as for projects, but the path must have exactly two segments (account, then
        /// project), so "Acct\Proj" passes and "Acct" fails.
        /// </summary>
        [JavaScriptCallback("listTopFoldersByProject")]
        public static async Task<string> GetTopFoldersByProject(string args)
        {
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var obj = JsonConvert.DeserializeAnonymousType(args, new { id = "" });
                    if (ConverterUtils.ConvertIdToPath(obj.id).Split('\\').Length != 2)
                    {
                        return ConverterUtils.ToJSONResult(ReturnCode.InputParameterInvalid, "Parameter Error: id is not about an account's project.");
                    }

                    var rootfolders = dc.GetFolderContents(Instance.Drive.Id, obj.id);
                    var result = Instance.ConvertItemsWithExtraInfomation(dc, rootfolders);
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, result.ToJSON());
                });
            });
        }

        /// <summary>
        /// Cancels every registered task before registering its own source, so a newer listing
        /// supersedes older listings, thumbnails and property reads. The token passed to Task.Run
        /// only stops a task that has not started yet. Once the body is running,
        /// ConvertItemsWithExtraInfomation sees cancellation through mainTaskCancellationToken,
        /// which after the drain normally returns this call's token.
        /// </summary>
        [JavaScriptCallback("listFolderContents")]
        public static async Task<string> GetFolderContents(string args)
        {
            cancelExistingTasks();
            CancellationToken cancellationToken = newTaskCancellationToken();

            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var obj = JsonConvert.DeserializeAnonymousType(args, new { id = "" });
                    var items = dc.GetFolderContents(Instance.Drive.Id, obj.id);
                    var result = Instance.ConvertItemsWithExtraInfomation(dc, items);
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, result.ToJSON());
                });
            },
            cancellationToken);
        }

        [JavaScriptCallback("listItemsLockStatus")]
        public static async Task<string> GetItemsLockStatus(string args)
        {
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    // A missing "ids" key leaves the token null, so the Select below throws. That
                    // exception is not a JSON or connector exception, so Execute reports it as
                    // DesktopConnectorApiError.
                    var array = JObject.Parse(args).SelectToken("ids");
                    IEnumerable<string> ids = array.Select(s => s.ToObject<string>());

                    var lockStatuses = dc.GetLockStatus(Instance.Drive.Id, ids);
                    // Zip pairs ids and statuses by position and stops at the shorter sequence.
                    // The result is therefore correct only if the connector returns statuses in
                    // the order of the ids.
                    var result = ids.Zip(lockStatuses, (id, status) => status.ToJSObject(id));
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, result.ToJSON());
                });
            });
        }

        /// <summary>
        /// Uses the shared main token instead of registering a new one, so a later folder listing
        /// also cancels pending thumbnails.
        /// </summary>
        [JavaScriptCallback("getItemThumbnail")]
        public static async Task<string> GetItemThumbnail(string args)
        {
            CancellationToken cancelTaskToken = mainTaskCancellationToken();

            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var obj = JsonConvert.DeserializeAnonymousType(args, new { workspacePath = "" });
                    if (string.IsNullOrEmpty(obj.workspacePath) == true)
                    {
                        return ConverterUtils.ToJSONResult(ReturnCode.InputParameterInvalid, "getItemThumbnail: Empty string passed as parameter.");
                    }

                    // The checks on both sides of the shell call let a cancelled request abandon
                    // its result instead of sending a stale thumbnail.
                    cancelTaskToken.ThrowIfCancellationRequested();
                    var thumbnailDataUri = CollaborationInterop.Shell.ThumbnailProvider.GetThumbnail(obj.workspacePath);
                    cancelTaskToken.ThrowIfCancellationRequested();
                    if (!string.IsNullOrEmpty(thumbnailDataUri))
                    {
                        // Only a non-empty result gets the PNG data-URI prefix; an empty result is
                        // returned as it is.
                        thumbnailDataUri = "data:image/png;base64," + thumbnailDataUri;
                    }
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, thumbnailDataUri.ToJSON());
                });
            },
            cancelTaskToken);
        }

        /// <summary>
        /// Resolves the item from its workspace path, then asks for values of only the requested
        /// property id. It does this by filtering the drive's definitions down to that id.
        /// </summary>
        [JavaScriptCallback("getItemProperty")]
        public static async Task<string> GetItemProperty(string args)
        {
            var cancellationToken = mainTaskCancellationToken();
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var obj = JsonConvert.DeserializeAnonymousType(args, new { workspacePath = "", propertyId = "" });
                    if (string.IsNullOrEmpty(obj.workspacePath) || string.IsNullOrEmpty(obj.propertyId))
                    {
                        return ConverterUtils.ToJSONResult(ReturnCode.InputParameterInvalid, "getItemProperty: Empty string passed as parameter.");
                    }
                    cancellationToken.ThrowIfCancellationRequested();
                    var results = dc.GetItemsByWorkspacePaths(new string[] { obj.workspacePath }, false);
                    cancellationToken.ThrowIfCancellationRequested();
                    var propertyDefs = dc.GetPropertyDefinitions(Instance.DriveType);
                    cancellationToken.ThrowIfCancellationRequested();
                    var properties = dc.GetProperties(results.Select(s => s.Item.Id),
                        propertyDefs.Select(s => s.Id).Where(id => id == obj.propertyId),
                        false);
                    cancellationToken.ThrowIfCancellationRequested();
                    // Only the first returned value is sent. If the id matches no definition, or
                    // the item has no value for it, the result is ResourceNotFound.
                    var property = properties.FirstOrDefault();
                    if (property != null)
                    {
                        return ConverterUtils.ToJSONResult(ReturnCode.Success, property.ToJSObject().ToJSON());
                    }
                    return ConverterUtils.ToJSONResult(ReturnCode.ResourceNotFound, "getItemProperty: Property not found: " + obj.propertyId);
                });
            },
            cancellationToken);
        }

        /// <summary>
        /// A null definition list is reported as an expected connector error rather than as an
        /// empty success.
        /// </summary>
        [JavaScriptCallback("listItemPropertyDefinitions")]
        public static async Task<string> GetItemPropertyDefinitions(string arg)
        {
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var properties = dc.GetPropertyDefinitions(Instance.DriveType);
                    if (properties == null)
                    {
                        return ConverterUtils.ToJSONResult(ReturnCode.DesktopConnectorApiExpectedError, "Failed to get property definitions.");
                    }
                    var result = properties.ToJSObjects();
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, result.ToJSON());
                });
            });
        }

        /// <summary>
        /// Calls the static workspace check, but still goes through Execute so that availability is
        /// checked and errors are mapped the same way as elsewhere.
        /// </summary>
        [JavaScriptCallback("areFilesInDesktopConnectorDrive")]
        public static async Task<string> AreFilesInDesktopConnectorDrive(string args)
        {
            return await Task.Run(() =>
            {
                return Instance.Execute((dc) =>
                {
                    var array = JObject.Parse(args).SelectToken("filePaths");
                    var filePaths = array.Select(s => s.ToObject<string>());
                    var areFiles = DesktopConnectorApiWrapper.AreFilesInWorkspace(filePaths);
                    return ConverterUtils.ToJSONResult(ReturnCode.Success, areFiles.ToJSON());
                });
            });
        }

        #region Utils

        /// <summary>
        /// Converts raw items into JS items. It sends one batch property query for all items and,
        /// for locked files, one batch lock-status query. Files reachable on the server come first
        /// in the result, followed by the remaining items. Files are cut short when the task is
        /// cancelled, while the remaining items are always appended.
        /// </summary>
        IEnumerable<JSItem> ConvertItemsWithExtraInfomation(DesktopConnectorApiWrapper dc, IEnumerable<Item> items)
        {
            // Taken before any query, so an Escape press or a later listing call can stop the
            // loops below.
            var cancelTaskToken = mainTaskCancellationToken();

            var propertyDefs = dc.GetPropertyDefinitions(DriveType);

            string localStateId = "LocalState";
            JSPropertyValue lazyLoadLocalStateProperty = null;
            // LocalState is dropped from the batch query. Every file instead gets the same
            // placeholder value, one shared object marked LazyLoad, so the client can request that
            // property later.
            var localStatePropertyDef = propertyDefs.Find(def => def.Id == localStateId);
            //The local state property is not queried here; it is marked for lazy loading instead
            if (localStatePropertyDef != null)
            {
                propertyDefs.Remove(localStatePropertyDef);
                lazyLoadLocalStateProperty = new JSPropertyValue();
                lazyLoadLocalStateProperty.LazyLoad = true;
            }

            // One property query covers every item and every remaining definition.
            var propertyValues = dc.GetProperties(items.Select(s => s.Id),
                propertyDefs.Select(s => s.Id),
                false);

            // Values are grouped by relative path, which is the only key used to match values back
            // to their items. For example, three values for "A\b.dwg" end up in a single list
            // under that key.
            var propertyValuesDict = new Dictionary<string, List<PropertyValue>>();
            foreach (var pv in propertyValues)
            {
                if (!propertyValuesDict.ContainsKey(pv.RelativePath))
                {
                    List<PropertyValue> list = new List<PropertyValue>();
                    list.Add(pv);
                    propertyValuesDict.Add(pv.RelativePath, list);
                }
                else
                {
                    propertyValuesDict[pv.RelativePath].Add(pv);
                }
            }

            // Only files that are on the server get lock handling. Folders and files not on the
            // server go to the second list and are emitted without a LockStatus.
            var itemsNeedLoadProperties = new List<Item>();
            var itemsFolder = new List<Item>();
            foreach (var i in items)
            {
                if (i.IsOnServer == true && i.IsFolder == false)
                {
                    itemsNeedLoadProperties.Add(i);
                }
                else
                {
                    itemsFolder.Add(i);
                }
            }

            var results = new List<JSItem>();

            // Pairs each locked JS item with its item id, so that the later batch lock query can
            // fill in the real status.
            var lockedItems = new List<Tuple<JSItem, ItemId>>();
            foreach (var i in itemsNeedLoadProperties)
            {
                // Files for which GetProperties returned nothing are skipped, as in the folder
                // loop below.
                if (!propertyValuesDict.ContainsKey(i.RelativePath))
                    continue;
                var jsItem = i.ToJSObject();

                jsItem.Properties = propertyValuesDict[i.RelativePath]
                    .ToJSObjects();

                if (lazyLoadLocalStateProperty != null)
                {
                    jsItem.Properties[localStateId] = lazyLoadLocalStateProperty;
                }
                //Initialize Lock Status
                jsItem.LockStatus = new JSLockStatus();
                // Files default to NotLocked. A true IsLocked property switches the file to a
                // placeholder state until the detailed lock query runs.
                jsItem.LockStatus.State = "NotLocked";

                if (jsItem.Properties.ContainsKey("IsLocked"))
                {
                    // The `as bool?` cast turns a missing or non-boolean value into null, which is
                    // treated as not locked.
                    if ((jsItem.Properties["IsLocked"].Value as bool? == true))
                    {
                        lockedItems.Add(Tuple.Create(jsItem, i.Id));
                        jsItem.LockStatus.State = "LockedWithNoInformation";
                    }
                }
                results.Add(jsItem);

                // Escape cancels every registered source. That normally includes the token checked
                // just below, which then ends the loop.
                if (isESCPressed())
                {
                    cancelExistingTasks();
                }

                //Exit while an item timeout
                if (cancelTaskToken.IsCancellationRequested == true)
                {
                    // Files not yet reached are left out of the results entirely. The folder loop
                    // further down still runs.
                    break;
                }
            }
            //Get correct LockStatus for those return LockedWithNoInformation
            if (lockedItems.Count > 0 && (cancelTaskToken.IsCancellationRequested == false))
            {
                // Skipped entirely after cancellation, so files flagged as locked keep the
                // LockedWithNoInformation state.
                var lockStatuses = dc.GetLockStatus(lockedItems.Select(s => s.Item2).AsEnumerable());
                foreach (var lockedItem in lockedItems)
                {
                    if (isESCPressed())
                    {
                        cancelExistingTasks();
                    }

                    //Exit while an item timeout
                    if (cancelTaskToken.IsCancellationRequested == true)
                    {
                        break;
                    }

                    // Matches each status by ItemId. When no status matches, the placeholder state
                    // stays in place.
                    var status = lockStatuses.Where(lockItem => lockedItem.Item2.Equals(lockItem.ItemId)).ToList();
                    if (status.Count > 0)
                    {
                        // The id given to the lock status is rebuilt from the item's relative
                        // path.
                        lockedItem.Item1.LockStatus = status[0].ToJSObject(ConverterUtils.ConvertPathToId(lockedItem.Item1.RelativePath));
                    }
                }
            }

            // Not checked for cancellation, so folders and non-server items are always appended
            // after whatever files were processed.
            foreach (var i in itemsFolder)
            {
                //GetProperties API might return no properties for some items (eg. item not belong to specified drive)
                //          Just ignore those items
                if (!propertyValuesDict.ContainsKey(i.RelativePath))
                    continue;
                var jsItem = i.ToJSObject();
                jsItem.Properties = propertyValuesDict[i.RelativePath].ToJSObjects();

                results.Add(jsItem);
            }
            return results;
        }

        /// <summary>
        /// Runs func with a wrapper that the using block disposes on every exit path.
        /// GetAvailability runs first, so connector problems surface as DesktopConnectorException
        /// and are mapped to their codes. Malformed arguments raise JsonException (including
        /// JObject.Parse errors) and become InputParameterInvalid.
        /// </summary>
        private string Execute(Func<DesktopConnectorApiWrapper, string> func)
        {
            try
            {
                using (var dc = Instance.getDesktopConnectorWrapper())
                {
                    dc.GetAvailability();
                    return func(dc);
                }
            }
            catch (JsonException exc)
            {
                return ConverterUtils.ToJSONResult(ReturnCode.InputParameterInvalid, exc.Message);
            }
            catch (DesktopConnectorException exc)
            {
                return ConverterUtils.ToJSONResult(exc.Code, ToErrorJson(exc.Code, exc.Error));
            }
            catch (TaskCanceledException tce)
            {
                throw tce;
            }
            catch (OperationCanceledException oce)
            {
                throw oce;
            }
            catch
            {
                return ConverterUtils.ToJSONResult(ReturnCode.DesktopConnectorApiError, DesktopConnectorInterop.Resources.strings.DESKTOPCONNECTOR_EXCEPTION_APIEXCEPTION_TEXT);
            }
        }

        /// <summary>
        /// Overwrites the Text of the ErrorInfo passed in with a localized message for known codes;
        /// any other code uses the enum name. The object passed in is changed, not copied.
        /// </summary>
        private static string ToErrorJson(ReturnCode errorCode, ErrorInfo errorInfo)
        {
            switch (errorCode)
            {
                case ReturnCode.DesktopConnectorRequiresUpdateError:
                case ReturnCode.DesktopConnectorForcedUpdateError:
                    errorInfo.Text = DesktopConnectorInterop.Resources.strings.DesktopConnectorRequireUpdateText;
                    break;

                case ReturnCode.DesktopConnectorNotRunningError:
                    errorInfo.Text = DesktopConnectorInterop.Resources.strings.DesktopConnectorNotRunningText;
                    break;

                case ReturnCode.DesktopConnectorNotInstalledError:
                    errorInfo.Text = DesktopConnectorInterop.Resources.strings.DesktopConnectorNotInstalledText;
                    break;

                case ReturnCode.DesktopConnectorApiError:
                    errorInfo.Text = DesktopConnectorInterop.Resources.strings.DESKTOPCONNECTOR_EXCEPTION_APIEXCEPTION_TEXT;
                    break;

                case ReturnCode.NoInternetConnectionError:
                    errorInfo.Text = DesktopConnectorInterop.Resources.strings.DESKTOPCONNECTOR_EXCEPTION_NOTCONNECTED_TEXT;
                    break;

                case ReturnCode.UserNotEntitled:
                    errorInfo.Text = DesktopConnectorInterop.Resources.strings.DESKTOPCONNECTOR_USER_NOT_ENTITLED_TEXT;
                    break;

                default:
                    errorInfo.Text = errorCode.ToString();
                    break;

            }
            return errorInfo.ToJSON();
        }

        #region Task Cancellation Utilities.
        /// <summary>
        /// Shared by all callbacks and by every call to ConvertItemsWithExtraInfomation. A
        /// ConcurrentBag keeps no defined order.
        /// </summary>
        private static readonly ConcurrentBag<CancellationTokenSource> _cancelTokenSources = new ConcurrentBag<CancellationTokenSource>();

        /// <summary>
        /// Takes and cancels sources until the bag is empty. Drained sources are removed, so later
        /// token requests create fresh ones. TryTake can come back empty when another thread wins
        /// the race, hence the null check. The method returns true in every case.
        /// </summary>
        public static bool cancelExistingTasks()
        {
            while (!_cancelTokenSources.IsEmpty)
            {
                CancellationTokenSource cts = null;
                _cancelTokenSources.TryTake(out cts);
                if (cts != null)
                {
                    cts.Cancel();
                };
            }
            return true;
        }

        /// <summary>
        /// Registers a new source so that the next cancelExistingTasks cancels it.
        /// </summary>
        public static CancellationToken newTaskCancellationToken()
        {
            var cancellationToken = new CancellationTokenSource();
            _cancelTokenSources.Add(cancellationToken);
            return cancellationToken.Token;
        }

        /// <summary>
        /// Returns the token of the element at index 0 of a snapshot. Because the bag is unordered,
        /// which source that is depends on the bag's internal order. When the bag is empty, a new
        /// source is registered and its token is returned.
        /// </summary>
        public static CancellationToken mainTaskCancellationToken()
        {
            // Return the cancellation token of the first task.
            if (_cancelTokenSources.Count > 0)
            {
                return _cancelTokenSources.ToArray()[0].Token;
            }
            // There are no current tasks, so return a new token.
            else
            {
                return newTaskCancellationToken();
            }
        }

        public bool isESCPressed()
        {
            // 0x1B is the standard Windows virtual-key code for Escape.
            const int VK_ESCAPE = 0x1B;
            //Detects whether or not Escape key is pressed
            return ((DocsDriveJS.GetAsyncKeyState(VK_ESCAPE)) != 0);
        }

        #endregion

        #endregion

        #endregion
    }
}
