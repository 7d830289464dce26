/*
 * Keeps one process-wide list of cloud render jobs and drives each job through its statuses.
 * StartRenderJob registers a job and converts the document to an SPD file, and the converter
 * callback then uploads that file and submits the renderings. Every Status change on a registered
 * job goes through PropertyChanged, which re-evaluates the polling timer, raises
 * RenderJobStatusChanged, and drops Failed or Cancelled jobs from the list. While any job is
 * Rendering, a 10-second timer queries each outstanding rendering and folds the results back into
 * the job status. A login check runs before each remote step, and when it fails every in-progress
 * job is marked UserLoggedOut and removed.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Timers;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.WebServices.Clients.Neon;
using Autodesk.AutoCAD.WebServices.Clients.RaaS;
using Autodesk.AutoCAD.WebServices.CloudRender.Data;
using System.Threading.Tasks;
using Autodesk.AutoCAD.WebServices.Clients.S3;

namespace Autodesk.AutoCAD.WebServices.CloudRender
{
    public class RenderJobManager
    {
        #region Private Fields

        private const double StatusPullInterval = 10000; //10 seconds
        
        /// <summary>
        /// Created eagerly by the static initializer, so Current always returns this one instance.
        /// </summary>
        private static RenderJobManager mInstance = new RenderJobManager();
        /// <summary>
        /// Set for the length of a timer tick, so an overlapping tick returns at once instead of
        /// polling at the same time.
        /// </summary>
        private bool mPullingInProgress;
        private readonly Timer mStatusPullTimer;
        private readonly List<RenderJob> mRenderJobs;
        /// <summary>
        /// Wraps mRenderJobs itself, not a copy, so callers see later additions and removals.
        /// </summary>
        private readonly ReadOnlyCollection<RenderJob> mReadOnlyRenderJobs;

        #endregion
        
        #region Singleton

        public static RenderJobManager Current
        {
            get { return mInstance; }
        }

        private RenderJobManager()
        {
            mRenderJobs = new List<RenderJob>();
            mReadOnlyRenderJobs = new ReadOnlyCollection<RenderJob>(mRenderJobs);
            mStatusPullTimer = new Timer(StatusPullInterval);
            // Once enabled, it fires every StatusPullInterval milliseconds until disabled;
            // UpdateTimerStatus is what turns it on and off.
            mStatusPullTimer.AutoReset = true;
            mStatusPullTimer.Elapsed += OnStatusPullTimerElapsed;
        }

        #endregion

        #region Public Properties and Methods

        public event RenderJobEventHandler RenderJobStatusChanged;

        public event RenderJobEventHandler RenderJobRemoved;

        public ReadOnlyCollection<RenderJob> RenderJobs
        {
            get
            {
                return mReadOnlyRenderJobs;
            }
        }

        public void StartRenderJob(Autodesk.AutoCAD.ApplicationServices.Document doc, RenderJob renderJob)
        {
            if (null == renderJob)
            {
                throw new ArgumentNullException("renderJob");
            }

            // Only new jobs, or failed jobs being retried, may start; any other status throws
            // ArgumentException.
            if ((renderJob.Status != RenderJobStatus.Created) && (renderJob.Status != RenderJobStatus.Failed))
            {
                throw new ArgumentException("renderJob");
            }

            try
            {
                if (renderJob.Status == RenderJobStatus.Failed)//deal with restart job, restart job using same job objec built when create job at first time
                {
                    renderJob.Status = RenderJobStatus.Created;//call set method again, and raise notify event
                    // Clears the outputs of the previous attempt so that OnConvertFinished fills
                    // them in fresh.
                    renderJob.DwgFileName = null;
                    renderJob.DwgFileSize = 0;
                    renderJob.SpdLocalFilePath = null;
                }

                // Subscribing happens before the next Status change, so the move to Converting is
                // reported through RenderJobStatusChanged.
                AddRenderJob(renderJob);

                renderJob.Status = RenderJobStatus.Converting;

                // Declared before construction so the callback can capture the variable and read
                // the converter once it has been assigned.
                DwgToSpdConverter converter = null;
                converter = new DwgToSpdConverter(doc, delegate(bool result)
                                                           {
                                                               if (!result)//called by main thread, if conversion failed
                                                               {
                                                                   renderJob.Status = RenderJobStatus.Failed;
                                                               }
                                                               else
                                                               {
                                                                   OnConvertFinished(renderJob, converter);
                                                               }
                                                           });
                // A false return marks the job Failed, and through OnRenderJobStatusChanged that
                // also removes it from the list.
                if (!converter.Convert())
                {
                    renderJob.Status = RenderJobStatus.Failed;
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one from the converter, is kept on the job; setting
                // Failed then removes the job through the status handler.
                renderJob.Exception = ex;
                renderJob.Status = RenderJobStatus.Failed;
            }
        }

        public Task BeginStartRenderJob(Autodesk.AutoCAD.ApplicationServices.Document doc, RenderJob renderJob)
        {
            if (null == doc)
            {
                throw new ArgumentNullException("doc");
            }

            if (null == renderJob)
            {
                throw new ArgumentNullException("renderJob");
            }

            // Arguments are checked on the caller's thread, but the start runs on the thread pool.
            // A job whose status is neither Created nor Failed therefore shows up as a faulted
            // task rather than a direct throw.
            return Task.Run(() => StartRenderJob(doc, renderJob));
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// The converter callback function, try to run in Main thread
        /// </summary>
        /// <param name="renderJob"></param>
        /// <param name="converter"></param>
        private void OnConvertFinished(RenderJob renderJob, DwgToSpdConverter converter)
        {
            try
            {
                //this setting property is safety because it's set before async call
                //if control move the conversion begin function to another thread, current OnConvertFinish is called in another thread not UI thread,
                //so potential bug in this code due to race condition access renderJob property setter getter,so
                //make sure we call conversion at main thread
                try
                {
                    // If reading any converter output throws, the job fails before any upload; the
                    // finally block still deletes the temporary directory.
                    renderJob.SpdLocalFilePath = converter.SpdFilePath;
                    renderJob.DwgFileName = converter.DwgFileName;
                    renderJob.DwgFileSize = converter.GetFileSize();
                }
                catch (Exception ex)
                {
                    renderJob.Exception = ex;
                    renderJob.Status = RenderJobStatus.Failed;
                    return;
                }

                var renderOnline = new RenderOnline(renderJob);
                renderJob.Name = converter.DwgFileName;

                try
                {
                    // A false result has already moved in-progress jobs to UserLoggedOut and
                    // removed them, so the method just returns.
                    if (!VerifyUserLoggedIn()) return;

                    renderJob.Status = RenderJobStatus.Uploading;
                    renderOnline.UploadFile();
                }
                catch (Exception ex)
                {
                    // Rechecked after an error so that a failure caused by logging out is reported
                    // as UserLoggedOut rather than Failed.
                    if (!VerifyUserLoggedIn()) return;

                    renderJob.Exception = ex;
                    renderJob.Status = RenderJobStatus.Failed;
                    return;
                }

                try
                {
                    if (!VerifyUserLoggedIn()) return;

                    // RenderImage reads the storage URL that UploadFile obtained, so it must
                    // follow a successful upload.
                    var renderingResults = renderOnline.RenderImage();

                    if ((null != renderingResults) && (renderingResults.Length > 0))
                    {
                        renderJob.Renderings = renderingResults;
                        // Derives the job status from the submitted renderings. This is normally
                        // Rendering, which turns on the polling timer through the status handler.
                        UpdateRenderJobStatus(renderJob);
                    }
                    else
                    {
                        if (!VerifyUserLoggedIn()) return;

                        // A null or empty result means nothing was submitted, so the job fails.
                        renderJob.Status = RenderJobStatus.Failed;
                    }
                }
                catch (Exception ex)
                {
                    if (!VerifyUserLoggedIn()) return;

                    renderJob.Exception = ex;
                    renderJob.Status = RenderJobStatus.Failed;
                }
            }
            finally 
            {
                // Deleting the temporary SPD directory runs on every exit path, including the
                // early returns, and any error from it is swallowed.
                try
                {
                    //clean the spd temporary directory. nothing to do if failed.
                    converter.DeleteDirectory();
                }
                catch
                {
                    //ignored
                }
            }
        }

        private void AddRenderJob(RenderJob job)
        {
            // Subscribing before adding means every later Status change on the job reaches
            // OnRenderJobStatusChanged.
            job.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(OnRenderJobStatusChanged);

            lock (mRenderJobs)
            {
                mRenderJobs.Add(job);
            }

            UpdateTimerStatus();
        }

        private void RemoveRenderJob(RenderJob job)
        {
            // A new delegate with the same target and method removes the earlier subscription,
            // because delegates compare equal by target and method.
            job.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(OnRenderJobStatusChanged);

            lock (mRenderJobs)
            {
                mRenderJobs.Remove(job);
            }

            UpdateTimerStatus();
            
            // Raised after the list and timer are updated, so handlers already see the job gone.
            RaiseRenderJobRemoved(job);
        }

        /// <summary>
        /// Only renderings that are not Complete are queried again. Exceptions are swallowed so
        /// that one job's failure does not stop the timer tick from polling the other jobs.
        /// </summary>
        private void PullRenderJobStatus(RenderJob job)
        {
            try
            {
                // We only care about outstanding renderings for job status updates.

                foreach (var outstandingRendering in from r in job.Renderings where r.Status != RaaSStatus.Complete select r)
                {
                    //don't wait a long time here, should return immediately
                    if (!VerifyUserLoggedIn()) return;

                    // Queries one rendering id per call.
                    var results = RaaSClient.QueryStatus(new[] { outstandingRendering.Id.ToString() });

                    if ((null != results) && (results.Length > 0))
                    {
                        var queryRenderingResult = results[0];

                        outstandingRendering.Status = queryRenderingResult.JobInfo.Status;
                        outstandingRendering.Progress = queryRenderingResult.JobInfo.Progress;
                        outstandingRendering.Message = "";

                        // An Error or Canceled on any rendering already decides the job status in
                        // UpdateRenderJobStatus, so the remaining renderings are not queried.
                        if ((queryRenderingResult.JobInfo.Status == RaaSStatus.Error) ||
                             (queryRenderingResult.JobInfo.Status == RaaSStatus.Canceled))
                        {
                            break;
                        }
                    }
                    else
                    {
                        // Queried rendering id was not found by server. Regard cancelled.
                        if (null != results && (results.Length == 0))
                        {
                            outstandingRendering.Status = RaaSStatus.Canceled;
                            break;
                        }

                        // Ignore when results returned null.
                    }
                }

                // The status is recomputed only while still logged in; otherwise the job has
                // already been moved to UserLoggedOut.
                if (!VerifyUserLoggedIn()) return;

                UpdateRenderJobStatus(job);
            }
            catch
            {
                //ignored
            }
        }

        /// <summary>
        /// Checks in priority order: any Canceled rendering gives Cancelled, else any Error gives
        /// Failed, else all Complete gives Completed, else Rendering. For example, Complete, Error,
        /// Canceled gives Cancelled, and Complete, Complete gives Completed. An empty Renderings
        /// array also gives Completed.
        /// </summary>
        private void UpdateRenderJobStatus(RenderJob job)
        {
            if (null != job.Renderings.FirstOrDefault(r => r.Status == RaaSStatus.Canceled))
            {
                job.Status = RenderJobStatus.Cancelled;
            }
            else if (null != job.Renderings.FirstOrDefault(r => r.Status == RaaSStatus.Error))
            {
                job.Status = RenderJobStatus.Failed;
            }
            else if (null == job.Renderings.FirstOrDefault(r => r.Status != RaaSStatus.Complete))
            {
                job.Status = RenderJobStatus.Completed;
            }
            else
            {
                job.Status = RenderJobStatus.Rendering;
            }
        }

        private void UpdateTimerStatus()
        {
            // We only want to turn the timer on when we have rendering jobs, so it goes
            // off every 10s to pull their status from the server.
            lock (mRenderJobs)
            {
                // Evaluated under the lock because job starts on the thread pool and timer ticks
                // can both reach this method.
                mStatusPullTimer.Enabled = null != mRenderJobs.FirstOrDefault(j => j.Status == RenderJobStatus.Rendering);   
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Reacts only to Status; changes to other properties of the job are ignored.
        /// </summary>
        private void OnRenderJobStatusChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Status")
            {
                var job = sender as RenderJob;

                UpdateTimerStatus();
                RaiseRenderJobStatusChanged(job);

                // Failed and Cancelled jobs leave the list after the status event, so subscribers
                // see the final status before RenderJobRemoved.
                if ((job.Status == RenderJobStatus.Failed) || (job.Status == RenderJobStatus.Cancelled))
                {
                    RemoveRenderJob(job);
                }
            }
        }

        private void OnStatusPullTimerElapsed(object sender, ElapsedEventArgs e)
        {
            // System.Timers.Timer can raise Elapsed again while an earlier tick is still running;
            // this flag skips such a tick.
            if (mPullingInProgress)
            {
                return;
            }

            mPullingInProgress = true;

            try
            {
                if (VerifyUserLoggedIn())
                {
                    List<RenderJob> renderingJobs;
                    lock (mRenderJobs)
                    {
                        // Copied under the lock because pulling can change statuses, and that can
                        // remove jobs from mRenderJobs while this loop runs.
                        renderingJobs = mRenderJobs.Where(j => j.Status == RenderJobStatus.Rendering).ToList();
                    }

                    foreach (var job in renderingJobs)
                    {
                        PullRenderJobStatus(job);
                    }
                }
            }
            finally
            {
                mPullingInProgress = false;
            }
        }

        /// <summary>
        /// Returns the login state. When logged out, it also moves every Converting, Uploading or
        /// Rendering job to UserLoggedOut and removes it, leaving jobs in other statuses listed.
        /// </summary>
        private bool VerifyUserLoggedIn()
        {
            var isLoggedIn = WSUtils.IsLoggedIn();
            
            if (!isLoggedIn)
            {
                List<RenderJob> renderingJobs;
                lock (mRenderJobs)
                {
                    // A snapshot is taken because RemoveRenderJob below modifies the list.
                    renderingJobs = mRenderJobs.Where(r => (r.Status == RenderJobStatus.Converting) ||
                        (r.Status == RenderJobStatus.Rendering) || (r.Status == RenderJobStatus.Uploading)).ToList();
                }

                foreach (RenderJob job in renderingJobs)
                {
                    // The status handler does not remove UserLoggedOut jobs, so the job is removed
                    // explicitly.
                    job.Status = RenderJobStatus.UserLoggedOut;
                    RemoveRenderJob(job);
                }
            }

            return isLoggedIn;
        }

        private void RaiseRenderJobStatusChanged(RenderJob job)
        {
            // Copied to a local so that an unsubscription between the null check and the call
            // cannot leave a null handler.
            var handler = RenderJobStatusChanged;
            if (null != handler)
            {
                handler(this, new RenderJobEventArgs(job));
            }
        }

        private void RaiseRenderJobRemoved(RenderJob job)
        {
            // Uses the same local-copy pattern as RaiseRenderJobStatusChanged.
            var handler = RenderJobRemoved;
            if(null!=handler)
            {
                handler(this, new RenderJobEventArgs(job));
            }
        }

        #endregion
    }
}
