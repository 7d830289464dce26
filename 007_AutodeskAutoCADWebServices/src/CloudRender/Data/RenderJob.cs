using System;
using System.ComponentModel;
using Autodesk.AutoCAD.WebServices.Clients.RaaS;

namespace Autodesk.AutoCAD.WebServices.CloudRender.Data
{
    /// <summary>
    /// One render of a drawing: its setting, the files made for it and the renderings that the
    /// service started. Each change of Status is told (PropertyChanged), and so is the text of the
    /// InfoCenter menu entry that follows it (CommandMessage); setting the status it has tells nothing.
    /// </summary>
    public class RenderJob : INotifyPropertyChanged
    {
        private RenderJobStatus mStatus = RenderJobStatus.Created;

        public event PropertyChangedEventHandler PropertyChanged;

        public RenderJobStatus Status
        {
            get { return mStatus; }
            set
            {
                if (mStatus == value)
                {
                    return;
                }
                mStatus = value;
                OnPropertyChanged(nameof(Status));
                OnPropertyChanged(nameof(CommandMessage));
            }
        }

        public string Name { get; set; }

        public string DwgFileName { get; set; }

        public long DwgFileSize { get; set; }

        public string SpdLocalFilePath { get; set; }

        public Exception Exception { get; set; }

        public RaaSRendering[] Renderings { get; set; } = new RaaSRendering[0];

        public RenderJobSetting Setting { get; set; } = new RenderJobSetting();

        /// <summary>True for a job that the user has just started, whose failure is shown in a balloon.</summary>
        public bool ShouldShowErrorNotification { get; set; }

        /// <summary>The job's stage as the InfoCenter menu shows it.</summary>
        public string CommandMessage
        {
            get
            {
                switch (Status)
                {
                    case RenderJobStatus.Uploading:
                        return LocalResources.RenderJob_Command_Uploading;
                    case RenderJobStatus.Rendering:
                        return LocalResources.RenderJob_Command_Rendering;
                    case RenderJobStatus.Completed:
                        return LocalResources.RenderJob_Command_Completed;
                    case RenderJobStatus.Failed:
                        return LocalResources.RenderJob_Command_Failed;
                    default:
                        return LocalResources.RenderJob_Progress_Creating;
                }
            }
        }

        private void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }
}
