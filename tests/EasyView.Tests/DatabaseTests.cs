/*
 * Integration tests that run MySys, frmTaskQuery and frmMain against the real database named by
 * the "EasyView" connection string. Before each test the constructor writes a temporary folder
 * holding a 40×30 a.png and an index.xml with one ticket. It then replaces all 2099 rows in
 * TASK_BATCH with three batches that point at that folder and clears frmTaskQuery.CurrentDt.
 * Parallel runs are turned off because the tests share these rows, the log file and static state
 * such as MySys.CurrentTask, MySys.WorkPath and the frmTaskQuery flags. The forms are shown for
 * real, and one test drives a modal dialog from a timer.
 */
using System;
using System.Configuration;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using EasyView;
using NetWorkManagement;
using Npgsql;
using PVLibs;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// Batches of the year 2099 in district 9901, made afresh for each test on the real database.
public class DatabaseTests : IDisposable
{
    /// <summary>
    /// The batch most tests pick. Its fourth field, "E7", is the employee that InitNewBatch must
    /// report.
    /// </summary>
    const string Batch = "20991231/9901/8801/E7/CNY";
    readonly string folder = Path.Combine(Path.GetTempPath(), "easyview-tests");
    readonly Form host = new Form();

    public DatabaseTests()
    {
        Directory.CreateDirectory(folder);
        using (Bitmap bmp = new Bitmap(40, 30))
        {
            bmp.Save(Path.Combine(folder, "a.png"));
        }
        File.WriteAllText(Path.Combine(folder, "index.xml"),
            "<INDEX><TICKET><FILE_NAME>a.png</FILE_NAME><POST_NO>1</POST_NO><CHALK_FLAG>0</CHALK_FLAG></TICKET></INDEX>");
        // Removing every earlier 2099 row first means the lists compared below hold exactly the
        // three rows inserted here.
        Sql("DELETE FROM TASK_BATCH WHERE BATCH_INFO LIKE '2099%'");
        Sql("INSERT INTO TASK_BATCH VALUES (@b, 'R9', @p)", Batch, folder);
        // Same branch and reviewer R9 as Batch but one day earlier, so a date prefix leaves it out
        // and a reviewer query includes it.
        Sql("INSERT INTO TASK_BATCH VALUES (@b, 'R9', @p)", "20991230/9901/8801/E7/CNY", folder);
        // Other branch and reviewer R8, so both the branch filter and the reviewer filter must
        // exclude it.
        Sql("INSERT INTO TASK_BATCH VALUES (@b, 'R8', @p)", "20991231/9901/8802/E8/CNY", folder);
        // CurrentDt is static and outlives forms. Resetting it makes each new frmTaskQuery open
        // empty unless a test sets it.
        frmTaskQuery.CurrentDt = null;
    }

    public void Dispose()
    {
        host.Dispose();
    }

    static void Sql(string sql, string b = null, string p = null)
    {
        using (NpgsqlConnection conn = new NpgsqlConnection(ConfigurationManager.ConnectionStrings["EasyView"].ConnectionString))
        using (NpgsqlCommand cmd = new NpgsqlCommand(sql, conn))
        {
            conn.Open();
            cmd.Parameters.AddWithValue("b", (object)b ?? DBNull.Value);
            cmd.Parameters.AddWithValue("p", (object)p ?? DBNull.Value);
            cmd.ExecuteNonQuery();
        }
    }

