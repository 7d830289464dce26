/*
 * A record navigation strip with first, previous, next and last buttons, a record-number text box
 * with its label, and a horizontal scroll bar; layout, text and images come from resources. The
 * previous and next buttons are MoveButtons, so holding them repeats. The class exposes each child
 * control, pair-wise enable helpers, and the record number read from and written to the text box.
 * No button events are handled here; host code wires them.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.Windows.Forms;

namespace ConDataGrid
{
    public class NavigationBar : UserControl
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label labelRecord;
        private System.Windows.Forms.TextBox textBoxRecord;
        private ConDataGrid.MoveButton btnMoveNext;
        private System.Windows.Forms.Button btnMoveLast;
        private System.Windows.Forms.HScrollBar hScrollBar1;
        private ImageList imageList1;
        private Button btnMoveFirst;
        private MoveButton btnMovePrev;
        private System.Windows.Forms.Button btnSeprator;
        public NavigationBar():base()
        {
            InitializeComponent();
            this.imageList1.EnableAutoScale(this);
            // The scroll bar takes the system's standard height rather than the size from
            // resources.
            this.hScrollBar1.Height = SystemInformation.HorizontalScrollBarHeight;
            // AutoSize is turned off so the text box height can be set; box and label then share
            // the taller of their two heights so they line up.
            this.textBoxRecord.AutoSize = false;
            int height = Math.Max(this.textBoxRecord.Height, this.labelRecord.Height);
            this.textBoxRecord.Height = height;
            this.labelRecord.Height = height;
        }

        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);  
            // Base scaling runs first, then OnScaleControl receives the same factor.
            this.OnScaleControl(factor);
        }

        public Button MoveFirstItem
        {
            get { return btnMoveFirst; }
        }

        public Button MoveLastItem
        {
            get { return btnMoveLast; }
        }

        public MoveButton MovePrevItem
        {
            get { return btnMovePrev; }
        }

        public MoveButton MoveNextItem
        {
            get { return btnMoveNext; }
        }

        public TextBox EditItem
        {
            get { return textBoxRecord; }
        }

        public ScrollBar ScrollItem
        {
            get { return hScrollBar1; }
        }

        public int CurrentIndex
        {
            get
            {
                // Any text that cannot be read as an Int32 yields 0: "12" gives 12, while "",
                // "abc" or "99999999999" throw inside Convert and are caught. So 0 can mean a bad
                // entry as well as record zero.
                if(EditItem == null)
                {
                    return 0;
                }
                int result = 0;
                try
                {
                    if (EditItem.Text == null)
                    {
                        result = 0;
                    }
                    else
                    {
                        result = Convert.ToInt32(EditItem.Text);
                    }
                }
                catch (Exception)
                {
                    result = 0;
                }
                return result;
            }
            set
            {
                if (EditItem != null)
                {
                    // Writes the number as plain text; nothing checks it against a record count.
                    EditItem.Text = value.ToString();
                }
            }
        }

        /// <summary>
        /// These four helpers each set two buttons; the pairs overlap, so a later call can override
        /// an earlier one for a shared button.
        /// </summary>
        public void EnableFirstPrevItem(bool enabled)
        {
            if(MoveFirstItem != null)
            {
                MoveFirstItem.Enabled = enabled;
            }

            if(MovePrevItem != null)
            {
                MovePrevItem.Enabled = enabled;
            }
        }
        public void EnableNextLastItem(bool enabled)
        {
            if (MoveNextItem != null)
            {
                MoveNextItem.Enabled = enabled;
            }

            if (MoveLastItem != null)
            {
                MoveLastItem.Enabled = enabled;
            }
        }

        public void EnableFirstLastItem(bool enabled)
        {
            if (MoveFirstItem != null)
            {
                MoveFirstItem.Enabled = enabled;
            }

            if (MoveLastItem != null)
            {
                MoveLastItem.Enabled = enabled;
            }
        }

        public void EnablePrevNextItem(bool enabled)
        {
            if (MovePrevItem != null)
            {
                MovePrevItem.Enabled = enabled;
            }

            if (MoveNextItem != null)
            {
                MoveNextItem.Enabled = enabled;
            }
        }

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            // components owns the image list, so its images are released here with the control.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码
        /// <summary> 
        /// 设计器支持所需的方法 - 不要使用代码编辑器 
        /// 修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConDataGrid.NavigationBar));
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.labelRecord = new System.Windows.Forms.Label();
            this.textBoxRecord = new System.Windows.Forms.TextBox();
            this.hScrollBar1 = new System.Windows.Forms.HScrollBar();
            this.btnSeprator = new System.Windows.Forms.Button();
            this.btnMovePrev = new ConDataGrid.MoveButton();
            this.btnMoveFirst = new System.Windows.Forms.Button();
            this.btnMoveLast = new System.Windows.Forms.Button();
            this.btnMoveNext = new ConDataGrid.MoveButton();
            this.SuspendLayout();
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.White;
            this.imageList1.Images.SetKeyName(0, "NBMoveFirst.bmp");
            this.imageList1.Images.SetKeyName(1, "NBMovePrev.bmp");
            this.imageList1.Images.SetKeyName(2, "NBMoveNext.bmp");
            this.imageList1.Images.SetKeyName(3, "NBMoveLast.bmp");
            // 
            // labelRecord
            // 
            resources.ApplyResources(this.labelRecord, "labelRecord");
            this.labelRecord.BackColor = System.Drawing.SystemColors.Window;
            this.labelRecord.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.labelRecord.ForeColor = System.Drawing.SystemColors.WindowText;
            this.labelRecord.Name = "labelRecord";
            // 
            // textBoxRecord
            // 
            resources.ApplyResources(this.textBoxRecord, "textBoxRecord");
            this.textBoxRecord.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.textBoxRecord.Name = "textBoxRecord";
            // 
            // hScrollBar1
            // 
            resources.ApplyResources(this.hScrollBar1, "hScrollBar1");
            this.hScrollBar1.Name = "hScrollBar1";
            // 
            // btnSeprator
            // 
            resources.ApplyResources(this.btnSeprator, "btnSeprator");
            this.btnSeprator.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.btnSeprator.Name = "btnSeprator";
            this.btnSeprator.TabStop = false;
            this.btnSeprator.UseVisualStyleBackColor = false;
            // 
            // btnMovePrev
            // 
            resources.ApplyResources(this.btnMovePrev, "btnMovePrev");
            this.btnMovePrev.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.btnMovePrev.ImageList = this.imageList1;
            this.btnMovePrev.Name = "btnMovePrev";
            this.btnMovePrev.UseVisualStyleBackColor = false;
            // 
            // btnMoveFirst
            // 
            resources.ApplyResources(this.btnMoveFirst, "btnMoveFirst");
            this.btnMoveFirst.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.btnMoveFirst.ImageList = this.imageList1;
            this.btnMoveFirst.Name = "btnMoveFirst";
            this.btnMoveFirst.UseVisualStyleBackColor = false;
            // 
            // btnMoveLast
            // 
            resources.ApplyResources(this.btnMoveLast, "btnMoveLast");
            this.btnMoveLast.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.btnMoveLast.ImageList = this.imageList1;
            this.btnMoveLast.Name = "btnMoveLast";
            this.btnMoveLast.UseVisualStyleBackColor = false;
            // 
            // btnMoveNext
            // 
            resources.ApplyResources(this.btnMoveNext, "btnMoveNext");
            this.btnMoveNext.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.btnMoveNext.ImageList = this.imageList1;
            this.btnMoveNext.Name = "btnMoveNext";
            this.btnMoveNext.UseVisualStyleBackColor = false;
            // 
            // NavigationBar
            // 
            resources.ApplyResources(this, "$this");
            this.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Controls.Add(this.btnSeprator);
            this.Controls.Add(this.btnMovePrev);
            this.Controls.Add(this.btnMoveFirst);
            this.Controls.Add(this.hScrollBar1);
            this.Controls.Add(this.btnMoveLast);
            this.Controls.Add(this.btnMoveNext);
            this.Controls.Add(this.textBoxRecord);
            this.Controls.Add(this.labelRecord);
            this.Name = "NavigationBar";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
