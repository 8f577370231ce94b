/*
 * Lets a handler supply a save path. FileSavePath starts empty, and its setter trims the value and
 * keeps it only when the containing folder already exists; otherwise it throws and leaves the
 * previous path in place.
 */
namespace RaldaZa.NetExtension.EventArgEx {
    using System;
    using System.IO;

    /// <summary>需要指定文件保存路径的事件参数类</summary>
    public class NeedFileSavePathEventArgs : EventArgs {
        /// <summary>初始化指定文件保存路径的事件参数类的实例</summary>
        public NeedFileSavePathEventArgs()
            : base() {
            this._fileSavePath = "";
        }

        private string _fileSavePath;
        /// <summary>文件保存的路径</summary>
        public string FileSavePath {
            get {
                return _fileSavePath;
            }
            set {
                value = value.Trim();
                string dir = Path.GetDirectoryName(value);
                if (Directory.Exists(dir)) _fileSavePath = value;
                else throw new Exception("设置路径" + value + "时发现,其文件夹不存在,请先生成文件夹");
            }
        }
    }
}
