/*
 * Links render job status changes to the InfoCenter toolbar through one process-wide instance.
 * After Initialize it listens to RenderJobManager and the web services login button. On each
 * status change it turns the button's upload animation on while any job is rendering or uploading,
 * and shows a balloon for rendering, completed or flagged failed jobs. When the button's dropdown
 * opens while the user is logged in, it adds a menu item for the latest active or finished job
 * that opens the render gallery. Dispose unhooks both sources and clears mIsServiceActive, which
 * turns later and already queued handler work into no-ops. Balloon and animation work goes through
 * the toolbar's dispatcher.
 */
using Autodesk.AutoCAD.WebServices.CloudRender.Commands;
using Autodesk.AutoCAD.WebServices.CloudRender.Data;
using Autodesk.Internal.InfoCenter;
using Autodesk.Private.InfoCenter;
using Autodesk.Windows;
using System;
using System.Linq;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;

namespace Autodesk.AutoCAD.WebServices.CloudRender
{
    public class InfoCenterManager : IDisposable
    {
        public static InfoCenterManager Current { get => mCurrent; }
        /// <summary>
        /// Created when the type is first used; the constructor is private, so this is the only
        /// instance.
        /// </summary>
        private static InfoCenterManager mCurrent = new InfoCenterManager();

        /// <summary>
        /// Set by Initialize and cleared by Dispose, and checked by every handler and queued action
        /// before it touches the UI.
        /// </summary>
        private bool mIsServiceActive;
        private bool mUploadAnimationEnabled;
        private RenderJobManager mRenderJobManager;
        private WebServicesLoginButton mWebServicesLoginButton;


        private InfoCenterManager()
        {

        }

        private bool UploadAnimationEnabled
        {
            get => mUploadAnimationEnabled;
            // Reaches the button only when the value actually changes, so repeated status events
            // do not restart or stop the animation again.
            set
            {
                if (mUploadAnimationEnabled != value)
                {
                    mUploadAnimationEnabled = value;
                    if (mUploadAnimationEnabled)
                    {
                        mWebServicesLoginButton.StartAnimation(WebServicesAnimationType.Upload);
                    }
                    else
                    {
                        mWebServicesLoginButton.StopAnimation(WebServicesAnimationType.Upload);
                    }
                }
            }
        }

        /// <summary>
        /// Must run before the handlers can fire, because they use the job manager and button
        /// stored here.
        /// </summary>
        public void Initialize()
        {
            mRenderJobManager = RenderJobManager.Current;
            mRenderJobManager.RenderJobStatusChanged += OnRenderJobStatusChanged;

            mWebServicesLoginButton = ComponentManager.InfoCenterToolBar.WebServicesLoginButton;
            mWebServicesLoginButton.DropDownOpened += OnWebServicesLoginButtonDropDownOpened;

            mIsServiceActive = true;
        }


        public void Dispose()
        {
            // Cleared first, so a setAnimation action still waiting on the dispatcher finds it
            // false and skips the button.
            mIsServiceActive = false;

            if (mRenderJobManager != null)
            {
                mRenderJobManager.RenderJobStatusChanged -= OnRenderJobStatusChanged;
                mRenderJobManager = null;
            }

            if (mWebServicesLoginButton != null)
            {
                mWebServicesLoginButton.DropDownOpened -= OnWebServicesLoginButtonDropDownOpened;
                mWebServicesLoginButton = null;
            }
        }

        private void OnWebServicesLoginButtonDropDownOpened(object sender, EventArgs e)
        {
            if (mIsServiceActive == false)
            {
                return;
            }

            //Check to see if we're logged into the infocenter
            if (mWebServicesLoginButton.IsLoggedIn == false)
            {
                return;
            }

            // Takes the last job in list order whose status is rendering, uploading or completed;
            // failed jobs never get a menu entry.
            var renderJob = mRenderJobManager.RenderJobs.LastOrDefault(j =>
                    j.Status == RenderJobStatus.Rendering ||
                    j.Status == RenderJobStatus.Uploading ||
                    j.Status == RenderJobStatus.Completed
                    );
            
            if (renderJob != null)
            {
                // A separator and a menu item are appended to the dropdown's items each time it
                // opens with a matching job.
                mWebServicesLoginButton.Items.Add(new RibbonSeparator());

                // Pack URIs that load images stored as resources in the AcCloudRender assembly.
                ImageSource image = new BitmapImage(new Uri("pack://application:,,,/AcCloudRender;component/Images/Render.png"));
                ImageSource largeImage = new BitmapImage(new Uri("pack://application:,,,/AcCloudRender;component/Images/RenderLarge.png"));

                mWebServicesLoginButton.Items.Add(new RibbonMenuItem()
                {
                    TextBinding = new System.Windows.Data.Binding(nameof(renderJob.CommandMessage)) { Source = renderJob },
                    Image = image,
                    LargeImage = largeImage,
                    CommandHandler = new ShowRenderGalleryCommand()
                });
            }
        }

