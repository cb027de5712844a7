/*
 * The main window of the viewer. btnQuery opens frmTaskQuery as a modal dialog. When that dialog
 * reports a loaded batch through frmTaskQuery.NewBatchGetted, the ticket list is rebuilt from
 * MySys.CurrentTask. Selecting a row joins its file name to MySys.WorkPath, shows that image in
 * ivImage and writes the load status to the status bar. The zoom buttons pass ivImage to
 * MyCommonuse helpers.
 */
using System;
using System.IO;
using System.Windows.Forms;
using EasyView;
using PVLibs;

namespace NetWorkManagement
{
    /// <summary>
    /// 主窗体: 批次的票据列表与影像
    /// </summary>
    public class frmMain : Form
    {
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            this.pnlTop = new System.Windows.Forms.Panel();
            this.btnQuery = new System.Windows.Forms.Button();
            this.btnZoomIn = new System.Windows.Forms.Button();
            this.btnZoomOut = new System.Windows.Forms.Button();
            this.btnZoomOri = new System.Windows.Forms.Button();
            this.lvTicket = new System.Windows.Forms.ListView();
            this.cohFileName = new System.Windows.Forms.ColumnHeader();
            this.cohPostNo = new System.Windows.Forms.ColumnHeader();
            this.ivImage = new PVLibs.ImageViewer();
            this.stbStatus = new System.Windows.Forms.StatusBar();
            this.pnlTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.btnQuery);
            this.pnlTop.Controls.Add(this.btnZoomIn);
            this.pnlTop.Controls.Add(this.btnZoomOut);
            this.pnlTop.Controls.Add(this.btnZoomOri);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new System.Drawing.Size(800, 32);
            this.pnlTop.TabIndex = 0;
            // 
            // btnQuery
            // 
            this.btnQuery.Location = new System.Drawing.Point(4, 4);
            this.btnQuery.Name = "btnQuery";
            this.btnQuery.Size = new System.Drawing.Size(90, 25);
            this.btnQuery.TabIndex = 0;
            this.btnQuery.Text = "批次查询";
            this.btnQuery.UseVisualStyleBackColor = true;
            this.btnQuery.Click += new System.EventHandler(this.btnQuery_Click);
            // 
            // btnZoomIn
            // 
            this.btnZoomIn.Location = new System.Drawing.Point(110, 4);
            this.btnZoomIn.Name = "btnZoomIn";
            this.btnZoomIn.Size = new System.Drawing.Size(72, 25);
            this.btnZoomIn.TabIndex = 1;
            this.btnZoomIn.Text = "放　大";
            this.btnZoomIn.UseVisualStyleBackColor = true;
            this.btnZoomIn.Click += new System.EventHandler(this.btnZoomIn_Click);
            // 
            // btnZoomOut
            // 
            this.btnZoomOut.Location = new System.Drawing.Point(186, 4);
            this.btnZoomOut.Name = "btnZoomOut";
            this.btnZoomOut.Size = new System.Drawing.Size(72, 25);
            this.btnZoomOut.TabIndex = 2;
            this.btnZoomOut.Text = "缩　小";
            this.btnZoomOut.UseVisualStyleBackColor = true;
            this.btnZoomOut.Click += new System.EventHandler(this.btnZoomOut_Click);
            // 
            // btnZoomOri
            // 
            this.btnZoomOri.Location = new System.Drawing.Point(262, 4);
            this.btnZoomOri.Name = "btnZoomOri";
            this.btnZoomOri.Size = new System.Drawing.Size(72, 25);
            this.btnZoomOri.TabIndex = 3;
            this.btnZoomOri.Text = "原　始";
            this.btnZoomOri.UseVisualStyleBackColor = true;
            this.btnZoomOri.Click += new System.EventHandler(this.btnZoomOri_Click);
            // 
            // lvTicket
            // 
            this.lvTicket.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.cohFileName,
            this.cohPostNo});
            this.lvTicket.Dock = System.Windows.Forms.DockStyle.Left;
            this.lvTicket.FullRowSelect = true;
            this.lvTicket.GridLines = true;
            this.lvTicket.HideSelection = false;
            this.lvTicket.MultiSelect = false;
            this.lvTicket.Name = "lvTicket";
            this.lvTicket.Size = new System.Drawing.Size(220, 500);
            this.lvTicket.TabIndex = 1;
            this.lvTicket.UseCompatibleStateImageBehavior = false;
            this.lvTicket.View = System.Windows.Forms.View.Details;
            this.lvTicket.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvTicket_ColumnClick);
            this.lvTicket.SelectedIndexChanged += new System.EventHandler(this.lvTicket_SelectedIndexChanged);
            // 
            // cohFileName
            // 
            this.cohFileName.Text = "FILE_NAME";
            // 
            // cohPostNo
            // 
            this.cohPostNo.Text = "POST_NO";
            // 
            // ivImage
            // 
            this.ivImage.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ivImage.Name = "ivImage";
            this.ivImage.TabIndex = 2;
            // 
            // stbStatus
            // 
            this.stbStatus.Name = "stbStatus";
            this.stbStatus.TabIndex = 3;
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 560);
            this.Controls.Add(this.ivImage);
            this.Controls.Add(this.lvTicket);
            this.Controls.Add(this.pnlTop);
            this.Controls.Add(this.stbStatus);
            this.Name = "frmMain";
            this.Text = "EasyView";
            this.pnlTop.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        internal System.Windows.Forms.Panel pnlTop;
        internal System.Windows.Forms.Button btnQuery;
        internal System.Windows.Forms.Button btnZoomIn;
        internal System.Windows.Forms.Button btnZoomOut;
        internal System.Windows.Forms.Button btnZoomOri;
        internal System.Windows.Forms.ListView lvTicket;
        internal System.Windows.Forms.ColumnHeader cohFileName;
        internal System.Windows.Forms.ColumnHeader cohPostNo;
        internal PVLibs.ImageViewer ivImage;
        internal System.Windows.Forms.StatusBar stbStatus;

        /// <summary>
        /// One direction flag is shared by all columns. Each header click flips it, even when the
        /// click is on a different column, and the first click sorts with true.
        /// </summary>
        private bool m_blnAsend = false;

        /// <summary>
        /// 构造函数
        /// </summary>
        public frmMain()
        {
            InitializeComponent();
        }

        /// <summary>
        /// 查询批次, then list the picked batch's tickets
        /// </summary>
        private void btnQuery_Click(object sender, EventArgs e)
        {
            using (frmTaskQuery wFrm = new frmTaskQuery())
            {
                wFrm.ShowDialog(this);
            }
            // NewBatchGetted is a static flag set by frmTaskQuery. If the dialog closes without a
            // batch, the list keeps its earlier rows.
            if (!frmTaskQuery.NewBatchGetted)
            {
                return;
            }
            // Clearing first keeps rows of the previous batch from mixing with the new one.
            lvTicket.Items.Clear();
            for (int i = 0; i < MySys.CurrentTask.Count; i++)
            {
                // The item text must be the bare FILE_NAME, because the selection handler joins it
                // to WorkPath. Column 1 holds POST_NO.
                ListViewItem wItem = new ListViewItem(MySys.CurrentTask[i]["FILE_NAME"]);
                wItem.SubItems.Add(MySys.CurrentTask[i]["POST_NO"]);
                lvTicket.Items.Add(wItem);
            }
            MyCommonuse.ResizeListView(ref lvTicket);
        }

        /// <summary>
        /// 排序: each click on a column turns the order round
        /// </summary>
        private void lvTicket_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            m_blnAsend = !m_blnAsend;
            // Assigning a new sorter makes the ListView re-sort at once by the clicked column.
            lvTicket.ListViewItemSorter = new clsLVCompareByName(e.Column, m_blnAsend);
        }

        /// <summary>
        /// 显示选中票据的影像
        /// </summary>
        private void lvTicket_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedIndexChanged also fires when the selection is cleared, and then there is
            // nothing to show.
            if (lvTicket.SelectedItems.Count == 0)
            {
                return;
            }
            string wFileName = lvTicket.SelectedItems[0].Text;
            MyDef.ImageServerStatus wStatus = MyCommonuse.DisplayImageViewerFromFile(ivImage, Path.Combine(MySys.WorkPath, wFileName), DisplayMode.NoStretch);
            // Gives text such as "a.png: OK", or the failure status when the file can't be loaded.
            stbStatus.Text = wFileName + ": " + wStatus.ToString();
        }

        /// <summary>
        /// Each click enlarges the current scale, e.g. from 1 to 1.25.
        /// </summary>
        private void btnZoomIn_Click(object sender, EventArgs e)
        {
            MyCommonuse.ImgZoomIn(ref ivImage);
        }

        private void btnZoomOut_Click(object sender, EventArgs e)
        {
            // Each click shrinks the scale, e.g. from 1.25 back to 1.
            MyCommonuse.ImgZoomOut(ref ivImage);
        }

        private void btnZoomOri_Click(object sender, EventArgs e)
        {
            // Returns the image to scale 1 whatever zoom came before.
            MyCommonuse.ImgZoomOri(ivImage);
        }
    }
}
