/*
 * Holds the state the whole program shares, the current batch of tickets and its image folder, and
 * wraps the PostgreSQL access to the TASK_BATCH table. Each query opens its own connection from
 * the "EasyView" connection string and disposes it before returning. Database, network and logging
 * failures are written through WriteLog and come back as null or false, so callers test the result
 * instead of catching. GetWorkPath has to succeed before GetIndex runs, because GetIndex reads
 * index.xml from WorkPath. CurrentTask has to be set before GetIndex runs, because GetIndex adds
 * one ticket to it for each TICKET element.
 */
using System;
using System.Configuration;
using System.Data;
using System.IO;
using System.Net.NetworkInformation;
using System.Xml;
using Npgsql;

namespace EasyView
{
    /// <summary>
    /// 系统全局: the current batch, the database and the log
    /// </summary>
    public static class MySys
    {
        /// <summary>
        /// 当前作业批次
        /// </summary>
        public static clsColTikets CurrentTask;

        /// <summary>
        /// 当前批次影像路径, set by GetWorkPath
        /// </summary>
        public static string WorkPath;

        /// <summary>
        /// Returns an already opened connection that the caller owns and must dispose. Open throws
        /// when the server can't be reached, and each caller turns that into null or false.
        /// </summary>
        private static NpgsqlConnection OpenDB()
        {
            NpgsqlConnection wConn = new NpgsqlConnection(ConfigurationManager.ConnectionStrings["EasyView"].ConnectionString);
            wConn.Open();
            return wConn;
        }

        /// <summary>
        /// 写日志: appends the source and the error to the log file; never throws
        /// </summary>
        public static void WriteLog(string strSource, Exception ex)
        {
            try
            {
                // Concatenating the exception writes its ToString, type and message first, so the
                // log holds lines such as "first: System.Exception: one". A failure while writing
                // is swallowed so logging never replaces the caller's own error.
                MyCommonuse.WriteFile(strSource + ": " + ex, ConfigurationManager.AppSettings["LogFile"]);
            }
            catch
            {
            }
        }

        private static DataSet QueryTasks(string strWhere, string strKey, string strReviewer)
        {
            try
            {
                using (NpgsqlConnection wConn = OpenDB())
                using (NpgsqlCommand wCmd = new NpgsqlCommand("SELECT BATCH_INFO FROM TASK_BATCH WHERE " + strWhere + " ORDER BY BATCH_INFO", wConn))
                {
                    wCmd.Parameters.AddWithValue("key", strKey);
                    // Only the reviewer query has a @reviewer placeholder, so the parameter is
                    // added only when a reviewer is passed.
                    if (strReviewer != null)
                    {
                        wCmd.Parameters.AddWithValue("reviewer", strReviewer);
                    }
                    DataSet wDs = new DataSet();
                    new NpgsqlDataAdapter(wCmd).Fill(wDs);
                    return wDs;
                }
            }
            catch (Exception ex)
            {
                WriteLog("GetTaskList", ex);
                return null;
            }
        }

        /// <summary>
        /// 批次列表: batches whose BATCH_INFO starts with "date/district/branch[/teller]"
        /// </summary>
        public static DataSet GetTaskList(string strKey)
        {
            // Prefix match: the key "20991231/9901" is compared with the first 13 characters, so
            // it matches both "20991231/9901/8801/…" and "20991231/9901/8802/…".
            return QueryTasks("left(BATCH_INFO, length(@key)) = @key", strKey, null);
        }

        /// <summary>
        /// 复核员的批次列表: the reviewer's batches whose BATCH_INFO contains the key, which may be empty
        /// </summary>
        public static DataSet GetTaskList(string strKey, string strReviewer)
        {
            // An empty key with reviewer R9 returns every batch of R9.
            return QueryTasks("REVIEWER = @reviewer AND strpos(BATCH_INFO, @key) > 0", strKey, strReviewer);
        }

        /// <summary>
        /// 数据库是否可以连接
        /// </summary>
        public static bool CheckAccessToDB()
        {
            try
            {
                // Opening and at once disposing a connection proves the server is reachable
                // without keeping anything open.
                OpenDB().Dispose();
                return true;
            }
            catch (Exception ex)
            {
                WriteLog("CheckAccessToDB", ex);
                return false;
            }
        }

        /// <summary>
        /// 获取批次影像路径 into WorkPath
        /// </summary>
        public static bool GetWorkPath(string strBatchInfo)
        {
            try
            {
                using (NpgsqlConnection wConn = OpenDB())
                using (NpgsqlCommand wCmd = new NpgsqlCommand("SELECT IMAGE_PATH FROM TASK_BATCH WHERE BATCH_INFO = @batch", wConn))
                {
                    wCmd.Parameters.AddWithValue("batch", strBatchInfo);
                    object wPath = wCmd.ExecuteScalar();
                    // ExecuteScalar gives null when no batch matches and DBNull when IMAGE_PATH is
                    // NULL. In both cases the method returns false and WorkPath keeps its earlier
                    // value.
                    if (wPath == null || wPath is DBNull)
                    {
                        return false;
                    }
                    WorkPath = wPath.ToString();
                    return true;
                }
            }
            catch (Exception ex)
            {
                WriteLog("GetWorkPath", ex);
                return false;
            }
        }

        /// <summary>
        /// 批次中的柜员号
        /// </summary>
        public static string GetEmployee(string strBatchInfo)
        {
            // Picks the '/'-separated field at the Employee position, e.g. "E1" from
            // "20061220/3202/2363/E1/CUR".
            return MyCommonuse.IsolateString(strBatchInfo, (int)MyDef.BatchInfo.Employee, '/');
        }

        /// <summary>
        /// 读取批次索引 index.xml: one TICKET element a ticket, its child elements the ticket's fields
        /// </summary>
        public static void GetIndex()
        {
            // xmlGetList gives null when index.xml is missing, and then the batch gets no tickets.
            XmlNodeList wTickets = MyCommonuse.xmlGetList("TICKET", Path.Combine(WorkPath, "index.xml"));
            if (wTickets == null)
            {
                return;
            }
            foreach (XmlNode wTicket in wTickets)
            {
                // The new ticket comes with every T field set to "", so a field missing from the
                // XML reads "" instead of null.
                clsSon wSon = CurrentTask.GenerateAson();
                foreach (XmlNode wField in wTicket.ChildNodes)
                {
                    // Only element children become fields, so whitespace and text nodes between
                    // them are skipped.
                    if (wField.NodeType == XmlNodeType.Element)
                    {
                        wSon[wField.Name] = wField.InnerText.Trim();
                    }
                }
                // Marks the ticket as read from the index, which GetItemsByFileName and
                // EchoOneSonOfIndexxmlByFileName filter on.
                wSon.FromIndex = true;
                CurrentTask.AddSon(wSon);
            }
        }

        /// <summary>
        /// 影像服务器是否可以 ping 通
        /// </summary>
        public static bool PingOK()
        {
            try
            {
                using (Ping wPing = new Ping())
                {
                    // Waits at most 1000 ms. A host name that can't be resolved makes Send throw,
                    // and that is logged as false.
                    return wPing.Send(ConfigurationManager.AppSettings["ImageServer"], 1000).Status == IPStatus.Success;
                }
            }
            catch (Exception ex)
            {
                WriteLog("PingOK", ex);
                return false;
            }
        }
    }
}