    /// <summary>
    /// Calls a non-public instance method by name via reflection, to fire events such as a double
    /// click that have no public trigger.
    /// </summary>
    static void Raise(object target, string method, EventArgs args)
    {
        target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, new object[] { args });
    }

    static string[] Listed(ListView lv)
    {
        string[] rows = new string[lv.Items.Count];
        for (int i = 0; i < rows.Length; i++)
        {
            // Column 1 of lvAllTask holds the batch string, so the result can be compared with
            // BATCH_INFO values.
            rows[i] = lv.Items[i].SubItems[1].Text;
        }
        return rows;
    }

    /// <summary>
    /// The form must be shown before btnOk.PerformClick, because PerformClick does nothing on a
    /// control that can't be seen.
    /// </summary>
    static frmTaskQuery Query(string date, string district, string branch, string reviewer)
    {
        frmTaskQuery frm = new frmTaskQuery();
        frm.Show();
        frm.txtDate.Text = date;
        frm.txtDistrict.Text = district;
        frm.txtBranch.Text = branch;
        frm.txtEm.Text = "";
        frm.txtReviewer.Text = reviewer;
        frm.btnOk.PerformClick();
        return frm;
    }

    [Fact]
    public void QueryListsMatchingBatches()
    {
        // The date, district and branch together match only Batch. The 20991230 batch differs by
        // date and the 8802 batch by branch.
        using (frmTaskQuery frm = Query("20991231", "9901", "8801", ""))
        {
            Assert.Equal(new[] { Batch }, Listed(frm.lvAllTask));
        }
        // Without a date, reviewer R9 gets both of its batches in BATCH_INFO order, 20991230
        // first, and R8's batch is left out.
        using (frmTaskQuery frm = Query("", "9901", "8801", "R9"))
        {
            Assert.Equal(new[] { "20991230/9901/8801/E7/CNY", Batch }, Listed(frm.lvAllTask));
        }
    }

    [Fact]
    public void CurrentDtIsListedOnce()
    {
        // The prefix "20991231/9901" covers the two batches of that date, one in each branch.
        frmTaskQuery.CurrentDt = MySys.GetTaskList("20991231/9901");
        using (frmTaskQuery frm = new frmTaskQuery())
        {
            frm.Show();
            Assert.Equal(new[] { Batch, "20991231/9901/8802/E8/CNY" }, Listed(frm.lvAllTask));
        }
        // The second form is empty, so a preset CurrentDt is listed by the first form shown and
        // not again.
        using (frmTaskQuery frm = new frmTaskQuery())
        {
            frm.Show();
            Assert.Empty(frm.lvAllTask.Items);
        }
    }

    [Fact]
    public void InitNewBatchReadsIndex()
    {
        frmTaskQuery.InitNewBatch(Batch);
        Assert.True(frmTaskQuery.NewBatchGetted);
        Assert.Equal(Batch, MySys.CurrentTask.BatchInfo);
        Assert.Equal("E7", MySys.CurrentTask.Employee);
        Assert.Equal(1, MySys.CurrentTask.Count);
        Assert.True(MySys.CurrentTask[0].FromIndex);
        Assert.Equal("a.png", MySys.CurrentTask[0]["FILE_NAME"]);
        // SEAL_FLAG is absent from index.xml and still reads "", the default a new ticket gets.
        Assert.Equal("", MySys.CurrentTask[0]["SEAL_FLAG"]);
    }

    [Fact]
    public void MySysFailsSoftly()
    {
        // No such batch, so the query finds no row and GetWorkPath returns false.
        Assert.False(MySys.GetWorkPath("20991231/0000/0000/E0/CNY"));

        string log = ConfigurationManager.AppSettings["LogFile"];
        // Deleting the log first makes the file hold only these two entries, and both must
        // survive, so each write appends.
        File.Delete(log);
        MySys.WriteLog("first", new Exception("one"));
        MySys.WriteLog("second", new Exception("two"));
        string text = File.ReadAllText(log);
        Assert.Contains("first: System.Exception: one", text);
        Assert.Contains("second: System.Exception: two", text);

        // The settings are read-only once loaded: Mono's flag, then .NET's, is lifted to point
        // the connection at a closed port for a while.
        ConnectionStringSettings conn = ConfigurationManager.ConnectionStrings["EasyView"];
        BindingFlags bf = BindingFlags.NonPublic | BindingFlags.Instance;
        (typeof(ConfigurationElement).GetField("readOnly", bf) ?? typeof(ConfigurationElement).GetField("_bReadOnly", bf)).SetValue(conn, false);
        string good = conn.ConnectionString;
        try
        {
            // Port 1 is expected to refuse the connection. This only works when the configured
            // string contains exactly "Port=5432"; otherwise the string stays unchanged.
            conn.ConnectionString = good.Replace("Port=5432", "Port=1");
            Assert.Null(MySys.GetTaskList("20991231"));
            Assert.Null(MySys.GetTaskList("", "R9"));
            Assert.False(MySys.CheckAccessToDB());
        }
        finally
        {
            // Restored in finally so a failed assertion can't leave later tests pointing at the
            // closed port.
            conn.ConnectionString = good;
        }
        Assert.True(MySys.CheckAccessToDB());
    }

    [Fact]
    public void ViewerShowsAndZoomsImages()
    {
        ImageViewer viewer = new ImageViewer();
        host.Controls.Add(viewer);
        // The viewer holds its own 40×30 copy after loading. A missing file gives FileNoFound
        // instead of throwing.
        Assert.Equal(MyDef.ImageServerStatus.OK, MyCommonuse.DisplayImageViewerFromFile(viewer, Path.Combine(folder, "a.png"), DisplayMode.NoStretch));
        Assert.Equal(new Size(40, 30), viewer.Image.Size);
        Assert.Equal(MyDef.ImageServerStatus.FileNoFound, MyCommonuse.DisplayImageViewerFromFile(viewer, Path.Combine(folder, "none.png"), DisplayMode.NoStretch));

        // Worked scales: 1 → 1.25 on zoom in, back to 1 on zoom out, and 1 after zoom in followed
        // by reset.
        MyCommonuse.ImgZoomIn(ref viewer);
        Assert.Equal(1.25f, viewer.ScaleSize.Width);
        MyCommonuse.ImgZoomOut(ref viewer);
        Assert.Equal(1f, viewer.ScaleSize.Width);
        MyCommonuse.ImgZoomIn(ref viewer);
        MyCommonuse.ImgZoomOri(viewer);
        Assert.Equal(1f, viewer.ScaleSize.Width);
    }

    [Fact]
    public void MainWindowListsPickedBatchAndShowsImage()
    {
        using (frmMain main = new frmMain())
        using (Timer timer = new Timer())
        {
            main.Show();
            timer.Interval = 100;
            // PerformClick below blocks in the modal dialog's message loop, and this tick runs
            // inside that loop to drive the dialog.
            timer.Tick += delegate
            {
                foreach (Form f in Application.OpenForms)
                {
                    frmTaskQuery query = f as frmTaskQuery;
                    if (query != null && query.Visible)
                    {
                        // Stopping first keeps a later tick from filling the dialog again after it
                        // has been used.
                        timer.Stop();
                        query.txtDate.Text = "20991231";
                        query.txtDistrict.Text = "9901";
                        query.txtBranch.Text = "8801";
                        query.btnOk.PerformClick();
                        query.lvAllTask.Items[0].Selected = true;
                        // The assertions after PerformClick expect this double click to load the
                        // picked batch and close the dialog.
                        Raise(query.lvAllTask, "OnMouseDoubleClick", new MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0));
                        return;
                    }
                }
            };
            timer.Start();
            main.btnQuery.PerformClick();

            Assert.Equal(1, main.lvTicket.Items.Count);
            Assert.Equal("a.png", main.lvTicket.Items[0].Text);
            Assert.Equal("1", main.lvTicket.Items[0].SubItems[1].Text);
            // Selecting fires SelectedIndexChanged at once, which loads the image and sets the
            // status text checked next.
            main.lvTicket.Items[0].Selected = true;
            Assert.Equal(new Size(40, 30), main.ivImage.Image.Size);
            Assert.Equal("a.png: OK", main.stbStatus.Text);
        }
    }
}
