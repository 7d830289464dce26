/*
 * Hosts a web page in a docked WebBrowser control and turns that page's fields into a
 * PerfMonFormData record. One constructor opens the intake address built from the application
 * settings and sends a bearer token header. The other opens a given address with no extra headers.
 * Both hand a ScriptInterface to page script, which calls ReadFormData and sets canceled, so code
 * holding the form can read formData and canceled afterwards. Checkbox groups are joined into
 * comma-separated strings, and radio values are mapped to fixed English sentences.
 */
namespace PerfMonAgent
{
    using System;
    using System.Windows.Forms;
    public class BrowserForm : Form
    {
        private System.ComponentModel.IContainer components = null;
        private WebBrowser m_browser;

        /// <summary>
        /// authen is sent only as a header on the first request. userid and vernum are stored so
        /// page script can read them back through ScriptInterface.
        /// </summary>
        public BrowserForm(String userid, String vernum, String authen)
        {
            InitializeComponent();

            UserId = userid;
            Vernum = vernum;

            // The scripting object is assigned before Navigate so the page can reach the
            // ScriptInterface methods through window.external as soon as it loads.
            m_browser.ObjectForScripting = new ScriptInterface(this);

            UriBuilder uri = null;

            try
            {
                uri = new UriBuilder(Properties.Settings.Default.IntakeHost);
                uri.Path = Properties.Settings.Default.IntakePath;
            }
            catch(Exception ex)
            {
                Utility.Logging.ReportException(ex);
                uri = new UriBuilder();
            }
            // The header block ends in CRLF. The empty target frame and null post data keep this a
            // plain GET shown in this control.
            string hdrs = "Authorization: Bearer " + authen + "\r\n";
            m_browser.Navigate(uri.Uri, "", null, hdrs);
        }

        /// <summary>
        /// Forms built this way leave UserId and Vernum null.
        /// </summary>
        public BrowserForm(Uri uri)
        {
            InitializeComponent();

            m_browser.ObjectForScripting = new ScriptInterface(this);

            m_browser.Navigate(uri);
        }

        public WebBrowser Browser => m_browser;
        public String UserId { get; private set; }
        public String Vernum { get; private set; }

