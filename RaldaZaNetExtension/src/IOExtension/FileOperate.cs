/*
 * Static file helpers: hex MD5 and SHA1 digests, unique file names, JPEG round trips for Bitmap,
 * in-place grayscale, DES encryption and decryption with a built-in key or a UTF-8 string key, zip
 * packing and unpacking through System.IO.Packaging, a probe for locked files, and zip header
 * checks. No state is kept apart from the fixed key and IV arrays. GetNextFileName feeds the
 * path-based CompressFileToZip overloads when overwriting is off, and IsPathInFolder screens every
 * extracted entry. Both IsZipFile overloads compare the first ten bytes, as lowercase hex, with
 * the two header constants.
 */
namespace RaldaZa.NetExtension.IOExtension {
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.IO.Packaging;
    using System.Security.Cryptography;
    using System.Text;
    using System.Text.RegularExpressions;

    /// <summary>操作文件的类</summary>
    public static class FileOperate {
        /// <summary>得到字节的MD5值字符串形式</summary>
        /// <param name="sourceBuffer">字节串</param>
        /// <returns>MD5值字符串形式</returns>
        public static string ComputeMD5(byte[] sourceBuffer) {
            // Each hash byte becomes two lowercase hex digits, so byte 10 gives "0a" and the
            // 16-byte MD5 digest gives a 32-character string; a null buffer makes ComputeHash
            // throw.
            using (MD5CryptoServiceProvider md5 = new MD5CryptoServiceProvider()) {
                byte[] hash = md5.ComputeHash(sourceBuffer);
                StringBuilder sb = new StringBuilder();
                foreach (byte b in hash) {
                    sb.Append(b.ToString("x2"));
                }
                return sb.ToString();
            }
        }

        /// <summary>得到字节的SHA1值字符串形式</summary>
        /// <param name="sourceBuffer">字节串</param>
        /// <returns>SHA1值字符串形式</returns>
        public static string ComputeSHA1(byte[] sourceBuffer) {
            // Uses the same hex encoding as ComputeMD5; the 20-byte SHA1 digest gives 40
            // characters.
            using (SHA1 sha = SHA1.Create()) {
                byte[] hashKey = sha.ComputeHash(sourceBuffer);
                // hashKey already holds the returned digest array, so clearing the algorithm
                // before the loop does not change the output.
                sha.Clear();
                StringBuilder strBuilder = new StringBuilder();
                for (int i = 0; i < hashKey.Length; i++) {
                    strBuilder.Append(hashKey[i].ToString("x2"));
                }
                return strBuilder.ToString();
            }
        }

        /// <summary>
        /// The DES key used whenever no string key is given; it is 8 bytes long, the DES key size.
        /// </summary>
        private static byte[] RgbKey = { 0x01, 0x23, 0x45, 0x67, 0x89, 0xAB, 0xCD, 0xEF };
        /// <summary>
        /// Every encrypt and decrypt call uses this same IV, which is what lets DESDecrypt reverse
        /// DESEncrypt when the key is the same.
        /// </summary>
        private static readonly byte[] RgbIV = { 0x12, 0x34, 0x56, 0x78, 0x90, 0xAB, 0xCD, 0xEF };


        /// <summary>得到当前文件的MD5值</summary>
        /// <param name="filePath">文件全路径</param>
        /// <returns>MD5值</returns>
        public static string GetFileMD5(string filePath) {
            // A missing file returns an empty string instead of throwing; an existing file is read
            // whole into memory before it is hashed.
            if (!File.Exists(filePath)) return "";
            return ComputeMD5(File.ReadAllBytes(filePath));
        }

