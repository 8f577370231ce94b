/*
 * Reads and writes a packaged document file with a custom-file store. Open reads the whole stream
 * and decrypts it unless it already starts with the plain header text. It then parses a text
 * header for type, version and optional password, checks the password through VerifingPassword,
 * and unpacks the rest as a package. Parts under the special prefix go into the custom-file
 * dictionary used by the Add/Get/Remove methods; the other parts go to OpenComplete subscribers.
 * Saving reverses this: it zips the subclass parts and the custom files, puts a new header and
 * newline in front, encrypts if Encrypted is set, and writes the result out. The held stream, the
 * password and the dictionary are shared state that Close resets.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Text.RegularExpressions;
using RaldaZa.NetExtension.EventArgEx;

namespace RaldaZa.NetExtension.IOExtension
{
    public abstract class CustomFileManager
    {
        /// <summary>
        /// Custom files keyed by relative path; each value is a MemoryStream owned here, saved
        /// under the "/special//" prefix and disposed by Close.
        /// </summary>
        private readonly Dictionary<String, Stream> dicCustomStream;
        /// <summary>
        /// Password of the current file; length zero means no password, and VerifyPassword then
        /// accepts any input. Open sets it from the header, SetPassword changes it, and saves write
        /// it into the header.
        /// </summary>
        private readonly SecureString password;
        /// <summary>
        /// Decides whether saves encrypt; the constructor sets it, and each Open replaces it with
        /// what IsEncryptData detects.
        /// </summary>
        private bool _encrypted;
        /// <summary>
        /// Stream of the current file, kept open after a successful Open so SaveFile can overwrite
        /// it; this class disposes it on replacement or Close.
        /// </summary>
        private Stream _fileStream;

        #region 事件

        public delegate void FileClosedHandler(Object sender, EventArgs e);

        /// <summary>
        /// Raised by Close, but only when a file stream was held.
        /// </summary>
        public event FileClosedHandler FileClosed;

        public delegate void OpenCompleteHandler(Object sender, PackageFileOpenedEventArgs e);

        /// <summary>
        /// Raised by Open with the non-custom parts; their streams are closed as soon as the
        /// handlers return, so handlers must copy any data they keep.
        /// </summary>
        public event OpenCompleteHandler OpenComplete;

        public delegate void OpeningProgressHandler(Object sender, ProgressTipEventArgs e);

        /// <summary>
        /// Raised twice in each Open: once before reading and once before decompressing. The first
        /// call happens even for an empty stream.
        /// </summary>
        public event OpeningProgressHandler OpeningProgress;

        public delegate void OperateErrorHandler(Object sender, ExceptionEventArgs e);

        /// <summary>
        /// SaveFile and SaveFileAs raise this with the exception's message and stack trace instead
        /// of rethrowing.
        /// </summary>
        public event OperateErrorHandler OperateError;

        public delegate void VerifingPasswordHandler(Object sender, VerifyingPasswordEventArgs e);

        /// <summary>
        /// Raised only when the header carries a non-empty password; the handler answers through
        /// Password or Cancel on the args.
        /// </summary>
        public event VerifingPasswordHandler VerifingPassword;

        #endregion

        #region 属性

        /// <summary>
        /// Reflects the constructor argument or the last Open's detection, and controls whether
        /// SaveFile and SaveFileAs encrypt.
        /// </summary>
        public Boolean Encrypted
        {
            get { return _encrypted; }
        }

        #endregion

        #region 构造函数

        /// <summary>
        ///     构造函数
        /// </summary>
        /// <param name="isEncrypt">存储的是否加密数据，默认为加密方式</param>
        public CustomFileManager(Boolean isEncrypt = true)
        {
            dicCustomStream = new Dictionary<String, Stream>();
            password = new SecureString();
            _fileStream = null;
            _encrypted = isEncrypt;
        }

        #endregion

        #region 公共方法

        /// <summary>
        ///     将自定义类型字节数组添加到文件中
        /// </summary>
        /// <param name="relativePath">保存的相对路径,类似:/a/b/c</param>
        /// <param name="fileData">保存的文件数据</param>
        /// <param name="isOverride">如果存在是否重写</param>
        public void AddCustomFile(String relativePath, Stream fileData, Boolean isOverride = false)
        {
            // A null or empty path is rejected; a null fileData fails on the next line.
            if (String.IsNullOrEmpty(relativePath)) throw new Exception("类别不能为空!");
            // Rewinds the source so all of it is copied whatever the caller's position; fileData
            // must therefore be seekable.
            fileData.Position = 0;
            Stream stream;
            if (dicCustomStream.TryGetValue(relativePath, out stream))
            {
                if (isOverride)
                {
                    // The existing cached stream is truncated and refilled in place, so the same
                    // stream object stays in the dictionary.
                    stream.SetLength(0);
                    fileData.CopyTo(stream);
                }
                else
                {
                    throw new Exception("路径: " + relativePath + " 已存在当前目录! ");
                }
            }
            else
            {
                Uri relativeUri = new Uri("/" + relativePath, UriKind.Relative);
                MemoryStream memoryStream = new MemoryStream();
                fileData.CopyTo(memoryStream);
                dicCustomStream.Add(relativePath, memoryStream);
            }
        }

        /// <summary>
        ///     将自定义类型字节数组添加到文件中
        /// </summary>
        /// <param name="relativePath">保存的相对路径,类似:/a/b/c</param>
        /// <param name="fileData">保存的文件数据</param>
        public void AddCustomFile(String relativePath, byte[] fileData)
        {
            // Unlike the Stream overload, this one always overwrites an existing entry and does
            // not reject an empty path.
            Stream stream;
            if (dicCustomStream.TryGetValue(relativePath, out stream))
            {
                stream.SetLength(0);
                stream.Write(fileData, 0, fileData.Length);
            }
            else
            {
                Uri relativeUri = new Uri("/" + relativePath, UriKind.Relative);
                stream = new MemoryStream();
                stream.Write(fileData, 0, fileData.Length);
                dicCustomStream.Add(relativePath, stream);
            }
            // Leaves the cached stream at its start after the write.
            stream.Position = 0;
        }

        /// <summary>
        ///     关闭当前加载的文件
        /// </summary>
        public virtual void Close()
        {
            // With no file open, Close returns at once: the password and custom files stay as they
            // are and FileClosed is not raised.
            if (_fileStream == null) return;

            password.Clear();
            if (_fileStream != null)
            {
                _fileStream.Close();
                _fileStream.Dispose();
            }
            _fileStream = null;
            // Disposes every cached custom stream, including those already handed out by
            // GetCustomFileItem.
            foreach (KeyValuePair<String, Stream> kvp in dicCustomStream)
            {
                kvp.Value.Close();
                kvp.Value.Dispose();
            }
            dicCustomStream.Clear();

            if (FileClosed != null) FileClosed(this, new EventArgs());
        }

        /// <summary>
        ///     是否存在自定义文件
        /// </summary>
        /// <param name="relativePath">保存的相对路径,类似:/a/b/c</param>
        public Boolean ContainsCustomFile(String relativePath)
        {
            return dicCustomStream.ContainsKey(relativePath);
        }

        /// <summary>
        ///     将打开文件转换成字节数组
        /// </summary>
        public byte[] GetAllFileBytes()
        {
            // Returns null when no file is open; otherwise returns the raw stored bytes, still
            // encrypted if the file is encrypted.
            if (_fileStream == null) return null;

            _fileStream.Position = 0L;
            byte[] numArray = new byte[_fileStream.Length];
            _fileStream.Read(numArray, 0, numArray.Length);
            return numArray;
        }

        /// <summary>
        ///     获取一个当前文件的自定义类型
        /// </summary>
        /// <param name="relativePath">保存的相对路径,类似:/a/b/c</param>
        public Stream GetCustomFile(String relativePath)
        {
            // Returns an independent copy positioned at 0, so callers cannot change the cache;
            // returns null for an unknown path.
            Stream cacheStream = null;
            if (dicCustomStream.TryGetValue(relativePath, out cacheStream))
            {
                cacheStream.Position = 0;
                MemoryStream tempStream = new MemoryStream();
                cacheStream.CopyTo(tempStream);
                tempStream.Position = 0;
                return tempStream;
            }
            return null;
        }

        /// <summary>
        ///     获取自定义文件KeyValuePair，文件里面文件流需要调用ToArray()方法转换
        /// </summary>
        public ReadOnlyCollection<KeyValuePair<String, Stream>> GetCustomFileItem()
        {
            // The array is a snapshot of the pairs, but the Stream values are the cached streams
            // themselves, at whatever position they were left.
            KeyValuePair<String, Stream>[] kvp = dicCustomStream.ToArray();
            return new ReadOnlyCollection<KeyValuePair<String, Stream>>(kvp);
        }

        #endregion

        #region 保护

        /// <summary>
        ///     获取当前打开的文件流
        /// </summary>
        protected Stream FileStream
        {
            get { return _fileStream; }
        }

        /// <summary>
        ///     打开文件数据
        /// </summary>
        /// <param name="fileStream">文件流</param>
        /// <returns></returns>
        public virtual FileOperateResult Open(Stream fileStream)
        {
            OnOpeningProgress(new ProgressTipEventArgs("当前打开的文件，准备解压.."));

            // An empty stream is rejected before anything is stored, so the caller keeps ownership
            // of it.
            if (fileStream.Length == 0) return FileOperateResult.Invalid;

            Byte[] bytDatas = new byte[fileStream.Length];
            // The buffer is sized to the full Length but filled from the current position, so the
            // stream should be at its start.
            fileStream.Read(bytDatas, 0, bytDatas.Length);

            // Detection is based only on whether the plain header text appears at the start; see
            // IsEncryptData.
            _encrypted = IsEncryptData(bytDatas);
            Byte[] bytRealyDatas = _encrypted ? FileOperate.DESDecrypt(bytDatas, null) : bytDatas;

            Int32 headerEndPosition;
            CustomFileHeader fileHeader = GetFileHeader(bytRealyDatas, out headerEndPosition);
            if (fileHeader == null) return FileOperateResult.Invalid;

            //判断后缀名是否相同，不同返回错误
            if (!IsFileTypeValid(fileHeader.Type)) return FileOperateResult.Invalid;

            //判断版本号是否小于当前版本，返回错误
            if (fileHeader.Version > Version) return FileOperateResult.FileVersionHigher;

            //判断是否需要密码
            if (fileHeader.Password.Length > 0)
            {
                // The current password is kept so it can be restored if verification is cancelled
                // or fails; the earlier state then stays usable.
                String oldPassword = GetPassword();
                password.Clear();
                foreach (Char passwordChar in fileHeader.Password.ToCharArray())
                {
                    password.AppendChar(passwordChar);
                }

                //触发事件，请求输入密码
                VerifyingPasswordEventArgs verifyArgs = new VerifyingPasswordEventArgs();
                if (VerifingPassword != null) VerifingPassword(this, verifyArgs);
                if (verifyArgs.Cancel)
                {
                    password.Clear();
                    foreach (Char passwordChar in oldPassword.ToCharArray())
                    {
                        password.AppendChar(passwordChar);
                    }
                    return FileOperateResult.VerifyCancel;
                }
                // Exact, case-sensitive string comparison against the header password.
                if (verifyArgs.Password != fileHeader.Password)
                {
                    password.Clear();
                    foreach (Char passwordChar in oldPassword.ToCharArray())
                    {
                        password.AppendChar(passwordChar);
                    }
                    return FileOperateResult.VerifyFailed;
                }
            }

            // Reached on success or when the header has no password. An empty header password
            // leaves the password empty, so the next save writes none.
            password.Clear();
            foreach (Char passwordChar in fileHeader.Password.ToCharArray())
            {
                password.AppendChar(passwordChar);
            }
            // Skips two bytes past the position ReadFileHeader reported; the package data starts
            // there.
            headerEndPosition += 2;

            Dictionary<String, Stream> expndDatas = new Dictionary<string, Stream>();
            OnOpeningProgress(new ProgressTipEventArgs("当前打开的文件，正在解压.."));
            // This MemoryStream is a view over the decrypted buffer starting after the header, not
            // a copy.
            using (MemoryStream compressedFile = new MemoryStream(bytRealyDatas, headerEndPosition,
                bytRealyDatas.Length - headerEndPosition))
            {
                // Besides returning the normal parts, DecompressStream adds the custom parts to
                // dicCustomStream. Open does not clear that dictionary first; Close does.
                expndDatas = DecompressStream(compressedFile);
            }

            // The previous file is released only after the new one has been parsed, so a failed
            // Open keeps the old file current.
            if (_fileStream != null)
            {
                _fileStream.Close();
                _fileStream.Dispose();
            }
            // From here on the manager owns the caller's stream and disposes it on Close or
            // replacement.
            _fileStream = fileStream;

            //将解压后的数据抛出给程序加载
            PackageFileOpenedEventArgs e = new PackageFileOpenedEventArgs(expndDatas);
            OnOpenComplete(e);

            foreach (KeyValuePair<String, Stream> kvp in expndDatas)
            {
                kvp.Value.Close();
            }
            return FileOperateResult.Succeed;
        }

        /// <summary>
        ///     打开文件数据
        /// </summary>
        /// <param name="fileName">文件名</param>
        /// <returns></returns>
        public virtual FileOperateResult Open(String fileName, Boolean isShare)
        {
            // Opened ReadWrite so SaveFile can write to it later; isShare decides whether other
            // handles may also read and write it.
            FileStream fileStream;
            if (isShare)
                fileStream = new FileStream(fileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite);
            else
                fileStream = new FileStream(fileName, FileMode.Open, FileAccess.ReadWrite, FileShare.None);

            FileOperateResult result = Open(fileStream);
            // On any result other than Succeed the stream is disposed here; on success
            // Open(Stream) has taken ownership of it.
            if (result != FileOperateResult.Succeed)
            {
                fileStream.Close();
                fileStream.Dispose();
            }

            return result;
        }

        /// <summary>
        ///     除某个自定义类型文件
        /// </summary>
        /// <param name="relativePath">保存的相对路径,类似:/a/b/c</param>
        public Boolean RemoveCustomFile(String relativePath)
        {
            return dicCustomStream.Remove(relativePath);
        }

        /// <summary>
        ///     保存文件
        /// </summary>
        /// <returns></returns>
        public virtual FileOperateResult SaveFile()
        {
            try
            {
                // Header, newline and zip bytes built with the current FileType.
                Byte[] fileBytes = GetDecryptFileBytes(FileType);

                using (MemoryStream ms = new MemoryStream())
                {
                    if (Encrypted)
                        FileOperate.DESEncrypt(fileBytes, ms, null);
                    else
                        ms.Write(fileBytes, 0, fileBytes.Length);
                    ms.Position = 0;

                    // Replaces the whole content of the held file; with no file held this throws,
                    // and the error is reported as Error.
                    FileStream.SetLength(0);
                    ms.CopyTo(FileStream);
                    FileStream.Flush();
                }

                return FileOperateResult.Succeed;
            }
            catch (Exception ec)
            {
                OnOperateError(new ExceptionEventArgs(ec.Message, ec.StackTrace));
                return FileOperateResult.Error;
            }
        }

        /// <summary>
        ///     另存为文件
        /// </summary>
        /// <param name="fileName">另存为文件名</param>
        /// <param name="isReplace">是否替换当前打开的文件</param>
        /// <param name="fileType">另存为文件类型，如果为空为当前类型</param>
        /// <returns></returns>
        public virtual FileOperateResult SaveFileAs(String fileName, Boolean isReplace, Boolean isShare,
            String fileType = null)
        {
            // An empty or whitespace type means the current FileType is used.
            if (String.IsNullOrWhiteSpace(fileType)) fileType = FileType;
            Stream fileStream = null;

            // An empty file name writes to memory; this is only useful with isReplace, because
            // otherwise the stream is disposed.
            if (String.IsNullOrWhiteSpace(fileName))
                fileStream = new MemoryStream();
            else if (isShare)
                fileStream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite);
            else
                fileStream = new FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.None);

            try
            {
                Byte[] fileBytes = GetDecryptFileBytes(fileType);

                if (Encrypted)
                {
                    FileOperate.DESEncrypt(fileBytes, fileStream, null);
                }
                else
                {
                    fileStream.Write(fileBytes, 0, fileBytes.Length);
                }

                // With isReplace the new stream becomes the held file, so later SaveFile calls
                // write there; otherwise it is closed once written.
                if (isReplace)
                {
                    if (_fileStream != null)
                    {
                        _fileStream.Close();
                        _fileStream.Dispose();
                    }
                    _fileStream = fileStream;
                }
                else
                {
                    fileStream.Close();
                    fileStream.Dispose();
                }
                return FileOperateResult.Succeed;
            }
            catch (Exception ec)
            {
                fileStream.Close();
                fileStream.Dispose();
                // On failure the file created at fileName is closed and deleted before the error
                // event is raised.
                if (!String.IsNullOrEmpty(fileName) && File.Exists(fileName))
                {
                    File.Delete(fileName);
                }
                OnOperateError(new ExceptionEventArgs(ec.Message, ec.StackTrace));
                return FileOperateResult.Error;
            }
        }

        /// <summary>
        ///     设置密码
        /// </summary>
        public Boolean SetPassword(String oldPassword, String newPassword)
        {
            // The old password must match, unless no password is set, in which case any value
            // passes.
            if (!VerifyPassword(oldPassword)) return false;
            // A space would end the Password:(\S*) match in GetFileHeader, and these characters
            // are rejected along with it.
            if (newPassword.Contains(',') || newPassword.Contains(':') || newPassword.Contains(' '))
                throw new Exception("密码不能出现 ',' 或 ':' 或空格符号!");
            // The new password lives only in memory until the next save writes it into the header.
            password.Clear();
            Char[] chars = newPassword.ToCharArray();
            foreach (Char passwordChar in chars)
            {
                password.AppendChar(passwordChar);
            }
            return true;
        }

        /// <summary>
        ///     验证密码
        /// </summary>
        public Boolean VerifyPassword(String inputPassword)
        {
            if (password.Length == 0) return true;
            return GetPassword() == inputPassword;
        }

        #endregion

        #region 抽象、虚方法

        /// <summary>
        ///     当前文件类型
        /// </summary>
        public abstract String FileType { get; }

        /// <summary>
        ///     当前文件版本号
        /// </summary>
        public abstract Version Version { get; }

        /// <summary>
        /// Subclass parts keyed by package path. The returned dictionary is changed afterwards:
        /// custom entries are added, and every non-custom stream is closed after zipping.
        /// </summary>
        protected abstract Dictionary<String, Stream> GetSubfilesStream();

        /// <summary>
        /// Called by Open with the header's Type; returning false makes Open return Invalid.
        /// </summary>
        protected abstract bool IsFileTypeValid(string fileType);

        protected virtual Dictionary<String, Stream> DecompressStream(Stream compressedFile)
        {
            Dictionary<String, Stream> dicNew = new Dictionary<string, Stream>();
            using (Package package = Package.Open(compressedFile))
            {
                foreach (PackagePart part in package.GetParts())
                {
                    String partName = part.Uri.ToString();
                    Stream tempStream = part.GetStream();
                    MemoryStream newMemoryStream = new MemoryStream();
                    tempStream.CopyTo(newMemoryStream);
                    newMemoryStream.Position = 0;

                    // Custom parts are keyed by the part name with its first 12 characters
                    // removed, are cached in dicCustomStream, and are left out of the returned
                    // dictionary.
                    if (partName.StartsWith("/special//"))
                    {
                        dicCustomStream.Add(partName.Substring(12), newMemoryStream);
                        continue;
                    }
                    // Normal parts are keyed without the leading slash, so "/a/b" becomes "a/b".
                    partName = partName.Substring(1, partName.Length - 1);
                    dicNew.Add(partName, newMemoryStream);
                }
            }
            return dicNew;
        }

        protected virtual Stream GetCompressedStream()
        {
            MemoryStream msFile = new MemoryStream();

            Dictionary<String, Stream> dicFileData = GetSubfilesStream();
            foreach (KeyValuePair<String, Stream> kvp in dicCustomStream)
            {
                // Custom files get the "/special//" prefix; a subclass key equal to a prefixed key
                // makes Add throw.
                dicFileData.Add("/special//" + kvp.Key, kvp.Value);
            }

            FileOperate.CompressFileToZip(dicFileData, msFile);
            foreach (KeyValuePair<String, Stream> kvp in dicFileData)
            {
                // Custom streams are not closed because they stay cached in dicCustomStream.
                if (kvp.Key.StartsWith("/special//")) continue;
                kvp.Value.Close();
            }
            // The position is not reset here; GetDecryptFileBytes rewinds before reading.
            return msFile;
        }

        /// <summary>
        ///     获取文件头信息
        /// </summary>
        protected virtual CustomFileHeader GetFileHeader(Byte[] fileBuffers, out Int32 headerEndPosition)
        {
            String strFileHeaderString = CustomFileMethod.ReadFileHeader(fileBuffers, out headerEndPosition);
            // A null or empty header string, as well as a missing Type or Version, makes Open
            // return Invalid.
            if (String.IsNullOrEmpty(strFileHeaderString)) return null;

            String strFileType;
            // The type is made of word characters only (letters, digits and underscore), so
            // "Type:abc_1 Version:..." yields "abc_1".
            Match mtch = Regex.Match(strFileHeaderString, @"Type:(\w*)");
            if (mtch.Success) strFileType = mtch.Groups[1].Value;
            else return null;

            Version ver;
            mtch = Regex.Match(strFileHeaderString, @"Version:([\d\.]*)");
            // For example "Version:1.2.0" gives Version 1.2.0; an empty or malformed value such as
            // "Version:" throws from the Version constructor.
            if (mtch.Success) ver = new Version(mtch.Groups[1].Value);
            else return null;

            // The password is optional: when there is no match, Groups[1].Value is an empty
            // string, so the header password is "".
            mtch = Regex.Match(strFileHeaderString, @"Password:(\S*)");

            return new CustomFileHeader(mtch.Groups[1].Value, strFileType, ver);
        }

        protected void OnOpenComplete(PackageFileOpenedEventArgs e)
        {
            if (OpenComplete != null) OpenComplete(this, e);
        }

        protected void OnOpeningProgress(ProgressTipEventArgs e)
        {
            if (OpeningProgress != null) OpeningProgress(this, e);
        }

        protected void OnOperateError(ExceptionEventArgs e)
        {
            if (OperateError != null) OperateError(this, e);
        }

        /// <summary>
        ///     设置当前类型的文件数据
        /// </summary>
        /// <param name="fileStream"></param>
        protected void SetFileDataAndType(Stream fileStream)
        {
            // Lets a subclass attach the stream for a new document, disposing the previous one, so
            // that SaveFile has a target.
            if (fileStream == null) throw new Exception("fileStream不能为null");
            if (_fileStream != null)
            {
                _fileStream.Close();
                _fileStream.Dispose();
            }
            _fileStream = fileStream;
        }

        /// <summary>
        ///     设置自定义文件头字符串
        /// </summary>
        protected virtual String SetFileHeaderString(String fileType)
        {
            // The header is a space-separated key:value text whose prefix IsEncryptData checks;
            // Time is written but never parsed on Open.
            String str = "LovPS File Format" +
                         " Type:" + fileType +
                         " Version:" + Version.ToString() +
                         " Time:" + DateTime.Now.ToString();
            if (password.Length > 0)
            {
                // The BSTR copy is zeroed and freed right after it is converted.
                IntPtr word = Marshal.SecureStringToBSTR(password);
                str += " Password:" + Marshal.PtrToStringBSTR(word);
                Marshal.ZeroFreeBSTR(word);
            }
            return str;
        }

        #endregion

        #region 私有方法

        /// <summary>
        /// Layout: the ASCII header, one '\n' byte, then the zip bytes. A 40-byte header and a
        /// 1000-byte zip give 1041 bytes, with the newline at index 40 and the zip starting at 41.
        /// </summary>
        private Byte[] GetDecryptFileBytes(String fileType)
        {
            Stream zipFileStream = GetCompressedStream();

            Byte[] zipFileBuffers = new Byte[zipFileStream.Length];
            zipFileStream.Position = 0;
            zipFileStream.Read(zipFileBuffers, 0, zipFileBuffers.Length);
            String strHeaderString = SetFileHeaderString(fileType);
            Byte[] bHeaderBuffers = Encoding.ASCII.GetBytes(strHeaderString);

            Byte[] fileBytes = new Byte[bHeaderBuffers.Length + zipFileBuffers.Length + 1];
            bHeaderBuffers.CopyTo(fileBytes, 0);
            fileBytes[bHeaderBuffers.Length] = (Byte) '\n';
            zipFileBuffers.CopyTo(fileBytes, bHeaderBuffers.Length + 1);

            return fileBytes;
        }

        /// <summary>
        ///     获取密码字符串
        /// </summary>
        /// <returns></returns>
        private String GetPassword()
        {
            // Returns "" when no password is set, which Open relies on when restoring the old
            // password.
            if (password.Length == 0) return "";
            IntPtr wordPointer = Marshal.SecureStringToBSTR(password);
            String word = Marshal.PtrToStringBSTR(wordPointer).ToString();
            Marshal.ZeroFreeBSTR(wordPointer);
            return word;
        }

        private Boolean IsEncryptData(Byte[] bytDatas)
        {
            // Only the first 100 bytes, or fewer for a shorter file, are decoded and compared.
            Int32 length = Math.Min(100, bytDatas.Length);
            Byte[] bytTempDatas = new byte[length];
            for (int i = 0; i < length; i++)
            {
                bytTempDatas[i] = bytDatas[i];
            }
            String strDataString = Encoding.UTF8.GetString(bytTempDatas);
            // Any data not starting with the plain header for this FileType counts as encrypted,
            // including a plain file of another type, which is then passed to the decryption step.
            return !strDataString.StartsWith("LovPS File Format" + " Type:" + FileType);
        }

        #endregion
    }
}