        /// <summary>
        /// Null, empty or "0" become "Unknown", and any other value is returned unchanged. For
        /// example, "0" in ReleaseWorse yields "...worse since release Unknown".
        /// </summary>
        private string GetReleaseStringFromEnum(string releaseEnum)
        {
            if (releaseEnum == null || releaseEnum == "" || releaseEnum == "0")
                return "Unknown";
            return releaseEnum;
        }
        /// <summary>
        /// Does nothing when no document is loaded. Each field is read only when an element with
        /// that id or name exists, so a missing element leaves the earlier formData value in place.
        /// </summary>
        public void ReadFormData()        {
            HtmlDocument document = m_browser.Document;
            if (document != null)
            {
                if (document.All["Title"] != null)
                    formData.Title = document.All["Title"].GetAttribute("value");
                if (document.All["Reproducible"] != null)
                    formData.Reproducible = document.All["Reproducible"].GetAttribute("checked");
                if (document.All["Description"] != null)
                    formData.Description = document.All["Description"].GetAttribute("value");
                // Nature is built in a fixed order, and each item gets a ", " prefix only when
                // something is already there. With Slow and Jumpy checked and Other holding
                // "stutters", the result is "slowness, jumpiness, stutters".
                if (document.All["NatureSlow"] != null)
                    if (document.All["NatureSlow"].GetAttribute("checked") == "True")
                        formData.Nature = "slowness";
                if (document.All["NatureLaggy"] != null)
                    if (document.All["NatureLaggy"].GetAttribute("checked") == "True")
                    {
                        if (formData.Nature != null)
                            formData.Nature += ", ";
                        formData.Nature += "lagging";
                    }
                if (document.All["NatureJumpy"] != null)
                    if (document.All["NatureJumpy"].GetAttribute("checked") == "True")
                    {
                        if (formData.Nature != null)
                            formData.Nature += ", ";
                        formData.Nature += "jumpiness";
                    }
                if (document.All["NatureOther"] != null)
                {
                    string natureOtherString = document.All["NatureOther"].GetAttribute("value");
                    if (natureOtherString != "")
                    {
                        if (formData.Nature != null)
                            formData.Nature += ", ";
                        formData.Nature += natureOtherString;
                    }
                }
                // Only the first checked Frequency radio counts. Its value "0" to "3" picks a
                // sentence, for example "2" gives "Most of the time". Any other value leaves
                // Frequency unchanged, and every checked path leaves the loop.
                HtmlElementCollection collection = document.All.GetElementsByName("Frequency");

                foreach (HtmlElement frequencyRadio in collection)
                {
                    if (frequencyRadio.GetAttribute("checked").ToLower() == "true")
                    {
                        string frequencyValue = frequencyRadio.GetAttribute("value");
                        if (frequencyValue == "0")
                        {
                            formData.Frequency = "This is my first time";
                            break;
                        }
                        if (frequencyValue == "1")
                        {
                            formData.Frequency = "Occasionally";
                            break;
                        }
                        if (frequencyValue == "2")
                        {
                            formData.Frequency = "Most of the time";
                            break;
                        }
                        if (frequencyValue == "3")
                        {
                            formData.Frequency = "Every time I use the product";
                            break;
                        }
                        break;
                    }
                }

                // Regression follows the same pattern. Values "2" and "3" also append the release
                // from ReleaseBetter or ReleaseWorse; when that element is missing, the sentence
                // ends in its trailing space.
                collection = document.All.GetElementsByName("Regression");
                foreach (HtmlElement regressionRadio in collection)
                {
                    string regressionValue;
                    if (regressionRadio.GetAttribute("checked").ToLower() == "true")
                    {
                        regressionValue = regressionRadio.GetAttribute("value");
                        if (regressionValue == "0")
                        {
                            formData.Regression = "I don't know";
                            break;
                        }
                        if (regressionValue == "1")
                        {
                            formData.Regression = "It is new to this release";
                            break;
                        }
                        if (regressionValue == "2")
                        {
                            formData.Regression = "It existed before but is better since release ";
                            if (document.All["ReleaseBetter"] != null)
                            {
                                var releaseBetterValue = document.All["ReleaseBetter"].GetAttribute("value");
                                formData.Regression += GetReleaseStringFromEnum(releaseBetterValue);
                            }
                            break;
                        }
                        if (regressionValue == "3")
                        {
                            formData.Regression = "It existed before but is worse since release ";
                            if (document.All["ReleaseWorse"] != null)
                            {
                                var releaseWorseValue = document.All["ReleaseWorse"].GetAttribute("value");
                                formData.Regression += GetReleaseStringFromEnum(releaseWorseValue);
                            }
                            break;
                        }
                        if (regressionValue == "4")
                        {
                            formData.Regression = "I've never used a previous release";
                            break;
                        }
                        break;
                    }
                }

                // Affecting is built like Nature: AffectUnusable assigns, and the next three
                // append with a separator once Affecting is set.
                if (document.All["AffectUnusable"] != null)
                    if (document.All["AffectUnusable"].GetAttribute("checked") == "True")
                        formData.Affecting = "Makes the program unusable";
                if (document.All["AffectSpeed"] != null)
                    if (document.All["AffectSpeed"].GetAttribute("checked") == "True")
                    {
                        if (formData.Affecting != null)
                            formData.Affecting += ", ";
                        formData.Affecting += "Affects my productivity (speed)";
                    }

                if (document.All["AffectFeature"] != null)
                    if (document.All["AffectFeature"].GetAttribute("checked") == "True")
                    {
                        if (formData.Affecting != null)
                            formData.Affecting += ", ";
                        formData.Affecting += "Interferes only with specific functionality";
                    }

                if (document.All["AffectFeel"] != null)
                    if (document.All["AffectFeel"].GetAttribute("checked") == "True")
                    {
                        if (formData.Affecting != null)
                            formData.Affecting += ", ";
                        formData.Affecting += "Just doesn't seem right";
                    }

                if (document.All["Workaround"] != null)
                    formData.Workaround = document.All["Workaround"].GetAttribute("value");
                if(document.All["DrawingDescription"] != null)
                    formData.DrawingDescription = document.All["DrawingDescription"].GetAttribute("value");
                if(document.All["ContributingFactors"] != null)
                    formData.ContributingFactors = document.All["ContributingFactors"].GetAttribute("value");
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The browser fills the whole 773x650 client area. Script errors on the page are
        /// suppressed so they raise no dialog boxes.
        /// </summary>
        private void InitializeComponent()
        {
            this.m_browser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();

            this.m_browser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_browser.Location = new System.Drawing.Point(0, 0);
            this.m_browser.MinimumSize = new System.Drawing.Size(20, 20);
            this.m_browser.Name = "m_browser";
            this.m_browser.ScriptErrorsSuppressed = true;
            this.m_browser.Size = new System.Drawing.Size(773, 650);
            this.m_browser.TabIndex = 0;

            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(773, 650);
            this.Controls.Add(this.m_browser);
            this.Name = "BrowserForm";
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Holds the display strings that ReadFormData extracts. Each field stays null until a
        /// matching page element sets it.
        /// </summary>
        public class PerfMonFormData
        {
            public PerfMonFormData()
            {
            }

            public string Title;
            public string Reproducible;
            public string Description;
            public string Nature;
            public string Frequency;
            public string Regression;
            public string Affecting;
            public string Workaround;
            public string DrawingDescription;
            public string ContributingFactors;
        }

        public PerfMonFormData formData = new PerfMonFormData();
        /// <summary>
        /// Starts true. ScriptInterface.UrsaPlusClient sets it false and Cancel sets it true, so a
        /// form closed without the page calling UrsaPlusClient reads as canceled.
        /// </summary>
        public bool canceled { get; set; } = true;
    }
}
