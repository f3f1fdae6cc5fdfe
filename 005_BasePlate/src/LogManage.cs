/*
 * Appends timestamped entries to a separate log file for each day, at
 * Logs\<yyyyMMdd>\debug.log.txt under the program's base directory. The static constructor sets
 * AppPath, whose setter derives DirPath and FilePath, and turns on DEBUG entries only when an
 * IsDebug.cfg file sits beside the program. Write reopens its shared StreamWriter whenever the day
 * string changes. WriteException flattens an exception chain into one ERROR entry. The two
 * handlers match the AppDomain and Windows Forms thread exception event signatures, and each logs
 * before showing a message box.
 */
using System;
using System.Web;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace BasePlate
{
    class LogManage
    {
        static bool IsDebug = false;
        static string appPath;
        public static string AppPath {
            get { return appPath; }
            set {
                // Plain concatenation is used, so the value must end with a backslash for Logs\ to
                // become a subfolder.
                appPath = value;
                DirPath = appPath + @"Logs\";
                // Write fills the {0} slot with the current day as yyyyMMdd, so each day gets its
                // own folder.
                FilePath = appPath + @"Logs\{0}\debug.log.txt";
            }
        }
        static LogManage()
        {
            AppPath = AppDomain.CurrentDomain.BaseDirectory;
            if (File.Exists(AppPath + @"IsDebug.cfg"))
            {
                IsDebug = true;
            }
        }
        /// <summary>
        /// 日志文件夹路径
        /// </summary>
        public static string DirPath;

        /// <summary>
        /// 日志文件路径
        /// </summary>
        public static string FilePath;

        /// <summary>
        /// Holds the day string of the open writer; starting empty makes the first Write always
        /// open a file.
        /// </summary>
        static string FileData = string.Empty;
        static StreamWriter sw;

        public static object logFileLock = new object();//文件锁
        public static void Write(ELogType EType, String LogMsg) {

            if (EType == ELogType.DEBUG) 
            {
                if (!IsDebug)
                     return;
            }
            //文件初始化
           DateTime CurrentDate = DateTime.Now; 
            // Runs on the first call and on the first call of each new day, switching entries to
            // that day's folder.
            if (FileData != CurrentDate.ToString("yyyyMMdd")) {
                FileData = CurrentDate.ToString("yyyyMMdd");
                string writerPath = string.Format(FilePath, FileData);

                // Cutting at the last backslash leaves the Logs\<day> folder, which has to exist
                // before the writer can create the file.
                if (!File.Exists(writerPath) && !Directory.Exists(writerPath))
                    Directory.CreateDirectory(writerPath.Substring(0,writerPath.LastIndexOf(@"\")));//创建文件夹
                                
                // Append mode makes a restart on the same day add to the existing file; AutoFlush
                // pushes each entry to disk at once.
                sw = new StreamWriter(writerPath, true);
                sw.AutoFlush = true;
            } 
            //写入日志  
            lock (logFileLock)
            {//文件锁
                // Fields are tab-separated; the trailing "\r\n" plus WriteLine's own newline
                // leaves a blank line after each entry.
                sw.WriteLine(
                    "LOG-"+EType.ToString()+" \t"+
                    @"Time:"+CurrentDate.ToString("yyyyMMdd-HH:mm:ss")+"\t"+
                    @"Info:"+LogMsg+"\t"+
                    @"From:"+"\t"+
                    "\r\n");//往文件里面写入字符串
            }


        }

        /// <summary>
        /// 将异常栈中各层异常信息写入错误日志
        /// </summary>
        /// <param name="ex">异常信息</param>
        public static void WriteException(Exception ex)
        {
            string str = ExtractAllStackTrace(ex);
            Write(ELogType.ERROR, str);
        }

        /// <summary>
        /// Builds one block per exception level: level number, message, first stack line and
        /// source, then any Data entries as key/value lines. It then recurses into InnerException
        /// with exCount raised. An exception wrapping one inner exception yields blocks numbered 1
        /// and 2, outer first.
        /// </summary>
        private static string ExtractAllStackTrace(Exception exception, string lastStackTrace = null, int exCount = 1)
        {
            Exception exTemp = exception;
            lastStackTrace = lastStackTrace == null ? string.Empty : lastStackTrace;
            lastStackTrace = lastStackTrace + string.Format("--------------- 内部--------第{0}层异常信息 ------###exStackTrace:{1} ###FirstStackTrace:{2} ###exSource:{3} " +
                                                                                "\r\n",
                exCount, exTemp.Message, firstStack(exTemp), exTemp.Source);
            if (exception.Data.Count > 0)
            {
                lastStackTrace += "-------额外异常信息参数：内部\r\n";
                foreach (var item in exception.Data)
                {
                    System.Collections.DictionaryEntry de = (System.Collections.DictionaryEntry)item;
                    lastStackTrace = lastStackTrace + string.Format("-------Key:{0},value:{1}内部--------\r\n", de.Key, exception.Data[de.Key]);
                }
            }
            if ((exTemp = exTemp.InnerException) != null)
            {
                return ExtractAllStackTrace(exTemp, string.Format("{0}", lastStackTrace), exCount = exCount + 1);
            }
            return lastStackTrace;
        }


        /// <summary>
        /// Keeps the stack trace up to its first '\r', so only the first frame line; with no '\r'
        /// the whole trace is kept.
        /// </summary>
        private static string firstStack(Exception ex)
        {
            string st = ex.StackTrace;
            int indexFirstLine = st.IndexOf('\r');
            if (indexFirstLine > 0)
                st = st.Substring(0, indexFirstLine);
            return st;
        }




        public static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            Exception exception = e.ExceptionObject as Exception;
            WriteException(exception);
            MessageBox.Show("“E筋模板算量”遇到未知错误，请联系管理员。", "E筋模板算量");
            return;
        }

        /// <summary>
        /// UI线程
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public static void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            // Unlike the AppDomain handler, this box shows the exception's own message.
            WriteException(e.Exception);
            MessageBox.Show(e.Exception.Message, "E筋模板算量");
            return;
        }
    }
    /// <summary>
    /// DEBUG entries are dropped unless debug mode is on; ERROR entries are always written.
    /// </summary>
    enum ELogType
    {
        DEBUG,
        ERROR
    }
}
