/*
 * Submits one render job to the cloud in two calls that must run in order. UploadFile gets a
 * storage location through S3Client, uploads the job's local SPD file and records the user's email
 * notification choice. RenderImage then reads the resulting URL from S3Client.FinalUrl and starts
 * rendering. The request holds a single scene pointing at the uploaded file, with one rendering
 * for each view in the job's settings.
 */
using System;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.WebServices.Clients.Neon;
using Autodesk.AutoCAD.WebServices.Clients.RaaS;
using Autodesk.AutoCAD.WebServices.Clients.S3;
using Autodesk.AutoCAD.WebServices.CloudRender.Data;

namespace Autodesk.AutoCAD.WebServices.CloudRender
{
    internal class RenderOnline
    {
        /// <summary>
        /// Set by RenderImage and used as the scene's file URI.
        /// </summary>
        public string mSpdFileUrl;
        private RenderJob mRenderJob = null;
        
        public RenderOnline(RenderJob renderJob)
        {
            if (null == renderJob)
            {
                throw new ArgumentNullException("renderJob");
            }

            mRenderJob = renderJob;
        }

        public RaaSRendering[] RenderImage()
        {
            mSpdFileUrl = S3Client.FinalUrl;

            return Render();
        }

        public void UploadFile()
        {
            GetSPDFolder();
            UploadSPDFile();

            NeonClient.SetEmailNotification(WSUtils.GetLoginUserName(), mRenderJob.Setting.NotifyByEmail);
        }


        private void GetSPDFolder()
        {
            S3Client.GetStorageUrl();
        }

        private void UploadSPDFile()
        {
            S3Client.UploadFile(mRenderJob.SpdLocalFilePath);
        }

        private RaaSRendering[] Render()
        {
            // One rendering per entry in Setting.Views. For a view V and DWG name D, the rendering
            // is named D-V, its result file is D-V.jpeg, and it is grouped under D. All renderings
            // share one storage description object.
            var renderings = new RaaSRendering[mRenderJob.Setting.Views.Count];
            var raasStorage = new RaaSStorage {StorageType = RaaSStorageType.S3, Paths = new RaaSStoragePaths {StorageFolderUrl = ""}};

            for (int index = 0; index < mRenderJob.Setting.Views.Count; index++)
            {
                var model =mRenderJob.Setting.Views[index];
                renderings[index] = new RaaSRendering()
                                        {
                                            Scene = mRenderJob.DwgFileName,
                                            Name = string.Format("{0}-{1}", mRenderJob.DwgFileName, model),
                                            RenderCameraName = model,
                                            RenderPreset = "AcadPreview",
                                            RenderKernel = RaaSKernelType.RapidRT_PR,
                                            WorkerType = RaaSWorkerType.Acad,
                                            ResultFileName = string.Format("{0}-{1}.{2}", mRenderJob.DwgFileName, model, "jpeg"),
                                            Storage = raasStorage,
                                            GroupId = mRenderJob.DwgFileName
                                        };
            }

            var raasJob = new RaaSJob();

            // The job is tagged with the logged-in user name. The renderings that StartRender
            // returns become the job's Renderings in RenderJobManager.
            raasJob.UserInfo = new RaaSUserInfo
            {
                UserId = WSUtils.GetLoginUserName(),
                UserType = RaaSUserType.Acad
            };

            raasJob.Description = "acad";
            raasJob.Scenes = new RaaSScene[] { new RaaSScene()
                                                        {
                                                            Name =mRenderJob.DwgFileName,
                                                            FileUri = mSpdFileUrl,
                                                            Renderings=renderings,
                                                        }};

            return RaaSClient.StartRender(raasJob);
        }


    }
}
