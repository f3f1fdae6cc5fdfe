/*
 * Starts an external console client from a fixed local folder, or offers to download its installer
 * when that folder is incomplete. Constructing AppLauncher sets the folder and immediately calls
 * Open. Open warns if a same-named process is running, then uses CheckLocalFiles to choose between
 * launching and downloading. On the launch path, WriteXml prepends the code to a data file first;
 * on the other path, the installer starts only after DownloadFile succeeds.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Management;
using System.Net;
using System.Text;
using System.Windows.Forms;

namespace Publics
{
    public class AppLauncher
    {
        /// <summary>
        /// Install folder shared by every method; file checks, the data file and both executables
        /// are built by appending backslash-prefixed names to it.
        /// </summary>
        string path;
        //构造函数
        public AppLauncher()
        {
            path = "E:\\1" + "\\" + "XiaoE_file";
            // Opening happens inside the constructor, so creating an instance shows dialogs and
            // may start a process, passing "no" as the code.
            Open();
        }

        /// <summary>
        /// 打开小e软件
        /// </summary>
        /// <param name="ecode">机器码</param>
        public void Open(string ecode = "no")
        {
            // Lookup is by process name without the .exe extension; any match counts, so another
            // copy starts only if the user answers Yes.
            bool isopen;
            //1.查看进程是否已经打开,已打开则询问是否继续打开
            isopen = Process.GetProcessesByName("XiaoE_file").Length > 0;


            if (isopen == true)
            {
                DialogResult openresult = MessageBox.Show("小e已经打开，是否继续打开？", "提示", MessageBoxButtons.YesNo,
                                                          MessageBoxIcon.Asterisk);
                if (openresult == DialogResult.No)
                    return;
            }

            //检测本地文件是否存在,存在则打开,不存在则从远程下载到本地
            if (CheckLocalFiles())
            {
                // The data file is updated before the executable starts, so it already holds the
                // code when the process launches.
                WriteXml(ecode);
                Process p;

                p = Process.Start(path + @"\" + "XiaoE_file" + ".exe");//启动exe文件
                p.Dispose();
                p.Close();
            }
            else
            {
                // Button2 makes No the default, so pressing Enter declines the download.
                DialogResult result = MessageBox.Show("未找到小e控制台客户端，是否下载？", "提示", MessageBoxButtons.YesNo,
                                                      MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
                if (result != DialogResult.Yes)
                    return;

                if (!Methods.IsConnected())
                {
                    MessageBox.Show("网络未连接，无法下载小e控制台客户端", "提示");
                    return;
                }

                // The folder is created first because WebClient.DownloadFile does not create
                // missing directories.
                if (!Directory.Exists(path))
                    Directory.CreateDirectory(path);

                // Only the installer is fetched, not the files CheckLocalFiles looks for; on
                // failure DownloadFile has already shown the error.
                if (!DownloadFile("https://downloads.example/download/XiaoE_file_svr.exe", path, @"\" + "XiaoE_file_svr" + ".exe"))
                    return;
                Process p;
                p = Process.Start(path + @"\" + "XiaoE_file_svr" + ".exe");
                p.Dispose();
                p.Close();
            }
        }


        //将机构码信息写入到xml文件中
        void WriteXml(string code)
        {
            // Only the file itself is created when missing, so the Data subfolder must already
            // exist.
            string xmlpath=path+"\\"+"Data"+"\\"+"1.xml";
            FileStream fs=null;
            // A missing file is seeded with a timestamp line, which the read below then keeps.
            if (File.Exists(xmlpath)==false)
            {
                fs = new FileStream(xmlpath, FileMode.OpenOrCreate, FileAccess.ReadWrite);
                using (fs)
                {
                    StreamWriter sw=new StreamWriter(fs);
                    sw.WriteLine(DateTime.Now.ToString("yyyy-MM-dd hh:mm:ss"));
                    sw.Flush();
                }
            }
            // The new code goes first and the old text follows with its line breaks dropped: with
            // code "X" and a file holding lines "A" and "B", the file becomes "X", a newline, then
            // "AB".
            string xmltext = code + "\r\n" + ReadFile(xmlpath);

            // Overwrites the file (append false) in the system default encoding, the same one
            // ReadFile uses; write errors are swallowed.
            using (StreamWriter sw = new StreamWriter(xmlpath, false, Encoding.Default))
            {
                try
                {
                    sw.Write(xmltext);
                }
                catch
                {
                }
            }

        }

        /// <summary>
        /// 读取文件内容
        /// </summary>
        /// <param name="filepath">文件路径</param>
        /// <returns>文件中的全部文本</returns>
        string ReadFile(string filepath)
        {
            string text = "";
            StreamReader sr = new StreamReader(filepath, Encoding.Default);
            using (sr)
            {
                string line;
                // Each line is appended without its terminator, so the whole file comes back as
                // one line; an empty file yields "".
                while ((line = sr.ReadLine()) != null)
                {
                    text = text + line;
                }
                sr.Close();
                sr.Dispose();
            }
            return text;
        }

        /// <summary>
        /// 检查本地文件是否完整
        /// </summary>
        /// <returns></returns>
        bool CheckLocalFiles()
        {
            if (!Directory.Exists(path))
                return false;

            List<string> file_list = new List<string>();//需要检查的文件列表
            file_list.Add(@"\XiaoE_file.exe");
            file_list.Add(@"\Bin\module01.dll");
            file_list.Add(@"\Bin\module02.dll");
            file_list.Add(@"\Bin\module03.dll");
            file_list.Add(@"\Bin\module04.dll");
            file_list.Add(@"\Bin\module05.dll");
            file_list.Add(@"\Bin\module06.dll");
            file_list.Add(@"\Bin\module07.dll");
            file_list.Add(@"\Bin\module08.dll");
            file_list.Add(@"\Bin\module09.dll");
            file_list.Add(@"\Bin\module10.dll");
            file_list.Add(@"\Bin\module11.dll");
            file_list.Add(@"\Bin\module12.dll");
            file_list.Add(@"\Bin\module13.dll");
            file_list.Add(@"\Bin\module14.dll");
            file_list.Add(@"\Bin\module15.dll");
            file_list.Add(@"\Bin\module16.dll");

            // Returns false at the first missing file; all 17 entries must exist for true.
            foreach (string str in file_list)
            {
                if (!File.Exists(path + str))
                {
                    return false;
                }
            }
            return true;
        }



        private Boolean DownloadFile(string URL, string dirpath, string filename)
        {
            WebClient Client = new WebClient();
            // The filename is concatenated with no separator, so callers pass it with a leading
            // backslash.
            string fullpath = dirpath + filename;
            WebRequest request = null;
            try
            {
                // The request is only created and later aborted, and the download itself goes
                // through WebClient. If creation fails, a message is shown but the download is
                // still attempted.
                request = WebRequest.Create(URL);
            }
            catch (Exception ee)
            {
                MessageBox.Show("创建下载请求失败：" + ee.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            try
            {
                Client.DownloadFile(URL, fullpath);
                Client.Dispose();
                request.Abort();
                return true;
            }
            catch (Exception ee)
            {
                // Any download error is reported in a dialog and turned into false rather than
                // rethrown.
                MessageBox.Show("下载失败：" + ee.Message, "提示", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                Client.Dispose();
                request.Abort();
                return false;
            }
        }
    }
}
