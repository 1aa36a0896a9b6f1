/*
 * Runs file and folder operations through MELVALOR.IO's FileInfo and DirectoryInfo against the
 * shared pyftpdlib fixture, then checks the result directly in the server's folder on disk. Each
 * test first creates its own randomly named folder under the server root, so tests sharing the
 * fixture do not collide. Most tests are theories that run once in passive and once in active
 * mode. Several read the client's message log through ConnectionTests.Log to check the exact
 * command lines sent.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using MELVALOR.IO;
using Path = System.IO.Path;
using Directory = System.IO.Directory;
using MELVALOR.Net;
using Xunit;

namespace MELVALOR.Tests
{
    /// <summary>
    /// M2 upload, M3 download, M4 list, M5 entry facts, M6 chmod, M7 make directories, M8 delete and rename,
    /// M12 no full path access; each in passive and active mode.
    /// </summary>
    public class FileSystemTests : IClassFixture<FtpServer>
    {
        private readonly FtpServer server;

        public FileSystemTests(FtpServer server) { this.server = server; }

        /// <summary>
        /// Each theory using this data runs twice, once per connection mode.
        /// </summary>
        public static readonly TheoryData<ConnectionModes> Modes = new TheoryData<ConnectionModes> { ConnectionModes.Passive, ConnectionModes.Active };

        /// <summary>
        /// The 5000 test bytes follow i*7 wrapped to a byte: i = 40 gives 280, stored as 24. This
        /// avoids a run of identical values that could hide offset errors.
        /// </summary>
        private static readonly byte[] Bytes = Enumerable.Range(0, 5000).Select(i => (byte)(i * 7)).ToArray();

        /// <summary>
        /// Maps a server-relative name onto the fixture's root folder on disk, so results can be
        /// checked without going through FTP.
        /// </summary>
        private string Local(string name) { return Path.Combine(server.Root, name); }

        private FtpClient Connect(ConnectionModes mode)
        {
            var client = server.Client(mode);
            Assert.True(client.Connect());
            return client;
        }

        /// <summary>
        /// The name is the mode plus six hex characters, for example "Passive3f9a0c". The folder is
        /// created on disk, not through the client.
        /// </summary>
        private string Folder(ConnectionModes mode)
        {
            string name = mode + Guid.NewGuid().ToString("N").Substring(0, 6);
            Directory.CreateDirectory(Local(name));
            return name;
        }

        /// <summary>
        /// Uploads the same bytes four ways: from a stream, from a local path, through OpenWrite
        /// disposed by using, and through OpenWrite closed explicitly and then disposed again. All
        /// four files are compared on disk after the client is closed.
        /// </summary>
        [Theory, MemberData(nameof(Modes))]
        public void UploadStoresTheSameBytes(ConnectionModes mode)
        {
            var client = Connect(mode);
            string dir = Folder(mode);
            try
            {
                new MELVALOR.IO.FileInfo(client, "/" + dir + "/stream.bin").ReadFrom(new MemoryStream(Bytes));
                string source = Path.GetTempFileName();
                File.WriteAllBytes(source, Bytes);
                new MELVALOR.IO.FileInfo(client, "/" + dir + "/path.bin").ReadFrom(source);
                // The temporary source file is removed straight after the path-based upload.
                File.Delete(source);
                using (var stream = new MELVALOR.IO.FileInfo(client, "/" + dir + "/written.bin").OpenWrite())
                    stream.Write(Bytes, 0, Bytes.Length);
                // closed, then disposed by using
                using (var stream = new MELVALOR.IO.FileInfo(client, "/" + dir + "/closed.bin").OpenWrite())
                {
                    stream.Write(Bytes, 0, Bytes.Length);
                    stream.Close();
                }
            }
            finally { client.Close(); }
            Assert.Equal(Bytes, File.ReadAllBytes(Local(dir + "/stream.bin")));
            Assert.Equal(Bytes, File.ReadAllBytes(Local(dir + "/path.bin")));
            Assert.Equal(Bytes, File.ReadAllBytes(Local(dir + "/written.bin")));
            Assert.Equal(Bytes, File.ReadAllBytes(Local(dir + "/closed.bin")));
        }

        /// <summary>
        /// Downloads one server file into memory, over a longer local file, through CopyTo with and
        /// without overwrite, and through a read-only stream from OpenRead.
        /// </summary>
        [Theory, MemberData(nameof(Modes))]
        public void DownloadCopiesTheServerBytes(ConnectionModes mode)
        {
            string dir = Folder(mode);
            File.WriteAllBytes(Local(dir + "/data.bin"), Bytes);
            var client = Connect(mode);
            string target = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            try
            {
                var file = new MELVALOR.IO.FileInfo(client, "/" + dir + "/data.bin");
                var memory = new MemoryStream();
                file.WriteTo(memory);
                Assert.Equal(Bytes, memory.ToArray());

                // over a longer local file
                File.WriteAllBytes(target, new byte[Bytes.Length + 100]);
                file.WriteTo(target);
                // The local file held 5100 zero bytes, so equality with the 5000 source bytes
                // shows WriteTo also cut the file to length.
                Assert.Equal(Bytes, File.ReadAllBytes(target));
                // The target now exists, so CopyTo without overwrite must throw IOException; the
                // overload with true replaces the three-byte "old" file.
                Assert.Throws<IOException>(() => file.CopyTo(target));
                File.WriteAllText(target, "old");
                file.CopyTo(target, true);
                Assert.Equal(Bytes, File.ReadAllBytes(target));

                var read = new MemoryStream();
                using (var stream = file.OpenRead())
                {
                    Assert.False(stream.CanWrite);
                    stream.CopyTo(read);
                }
                Assert.Equal(Bytes, read.ToArray());
            }
            finally { client.Close(); File.Delete(target); }
        }

        /// <summary>
        /// Copying a server file that does not exist must throw and must not leave an empty local
        /// file at the target path.
        /// </summary>
        [Fact]
        public void FailedCopyLeavesNoLocalFile()
        {
            var client = Connect(ConnectionModes.Passive);
            string target = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            try
            {
                Assert.ThrowsAny<Exception>(() => new MELVALOR.IO.FileInfo(client, "/missing.bin").CopyTo(target));
                Assert.False(File.Exists(target));
            }
            finally { client.Close(); }
        }

        [Fact]
        public void TransferTypeAsciiSendsTypeA()
        {
            string dir = Folder(ConnectionModes.Passive);
            var client = Connect(ConnectionModes.Passive);
            try
            {
                // Setting TransferType to ASCII on one FileInfo must make the upload send TYPE A
                // before transferring.
                var file = new MELVALOR.IO.FileInfo(client, "/" + dir + "/text.txt") { TransferType = TransferTypes.ASCII };
                file.ReadFrom(new MemoryStream(Encoding.ASCII.GetBytes("line\r\n")));
            }
            finally { client.Close(); }
            Assert.Contains("TYPE A\r\n", ConnectionTests.Log(client));
        }

        /// <summary>
        /// GetFiles returns only files and GetDirectories only folders. Patterns must match whole
        /// names, so "*.tx" finds nothing while "*.txt" finds a.txt. A folder's FullName ends with
        /// a slash.
        /// </summary>
        [Theory, MemberData(nameof(Modes))]
        public void ListsFilesAndDirectories(ConnectionModes mode)
        {
            string dir = Folder(mode);
            File.WriteAllText(Local(dir + "/a.txt"), "a");
            File.WriteAllText(Local(dir + "/b.log"), "bb");
            Directory.CreateDirectory(Local(dir + "/sub"));
            var client = Connect(mode);
            try
            {
                var info = new MELVALOR.IO.DirectoryInfo(client, "/" + dir);
                Assert.Equal(new[] { "a.txt", "b.log" }, info.GetFiles().Select(f => f.Name).OrderBy(n => n));
                Assert.Equal(new[] { "a.txt" }, info.GetFiles("*.txt").Select(f => f.Name));
                Assert.Empty(info.GetFiles("*.tx"));
                Assert.Equal(new[] { "sub" }, info.GetDirectories().Select(d => d.Name));
                Assert.Empty(info.GetDirectories("x*"));
                Assert.Equal("/" + dir + "/sub/", info.GetDirectories()[0].FullName);

                // the listing is cached until Refresh
                File.WriteAllText(Local(dir + "/c.txt"), "c");
                // c.txt was written on disk after the first listing, so the count stays 2 until
                // Refresh and then becomes 3.
                Assert.Equal(2, info.GetFiles().Length);
                info.Refresh();
                Assert.Equal(3, info.GetFiles().Length);
            }
            finally { client.Close(); }
        }

        /// <summary>
        /// After second shares first's list cache, a folder listed through first is served to
        /// second without a LIST. ListCacheRefresh then forces a new LIST.
        /// </summary>
        [Fact]
        public void ListCacheIsSharedAndRefreshed()
        {
            string dir = Folder(ConnectionModes.Passive);
            File.WriteAllText(Local(dir + "/a.txt"), "a");
            var first = Connect(ConnectionModes.Passive);
            var second = Connect(ConnectionModes.Passive);
            try
            {
                second.ListCacheSharing(first);
                Assert.Single(new MELVALOR.IO.DirectoryInfo(first, "/" + dir).GetFiles());
                // Clearing the log here means the checks below see only what second sends from
                // this point on.
                second.MessageLog.Clear();
                Assert.Single(new MELVALOR.IO.DirectoryInfo(second, "/" + dir).GetFiles());
                Assert.DoesNotContain(ConnectionTests.Log(second), m => m.StartsWith("LIST"));

                second.ListCacheRefresh();
                Assert.Single(new MELVALOR.IO.DirectoryInfo(second, "/" + dir).GetFiles());
                Assert.Contains(ConnectionTests.Log(second), m => m.StartsWith("LIST"));
            }
            finally { first.Close(); second.Close(); }
        }

        /// <summary>
        /// Each row gives the list type, the NLST option, the expected logged command line, and
        /// whether listing the root should succeed. The second row expects R appended to "-al".
        /// </summary>
        [Theory]
        [InlineData(ListType.NLST, "", "NLST \r\n", true)]
        [InlineData(ListType.NLSTExtend, "-al", "NLST -alR\r\n", false)]
        public void NameListUsesNlstWithTheOption(ListType type, string option, string command, bool answered)
        {
            var client = server.Client(ConnectionModes.Passive);
            client.ListType = type;
            client.NLSTCommandOption = option;
            Assert.True(client.Connect());
            try
            {
                // pyftpdlib answers NLST with names only, and takes an option for a path that does not exist
                var root = new MELVALOR.IO.DirectoryInfo(client, "/");
                if (answered) Assert.Empty(root.GetFiles());
                else Assert.ThrowsAny<Exception>(() => root.GetFiles());
            }
            finally { client.Close(); }
            Assert.Contains(command, ConnectionTests.Log(client));
        }

        /// <summary>
        /// Checks name, extension, size, parent names, creation time and permission read from the
        /// server's listing for a file and a folder, and the behaviour of entries that are missing.
        /// </summary>
        [Theory, MemberData(nameof(Modes))]
        public void EntryFactsComeFromTheServer(ConnectionModes mode)
        {
            string dir = Folder(mode);
            File.WriteAllBytes(Local(dir + "/facts.bin"), Bytes);
            Directory.CreateDirectory(Local(dir + "/inner"));
            var client = Connect(mode);
            try
            {
                var file = new MELVALOR.IO.FileInfo(client, "/" + dir + "/facts.bin");
                Assert.True(file.Exists);
                Assert.Equal(Bytes.Length, file.Length);
                Assert.Equal("facts.bin", file.Name);
                Assert.Equal(".bin", file.Extension);
                Assert.Equal("/" + dir + "/", file.DirectoryName);
                Assert.Equal(dir, file.Directory.Name);
                Assert.InRange(file.CreationTime, DateTime.Now.AddDays(-1), DateTime.Now.AddDays(1));
                // Only the owner digit is checked: 6 (read and write) for a file and 7 (with
                // execute) for a folder. The other digits are not checked.
                Assert.Equal("6", file.Permission.PermissionCode.Substring(0, 1));

                var missing = new MELVALOR.IO.FileInfo(client, "/" + dir + "/none.bin");
                Assert.False(missing.Exists);
                // A missing file reports Exists as false, but asking for its Length throws
                // FileNotFoundException.
                Assert.Throws<FileNotFoundException>(() => missing.Length);

                var inner = new MELVALOR.IO.DirectoryInfo(client, "/" + dir + "/inner");
                Assert.True(inner.Exists);
                Assert.Equal("inner", inner.Name);
                Assert.Equal(dir, inner.Parent.Name);
                Assert.Equal("/", inner.Root.FullName);
                // The root's parent is the root itself, so walking upward stops at "/".
                Assert.True(inner.Root.Parent.FullName == "/");
                Assert.InRange(inner.CreationTime, DateTime.Now.AddDays(-1), DateTime.Now.AddDays(1));
                Assert.Equal("7", inner.Permission.PermissionCode.Substring(0, 1));
                Assert.False(new MELVALOR.IO.DirectoryInfo(client, "/" + dir + "/nothere").Exists);
            }
            finally { client.Close(); }
        }

        /// <summary>
        /// The file gets read and write for the owner only: 4+2 gives 6, then 0 and 0, so 600. The
        /// folder gets rwx, r-x and nothing: 7, 5 and 0, so 750. Both are read back through the
        /// client and through stat on disk.
        /// </summary>
        [Theory, MemberData(nameof(Modes))]
        public void PermissionSetterChangesTheMode(ConnectionModes mode)
        {
            string dir = Folder(mode);
            File.WriteAllText(Local(dir + "/mode.txt"), "m");
            Directory.CreateDirectory(Local(dir + "/modedir"));
            var client = Connect(mode);
            try
            {
                var file = new MELVALOR.IO.FileInfo(client, "/" + dir + "/mode.txt");
                file.Permission = new Permission(PermissionFlag.Readable | PermissionFlag.Writable, PermissionFlag.none, PermissionFlag.none);
                Assert.Equal("600", file.Permission.PermissionCode);
                var folder = new MELVALOR.IO.DirectoryInfo(client, "/" + dir + "/modedir");
                folder.Permission = new Permission(PermissionFlag.Readable | PermissionFlag.Writable | PermissionFlag.Executable, PermissionFlag.Readable | PermissionFlag.Executable, PermissionFlag.none);
                Assert.Equal("750", folder.Permission.PermissionCode);
            }
            finally { client.Close(); }
            Assert.Equal("600", Mode(Local(dir + "/mode.txt")));
            Assert.Equal("750", Mode(Local(dir + "/modedir")));
            // CHMOD is sent through SITE with the bare file name, not the full path.
            Assert.Contains("SITE CHMOD 600 mode.txt\r\n", ConnectionTests.Log(client));
        }

        /// <summary>
        /// Runs stat -c %a, which prints the octal permission bits of a path, such as "600", and
        /// returns the trimmed output after the process exits.
        /// </summary>
        private static string Mode(string path)
        {
            var stat = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("stat", "-c %a " + path) { UseShellExecute = false, RedirectStandardOutput = true });
            string text = stat.StandardOutput.ReadToEnd().Trim();
            stat.WaitForExit();
            return text;
        }

        /// <summary>
        /// CreateSubdirectory must create the missing x and x/y on the way to z. It returns a
        /// folder whose FullName ends with a slash, and asking again for an existing x/y throws
        /// IOException.
        /// </summary>
        [Theory, MemberData(nameof(Modes))]
        public void CreateSubdirectoryMakesMissingParents(ConnectionModes mode)
        {
            string dir = Folder(mode);
            var client = Connect(mode);
            try
            {
                var root = new MELVALOR.IO.DirectoryInfo(client, "/" + dir);
                var made = root.CreateSubdirectory("x/y/z");
                Assert.True(made.Exists);
                Assert.Equal("/" + dir + "/x/y/z/", made.FullName);
                Assert.Throws<IOException>(() => root.CreateSubdirectory("x/y"));
            }
            finally { client.Close(); }
            Assert.True(Directory.Exists(Local(dir + "/x/y/z")));
        }

        /// <summary>
        /// Covers file deletion, renaming within a folder, moving into another folder, moving a
        /// file from the root into a subfolder, deleting an empty folder and renaming a folder. It
        /// also checks that deleting a folder that is not empty fails.
        /// </summary>
        [Theory, MemberData(nameof(Modes))]
        public void DeleteAndRenameEntries(ConnectionModes mode)
        {
            string dir = Folder(mode);
            File.WriteAllText(Local(dir + "/old.txt"), "o");
            File.WriteAllText(Local(dir + "/gone.txt"), "g");
            Directory.CreateDirectory(Local(dir + "/emptydir"));
            Directory.CreateDirectory(Local(dir + "/olddir"));
            Directory.CreateDirectory(Local(dir + "/other"));
            var client = Connect(mode);
            try
            {
                var gone = new MELVALOR.IO.FileInfo(client, "/" + dir + "/gone.txt");
                gone.Delete();
                Assert.False(gone.Exists);
                // the error carries the server's own reply
                var error = Assert.ThrowsAny<Exception>(() => gone.Delete());
                // The exception type is not named here: the test reads its public ErrorNumber and
                // Description fields through reflection and expects the server's 550 reply text.
                Assert.Equal(550, error.GetType().GetField("ErrorNumber").GetValue(error));
                Assert.Contains("No such file", (string)error.GetType().GetField("Description").GetValue(error));
                var renamed = new MELVALOR.IO.FileInfo(client, "/" + dir + "/old.txt");
                renamed.MoveTo("/" + dir + "/new.txt");
                // MoveTo updates the same FileInfo, so its Name and Exists now describe new.txt.
                Assert.Equal("new.txt", renamed.Name);
                Assert.True(renamed.Exists);
                renamed.MoveTo("/" + dir + "/other/moved.txt");
                // "/" + dir + ".txt" is a file beside the test folder in the server root, not
                // inside it.
                var top = new MELVALOR.IO.FileInfo(client, "/" + dir + ".txt");
                top.ReadFrom(new MemoryStream(Bytes));
                top.MoveTo("/" + dir + "/other/top.txt");
                new MELVALOR.IO.DirectoryInfo(client, "/" + dir + "/emptydir").Delete();
                var folder = new MELVALOR.IO.DirectoryInfo(client, "/" + dir + "/olddir");
                folder.MoveTo("/" + dir + "/newdir");
                Assert.Equal("newdir", folder.Name);
                // The folder "other" now holds moved.txt and top.txt, so deleting it must fail.
                // Wrapping any exception in the probe lets Assert.Throws check one exact type
                // while accepting whatever the client throws.
                Assert.Throws<FtpErrorExceptionProbe>(() => { try { new MELVALOR.IO.DirectoryInfo(client, "/" + dir + "/other").Delete(); } catch (Exception e) { throw new FtpErrorExceptionProbe(e.Message); } });
            }
            finally { client.Close(); }
            Assert.False(File.Exists(Local(dir + "/gone.txt")));
            Assert.False(File.Exists(Local(dir + "/old.txt")));
            Assert.True(File.Exists(Local(dir + "/other/moved.txt")));
            Assert.True(File.Exists(Local(dir + "/other/top.txt")));
            Assert.False(Directory.Exists(Local(dir + "/emptydir")));
            Assert.True(Directory.Exists(Local(dir + "/newdir")));
            Assert.False(Directory.Exists(Local(dir + "/olddir")));
        }

        /// <summary>
        /// Exists only so that any failure can be turned into one exact type for Assert.Throws.
        /// </summary>
        private class FtpErrorExceptionProbe : Exception { public FtpErrorExceptionProbe(string m) : base(m) { } }

        /// <summary>
        /// With NoFullPathAccess the client must move with single-step CWD and CDUP commands and
        /// send bare file names, as the expected sequence shows.
        /// </summary>
        [Theory, MemberData(nameof(Modes))]
        public void NoFullPathAccessChangesDirectoryStepByStep(ConnectionModes mode)
        {
            string dir = Folder(mode);
            Directory.CreateDirectory(Local(dir + "/a/b"));
            Directory.CreateDirectory(Local(dir + "/c"));
            var client = server.Client(mode);
            client.NoFullPathAccess = true;
            Assert.True(client.Connect());
            try
            {
                new MELVALOR.IO.FileInfo(client, "/" + dir + "/a/b/deep.txt").ReadFrom(new MemoryStream(Bytes));
                Assert.Single(new MELVALOR.IO.DirectoryInfo(client, "/" + dir + "/a/b").GetFiles());
                new MELVALOR.IO.FileInfo(client, "/" + dir + "/c/side.txt").ReadFrom(new MemoryStream(Bytes));
                // Uploading into a folder that does not exist must fail. The upload that follows
                // to a/after.txt must still land in the right place.
                Assert.ThrowsAny<Exception>(() => new MELVALOR.IO.FileInfo(client, "/" + dir + "/none/x.txt").ReadFrom(new MemoryStream(Bytes)));
                new MELVALOR.IO.FileInfo(client, "/" + dir + "/a/after.txt").ReadFrom(new MemoryStream(Bytes));
            }
            finally { client.Close(); }
            var log = ConnectionTests.Log(client);
            // Listing a/b right after storing deep.txt needs no CWD, because the client is already
            // there. Reaching c takes two CDUPs and one CWD. Only the first nine matching lines
            // are compared, so the order after the failed upload is not checked.
            Assert.Equal(new[] { "CWD " + dir + "\r\n", "CWD a\r\n", "CWD b\r\n", "STOR deep.txt\r\n", "LIST\r\n", "CDUP\r\n", "CDUP\r\n", "CWD c\r\n", "STOR side.txt\r\n" },
                log.Where(m => m.StartsWith("CWD") || m.StartsWith("CDUP") || m.StartsWith("STOR") || m.StartsWith("LIST")).Take(9));
            Assert.Equal(Bytes, File.ReadAllBytes(Local(dir + "/c/side.txt")));
            Assert.Equal(Bytes, File.ReadAllBytes(Local(dir + "/a/after.txt")));
        }
    }
}
