namespace EasyView
{
    /// <summary>
    /// 票据字段: each public field is a key of a ticket (clsSon), as clsColTikets.GenerateAson makes it
    /// </summary>
    public class T
    {
        public string FILE_NAME;    //影像文件名
        public string POST_NO;      //票据序号
        public string PAGE_NO;      //页号
        public string MOD_NAME;     //模板名
        public string RESULT_NUM;   //结果序号
        public string CHALK_FLAG;   //挑中标志
        public string CHECK_FLAG;   //复核标志
        public string SEAL_FLAG;    //盖章标志
    }
}
