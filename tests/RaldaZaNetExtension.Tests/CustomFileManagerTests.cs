using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using RaldaZa.NetExtension.IOExtension;
using Xunit;

namespace RaldaZa.NetExtension.Tests
{
    /// <summary>
    /// The encrypted project-file container (CustomFileManager / FileOperate), as 007 uses it to save
    /// and open a project: written to disk, read back, and refused when wrong or damaged.
    /// </summary>
    public class CustomFileManagerTests : IDisposable
    {
        /// <summary>A project file of type "cxt": its sub-files are packed on save and handed back on open.</summary>
        private sealed class ProjectFile : CustomFileManager
        {
            private readonly string _type;
            private readonly Version _version;
            public readonly Dictionary<string, byte[]> Subfiles = new Dictionary<string, byte[]>();

            public ProjectFile(string type = "cxt", string version = "5.4.0.0") : base(true)
            {
                _type = type;
                _version = new Version(version);
                Subfiles["db.xml"] = new byte[] { 1 };
                OpenComplete += (s, e) =>
                {
                    Subfiles.Clear();
                    foreach (KeyValuePair<string, Stream> kv in e.SubfileItem) Subfiles[kv.Key] = ReadAll(kv.Value);
                };
            }

            public override string FileType { get { return _type; } }
            public override Version Version { get { return _version; } }

            protected override Dictionary<string, Stream> GetSubfilesStream()
            {
                Dictionary<string, Stream> streams = new Dictionary<string, Stream>();
                foreach (KeyValuePair<string, byte[]> kv in Subfiles) streams[kv.Key] = new MemoryStream(kv.Value);
                return streams;
            }

            protected override bool IsFileTypeValid(string fileType)
            {
                return fileType == _type;
            }
        }

        private readonly string _path = Path.Combine(Path.GetTempPath(), "019_" + Guid.NewGuid().ToString("N") + ".cxt");

        public void Dispose()
        {
            if (File.Exists(_path)) File.Delete(_path);
        }

        private static byte[] ReadAll(Stream s)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                s.CopyTo(ms);
                return ms.ToArray();
            }
        }

        private void Save(ProjectFile file)
        {
            Assert.Equal(FileOperateResult.Succeed, file.SaveFileAs(_path, false, false));
        }

        [Fact]
        public void SavedProjectOpensWithItsContentIntact()
        {
            byte[] db = Encoding.UTF8.GetBytes("<db name=\"楼层\"/>");
            byte[] drawing = new byte[3000];
            new Random(7).NextBytes(drawing);
            ProjectFile written = new ProjectFile();
            written.Subfiles["db.xml"] = db;
            written.Subfiles["drawing.mxg"] = drawing;
            Save(written);

            // Encrypted on disk: the plain header does not show.
            Assert.False(Encoding.ASCII.GetString(File.ReadAllBytes(_path), 0, 17).StartsWith("LovPS"));

            ProjectFile read = new ProjectFile();
            read.Subfiles.Clear();
            Assert.Equal(FileOperateResult.Succeed, read.Open(_path, false));
            Assert.True(read.Encrypted);
            Assert.Equal(2, read.Subfiles.Count);
            Assert.Equal(db, read.Subfiles["db.xml"]);
            Assert.Equal(drawing, read.Subfiles["drawing.mxg"]);
            read.Close();
        }

        [Fact]
        public void FileOfAnotherTypeIsInvalid()
        {
            Save(new ProjectFile("cxlib"));

            Assert.Equal(FileOperateResult.Invalid, new ProjectFile().Open(_path, false));
        }

        [Fact]
        public void FileFromANewerVersionIsRefused()
        {
            Save(new ProjectFile(version: "6.0.0.0"));

            Assert.Equal(FileOperateResult.FileVersionHigher, new ProjectFile().Open(_path, false));
        }

        [Fact]
        public void DamagedFileWithoutHeaderIsInvalid()
        {
            // Decrypts cleanly but holds no "LovPS File Format" header line.
            File.WriteAllBytes(_path, FileOperate.DESEncrypt(Encoding.ASCII.GetBytes("PK garbage without a header\nrest")));

            Assert.Equal(FileOperateResult.Invalid, new ProjectFile().Open(_path, false));
        }

        [Fact]
        public void WrongPasswordFailsAndCancelIsReported()
        {
            ProjectFile locked = new ProjectFile();
            Assert.True(locked.SetPassword("", "s3cret"));
            Save(locked);

            ProjectFile wrong = new ProjectFile();
            wrong.VerifingPassword += (s, e) => e.Password = "guess";
            Assert.Equal(FileOperateResult.VerifyFailed, wrong.Open(_path, false));

            ProjectFile cancelled = new ProjectFile();
            cancelled.VerifingPassword += (s, e) => e.Cancel = true;
            Assert.Equal(FileOperateResult.VerifyCancel, cancelled.Open(_path, false));

            ProjectFile right = new ProjectFile();
            right.VerifingPassword += (s, e) => e.Password = "s3cret";
            Assert.Equal(FileOperateResult.Succeed, right.Open(_path, false));
            right.Close();
        }

        [Fact]
        public void PasswordWithASignOpensWithIt()
        {
            ProjectFile locked = new ProjectFile();
            Assert.True(locked.SetPassword("", "s3-cret!"));
            Save(locked);

            ProjectFile right = new ProjectFile();
            right.VerifingPassword += (s, e) => e.Password = "s3-cret!";
            Assert.Equal(FileOperateResult.Succeed, right.Open(_path, false));
            right.Close();
        }

        [Fact]
        public void ClosedFileHoldsNoCustomFile()
        {
            Save(new ProjectFile());
            ProjectFile read = new ProjectFile();
            Assert.Equal(FileOperateResult.Succeed, read.Open(_path, false));
            read.AddCustomFile("note.txt", new byte[] { 7, 8 });

            read.Close();

            Assert.Null(read.GetCustomFile("note.txt"));
        }
    }
}