        private void OnRenderJobStatusChanged(object sender, RenderJobEventArgs e)
        {
            if (mIsServiceActive == false)
            {
                return;
            }

            var renderJob = e.RenderJob;
            if (renderJob == null)
            {
                return;
            }

            if (mRenderJobManager != null)
            {
                // The animation runs while any job is rendering or uploading, not just the job in
                // this event. The jobs are read here, on the thread that changes and removes them,
                // and only the answer goes to the button's thread.
                Dispatcher buttonDispatcher = ComponentManager.InfoCenterToolBar.Dispatcher;
                // Scans all jobs, not only e.RenderJob. For example, if one job completes while
                // another is still uploading, the animation stays on.
                bool enabled = mRenderJobManager.RenderJobs.FirstOrDefault(j =>
                    j.Status == RenderJobStatus.Rendering || j.Status == RenderJobStatus.Uploading) != null;
                // The closure captures the computed answer and checks again that the service is
                // active, since Dispose may run before the dispatcher gets to it.
                Action setAnimation = () =>
                {
                    if (mIsServiceActive)
                    {
                        UploadAnimationEnabled = enabled;
                    }
                };
                // With no toolbar dispatcher, the animation is set directly on the current thread.
                if (buttonDispatcher == null)
                {
                    setAnimation();
                }
                else
                {
                    buttonDispatcher.BeginInvoke(setAnimation);
                }
            }

            PaletteMgr paletteManager = ComponentManager.InfoCenterPaletteManager;
            Dispatcher dispatcher = ComponentManager.InfoCenterToolBar.Dispatcher;

            // Without a palette manager or a dispatcher, no balloon is shown; the animation step
            // above has already run.
            if (paletteManager == null || dispatcher == null)
            {
                return;
            }

            // Statuses other than these three, such as Uploading, show no balloon.
            switch (renderJob.Status)
            {
                case RenderJobStatus.Rendering:
                    // The balloon is queued on the toolbar's thread, and clicking its action opens
                    // the render gallery.
                    dispatcher.BeginInvoke(new Action(() =>
                        paletteManager.ShowBalloon("RenderJobInProgress",
                            "CloudRender",
                            LocalResources.InfoCenter_Rendering,
                            String.Format(LocalResources.InfoCenter_Rendering_Detail, renderJob.Name),
                            LocalResources.InfoCenter_Rendering_Action,
                            (balloon, args) => new ShowRenderGalleryCommand().Execute(null))));
                    break;
                case RenderJobStatus.Completed:
                    dispatcher.BeginInvoke(new Action(() =>
                        paletteManager.ShowBalloon("RenderJobComplete",
                            "CloudRender",
                            LocalResources.InfoCenter_RenderCompleted,
                            String.Format(LocalResources.InfoCenter_RenderCompleted_Detail, renderJob.Name),
                            LocalResources.InfoCenter_RenderCompleted_Action,
                            (balloon, args) => new ShowRenderGalleryCommand().Execute(null))));
                    break;
                case RenderJobStatus.Failed:
                    //Only show the notification if it was triggered by starting a new render job
                    if (renderJob.ShouldShowErrorNotification)
                    {
                        // The failure balloon has no action text and no click handler.
                        dispatcher.BeginInvoke(new Action(() =>
                            paletteManager.ShowBalloon("RenderJobFailed",
                                "CloudRender",
                                LocalResources.InfoCenter_RenderFailed,
                                LocalResources.InfoCenter_RenderFailed_Detail,
                                (string)null,
                                (BalloonFunctionClickedEventHandler)null)));
                    }
                    break;
            }
        }

    }
}
