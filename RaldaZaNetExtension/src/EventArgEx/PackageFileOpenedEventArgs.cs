/*
 * Gives handlers the sub-files of an opened package as name/stream pairs, both as an ordered
 * read-only list and by lookup on the name. The constructor keeps a reference to the caller's
 * dictionary for lookups and copies its pairs into an array for the list. As a result, later
 * changes to the dictionary show up in GetSubfile but not in SubfileItem.
 */
namespace RaldaZa.NetExtension.EventArgEx {
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.IO;

    /// <summary>打开单文件打包成组合文件的文件并提供其子文件的事件参数类</summary>
    public class PackageFileOpenedEventArgs : EventArgs {
        /// <summary>初始化一个含有子文件流的事件参数实例</summary>
        /// <param name="dicSubfile">文件名和子文件名的键值对</param>
        public PackageFileOpenedEventArgs(Dictionary<string, Stream> dicSubfile)
            : base() {
            if (dicSubfile == null) throw new Exception("Initialize PackageFileOpenedEventArgs : 传入的子文件不可为空");
            // count starts at -1 and is raised before each store, so the first pair goes to index
            // 0 and the array, sized to Count, is filled exactly.
            int count = -1;
            this.dicSubfile = dicSubfile;
            KeyValuePair<string, Stream>[] item = new KeyValuePair<string, Stream>[dicSubfile.Count];
            foreach (KeyValuePair<string, Stream> kv in dicSubfile) {
                count++;
                item[count] = kv;
            }
            this._subfileItem = new ReadOnlyCollection<KeyValuePair<string, Stream>>(item);
        }

        private readonly Dictionary<string, Stream> dicSubfile;
        private readonly ReadOnlyCollection<KeyValuePair<string, Stream>> _subfileItem;
        /// <summary>打开并解压的文件的子文件列表</summary>
        public ReadOnlyCollection<KeyValuePair<string, Stream>> SubfileItem {
            get {
                return _subfileItem;
            }
        }

        /// <summary>获取指定名称的子文件文件流对象</summary>
        /// <param name="fileName">子文件名称</param>
        /// <returns>若存在,则返回文件流,若不存在,则返回null</returns>
        public Stream GetSubfile(string fileName) {
            Stream retFile = null;
            // A name that is not present gives null; a null name makes TryGetValue throw.
            if (dicSubfile.TryGetValue(fileName, out retFile))
                return retFile;
            return null;
        }
    }
}
