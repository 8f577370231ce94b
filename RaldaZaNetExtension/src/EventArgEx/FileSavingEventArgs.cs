/*
 * Collects the named streams that handlers want saved before a save goes ahead. AddFile writes
 * each entry into a dictionary, which rejects duplicate names, and into a list, which keeps the
 * order of insertion. FileStreamItem is a read-only view over that list, so callers see additions
 * as they happen but can add only through AddFile.
 */
namespace RaldaZa.NetExtension.EventArgEx {
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.IO;

    /// <summary>保存文件之前的事件参数类</summary>
    public class FileSavingEventArgs : EventArgs {
        /// <summary>初始化FileSavingEventArgs的实例</summary>
        public FileSavingEventArgs()
            : base() {
            this.dicFileStream = new Dictionary<string, Stream>();
            lisFileStream = new List<KeyValuePair<string, Stream>>();
            this._fileStreamItem = new ReadOnlyCollection<KeyValuePair<string, Stream>>(lisFileStream);
        }

        private readonly ReadOnlyCollection<KeyValuePair<string, Stream>> _fileStreamItem;
        /// <summary>需要保存的文件流的数组</summary>
        public ReadOnlyCollection<KeyValuePair<string, Stream>> FileStreamItem {
            get {
                return _fileStreamItem;
            }
        }

        /// <summary>键为文件名,值为文件流的字典对象</summary>
        private readonly Dictionary<string, Stream> dicFileStream;
        /// <summary>
        /// Holds the same entries as dicFileStream in insertion order and backs the read-only view,
        /// so the two must always be updated together.
        /// </summary>
        private readonly List<KeyValuePair<string, Stream>> lisFileStream;
        /// <summary>往需要保存的文件流的集合中添加文件</summary>
        /// <param name="fileName">添加需要保存的文件名</param>
        /// <param name="fileStream">添加需要保存的文件流</param>
        /// <exception cref="Exception">若要保存的文件名已存在,则抛出异常提示已存在名字为XX的文件</exception>
        public void AddFile(string fileName, Stream fileStream) {
            // Names are compared with the dictionary's default comparer, so names that differ only
            // by case count as different; a null name throws in ContainsKey before anything is
            // stored.
            if (dicFileStream.ContainsKey(fileName)) throw new Exception("添加文件[" + fileName + "]前,发现要保存的列表中已存在名字为[" + fileName + "]的文件.");
            dicFileStream.Add(fileName, fileStream);
            lisFileStream.Add(new KeyValuePair<string, Stream>(fileName, fileStream));
        }
    }
}