        /// <summary>得到不重复的文件名,给出的文件path,在此文件路径方发现重名,则追加(n),"if(n)"应该是文件名最后位置,并不断增加n,直到没有重名文件名为止,最后返回文件路径名</summary>
        /// <param name="fileName">文件名</param>
        /// <returns>没有重复的文件名</returns>
        public static string GetNextFileName(string fileName) {
            // A name that is not in use is returned unchanged.
            if (!File.Exists(fileName)) return fileName;
            int count = 1;
            string oldPath = Path.GetDirectoryName(fileName);
            string extention = Path.GetExtension(fileName);
            string oldFileName = Path.GetFileNameWithoutExtension(fileName);
            // Strips one trailing "(n)" so numbering restarts from the base name: for "b(2).txt"
            // the base is "b", and the loop tries b(1).txt, b(2).txt and so on.
            oldFileName = Regex.Replace(oldFileName, @"\(\d{1,}\)$", "");
            // count rises from 1 until no file by that name exists. If b(1).txt and b(2).txt
            // exist, the result is b(3).txt. Gaps are reused, so with only b(2).txt present the
            // result is b(1).txt.
            while (File.Exists(Path.Combine(oldPath, oldFileName + '(' + count + ')' + extention))) {
                count++;
            }
            return Path.Combine(oldPath, oldFileName + '(' + count + ')' + extention);
        }

        /// <summary>把Bitmap对象保存到字节串中</summary>
        /// <param name="bitmap">Bitmap对象</param>
        /// <returns>转化后的字节串</returns>
        public static byte[] ConvertBitmapToByte(Bitmap bitmap) {
            // Saves a copy rather than the bitmap passed in, which leaves the caller's object
            // untouched. The output is always JPEG, which is lossy and has no alpha channel.
            using (MemoryStream stream = new MemoryStream()) {
                using (Bitmap newBmp = new Bitmap(bitmap)) {
                    newBmp.Save(stream, ImageFormat.Jpeg);
                }
                stream.Position = 0;
                return stream.ToArray();
            }
        }

        /// <summary>从字节串中读取图片流生成Bitmap对象</summary>
        /// <param name="buffer">字节串</param>
        /// <returns>生成的Bitmap对象</returns>
        public static Bitmap ConvertByteToBitmap(byte[] buffer) {
            // The MemoryStream is left open because GDI+ needs the source stream to stay open for
            // as long as a Bitmap made from it is in use.
            MemoryStream mStream = new MemoryStream(buffer);
            return new Bitmap(mStream);
        }

        /// <summary>把图片画成灰度图</summary>
        /// <param name="bitmapObj">需要画成灰度图的Bitmap对象</param>
        public static void ConvertToGrayScaleImage(Bitmap bitmapObj) {
            // Changes the caller's bitmap in place, one pixel at a time with GetPixel and
            // SetPixel; nothing is returned.
            int HeightBmp = bitmapObj.Height;
            int WidthBmp = bitmapObj.Width;
            for (int horz = 0; horz <= WidthBmp - 1; horz++) {
                for (int vert = 0; vert <= HeightBmp - 1; vert++) {
                    Color originalColor = bitmapObj.GetPixel(horz, vert);
                    //以下是计算灰度图公式
                    int tmpValue = Convert.ToInt32((originalColor.R * 0.3) + (originalColor.G * 0.59) + (originalColor.B * 0.11));
                    // FromArgb with three values sets alpha to 255, so any transparency in the
                    // pixel is lost.
                    Color newColor = Color.FromArgb(tmpValue, tmpValue, tmpValue);
                    bitmapObj.SetPixel(horz, vert, newColor);
                }
            }
        }

        /// <summary>用DES加密（和解密方法DESDecrypt方法对应）</summary>
        /// <param name="encryptBytes">需要加密的字节串</param>
        /// <param name="encryptKey">加密的字符串密钥</param>
        /// <returns>加密后的字节串</returns>
        public static byte[] DESEncrypt(byte[] encryptBytes, string encryptKey = null) {
            // A null key selects RgbKey. Otherwise the UTF-8 bytes of the string become the DES
            // key, so the string must encode to exactly 8 bytes, such as eight ASCII characters,
            // or CreateEncryptor throws.
            byte[] rgbKey = encryptKey == null ? RgbKey : Encoding.UTF8.GetBytes(encryptKey);
            byte[] result = null;
            using (MemoryStream mStream = new MemoryStream()) {
                DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
                CryptoStream cStream = new CryptoStream(mStream, cryptoProvider.CreateEncryptor(rgbKey, RgbIV), CryptoStreamMode.Write);
                cStream.Write(encryptBytes, 0, encryptBytes.Length);
                // Writes the last block with the default PKCS7 padding, so the output length is
                // the input length rounded up to the next multiple of 8: 5 bytes give 8, and 8
                // bytes give 16.
                cStream.FlushFinalBlock();
                cStream.Close();
                // MemoryStream.ToArray still works after Close has closed the underlying stream,
                // which is why the result is read here.
                result = mStream.ToArray();
            }
            return result;
        }

