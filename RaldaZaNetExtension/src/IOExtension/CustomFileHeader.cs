using System;

namespace RaldaZa.NetExtension.IOExtension
{
    /// <summary>
    /// 自定义文件的文件头：文件类型、版本号和密码（无密码时为空字符串）。
    /// CustomFileManager.GetFileHeader 从 "LovPS File Format Type:… Version:… Time:… [Password:…]" 解析得到。
    /// </summary>
    public class CustomFileHeader
    {
        public CustomFileHeader(string password, string type, Version version)
        {
            Password = password ?? "";
            Type = type ?? "";
            Version = version;
        }

        /// <summary>文件类型</summary>
        public string Type { get; private set; }

        /// <summary>文件版本号</summary>
        public Version Version { get; private set; }

        /// <summary>文件密码，无密码时为空字符串</summary>
        public string Password { get; private set; }
    }
}
