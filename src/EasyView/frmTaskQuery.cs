/*
 * A query dialog for work batches. A key is built either from date, district, branch and optional
 * employee, or from a reviewer plus whichever of those fields are filled; MySys.GetTaskList runs
 * the query and each row's BATCH_INFO is listed. Double-clicking a row hands its batch text to
 * InitNewBatch, which replaces MySys.CurrentTask and sets NewBatchGetted, and then the form
 * closes. Callers can preload results through the static CurrentDt, which Load shows once and then
 * clears.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace EasyView
{
    /// <summary>
    /// 作业批次查询
    /// </summary>
    public class frmTaskQuery : Form
    {
        /// <summary>
        /// 标识符 是否获取到新批次
        /// </summary>
        public static bool NewBatchGetted = false;

        /// <summary>
        /// 当前已查询的任务批次列表
        /// </summary>
        public static DataSet CurrentDt;

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Three of the text boxes come prefilled. The four batch fields share one Enter-key
        /// handler, while the reviewer box does not; CancelButton lets Esc close the dialog.
        /// </summary>
        private void InitializeComponent()
        {
            this.grbIn = new System.Windows.Forms.GroupBox();
            this.lblTip = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.txtEm = new System.Windows.Forms.TextBox();
            this.txtBranch = new System.Windows.Forms.TextBox();
            this.txtDate = new System.Windows.Forms.TextBox();
            this.txtDistrict = new System.Windows.Forms.TextBox();
            this.lblEm = new System.Windows.Forms.Label();
            this.lblBranch = new System.Windows.Forms.Label();
            this.lblDate = new System.Windows.Forms.Label();
            this.lblDistrict = new System.Windows.Forms.Label();
            this.cohBatchInfo = new System.Windows.Forms.ColumnHeader();
            this.lvAllTask = new System.Windows.Forms.ListView();
            this.CohWNo = new System.Windows.Forms.ColumnHeader();
            this.grbAll = new System.Windows.Forms.GroupBox();
            this.txtReviewer = new System.Windows.Forms.TextBox();
            this.lblReviewer = new System.Windows.Forms.Label();
            this.grbIn.SuspendLayout();
            this.grbAll.SuspendLayout();
            this.SuspendLayout();
            // 
            // grbIn
            // 
            this.grbIn.Controls.Add(this.txtReviewer);
            this.grbIn.Controls.Add(this.lblReviewer);
            this.grbIn.Controls.Add(this.lblTip);
            this.grbIn.Controls.Add(this.btnCancel);
            this.grbIn.Controls.Add(this.btnOk);
            this.grbIn.Controls.Add(this.txtEm);
            this.grbIn.Controls.Add(this.txtBranch);
            this.grbIn.Controls.Add(this.txtDate);
            this.grbIn.Controls.Add(this.txtDistrict);
            this.grbIn.Controls.Add(this.lblEm);
            this.grbIn.Controls.Add(this.lblBranch);
            this.grbIn.Controls.Add(this.lblDate);
            this.grbIn.Controls.Add(this.lblDistrict);
            this.grbIn.Location = new System.Drawing.Point(3, 2);
            this.grbIn.Name = "grbIn";
            this.grbIn.Size = new System.Drawing.Size(175, 298);
            this.grbIn.TabIndex = 4;
            this.grbIn.TabStop = false;
            // 
            // lblTip
            // 
            this.lblTip.Location = new System.Drawing.Point(12, 237);
            this.lblTip.Name = "lblTip";
            this.lblTip.Size = new System.Drawing.Size(152, 54);
            this.lblTip.TabIndex = 10;
            this.lblTip.Text = "请至少输入地区号，网点号以及工作日期进行查询或者只输入复核员号也可";
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(92, 203);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(72, 25);
            this.btnCancel.TabIndex = 9;
            this.btnCancel.Text = "取　消";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(7, 203);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(72, 25);
            this.btnOk.TabIndex = 8;
            this.btnOk.Text = "查 　询";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // txtEm
            // 
            this.txtEm.Location = new System.Drawing.Point(70, 130);
            this.txtEm.Name = "txtEm";
            this.txtEm.Size = new System.Drawing.Size(93, 21);
            this.txtEm.TabIndex = 7;
            this.txtEm.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtDistrict_KeyDown);
            // 
            // txtBranch
            // 
            this.txtBranch.Location = new System.Drawing.Point(70, 92);
            this.txtBranch.Name = "txtBranch";
            this.txtBranch.Size = new System.Drawing.Size(93, 21);
            this.txtBranch.TabIndex = 6;
            this.txtBranch.Text = "2363";
            this.txtBranch.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtDistrict_KeyDown);
            // 
            // txtDate
            // 
            this.txtDate.Location = new System.Drawing.Point(71, 57);
            this.txtDate.Name = "txtDate";
            this.txtDate.Size = new System.Drawing.Size(93, 21);
            this.txtDate.TabIndex = 5;
            this.txtDate.Text = "20061220";
            this.txtDate.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtDistrict_KeyDown);
            // 
            // txtDistrict
            // 
            this.txtDistrict.Location = new System.Drawing.Point(71, 22);
            this.txtDistrict.Name = "txtDistrict";
            this.txtDistrict.Size = new System.Drawing.Size(93, 21);
            this.txtDistrict.TabIndex = 4;
            this.txtDistrict.Text = "3202";
            this.txtDistrict.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtDistrict_KeyDown);
            // 
            // lblEm
            // 
            this.lblEm.AutoSize = true;
            this.lblEm.Location = new System.Drawing.Point(11, 130);
            this.lblEm.Name = "lblEm";
            this.lblEm.Size = new System.Drawing.Size(53, 12);
            this.lblEm.TabIndex = 3;
            this.lblEm.Text = "柜员号：";
            // 
            // lblBranch
            // 
            this.lblBranch.AutoSize = true;
            this.lblBranch.Location = new System.Drawing.Point(11, 95);
            this.lblBranch.Name = "lblBranch";
            this.lblBranch.Size = new System.Drawing.Size(53, 12);
            this.lblBranch.TabIndex = 2;
            this.lblBranch.Text = "网点号：";
            // 
            // lblDate
            // 
            this.lblDate.AutoSize = true;
            this.lblDate.Location = new System.Drawing.Point(11, 60);
            this.lblDate.Name = "lblDate";
            this.lblDate.Size = new System.Drawing.Size(65, 12);
            this.lblDate.TabIndex = 1;
            this.lblDate.Text = "工作日期：";
            // 
            // lblDistrict
            // 
            this.lblDistrict.AutoSize = true;
            this.lblDistrict.Location = new System.Drawing.Point(11, 25);
            this.lblDistrict.Name = "lblDistrict";
            this.lblDistrict.Size = new System.Drawing.Size(53, 12);
            this.lblDistrict.TabIndex = 0;
            this.lblDistrict.Text = "地区号：";
            // 
            // cohBatchInfo
            // 
            this.cohBatchInfo.Text = "批次信息";
            this.cohBatchInfo.Width = 176;
            // 
            // lvAllTask
            // 
            this.lvAllTask.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.CohWNo,
            this.cohBatchInfo});
            this.lvAllTask.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvAllTask.FullRowSelect = true;
            this.lvAllTask.GridLines = true;
            this.lvAllTask.Location = new System.Drawing.Point(3, 17);
            this.lvAllTask.Name = "lvAllTask";
            this.lvAllTask.Size = new System.Drawing.Size(342, 278);
            this.lvAllTask.TabIndex = 17;
            this.lvAllTask.UseCompatibleStateImageBehavior = false;
            this.lvAllTask.View = System.Windows.Forms.View.Details;
            this.lvAllTask.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lvAllTask_MouseDoubleClick);
            // 
            // CohWNo
            // 
            this.CohWNo.Text = "序号";
            // 
            // grbAll
            // 
            this.grbAll.Controls.Add(this.lvAllTask);
            this.grbAll.Location = new System.Drawing.Point(184, 2);
            this.grbAll.Name = "grbAll";
            this.grbAll.Size = new System.Drawing.Size(348, 298);
            this.grbAll.TabIndex = 5;
            this.grbAll.TabStop = false;
            this.grbAll.Text = "查询结果";
            // 
            // txtReviewer
            // 
            this.txtReviewer.Location = new System.Drawing.Point(70, 166);
            this.txtReviewer.Name = "txtReviewer";
            this.txtReviewer.Size = new System.Drawing.Size(93, 21);
            this.txtReviewer.TabIndex = 12;
            // 
            // lblReviewer
            // 
            this.lblReviewer.AutoSize = true;
            this.lblReviewer.Location = new System.Drawing.Point(11, 166);
            this.lblReviewer.Name = "lblReviewer";
            this.lblReviewer.Size = new System.Drawing.Size(53, 12);
            this.lblReviewer.TabIndex = 11;
            this.lblReviewer.Text = "复核员：";
            // 
            // frmTaskQuery
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(532, 302);
            this.Controls.Add(this.grbIn);
            this.Controls.Add(this.grbAll);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.Name = "frmTaskQuery";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "批次查询";
            this.Load += new System.EventHandler(this.frmTaskQuery_Load);
            this.grbIn.ResumeLayout(false);
            this.grbIn.PerformLayout();
            this.grbAll.ResumeLayout(false);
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

        internal System.Windows.Forms.GroupBox grbIn;
        private System.Windows.Forms.Label lblTip;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.Button btnOk;
        internal System.Windows.Forms.TextBox txtEm;
        internal System.Windows.Forms.TextBox txtBranch;
        internal System.Windows.Forms.TextBox txtDate;
        internal System.Windows.Forms.TextBox txtDistrict;
        internal System.Windows.Forms.Label lblEm;
        internal System.Windows.Forms.Label lblBranch;
        internal System.Windows.Forms.Label lblDate;
        internal System.Windows.Forms.Label lblDistrict;
        internal System.Windows.Forms.ColumnHeader cohBatchInfo;
        internal System.Windows.Forms.ListView lvAllTask;
        internal System.Windows.Forms.ColumnHeader CohWNo;
        internal System.Windows.Forms.GroupBox grbAll;
        internal System.Windows.Forms.TextBox txtReviewer;
        internal System.Windows.Forms.Label lblReviewer;

        /// <summary>
        /// 构造函数
        /// </summary>
        public frmTaskQuery()
        {
            InitializeComponent();
        }

        /// <summary>
        /// 取消 退出
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void txtDistrict_KeyDown(object sender, KeyEventArgs e)
        {
            // tabStopOnly is false and wrap is false, so focus moves through TabIndex order
            // district, date, branch, employee to the query button, and stops there.
            if (e.KeyCode == Keys.Enter)
            {
                SelectNextControl((Control)sender, true, false, true, false);
            }
        }
        /// <summary>
        /// 查询
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOk_Click(object sender, EventArgs e)
        {
            DataSet wDs;
            // Without a reviewer, date, district and branch are all required: fields D, R, B give
            // the key "D/R/B", and an employee E extends it to "D/R/B/E".
            if (txtReviewer.Text == "")
            {
                if (this.txtDate.Text == "")
                {
                    MessageBox.Show("必须输入日期进行查询!");
                    return;
                }
                if (this.txtDistrict.Text == "")
                {
                    MessageBox.Show("必须输入地区号进行查询!");
                    return;
                }
                if (this.txtBranch.Text == "")
                {
                    MessageBox.Show("必须输入网点号进行查询!");
                    return;
                }
                string wstr = "";
                if (this.txtEm.Text == "")
                {
                    wstr = this.txtDate.Text + "/" + this.txtDistrict.Text + "/" + this.txtBranch.Text;
                }
                else
                {
                    wstr = this.txtDate.Text + "/" + this.txtDistrict.Text + "/" + this.txtBranch.Text + "/" + this.txtEm.Text;
                }
                wDs = MySys.GetTaskList(wstr);
            }
            else
            {
                // Only filled fields are joined, so an empty date with district R and branch B
                // yields "/R/B", with a leading slash.
                string wstr1 = "";
                if (this.txtDate.Text != "")
                {
                    wstr1 = this.txtDate.Text;
                }
                if (this.txtDistrict.Text != "")
                {
                    wstr1 = wstr1 + "/" + this.txtDistrict.Text;
                }
                if (this.txtBranch.Text != "")
                {
                    wstr1 = wstr1 + "/" + this.txtBranch.Text;
                }
                if (this.txtEm.Text != "")
                {
                    wstr1 = wstr1 + "/" + this.txtEm.Text;
                }
                wDs = MySys.GetTaskList(wstr1, this.txtReviewer.Text);
            }

            // Cleared before checking the result, so rows from an earlier query never remain after
            // a failed one.
            this.lvAllTask.Items.Clear();
            if (wDs == null)
            {
                // A null result is ambiguous, so the connection is checked to choose between the
                // two messages.
                if (!MySys.CheckAccessToDB())
                {
                    MessageBox.Show("连接数据库失败!");
                    return;
                }
                else
                {
                    MessageBox.Show("未找到相关记录!");
                    return;
                }
            }
            // Assumes the result has at least one table.
            if (wDs.Tables[0].Rows.Count <= 0)
            {
                MessageBox.Show("未找到相关记录!");
                return;
            }
            ShowTaskList(wDs);

        }

        /// <summary>
        /// 显示查询结果 作业批次列表
        /// </summary>
        /// <param name="wDs">需显示的DataSet</param>
        private void ShowTaskList(DataSet wDs)
        {
            try
            {
                lvAllTask.Items.Clear();
                // Rows whose BATCH_INFO is DBNull are skipped, but i still advances, so numbering
                // can have gaps: if the second row is null, the list shows 1 and 3.
                for (int i = 0; i < wDs.Tables[0].Rows.Count; i++)
                {
                    if (!(wDs.Tables[0].Rows[i]["BATCH_INFO"] is DBNull))
                    {
                        System.Windows.Forms.ListViewItem wItem = new ListViewItem((i + 1).ToString());
                        this.lvAllTask.Items.Add(wItem);
                        wItem.SubItems.Add(wDs.Tables[0].Rows[i]["BATCH_INFO"] is DBNull ? "" : wDs.Tables[0].Rows[i]["BATCH_INFO"].ToString());
                        this.lvAllTask.Update();
                    }
                }
            }
            catch (Exception ex)
            {
                // On failure the rows added so far stay in the list.
                MySys.WriteLog("frmMain", ex);
            }
        }

        /// <summary>
        /// 双击查询列表返回当前批次
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void lvAllTask_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (lvAllTask.SelectedItems.Count > 0)
            {
                // Column 1 holds the BATCH_INFO text, passed on unchanged. The dialog closes even
                // if InitNewBatch fails, so callers check NewBatchGetted.
                string wBatch = lvAllTask.SelectedItems[0].SubItems[1].Text;
                InitNewBatch(wBatch);
                this.Close();
            }
        }
        /// <summary>
        /// Uses MySys.CurrentTask, which is shared with the rest of the program. If the image path
        /// lookup fails, NewBatchGetted stays false and the current task is left untouched; if
        /// building the task throws, the error is logged and NewBatchGetted is false again.
        /// </summary>
        public static void InitNewBatch(string strBatchInfo)
        {
            try
            {
                if (!MySys.GetWorkPath(strBatchInfo))
                {
                    MessageBox.Show("获取批次影像路径失败！");
                    return;
                }
                // The flag is set before the task is built; an exception below clears it again,
                // so callers never use a partly set CurrentTask.
                NewBatchGetted = true;
                // If the constructor below throws, CurrentTask is left null rather than the
                // previous task; a later failure leaves the new, partly filled task in place.
                MySys.CurrentTask = null;

                MySys.CurrentTask = new clsColTikets();
                MySys.CurrentTask.BatchInfo = strBatchInfo;
                MySys.CurrentTask.Employee = MySys.GetEmployee(strBatchInfo);
                MySys.GetIndex();//初始化屏幕字段
            }
            catch (Exception ex)
            {
                NewBatchGetted = false;
                MySys.WriteLog("InitNewBatch", ex);
            }
        }

        private void frmTaskQuery_Load(object sender, EventArgs e)
        {
            // Reset on every opening, so a result from an earlier use of the dialog does not carry
            // over.
            NewBatchGetted = false;
            if (CurrentDt != null)
            {
                ShowTaskList(CurrentDt);
                // Cleared after display, so the next opening starts with an empty list unless a
                // caller preloads again.
                CurrentDt = null;
            }
        }

        
    }
}
