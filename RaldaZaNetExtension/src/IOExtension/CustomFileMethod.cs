using System;
using System.Text;

namespace RaldaZa.NetExtension.IOExtension
{
    /// <summary>
    /// 自定义文件的辅助方法。
    /// </summary>
    public static class CustomFileMethod
    {
        /// <summary>文件头的固定开头，与 CustomFileManager.SetFileHeaderString 写入的一致</summary>
        private const string HeaderStart = "LovPS File Format";

        /// <summary>
        ///     读取文件头字符串。文件头是 ASCII 文本，以第一个 '\n' 结束，其后是压缩数据。
        /// </summary>
        /// <param name="fileBuffers">（已解密的）文件数据</param>
        /// <param name="headerEndPosition">文件头最后一个字符的位置；调用者加 2 即为压缩数据的起点</param>
        /// <returns>文件头字符串；数据不以文件头开头或没有结束符时返回 null</returns>
        public static string ReadFileHeader(byte[] fileBuffers, out int headerEndPosition)
        {
            headerEndPosition = -1;
            if (fileBuffers == null || fileBuffers.Length <= HeaderStart.Length) return null;

            int newLine = Array.IndexOf(fileBuffers, (byte)'\n');
            if (newLine <= 0) return null;

            string header = Encoding.ASCII.GetString(fileBuffers, 0, newLine);
            if (!header.StartsWith(HeaderStart, StringComparison.Ordinal)) return null;

            headerEndPosition = newLine - 1;
            return header;
        }
    }
}
