/*
 * Static helpers: a connection check through wininet, and GZip compression of byte arrays. The
 * string wrappers add UTF-8 encoding and Base64, so GZipCompressString followed by
 * GZipDecompressString returns the original text. Empty input gives an empty string in both
 * directions. Decompression never throws for a bad string: it hands the input back unchanged, so a
 * caller can't tell plain text from a failed decode.
 */
using System;
using System.Text;
using System.IO;
using System.IO.Compression;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Media;
using System.Data;

namespace BasePlate
{
    public class webzip
    {
        [DllImport("wininet.dll")]
        private extern static bool InternetGetConnectedState(out int connectionDescription, int reservedValue);
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static bool IsConnected()
        {
            int num = 0;
            // Returns only the API's result; the connection flags written to num are discarded.
            return InternetGetConnectedState(out num, 0);
        }
        #region 压缩与解压
        /// <summary>
        /// GZip解压函数
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static string GZipDecompressString(string zippedString)
        {
            if (String.IsNullOrEmpty(zippedString) || zippedString.Length == 0)
            {
                return System.String.Empty;
            }
            else
            {
                try
                {
                    // Decodes Base64, then gunzips, then reads the bytes as UTF-8.
                    byte[] zippedData = System.Convert.FromBase64String(zippedString.ToString());
                    return ((String)(System.Text.Encoding.UTF8.GetString(Decompress(zippedData))));
                }
                catch (Exception)
                {
                    // Any failure, such as bad Base64 or data that is not GZip, returns the input
                    // unchanged.
                    return zippedString;
                }

            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Byte[] Decompress(Byte[] zippedData)
        {
            // A null array in gives null out instead of an exception.
            if (zippedData == null)
                return null;
            MemoryStream ms = new MemoryStream(zippedData);
            GZipStream compressedzipStream = new GZipStream(ms, CompressionMode.Decompress);
            MemoryStream outBuffer = new MemoryStream();
            byte[] block = new byte[1024];
            while (true)
            {
                // Reads 1024-byte blocks until Read returns 0 at the end of the stream.
                int bytesRead = compressedzipStream.Read(block, 0, block.Length);
                if (bytesRead <= 0)
                    break;
                else
                    outBuffer.Write(block, 0, bytesRead);
            }
            // Closing also closes ms, since leaveOpen is not set. The result comes from the
            // separate outBuffer, which stays usable.
            compressedzipStream.Close();
            return outBuffer.ToArray();
        }

        /// <summary>
        /// GZIP压缩函数
        /// </summary>
        /// <param name="rawString"></param>
        /// <returns></returns>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static string GZipCompressString(string rawString)
        {
            if (String.IsNullOrEmpty(rawString) || rawString.Length == 0)
            {
                return "";
            }
            else
            {

                Byte[] rawData = System.Text.Encoding.UTF8.GetBytes(rawString.ToString());
                Byte[] zippedData = Compress(rawData);
                return ((string)(System.Convert.ToBase64String(zippedData)));
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Byte[] Compress(Byte[] rawData)
        {
            MemoryStream ms = new MemoryStream();
            // leaveOpen true keeps ms usable after Close, which must run before ToArray so the
            // GZip footer is flushed.
            GZipStream compressedzipStream = new GZipStream(ms, CompressionMode.Compress, true);
            // A null rawData throws here, because Compress has no null check.
            compressedzipStream.Write(rawData, 0, rawData.Length);
            compressedzipStream.Close();
            return ms.ToArray();

        }

        #endregion
        
    }
}
