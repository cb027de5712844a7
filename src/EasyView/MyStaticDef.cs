/*
 * Shared definitions and helpers for the viewer: status enums and small data types, a serializable
 * string-keyed dictionary (clsSon), a static helper class, and a ListView row comparer.
 * clsSon.Clone relies on MyCommonuse.HardClone for its deep copy. The helpers read and edit
 * '|'-separated status strings, query XML files, show and zoom images in an ImageViewer, and size
 * ListView columns. Nearly every helper catches its own exceptions, logs them through
 * MySys.WriteLog and returns null, 0 or nothing instead of throwing. WriteFile is the exception:
 * it rethrows. The only static state is the two mutable DIYValue fields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using PVLibs;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Drawing;

namespace EasyView
{
    /// <summary>
    /// 全局系统定义
    /// </summary>
    public class MyDef
    {

        /// <summary>
        /// The first four positions follow the order date, district, branch, employee, the same
        /// order in which frmTaskQuery joins its query key with '/'.
        /// </summary>
        public enum BatchInfo : int     //取批次中各个信息在批次号中的位置
        {
            DateTime = 0,
            DistrictCode = 1,
            BranchCode = 2,
            Employee = 3,
            Currency = 4
        }

        public enum WorkStyle : int     //图像类型
        {
            ShowAll = 0,            //所有图像
            ShowNoChalkedMain = 1,  //未挑中主影像
            ShowNoChalked = 2,      //未挑中
            ShowNoChecked = 3,      //未复核
            ShowAllMain = 4,        //所有主影像
            ShowAllSlave = 5,       //所有要素影像
            ShowHaveChalked = 6,    //已挑中
            ShowHaveChecked = 7,    //已复核
            ShowNoSealed = 8,       //未盖章的
            ShowHaveSealed = 9,     //已盖章的
            ShowHaveChalkedButNotChecked = 10,//已挑未复
            ShowMarkSeal = 11         //显示加盖条码章图片
        }

        /// <summary>
        /// Both fields are static and not readonly, so any code can change them for the whole
        /// program.
        /// </summary>
        public class DIYValue  //自定义数值
        {
            public static int IntNULL = -99;
            public static string StringFlagNull = "-99";
        }

        /// <summary>
        /// A class with public fields, so instances are shared by reference, unlike the structs
        /// below, which copy on assignment.
        /// </summary>
        public class IndexBox
        {
            public int fitID;         //主键
            public string lblName;    //标签名
            public string lblText;    //标签显示文字
            public string txtType;    //文本框类型
            public string txtName;    //文本框名
            public int txtLen;        //文体框长度
            public string txtContentType;// 文本框内容类型
            public string txtText;    //文本框显示文字
            public string chnName;    //中文名
            public string engName;    //英文名
        }
        public enum LoginStatus : int   //登陆状态
        {
            UserError = 0,
            PowerLimit = 1,
            PasswordError = 2,
            UnknownError = 3,
            Succeeded = 4,
            IsOnLine = 5
        }

        public enum ImageServerStatus : int  //服务器状态
        {
            OK = 0,             //可以正常连接影像服务器
            FileNoFound = 1,    //影像文件不存在
            PingFailed = 2      //不能连接到影像服务器
        }

        public enum RescanError : int
        {
            Success = 0,
            Failed = 1,
            HaveExisted = 2
        }
        public enum WaterViewStyle : int    //图像类型
        {
            ShowAll = 0,            //所有图像
            ShowNoAudited = 1,      //未复核
            ShowHaveAudited = 2     //已复核
        }
        public enum TaskStatus : int    //作业批次状态
        {
            SealTask = 0,				// (读取等待盖章)
            SealFinished = 1,			// (读取盖章完成)
            SealError = 2,				// (读取盖章错误)
            WaterDoneAndCheckDone = 3,	// (读取水印完成且复核完成)
            WaterDoneAndCheckNoDone = 4,// (读取水印完成未复核)
            WaterNoDone = 5,			// (读取水印未完成)
            NoWater = 6,				// (不加水印)
            NoTask = 7,					// (没有任务可作)
            Unknown = 8					// (未知状态)

        }

        /// <summary>
        /// A value type: assigning it copies all five string references, and changing a copy leaves
        /// the original untouched.
        /// </summary>
        public struct OCRVR   //OCR/VR结构体
        {
            public string IP;
            public string Name;
            public string User;
            public string PassWord;
            public string WorkShare;
        }
        public enum TOInfo : int  //发送TO命令的各项
        {
            ScannerNO = 0,
            FilePath = 1,
            ACCNO = 2,
            UserID = 3,
            UserName = 4
        }
        public enum RESInfo : int //返回RES命令的各项
        {
            OperName = 0,
            ResultNum = 1,
            ScannerNO = 2,
            FilePath = 3,
            ACCNO = 4,
            Result = 5
        }
        public struct CurrentOperInfo //当前用户结构体
        {
            public string Name;
            public string PassWord;
            public string ID;
        }
        public struct BindInfo         //扫描件信息结构体
        {
            public string BindStyle;
            public string LineNo;
            public string ScanComputer;
        }
        /// <summary>
        /// default(SysColorAndFont) has Color.Empty everywhere and null fonts; only the constructor
        /// below fills in usable values.
        /// </summary>
        public struct SysColorAndFont    //界面颜色与字体
        {
            public Color LvTaskBackColor;		//任务队列背景
            public Color LvTaskForeColor;		//任务队列前景
            public Font LvTaskFont;				//任务队列字型
            public Color LvTaskFocusColor;		//任务队列字高亮背景
            public Color LvTaskFocusForeColor;	//任务队列字高亮前景
            public Color LvWaterBackColor;		//水印队列背景
            public Color LvWaterForeColor;		//水印队列前景
            public Font LvWaterFont;			//水印队列字型
            public Color LvWaterFocusColor;     //水印队列字高亮背景
            public Color LvWaterFocusForeColor;	//水印队列字高亮前景
            public Color LvDoBackColor;			//审批队列背景
            public Color LvDoForeColor;			//审批队列前景
            public Font LvDoFont;				//审批队列字体

            /// <summary>
            /// 初始化默认颜色与字体
            /// </summary>
            /// <param name="blnInit"></param>
            public SysColorAndFont(bool blnInit)
            {
                // blnInit is never read, so passing true or false sets the same defaults.
                LvTaskBackColor = Color.Tan;
                LvTaskForeColor = Color.Black;
                // Each construction creates new Font objects, which hold GDI handles until they
                // are disposed.
                LvTaskFont = new Font("Arial", 9, FontStyle.Regular);
                LvTaskFocusColor = Color.Teal;
                LvTaskFocusForeColor = Color.White;

                LvWaterBackColor = Color.DarkSeaGreen;
                LvWaterForeColor = Color.Black;
                LvWaterFont = new Font("Arial", 9, FontStyle.Regular);
                LvWaterFocusColor = Color.Teal;
                LvWaterFocusForeColor = Color.White;

                LvDoBackColor = Color.White;
                LvDoForeColor = Color.Black;
                // This queue uses a different font family name from the other two; all three are 9
                // point regular.
                LvDoFont = new Font("宋体", 9, FontStyle.Regular);
            }
        }
    }
    /// <summary>
    /// 可序列化Hash表
    /// </summary>
    [Serializable()]
    public class clsSon : DictionaryBase
    {
        /// <summary>
        /// A plain flag with no effect inside this class; because it is a field, Clone copies it
        /// along with the entries.
        /// </summary>
        private bool m_FromIndex;
        public bool FromIndex
        {
            get { return m_FromIndex; }
            set { m_FromIndex = value; }
        }

        /// <summary>
        /// 加入域名和域数值
        /// </summary>
        /// <param name="fieldName">域名</param>
        /// <param name="value">域数值</param>
        public void AddField(string FieldName, Object value)
        {
            try
            {
                // Adding a key that already exists, or a null key, throws. The exception is logged
                // and the existing value is kept. Values must be serializable or Clone fails.
                Dictionary.Add(FieldName, value);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("clsSon", ex);
            }
        }
        /// <summary>
        /// 设置/获取域中项
        /// </summary>
        public string this[string key]
        {
            get
            {
                try
                {
                    // A missing key makes the indexer return null, so ToString throws; the key is
                    // logged and null returned. A null result therefore means either a missing key
                    // or a stored null, and a missing key also writes a log entry.
                    return Dictionary[key].ToString();
                }
                catch (Exception ex)
                {
                    MySys.WriteLog("clsSon" + key, ex);
                    return null;
                }
            }
            set
            {
                try
                {
                    // Assignment adds the key when it is absent and replaces its value otherwise.
                    // This setter only stores strings, while AddField accepts any object; the
                    // getter calls ToString on either kind.
                    Dictionary[key] = value;
                }
                catch (Exception ex)
                {
                    MySys.WriteLog("clsSon", ex);
                }
            }
        }

        /// <summary>
        /// 获取所有域名列表
        /// </summary>
        /// <returns>域名列表</returns>
        public ArrayList Keys()
        {
            try
            {
                ArrayList keyList = new ArrayList();
                // A new snapshot list is built on each call. Its order follows the hash table, not
                // the order of insertion.
                keyList.AddRange(Dictionary.Keys);
                return keyList;
            }
            catch (Exception ex)
            {
                MySys.WriteLog("clsSon", ex);
                return null;
            }
        }

        /// <summary>
        /// 克隆自身
        /// </summary>
        /// <returns></returns>
        public clsSon Clone()
        {
            try
            {
                // Deep copy through binary serialization; 99 is only the starting capacity of the
                // memory buffer. HardClone already logs and returns null on failure, and casting
                // null gives null, so this catch is seldom reached.
                return (clsSon)MyCommonuse.HardClone(this, 99);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("clsSon", ex);
                return null;
            }
        }

        

    }

    public class MyCommonuse
    {
        /// <summary>
        /// 将当前批次（年月日+机构号+网点号+柜员号+币种号）的柜员号字符转化成整数(可能比较大，大约200）
        /// </summary>
        /// <param name="strName">当前批次（年月日+机构号+网点号+柜员号+币种号）</param>
        /// <returns></returns>
        public static int GetIntName(string strName)
        {
            try
            {
                // Only the first four characters are read. For example, "0123…" gives 123, and
                // "ab12…" fails to convert and gives 0. A string shorter than four characters, or
                // null, makes Substring throw, which also gives 0.
                int iNameInt;
                if (strName == "")
                {
                    iNameInt = 0;
                    return iNameInt;
                }
                else if (strName.Substring(0, 4) == "0000")
                {
                    iNameInt = 0;
                }
                else
                {
                    iNameInt = Convert.ToInt32(strName.Substring(0, 4));
                }
                return iNameInt;
            }
            catch (Exception)
            {
                return 0;
            }
        }

        /// <summary>
        /// 写文本文件
        /// </summary>
        /// <param name="strInfo">写入的文本信息</param>
        /// <param name="strPath">完全路径</param>
        public static void WriteFile(string strInfo, string strPath)
        {
            try
            {
                // Each AppendAllText opens, appends to and closes the file, creating it if it is
                // missing. A line reads "[timestamp]---->text" followed by CRLF, with the
                // timestamp in the current culture's format.
                System.IO.File.AppendAllText(strPath, "[" + System.DateTime.Now.ToString() + "]");
                System.IO.File.AppendAllText(strPath, "---->");
                System.IO.File.AppendAllText(strPath, strInfo);
                System.IO.File.AppendAllText(strPath, "\r\n");
            }
            catch
            {
                // Any failure is replaced by an ApplicationException without the original as inner
                // exception, so callers must catch it themselves.
                throw new ApplicationException("写文件出错！");
            }
        }

        /// <summary>
        /// 对象复制
        /// </summary>
        public static object HardClone(object obj, int size)
        {
            // size is only the initial capacity; the stream grows as serialization writes.
            MemoryStream stream = new MemoryStream(size);
            try
            {
                // The Clone context is passed to any serialization callbacks of the types in the
                // graph.
                BinaryFormatter formatter = new BinaryFormatter(null, new StreamingContext(StreamingContextStates.Clone));
                formatter.Serialize(stream, obj);
                // Rewinding is required: without it Deserialize would start at the end of the
                // written data and fail.
                stream.Seek(0, SeekOrigin.Begin);
                // The result is a new object graph with no references shared with obj. Any
                // non-serializable member throws, which is logged and returns null.
                return formatter.Deserialize(stream);

            }
            catch (Exception ex)
            {
                MySys.WriteLog("MyCommonuse", ex);
                return null;
            }
            finally
            {
                // Runs on every path, including after the return in the try block.
                stream.Close();
            }

        }

        /// <summary>
        /// 自适应列表宽度
        /// </summary>
        public static void ResizeListView(ref ListView lv)
        {
            try
            {
                foreach (ColumnHeader ch in lv.Columns)
                {
                    // A width of -2 asks the ListView to size the column automatically to its
                    // header.
                    ch.Width = -2;
                }
            }
            catch (Exception ex)
            {
                MySys.WriteLog("ResizeListView", ex);
            }
        }

        /// <summary>
        /// 字符串替换
        /// </summary>
        /// <param name="strOri">源串</param>
        /// <param name="chars">源字符</param>
        /// <param name="chard">替换字符</param>
        public static string StringReplace(string strOri, char chars, char chard)
        {
            try
            {
                if (strOri == null)
                {
                    return null;
                }
                // Every occurrence of chars is replaced. A null input passes through as null.
                return strOri.Replace(chars, chard);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("StringReplace", ex);
                return null;
            }
        }

        /// <summary>
        /// 分割基本字符串（指定分割符）
        /// </summary>
        /// <param name="strOri"></param>
        /// <param name="index"></param>
        /// <param name="isoChar"></param>
        /// <returns>结果返回</returns>
        public static string IsolateBaseString(string strOri, int index, char[] isoChar)
        {
            try
            {
                // Split returns at most 99 parts, and the last part keeps any remaining
                // separators. For "a|b|c", index 2 gives "c", while index 3 is out of range, is
                // logged, and returns null.
                string[] wstr = strOri.Split(isoChar, 99);
                return wstr[index];
            }
            catch (Exception ex)
            {
                MySys.WriteLog("MyCommonUse", ex);
                return null;
            }
        }

        /// <summary>
        /// 分割基本字符串（指定多个分割符）
        /// </summary>
        /// <param name="strOri"></param>
        /// <param name="isoChar"></param>
        /// <returns>结果返回</returns>
        public static string[] IsolateBaseString(string strOri, char[] isoChar)
        {
            try
            {
                // A null strOri throws inside the try block, is logged, and returns null.
                return strOri.Split(isoChar, 99);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("MyCommonUse", ex);
                return null;
            }
        }

        /// <summary>
        /// 分割字符串 包括起始范围
        /// </summary>
        /// <param name="strOri">源字符串</param>
        /// <param name="index">分割字符串的索引</param>
        /// <param name="isoString">分割字符</param>
        /// <returns>string 返回分割后的字符</returns>
        public static string IsolateString(string strOri, int index, char isoString)
        {
            try
            {
                char[] wIsolateStr = new char[1];
                wIsolateStr[0] = isoString;
                // The overload called here already catches its own failures, so this catch is
                // seldom reached.
                return IsolateBaseString(strOri, index, wIsolateStr);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("MyCommonUse", ex);
                return null;
            }
        }

        /// <summary>
        /// 分割字符串 取出最后一段
        /// </summary>
        /// <param name="strOri">源字符串</param>
        /// <param name="isoString">分割字符</param>
        /// <returns>string 返回分割后的字符</returns>
        public static string IsolateString(string strOri, char isoString)
        {
            try
            {
                char[] wIsolateStr = new char[1];
                wIsolateStr[0] = isoString;
                string[] wstr = IsolateBaseString(strOri, wIsolateStr);
                // "a/b/c" gives "c". A string without the separator comes back whole, and "" gives
                // "". A null result from the inner call fails on Length and returns null.
                return wstr[wstr.Length - 1];
            }
            catch (Exception ex)
            {
                MySys.WriteLog("MyCommonUse", ex);
                return null;
            }
        }

        /// <summary>
        /// 分割字符串 取出段数
        /// </summary>
        /// <param name="strOri">源字符串</param>
        /// <param name="isoString">分割字符</param>
        /// <returns></returns>
        public static int CountSpliters(string strOri, char isoString)
        {
            try
            {
                char[] wIsolateStr = new char[1];
                wIsolateStr[0] = isoString;
                string[] wstr = IsolateBaseString(strOri, wIsolateStr);
                // Counts segments, not separators: "a|b|c" gives 3, "a|" gives 2 and "" gives 1.
                // Null gives 0 through the catch.
                return wstr.Length;
            }
            catch (Exception ex)
            {
                MySys.WriteLog("MyCommonUse", ex);
                return 0;
            }
        }

        /// <summary>
        /// 合并初始化字符串
        /// </summary>
        /// <param name="n">需要合并的段数</param>
        /// <returns>合并后的字符串</returns>
        public static string CombineString(int n)
        {
            try
            {
                string wResult = "0";
                // Produces n+1 zero segments: n=2 gives "0|0|0", and n of 0 or less gives "0".
                for (int i = 0; i < n; i++)
                {
                    wResult = wResult + "|0";
                }
                return wResult;
            }
            catch (Exception ex)
            {
                MySys.WriteLog("CombineString", ex);
                return null;
            }
        }

        /// <summary>
        /// 合并字符串（适合工作状态字符串多段）
        /// </summary>
        /// <param name="strOri">工作状态字符串</param>
        /// <param name="index">插入的段数</param>
        /// <param name="value">准备插入的值</param>
        /// <returns>合并后的字符串</returns>
        public static string CombineString(string strOri, int index, string value)
        {

            try
            {
                char[] wIsolateStr = new char[1];
                wIsolateStr[0] = '|';
                String wResult = "";
                string[] wstr = IsolateBaseString(strOri, wIsolateStr);
                // index must name an existing segment; the string cannot be extended this way. For
                // "0|0|0", index 1 and value "5" give "0|5|0", while index 3 throws, is logged and
                // returns null.
                wstr[index] = value;
                // Rejoins with '|' between segments and none after the last, which restores the
                // original layout apart from the replaced segment.
                for (int i = 0; i < wstr.Length - 1; i++)
                {
                    wResult = wResult + wstr[i] + "|";
                }
                wResult = wResult + wstr[wstr.Length - 1];
                return wResult;
            }
            catch (Exception ex)
            {
                MySys.WriteLog("CombineString", ex);
                return null;
            }
        }

        /// <summary>
        /// Xml处理 获取Xml文件第一个节点Nodename的数值
        /// </summary>
        /// <param name="NodeName">节点名称</param>
        /// <param name="strPath">完整文件名</param>

        public static string xmlReadFirstValue(string NodeName, string strPath)
        {
            try
            {
                XmlDocument xmlDom = new XmlDocument();
                // With no resolver, Load does not fetch external resources such as DTDs.
                xmlDom.XmlResolver = null;
                xmlDom.Load(strPath);
                // Searches the whole document at every depth, in document order, matching the
                // qualified element name.
                XmlNodeList Nodelist = xmlDom.GetElementsByTagName(NodeName);
                if (Nodelist == null)
                {
                    return null;
                }
                // With no match the list indexer returns null, so reading InnerText throws and
                // null comes back, the same result as an unreadable file; callers cannot tell the
                // two apart.
                return Nodelist[0].InnerText.Trim();
            }
            catch (Exception ex)
            {
                MySys.WriteLog("mdlXmlfun", ex);
                return null;
            }
        }

        /// <summary>
        /// 获取XML文件的节点列表
        /// </summary>
        /// <param name="NodeName">节点的名称</param>
        /// <param name="strPath">Xml文件的完整名</param>
        public static XmlNodeList xmlGetList(string NodeName, string strPath)
        {
            try
            {
                XmlDocument xmlDom = new XmlDocument();
                xmlDom.XmlResolver = null;
                xmlDom.Load(strPath);
                // The file is parsed again on every call, and the returned live list stays bound
                // to a document that only the list keeps reachable.
                return xmlDom.GetElementsByTagName(NodeName);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("xmlGetLsit", ex);
                return null;
            }
        }

        /// <summary>
        /// 获取节点列表
        /// </summary>
        /// <param name="NodeName">节点名</param>
        /// <param name="xmlDom">Dom文档</param>
        /// <returns>返回节点列表</returns>
        public static XmlNodeList xmlGetList(string NodeName, XmlDocument xmlDom)
        {
            try
            {
                // No loading happens here. A null xmlDom throws, is logged, and returns null.
                return xmlDom.GetElementsByTagName(NodeName);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("FuckXml", ex);
                return null;
            }
        }

        /// <summary>
        /// 获取Nodes中特定节点的第一个子节点
        /// </summary>
        /// <param name="NodeName">节点名</param>
        /// <param name="strPath">源文件名</param>
        /// <returns>规定节点第一个子节点</returns>
        public static XmlNode xmlGetChildren(string NodeName, string strPath)
        {
            try
            {
                // Returns the first element with that name, not one of its children. It returns
                // null when there is none (Item(0) on an empty list) or when the file failed to
                // load (the null list throws and is caught).
                return xmlGetList(NodeName, strPath).Item(0);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("mdlXmlfun", ex);
                return null;
            }
        }

        /// <summary>
        /// 获取Nodes中特定节点的第一个子节点
        /// </summary>
        /// <param name="NodeName">节点名</param>
        /// <param name="xmlDom">Dom文档名</param>
        /// <returns>规定节点第一个子节点</returns>
        public static XmlNode xmlGetChildren(string NodeName, XmlDocument xmlDom)
        {
            try
            {
                // Same lookup as the path overload, applied to an already loaded document.
                return xmlGetList(NodeName, xmlDom).Item(0);
            }
            catch (Exception ex)
            {
                MySys.WriteLog("mdlXmlfun", ex);
                return null;
            }
        }

        /// <summary>
        /// 从服务器or本地磁盘读取单张影像并显示ImageViewver
        /// </summary>
        /// <param name="UsedImageViewer">ImageViewer控件名称</param>
        /// <param name="FileFullPath">影像完整路径</param>
        /// <param name="UseDisplayMode">显示方式</param>
        /// <returns>OK：可以正常连接影像服务器,影像文件正常显示 ; FileNoFound：影像文件不存在,影像文件不能打开;PingFailed:不能连接到影像服务器,影像文件不能打开</returns>
        public static MyDef.ImageServerStatus DisplayImageViewerFromFile(ImageViewer UsedImageViewer, string FileFullPath, DisplayMode UseDisplayMode)
        {
            try
            {
                //ImageViewver 显示相关设置
                UsedImageViewer.BackColor = System.Drawing.Color.White;
                // Image.FromFile throws both for a missing file and for a file GDI+ cannot decode;
                // both cases land in the catch below.
                Image wImage = Image.FromFile(FileFullPath);
                UsedImageViewer.Image = wImage;
                UsedImageViewer.DisplayMode = UseDisplayMode;
                wImage.Dispose();
                return MyDef.ImageServerStatus.OK;
            }
            catch (Exception ex)
            {
                MySys.WriteLog("DisplayImageViewerFromFile", ex);
                // A file that exists but cannot be shown is reported as FileNoFound, as the
                // summary says; PingFailed only when the file is missing and the server is down.
                if (!File.Exists(FileFullPath))
                {
                    // File.Exists also returns false when the path cannot be reached or read, so
                    // that case also reaches the ping check.
                    if (!MySys.PingOK())
                    {
                        return MyDef.ImageServerStatus.PingFailed;
                    }
                    return MyDef.ImageServerStatus.FileNoFound;
                }
                else
                {
                    return MyDef.ImageServerStatus.FileNoFound;
                }
            }
        }

        /// <summary>
        /// 图像原始显示
        /// </summary>
        /// <param name="picMan"></param>
        public static void ImgZoomOri(ImageViewer picMan)
        {
            try
            {
                picMan.DisplayMode = DisplayMode.NoStretch;
            }
            catch (Exception ex)
            {
                MySys.WriteLog("ImgZoomOri", ex);
            }
        }

        /// <summary>
        /// 图像缩小显示
        /// </summary>
        /// <param name="picMan"></param>
        public static void ImgZoomOut(ref ImageViewer picMan)
        {
            try
            {
                // The current ScaleSize.Width divided by 1.25 is passed to Zoom; for example, 1.0
                // becomes 0.8.
                picMan.Zoom((float)(picMan.ScaleSize.Width / 1.25));
            }
            catch (Exception ex)
            {
                MySys.WriteLog("ImgZoomOut", ex);
            }
        }

        /// <summary>
        /// 图像放大显示
        /// </summary>
        /// <param name="picMan"></param>
        public static void ImgZoomIn(ref ImageViewer picMan)
        {
            try
            {
                // The current ScaleSize.Width multiplied by 1.25 is passed to Zoom; for example,
                // 1.0 becomes 1.25, the inverse of ImgZoomOut's factor.
                picMan.Zoom((float)(picMan.ScaleSize.Width * 1.25));
            }
            catch (Exception ex)
            {
                MySys.WriteLog("ImgZoomIn", ex);
            }
        }
    }

    /// <summary>
    /// 自定义排序方法
    /// </summary>
    class clsLVCompareByName : IComparer
    {
        private bool m_blnAsend;
        private int m_index;

        /// <summary>
        /// 构造方法
        /// </summary>
        /// <param name="index"></param>
        /// <param name="blna"></param>
        public clsLVCompareByName(int index, bool blna)
        {
            // index selects the sub-item column to compare; blna true sorts ascending and false
            // sorts descending.
            m_index = index;
            m_blnAsend = blna;
        }

        /// <summary>
        /// 排序方法
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public int Compare(object x, object y)
        {
            try
            {
                ListViewItem lviX = x as ListViewItem;
                ListViewItem lviY = y as ListViewItem;
                int n;
                if (m_blnAsend)
                {
                    // String.Compare compares text with the current culture, not as numbers, so
                    // "10" sorts before "9".
                    n = String.Compare(lviX.SubItems[m_index].Text, lviY.SubItems[m_index].Text);
                }
                else
                {
                    // Swapping the arguments reverses the order without a separate negation.
                    n = String.Compare(lviY.SubItems[m_index].Text, lviX.SubItems[m_index].Text);
                }
                return n;
            }
            catch (Exception ex)
            {
                MySys.WriteLog("compare", ex);
                // Any failure counts as equal: for example, an item with fewer than m_index+1
                // sub-items, or an object that is not a ListViewItem.
                return 0;
            }
        }
    }
}