        /// <summary>用DES加密（和解密方法DESDecrypt方法对应）</summary>
        /// <param name="encryptBytes">需要加密的字节串</param>
        /// <param name="cipherStream">encryptBytes加密后的字节流</param>
        /// <param name="encryptKey">加密的字符串密钥</param>
        public static void DESEncrypt(byte[] encryptBytes, Stream cipherStream, string encryptKey = null) {
            // Writes the ciphertext directly into the caller's stream at its current position. The
            // CryptoStream is flushed but not closed, so cipherStream stays open for the caller to
            // rewind or read.
            byte[] rgbKey = encryptKey == null ? RgbKey : Encoding.UTF8.GetBytes(encryptKey);
            DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
            CryptoStream cStream = new CryptoStream(cipherStream, cryptoProvider.CreateEncryptor(rgbKey, RgbIV), CryptoStreamMode.Write);
            cStream.Write(encryptBytes, 0, encryptBytes.Length);
            cStream.FlushFinalBlock();
            cryptoProvider.Dispose();
        }

        /// <summary>用DES解密（和加密方法DESEncrypt方法对应）</summary>
        /// <param name="decryptBytes">需要解密的字节串</param>
        /// <param name="decryptKey">解密的字符串密钥</param>
        /// <returns>解密后的字节串</returns>
        public static byte[] DESDecrypt(byte[] decryptBytes, string decryptKey = null) {
            // Chooses the key the same way as DESEncrypt, so decryption works only with the same
            // key string, or with null on both sides.
            byte[] rgbKey = null;
            if (decryptKey == null) rgbKey = RgbKey;
            else rgbKey = Encoding.UTF8.GetBytes(decryptKey);
            byte[] result = null;
            using (MemoryStream stream = new MemoryStream()) {
                DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();
                CryptoStream cStream = new CryptoStream(stream, cryptoProvider.CreateDecryptor(rgbKey, RgbIV), CryptoStreamMode.Write);
                cStream.Write(decryptBytes, 0, decryptBytes.Length);
                // With the wrong key, or input whose length is not a multiple of 8, the padding
                // check here throws a CryptographicException.
                cStream.FlushFinalBlock();
                cStream.Close();
                result = stream.ToArray();
            }
            return result;
        }


        /// <summary>压缩文件到zip格式(文件后缀)的文件</summary>
        /// <param name="dicFileStreams">需要压缩的文件流字典</param>
        /// <param name="zipStream">产生的zip文件流</param>
        /// <exception cref="Exception">传入的文件为空或传入的文件为空则抛出异常</exception>
        public static void CompressFileToZip(Dictionary<string, Stream> dicFileStreams, Stream zipStream) {
            // Each dictionary key becomes a part name under the package root, so every key must
            // form a valid part URI.
            if (dicFileStreams == null || dicFileStreams.Count == 0) {
                throw new Exception("传入的文件为空");
            }
            // The package is written out when it is disposed, so zipStream holds a complete
            // archive only after this block ends.
            using (Package package = Package.Open(zipStream, FileMode.Create)) {
                foreach (KeyValuePair<string, Stream> kv in dicFileStreams) {
                    Uri partUri = PackUriHelper.CreatePartUri(new Uri(@"/" + kv.Key, UriKind.Relative));
                    PackagePart zipFilePart = package.CreatePart(partUri, "", CompressionOption.Maximum);
                    // A MemoryStream is written whole from its start by WriteTo, whatever its
                    // Position. Any other stream is copied from its current position to the end,
                    // so the caller must position it first.
                    if (kv.Value is MemoryStream) {
                        ((MemoryStream)(kv.Value)).WriteTo(zipFilePart.GetStream());
                    }
                    else {
                        kv.Value.CopyTo(zipFilePart.GetStream());
                    }
                }
            }
        }

