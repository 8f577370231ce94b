/*
 * Hands the name and stream of an opened file to event handlers, and rejects a blank name or a
 * null stream at construction so handlers can rely on both being present.
 */
namespace RaldaZa.NetExtension.EventArgEx {
    using System;
    using System.IO;

    /// <summary>打开文件的事件参数类</summary>
    public class FileOpenedEventArgs : EventArgs {
        /// <summary>初始化文件打开完成,准备读入程序的事件参数实例</summary>
        /// <param name="name">文件名称</param>
        /// <param name="file">打开文件的文件流</param>
        public FileOpenedEventArgs(string name, Stream file) {
            // A name of only whitespace also fails; a valid name is stored trimmed, so "  a.txt "
            // becomes "a.txt".
            if (string.IsNullOrWhiteSpace(name)) throw new Exception("FileOpenedEventArgs initialize:传入的文件名不可为空");
            if (file == null) throw new Exception("FileOpenedEventArgs initialize:传入的文件流不可为空");
            this._file = file;
            this._name = name.Trim();
        }

        private readonly string _name;
        /// <summary>打开文件的文件名</summary>
        public string Name {
            get {
                return _name;
            }
        }

        private readonly Stream _file;
        /// <summary>打开的文件流</summary>
        public Stream File {
            get {
                return _file;
            }
        }
    }
}
