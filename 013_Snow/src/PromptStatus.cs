using System.Windows.Forms;
namespace Snow
{
    /// <summary>
    /// 针对命令提示的返回状态
    /// </summary>
    public enum PromptStatus
    {
        /// <summary>
        /// Values do not follow declared order, so compare by name; OK is 5, not 3.
        /// </summary>
        Cancel = 0,
        Error = 1,
        Key = 7,//保留
        OK = 5,
        Keyword = 2,
        Modeless = 3,
        None = 4,
        Other = 6,
        // The names the host's tools use.
        Ok = OK,
        Normal = OK
    }
}