        /// <summary>压缩文件到zip格式(文件后缀)的文件</summary>
        /// <param name="dicFileStreams">需要压缩的文件,key中是文件名称</param>
        /// <param name="zipFileName">目标文件名,如果其路径不存在则自动创建</param>
        /// <param name="isOverride">如果文件已经存在,是否覆盖</param>
        /// <exception cref="Exception">传入的文件为空或传入的文件为空则抛出异常</exception>
        public static void CompressFileToZip(Dictionary<string, Stream> dicFileStreams, string zipFileName, bool isOverride = false) {
            if (dicFileStreams == null || dicFileStreams.Count == 0) {
                throw new Exception("传入的文件为空");
            }
            // Unless overwriting is allowed, an existing target is left alone and a numbered name
            // such as out(1).zip is used instead.
            if (!isOverride) {
                zipFileName = GetNextFileName(zipFileName);
            }
            using (Package package = Package.Open(zipFileName, FileMode.Create)) {
                foreach (KeyValuePair<string, Stream> kv in dicFileStreams) {
                    Uri partUri = PackUriHelper.CreatePartUri(new Uri(@"/" + kv.Key, UriKind.Relative));
                    PackagePart zipFilePart = package.CreatePart(partUri, "", CompressionOption.Maximum);
                    if (kv.Value is MemoryStream) {
                        ((MemoryStream)(kv.Value)).WriteTo(zipFilePart.GetStream());
                    }
                    else {
                        kv.Value.CopyTo(zipFilePart.GetStream());
                    }
                }
            }
        }


        /// <summary>压缩文件到zip格式(文件后缀)的文件</summary>
        /// <param name="filePaths">需要压缩的文件路径</param>
        /// <param name="zipFileName">目标文件名,如果其路径不存在则自动创建</param>
        /// <param name="isOverride">如果文件已经存在,是否覆盖</param>
        /// <exception cref="Exception">传入的文件为空或传入的文件为空则抛出异常</exception>
        public static void CompressFileToZip(string[] filePaths, string zipFileName, bool isOverride = false) {
            // Entries are named by file name only, so two paths that end in the same name make
            // CreatePart throw.
            if (filePaths == null || filePaths.Length == 0) {
                throw new Exception("传入的文件为空");
            }
            if (!isOverride) {
                zipFileName = GetNextFileName(zipFileName);
            }
            using (Package package = Package.Open(zipFileName, FileMode.Create, FileAccess.Write)) {
                foreach (string filePath in filePaths) {
                    // Paths that do not exist are skipped without notice, so the archive can end
                    // up with no entries.
                    if (!File.Exists(filePath)) continue;
                    // 把压缩文件包起来成package
                    Uri partUri = PackUriHelper.CreatePartUri(new Uri(@"/" + Path.GetFileName(filePath), UriKind.Relative));
                    PackagePart zipFilePart = package.CreatePart(partUri, "", CompressionOption.Maximum);
                    // 读取需要压缩的文件到文件流
                    using (FileStream inputStream = new FileStream(filePath, FileMode.Open, FileAccess.Read)) {
                        // 把文件流复制到压缩文件中
                        inputStream.CopyTo(zipFilePart.GetStream());
                    } // 关闭文件
                }
            }
        }

        /// <summary>解压一个Zip格式的文件</summary>
        /// <param name="zipFileName">zip文件的路径</param>
        /// <param name="decompressFolder">解压的路径,如果路径不存在则自动创建</param>
        /// <param name="isOverride">如果文件已经存在,是否覆盖</param>
        public static void DecompressZipFile(string zipFileName, string decompressFolder, bool isOverride = false) {
            // Opens the archive read-only and hands it to the stream overload; the file is
            // released once extraction ends.
            using (FileStream inputFileStrem = new FileStream(zipFileName, FileMode.Open, FileAccess.Read)) {
                DecompressZipFile(inputFileStrem, decompressFolder, isOverride);
            }
        }

