/*
 * Downloads one file over FTP into the application's startup folder. The server and file name come
 * from resource strings or are passed to the constructor. Download builds the remote path and gets
 * a response from GetFtpResponse, then copies the response stream into a local file in 2048-byte
 * chunks. Both methods share retryCount. The first failure in either one sets it to 1, waits two
 * seconds and tries again, and any later failure is shown in a message box. Since nothing resets
 * the counter after construction, an instance gets one retry in total across both methods.
 */
using System;
using System.IO;
using System.Net;
using System.Threading;
using System.Windows.Forms;

namespace Publics
{
    public class Download_FTP
    {
        string ftpServer;
        string fileName;
        string savePath;
        /// <summary>
        /// Zero means the single retry is still available; one means it has been used.
        /// </summary>
        int retryCount;

        public Download_FTP()
        {
            this.savePath = Application.StartupPath;
            this.ftpServer = LookupStrings.ResourceStrings.pADXAEF8bD(18942);
            this.fileName = LookupStrings.ResourceStrings.pADXAEF8bD(18992);
            this.retryCount = 0;
        }

        public Download_FTP(string url, string fileName)
        {
            this.savePath = Application.StartupPath;
            this.ftpServer = url;
            this.fileName = fileName;
            this.retryCount = 0;
        }

        private FtpWebResponse GetFtpResponse(string strDir)
        {
            FtpWebResponse ftpWebResponse = null;
            try
            {
                // The request URI is a resource-string prefix followed by strDir, which Download
                // builds as server, separator and file name.
                FtpWebRequest ftpWebRequest = (FtpWebRequest)WebRequest.Create(new Uri(LookupStrings.ResourceStrings.pADXAEF8bD(19024) + strDir));
                ftpWebRequest.Credentials = new NetworkCredential(LookupStrings.ResourceStrings.pADXAEF8bD(19040), LookupStrings.ResourceStrings.pADXAEF8bD(19064));
                ftpWebRequest.Method = LookupStrings.ResourceStrings.pADXAEF8bD(19088);
                ftpWebRequest.UseBinary = true;
                // With UsePassive false, the request uses active mode, in which the server opens
                // the data connection back to the client.
                ftpWebRequest.UsePassive = false;
                ftpWebResponse = (FtpWebResponse)ftpWebRequest.GetResponse();
            }
            catch (Exception ex)
            {
                // Trace: if the first attempt throws, retryCount goes from 0 to 1 and the method
                // calls itself after two seconds. If that call also throws, retryCount is 1, so
                // the message is shown and null is returned.
                if (this.retryCount == 0)
                {
                    this.retryCount++;
                    Thread.Sleep(2000);
                    return this.GetFtpResponse(strDir);
                }
                else
                {
                    MessageBox.Show(ex.Message);
                }
            }
            return ftpWebResponse;
        }

        public void Download()
        {
            FtpWebResponse ftpWebResponse = null;
            Stream stream = null;
            FileStream FileStream = null;
            // If this returns null, GetResponseStream below throws, and the catch handles it like
            // any other failure.
            ftpWebResponse = this.GetFtpResponse(this.ftpServer + LookupStrings.ResourceStrings.pADXAEF8bD(19100) + this.fileName);
            try
            {
                try
                {
                    stream = ftpWebResponse.GetResponseStream();
                    FileStream = new FileStream(this.savePath + LookupStrings.ResourceStrings.pADXAEF8bD(19106) + this.fileName, FileMode.Create);
                    long contentLength = ftpWebResponse.ContentLength;
                    int bufferSize = 2048;
                    int readCount;
                    byte[] buffer = new byte[bufferSize];
                    // Copies until Read returns 0, which marks the end of the response stream;
                    // FileMode.Create above truncates any existing file of that name.
                    readCount = stream.Read(buffer, 0, bufferSize);
                    while (readCount > 0)
                    {
                        FileStream.Write(buffer, 0, readCount);
                        readCount = stream.Read(buffer, 0, bufferSize);
                    }
                }
                catch (Exception ex)
                {
                    if (this.retryCount == 0)
                    {
                        this.retryCount++;
                        // The partly written file is closed before the recursive call so the retry
                        // can reopen the same path with FileMode.Create.
                        if (FileStream != null)
                        {
                            FileStream.Close();
                            FileStream = null;
                        }
                        Thread.Sleep(2000);
                        // The recursive call fetches a fresh response; this frame's response and
                        // stream are still closed by its own finally after the call returns.
                        this.Download();
                    }
                    else
                    {
                        MessageBox.Show(ex.Message);
                    }
                }
            }
            finally
            {
                // Each object is null-checked because a failure may have happened before it was
                // assigned.
                if (ftpWebResponse != null)
                {
                    ftpWebResponse.Close();
                }
                if (stream != null)
                {
                    stream.Close();
                }
                if (FileStream != null)
                {
                    FileStream.Close();
                }
            }
        }
    }
}
