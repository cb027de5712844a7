/*
 * Keeps a list of clsSon entries in the CollectionBase InnerList, plus batch and task metadata in
 * plain properties. Entries are matched mostly by their FILE_NAME field, compared
 * case-insensitively through ToUpper, and by POST_NO, where the string indexer only matches
 * entries whose CHALK_FLAG is "1". The counting and filter methods scan the whole list in order,
 * so their results follow list order, which Sort rearranges by FILE_NAME through
 * clsBaseCompareTicket. MakeRightResultNum chains GetChalkedByName with the string indexer to
 * renumber RESULT_NUM. Many methods catch exceptions, log them through MySys.WriteLog and return
 * null or MyDef.DIYValue.IntNULL instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using System.Reflection;

namespace EasyView
{
    /// <summary>
    /// Items live in the untyped InnerList, and every foreach below casts each item to clsSon, so
    /// any other object stored through CollectionBase's IList members makes those loops throw
    /// InvalidCastException.
    /// </summary>
    [Serializable()]
    public class clsColTikets : CollectionBase, ITK
    {
        /// <summary>
        /// No method in this class reads or writes these metadata fields or their properties;
        /// callers set them and read them back, and the entry methods never consult them.
        /// </summary>
        private string m_BatchInfo;
        private string m_BatchWorkDate;
        private string m_BatchDistrictCode;
        private string m_BatchBranchCode;
        private string m_BatchEmployee;
        private string m_BatchCurrency;
        private string m_TaskName;

        private string m_BatchName;
        private string m_TaskType;
        private int m_PageNum;
        private int m_TaskLevel;
        private string m_OCRSVR;
        private string m_AuditSVR;
        private int m_DealFlag;
        private string m_ScanOperator;
        private string m_ScanDate;

        private string m_ScanComputer;

        private string m_LineNo;
        private int m_ChalkNum;
        private int m_CheckNum;
        private int m_SealNum;
        private string m_Comments;

        private string m_PVDSSVR;

        private string m_PVDSPath;
        private string m_Employee;

        public string Employee
        {
            get { return m_Employee; }
            set { m_Employee = value; }
        }

        public string PVDSPath
        {
            get { return m_PVDSPath; }
            set { m_PVDSPath = value; }
        }

        public string PVDSSVR
        {
            get { return m_PVDSSVR; }
            set { m_PVDSSVR = value; }
        }

        public string ScanComputer
        {
            get { return m_ScanComputer; }
            set { m_ScanComputer = value; }
        }

        public string BatchInfo
        {
            get { return m_BatchInfo; }
            set { m_BatchInfo = value; }
        }

        public string BatchWorkDate
        {
            get { return m_BatchWorkDate; }
            set { m_BatchWorkDate = value; }
        }

        public string BatchDistrictCode
        {
            get { return m_BatchDistrictCode; }
            set { m_BatchDistrictCode = value; }
        }

        public string BatchBranchCode
        {
            get { return m_BatchBranchCode; }
            set { m_BatchBranchCode = value; }
        }

        public string BatchEmployee
        {
            get { return m_BatchEmployee; }
            set { m_BatchEmployee = value; }
        }

        public string BatchCurrency
        {
            get { return m_BatchCurrency; }
            set { m_BatchCurrency = value; }
        }

        public string TaskName
        {
            get { return m_TaskName; }
            set { m_TaskName = value; }
        }

        public string BatchName
        {
            get { return m_BatchName; }
            set { m_BatchName = value; }
        }

        public string TaskType
        {
            get { return m_TaskType; }
            set { m_TaskType = value; }
        }

        public int PageNum
        {
            get { return m_PageNum; }
            set { m_PageNum = value; }
        }

        public int TaskLevel
        {
            get { return m_TaskLevel; }
            set { m_TaskLevel = value; }
        }

        public string OCRSVR
        {
            get { return m_OCRSVR; }
            set { m_OCRSVR = value; }
        }

        public string AuditSVR
        {
            get { return m_AuditSVR; }
            set { m_AuditSVR = value; }
        }

        public int DealFlag
        {
            get { return m_DealFlag; }
            set { m_DealFlag = value; }
        }

        public string ScanOperator
        {
            get { return m_ScanOperator; }
            set { m_ScanOperator = value; }
        }

        public string ScanDate
        {
            get { return m_ScanDate; }
            set { m_ScanDate = value; }
        }

        public string LineNo
        {
            get { return m_LineNo; }
            set { m_LineNo = value; }
        }

        public int ChalkNum
        {
            get { return m_ChalkNum; }
            set { m_ChalkNum = value; }
        }

        public int CheckNum
        {
            get { return m_CheckNum; }
            set { m_CheckNum = value; }
        }

        public int SealNum
        {
            get { return m_SealNum; }
            set { m_SealNum = value; }
        }

        public string Comments
        {
            get { return m_Comments; }
            set { m_Comments = value; }
        }

        //排序this
        public void Sort()
        {
            // Orders entries by FILE_NAME using clsBaseCompareTicket. ArrayList.Sort is not
            // stable, so entries with the same FILE_NAME may change their relative order. Any
            // exception is swallowed without logging, which can leave the list partly sorted.
            try
            {
                this.InnerList.Sort(new clsBaseCompareTicket());
            }
            catch (Exception)
            {
            }
        }

        #region "属性"

        #region 通过 Key 访问 索引：子票据的 POST_NO

        /// <summary>
        /// Looks up an entry by POST_NO with a linear scan. Matching is exact and case-sensitive,
        /// unlike the FILE_NAME lookups, and it does not filter by file.
        /// </summary>
        public clsSon this[string key]
        {
            get
            {
                try
                {
                    foreach (clsSon son in InnerList)
                    {
                        // Only a son whose CHALK_FLAG is "1" matches, so an entry with the same
                        // POST_NO but another flag gives null here. The setter below checks the
                        // same flag.
                        if (son["POST_NO"] == key && son["CHALK_FLAG"]=="1")
                        {
                            return son;
                        }
                    }
                    // Null means no chalked entry has this POST_NO; null is also returned after a
                    // logged exception, so callers cannot tell the two apart.
                    return null;
                }
                catch (Exception Ex)
                {
                    MySys.WriteLog("clsColTickets"+key, Ex);
                    return null;
                }
            }
            set
            {
                try
                {
                    // When nothing matches, the setter leaves the list unchanged. It neither
                    // appends value nor logs anything.
                    for (int i = 0; i < InnerList.Count; i++)
                    {
                        // Replaces the entry the getter returns: the first with this POST_NO and
                        // CHALK_FLAG "1".
                        if (((clsSon)InnerList[i])["POST_NO"] == key && ((clsSon)InnerList[i])["CHALK_FLAG"] == "1")
                        {
                            InnerList[i] = value;
                            return;
                        }
                    }
                }
                catch (Exception Ex)
                {
                    MySys.WriteLog("clsColTickets", Ex);
                }
            }
        }

        #endregion

        #region 通过 Index 访问 索引：在 InnerList 中的索引

        /// <summary>
        /// Position-based access to InnerList, counting from 0.
        /// </summary>
        public clsSon this[int index]
        {
            get
            {
                try
                {
                    // An out-of-range index throws inside the try. The getter then logs with the
                    // index appended to the source text and returns null, the same result as a
                    // stored null.
                    return (clsSon)InnerList[index];
                }
                catch (Exception Ex)
                {
                    MySys.WriteLog("clsColTickets" + index, Ex);
                    return null;
                }
            }
            set
            {
                try
                {
                    // Only replaces an existing slot. An index equal to Count or higher is logged
                    // and ignored, so new entries must go through AddSon.
                    InnerList[index] = value;
                }
                catch (Exception Ex)
                {
                    MySys.WriteLog("clsColTickets", Ex);
                }
            }
        }

        #endregion

        #endregion "属性"

        #region "公有方法"

        #region 初始化接口引用的对象

        //初始化接口引用的对象
        public clsSon GenerateAson()
        {
            try
            {
                clsSon son = new clsSon();

                // Each field name of T becomes a son field set to "". The son therefore starts
                // with exactly the keys the other methods read, such as FILE_NAME, POST_NO and
                // CHALK_FLAG, if T declares them.
                //获取  对象的类型
                Type t = typeof(T);

                //Get   所有类型成员的  字段信息
                foreach (FieldInfo p in t.GetFields())
                {
                    //以字段名称添加空值字段
                    son.AddField(p.Name, "");
                }

                // The new son is not added to the collection; callers pass it to AddSon when they
                // want it kept.
                return son;
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTickets", Ex);
                return null;
            }
        }

        #endregion 初始化接口引用的对象

        #region 是否发现某Son

        //是否发现某Son
        public bool Contains(clsSon son)
        {
            // The lookup relies on InnerList.Contains, so equality comes from clsSon's Equals.
            if (InnerList.Contains(son))
            {
                return true;
            }
            return false;
        }

        #endregion 是否发现某Son

        #region 返回与传入 文件名 相等的Tiket的数量

        //返回与传入 文件名 相等的Tiket的数量
        public int CountByFileName(string strFileName)
        {
            try
            {
                // Example: with FILE_NAME values "a.tif", "A.TIF" and "b.tif", a query for "A.tif"
                // returns 2.
                int intCount = 0;
                foreach (clsSon son in InnerList)
                {
                    if (son["FILE_NAME"].ToUpper() == strFileName.ToUpper())
                    {
                        intCount++;
                    }
                }
                return intCount;
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTickets", Ex);
                // A null strFileName only throws when the list has entries, so an empty list with
                // a null name returns 0 rather than IntNULL.
                return MyDef.DIYValue.IntNULL;
            }
        }

        #endregion 返回与传入 文件名 相等的Tiket的数量

        #region 给 实例 返回一张FromIndex为True的对应的图像张子

        //给 实例 返回一张FromIndex为True的对应的图像张子
        public clsSon EchoOneSonOfIndexxmlByFileName(string strFileName)
        {
            try
            {
                // Returns the first entry for the file with FromIndex true, whatever its
                // CHALK_FLAG. GetItemByFileName, by contrast, skips chalked entries.
                foreach (clsSon son in InnerList)
                {
                    if (son["FILE_NAME"].ToUpper() == strFileName.ToUpper() && son.FromIndex)
                    {
                        return son;
                    }
                }
                return null;
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTickets", Ex);
                return null;
            }
        }

        #endregion 给 实例 返回一张FromIndex为True的对应的图像张子

        #region "增加和删除方法"

        //增加
        public void AddSon(clsSon tk)
        {
            try
            {
                // No duplicate check is made. The same son can be added twice, and Contains,
                // IndexOf and RemoveSon then act on the first occurrence.
                InnerList.Add(tk);
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTickets", Ex);
            }
        }

        //删除
        public void RemoveSon(clsSon son)
        {
            try
            {
                // ArrayList.Remove drops only the first occurrence; a son that is not in the list
                // leaves it unchanged.
                this.InnerList.Remove(son);
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTickets", Ex);
            }
        }

        #endregion "增加和删除方法"

        public clsColTikets Clone()
        {
            try
            {
                // The result of MyCommonuse.HardClone is cast back to this type. A failed clone or
                // cast is logged and yields null.
                return (clsColTikets)MyCommonuse.HardClone(this, 99);
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTickets", Ex);
                return null;
            }
        }

        #region 

        public int CountHaveSealed()
        {
            // SEAL_FLAG is compared as an exact string over all files in the list. These counters
            // have no try block, so any exception reaches the caller.
            int intSealHave = 0;
            foreach (clsSon son in InnerList)
            {
                if (son["SEAL_FLAG"] == "4")
                {
                    intSealHave++;
                }
            }
            return intSealHave;
        }

        public int CountNoSealed()
        {
            int intSealNo = 0;
            foreach (clsSon son in InnerList)
            {
                if (son["SEAL_FLAG"] == "3")
                {
                    intSealNo++;
                }
            }
            return intSealNo;
        }

        public int CountFaultSealed()
        {
            int intSealFault = 0;
            foreach (clsSon son in InnerList)
            {
                if (son["SEAL_FLAG"] == "5")
                {
                    intSealFault++;
                }
            }
            return intSealFault;
        }

        #endregion 

        #region 

        public int CountHaveChalkedNotChecked()
        {
            // An entry counts here only when CHECK_FLAG is exactly "0". A chalked entry with any
            // CHECK_FLAG other than "0" or "1" is counted by neither this method nor the next.
            int intSealHave = 0;
            foreach (clsSon son in InnerList)
            {
                if (son["CHALK_FLAG"] == "1" && son["CHECK_FLAG"] == "0")
                {
                    intSealHave++;
                }
            }
            return intSealHave;
        }

        public int CountHaveChalkedAndChecked()
        {
            int intSealNo = 0;
            foreach (clsSon son in InnerList)
            {
                if (son["CHALK_FLAG"] == "1" && son["CHECK_FLAG"] == "1")
                {
                    intSealNo++;
                }
            }
            return intSealNo;
        }

        #endregion 

        #region 

        #region 通过传入 Tif_Name 获取一堆子票据集合 不考虑FromIndex

        /// <summary>
        /// 通过获取所有 Tif_Name 相同的子票据集合
        /// </summary>
        /// <param name="strFileName">strFileName</param>
        /// <returns>ArrayList</returns>
        public ArrayList GetItemsByFileName(string strFileName)
        {
            // The result holds references to the same clsSon objects, so editing a returned item
            // changes the entry in this collection. When nothing matches, the result is empty,
            // never null.
            ArrayList alResult = new ArrayList();
            foreach (clsSon son in this.InnerList)
            {
                if (son["FILE_NAME"].ToUpper() == strFileName.ToUpper())
                {
                    alResult.Add(son);
                }
            }
            return alResult;
        }

        #endregion

        #region 通过传入 Tif_Name 获取一堆子票据集合 需考虑FromIndex 

        public ArrayList GetItemsByFileName(string strFileName, bool FromIndex)
        {
            ArrayList alResult = new ArrayList();
            foreach (clsSon son in this.InnerList)
            {
                // Chalked entries are excluded, which makes this the complement of
                // GetChalkedByName for a given file. FromIndex must equal the argument exactly.
                if (son["FILE_NAME"].ToUpper() == strFileName.ToUpper() && son.FromIndex == FromIndex && son["CHALK_FLAG"] != "1")
                {
                    alResult.Add(son);
                }
            }
            return alResult;
        }
        #endregion

        #region 通过传入 Tif_Name 和 FromIndex 获取一个 子票据

        /// <summary>
        /// 通过传入 Tif_Name 和 FromIndex 获取一个 子票据
        /// </summary>
        /// <param name="strFileName">Tif_Name</param>
        /// <param name="FromIndex">FromIndex</param>
        /// <returns>clsSon</returns>
        public clsSon GetItemByFileName(string strFileName, bool FromIndex)
        {
            foreach (clsSon son in this.InnerList)
            {
                // Uses the same filter as the two-argument GetItemsByFileName, but stops at the
                // first match in list order.
                if (son["FILE_NAME"].ToUpper() == strFileName.ToUpper() && son.FromIndex == FromIndex &&son["CHALK_FLAG"]!="1")
                {
                    return son;
                }
            }
            return null;
        }
        #endregion

        #endregion 

        #region 

        //--索引从0开始
        public int IndexOf(clsSon son)
        {
            try
            {
                // ArrayList.IndexOf returns -1 for an absent son; IntNULL appears only if the call
                // throws.
                return this.InnerList.IndexOf(son);
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTikets", Ex);
                return MyDef.DIYValue.IntNULL;
            }
        }

        public int GetMaxResultNumByFileName(string strFileName)
        {
            try{
            // The maximum starts at 0, so an empty match or all-negative values give 0. Every
            // entry for the file counts, chalked or not. Example: RESULT_NUM values "0", "2" and
            // "1" give 2. One value that Convert.ToInt32 cannot parse makes the whole call return
            // IntNULL.
            int maxresultnum = 0;
            ArrayList alsons = GetItemsByFileName(strFileName);
            for (int i = 0; i < alsons.Count; i++)
            {
                int tmp = Convert.ToInt32(((clsSon)alsons[i])["RESULT_NUM"]);
                if (tmp > maxresultnum)
                {
                    maxresultnum = tmp;
                }
            }
            return maxresultnum;
            }catch(Exception Ex){
                MySys.WriteLog("clsColTikets",Ex);
                return MyDef.DIYValue.IntNULL;
            }
        }

        #endregion 

        #region 

        public string GetModNameByFileName(string strFileName)
        {
            try
            {
                // Returns the first non-empty MOD_NAME in list order. Null means either that no
                // entry for the file has one or that an exception was logged.
                foreach (clsSon son in GetItemsByFileName(strFileName))
                {
                    if (son["MOD_NAME"] != "")
                    {
                        return son["MOD_NAME"];
                    }
                }
                return null;
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTikets", Ex);
                return null;
            }
        }

        public string GetPageNoByFileName(string strFileName)
        {
            try
            {
                // The first PAGE_NO greater than zero is returned as stored, so "03" comes back as
                // "03". A PAGE_NO that cannot be parsed ends the search with null, even when later
                // entries hold valid numbers.
                foreach (clsSon son in GetItemsByFileName(strFileName))
                {
                    if (Convert.ToInt32(son["PAGE_NO"]) > 0)
                    {
                        return son["PAGE_NO"];
                    }
                }
                return null;
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTikets", Ex);
                return null;
            }
        }

        public void MakeRightResultNum(string strFileName)
        {
            try
            {
                // Example: three chalked entries for "A.TIF" in list order receive RESULT_NUM "0",
                // "1" and "2". Non-chalked entries of the file keep their values.
                ArrayList alchalked = GetChalkedByName(strFileName);
                // A null list is only possible when GetChalkedByName caught an exception.
                if (alchalked == null)
                {
                    return;
                }
                for (int i = 0; i < alchalked.Count; i++)
                {
                    // The write resolves the entry again through the string indexer, which uses
                    // POST_NO alone. The numbering therefore relies on POST_NO identifying one
                    // chalked entry. If the lookup returns null, the exception is logged and later
                    // entries stay unnumbered.
                    this[((clsSon)alchalked[i])["POST_NO"]]["RESULT_NUM"] = i.ToString();
                }
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTickets", Ex);
            }
        }

        public ArrayList GetChalkedByName(string strFileName)
        {
            try
            {
                ArrayList alResult = new ArrayList();
                // Enumerating this walks InnerList through CollectionBase, the same order the
                // other scans use.
                foreach (clsSon son in this)
                {
                    if (son["FILE_NAME"].ToUpper() == strFileName.ToUpper() && son["CHALK_FLAG"] == "1")
                    {
                        alResult.Add(son);
                    }
                }
                return alResult;
            }
            catch (Exception Ex)
            {
                MySys.WriteLog("clsColTickets", Ex);
                return null;
            }
        }
        #endregion

        #endregion "公有方法"
    }

    //排序接口方法
    public class clsBaseCompareTicket : IComparer
    {
        /// <summary>
        /// Holds the most recently compared pair. Sort builds a new comparer on each call, so this
        /// state does not carry over between sorts.
        /// </summary>
        private clsSon m_item1;

        private clsSon m_item2;

        public int Compare(object x, object y)
        {
            try
            {
                this.m_item1 = x as clsSon;

                this.m_item2 = y as clsSon;

                // String.Compare here is culture-sensitive and case-sensitive, unlike the ToUpper
                // matching elsewhere. A non-clsSon argument becomes null through "as", throws and
                // lands in the catch, which reports the pair as equal.
                return String.Compare(m_item1["FILE_NAME"],m_item2["FILE_NAME"]);
            }
            catch (Exception)
            {
                return 0;
            }
        }
    }

    /// <summary>
    /// The Count member is satisfied by CollectionBase.Count, which clsColTikets inherits.
    /// </summary>
    interface ITK
    {
        //返回数量
        int Count { get; }

        //返回对象的初始化
        clsSon GenerateAson();

        /// <summary>
        /// Implemented by clsColTikets.AddSon, which appends without checking for duplicates.
        /// </summary>
        void AddSon(clsSon son);

        //通过 Key 访问
        clsSon this[string key]
        { get; set; }

        //通过 Index 访问
        clsSon this[int index]
        { get; set; }
    }
}