        /// <summary>解压一个Zip格式的文件</summary>
        /// <param name="fileStream">zip文件流</param>
        /// <param name="decompressFolder">解压的路径,如果路径不存在则自动创建</param>
        /// <param name="isOverride">如果文件已经存在,是否覆盖</param>
        public static void DecompressZipFile(Stream fileStream, string decompressFolder, bool isOverride = false) {
            // Part URIs begin with "/", so each output path is decompressFolder joined to the URI
            // by plain concatenation. For example, "C:\out" and "/docs/a.txt" give
            // "C:\out/docs/a.txt", which the file APIs accept.
            DirectoryInfo dInfo = new DirectoryInfo(decompressFolder);
            // 文件夹不存在则创建文件夹
            if (!dInfo.Exists) { dInfo.Create(); }
            // 打开压缩文件
            using (Package package = Package.Open(fileStream)) {
                // 得到压缩文件里面的文件列表
                PackagePartCollection packagePartCollection = package.GetParts();
                // 遍历压缩文件
                foreach (PackagePart packagePart in packagePartCollection) {
                    string fileName = packagePart.Uri.ToString();
                    // 解压后的路径不在解压文件夹内则跳过
                    if (!IsPathInFolder(decompressFolder + fileName, decompressFolder)) continue;
                    // 判断该文件是否已存在,如果存在继续下一次操作
                    if (!isOverride && File.Exists(decompressFolder + fileName)) continue;
                    string file = decompressFolder + fileName;
                    string dir = Path.GetDirectoryName(file);
                    // Parts in subfolders need their directories created before the file can be
                    // opened.
                    if (!Directory.Exists(dir)) {
                        Directory.CreateDirectory(dir);
                    }
                    // FileMode.Create truncates an existing file; this happens only when
                    // isOverride is true.
                    using (FileStream fs = new FileStream(file, FileMode.Create)) {
                        packagePart.GetStream().CopyTo(fs);
                    }
                }
            }
        }

        /// <summary>
        /// Compares full paths as strings, ignoring case. A separator is added to the folder root
        /// so that "C:\out" does not also match "C:\output\x".
        /// </summary>
        private static bool IsPathInFolder(string path, string folder) {
            string root = Path.GetFullPath(folder);
            if (!root.EndsWith(Path.DirectorySeparatorChar.ToString()) && !root.EndsWith(Path.AltDirectorySeparatorChar.ToString())) {
                root += Path.DirectorySeparatorChar;
            }
            return Path.GetFullPath(path).StartsWith(root, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>判断指定文件是否已经打开</summary>
        /// <param name="filePath">文件名称</param>
        /// <returns>指定文件是否已被占用</returns>
        public static bool IsFileOccupied(string filePath) {
            // Tries to open the file for read and write with no sharing. Any failure, including
            // missing permission or a read-only file, counts as occupied; a file that does not
            // exist counts as not occupied.
            if (!File.Exists(filePath)) return false;
            FileStream stream = null;
            try {
                stream = new FileStream(filePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None);
                return false;
            }
            catch (Exception) {
                return true;
            }
            finally {
                // Closing in finally keeps the probe itself from leaving the file locked.
                if (stream != null) {
                    stream.Close();
                    stream.Dispose();
                }
            }
        }

        /// <summary>判断给定的文件字节串是一个压缩文件</summary>
        /// <param name="fileBytes">文件的字节串</param>
        /// <returns>是否为压缩文件</returns>
        public static bool IsZipFile(ref byte[] fileBytes) {
            // Builds a 20-character lowercase hex string from the first ten bytes and compares it
            // with both header constants; an array shorter than ten bytes throws
            // IndexOutOfRangeException.
            string str = null;
            for (int i = 0; i <= 9; i++) {
                str += fileBytes[i].ToString("x2");
            }
            return str == FileOperate.ZipFileHeader || str == FileOperate.ZipFileHeader2;
        }

        /// <summary>判断给定的文件流是一个压缩文件</summary>
        /// <param name="fileStream">文件流</param>
        /// <returns>是否为压缩文件</returns>
        public static bool IsZipFile(Stream fileStream) {
            // Reads from the start and afterwards restores the caller's position, so the stream
            // must be seekable.
            long savedPosition = fileStream.Position;
            fileStream.Position = 0;
            byte[] buff = new byte[10];
            // Read can return fewer than ten bytes; slots it does not fill stay zero and then
            // match neither header.
            fileStream.Read(buff, 0, 10);

            // 重置接文位置
            fileStream.Position = savedPosition;

            string str = null;
            foreach (byte btTmp in buff) {
                // 获取前十个字节
                str += btTmp.ToString("x2");
            }
            return str == FileOperate.ZipFileHeader || str == FileOperate.ZipFileHeader2;
        }

        /// <summary>压缩文件的头</summary>
        public const string ZipFileHeader = "504b0304140002000800";

        /// <summary>压缩文件的头</summary>
        public const string ZipFileHeader2 = "504b0304140000000800";
    }
}
