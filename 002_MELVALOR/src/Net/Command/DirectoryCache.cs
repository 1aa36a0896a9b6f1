/*
 * Keeps directory listings in memory for a limited time, keyed by normalised directory path. Load
 * splits a received listing into blocks separated by empty lines, turns each block into a
 * CacheEntry whose first line gives its key, and replaces any entry with the same key. GetContent
 * returns a stored block while it is younger than Lifetime seconds, and Remove and Clear drop
 * entries. A ReaderWriterLock lets lookups run in parallel while updates are exclusive.
 */
using System;
using System.Collections;
using System.IO;
using MELVALOR.PathString;
using System.Threading;
using Path = MELVALOR.IO.Path;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// フォルダ情報のキャッシュとして機能するクラスです。
    /// </summary>
    internal class DirectoryCache
    {
        /// <summary>
        /// フォルダバッファを格納するリストです。
        /// </summary>
        private readonly ArrayList entries;

        /// <summary>
        /// フォルダバッファを保持しておく秒数を取得又は設定します。
        /// </summary>
        public int Lifetime {
            // Read on every GetContent, so a change applies at once to entries already stored;
            // zero or a negative value makes every entry stale.
            get { return lifetime; }
            set { lifetime = value; }
        }

        /// <summary>
        /// フォルダバッファを保持しておく秒数の値です。
        /// </summary>
        private int lifetime;

        /// <summary>
        /// リーダー・ライターロックオブジェクトです。
        /// </summary>
        private ReaderWriterLock cacheLock;

        /// <summary>
        /// <see cref="DirectoryCache"/>の新しいインスタンスを初期化します。
        /// </summary>
        public DirectoryCache()
        {
            entries = new ArrayList();
            lifetime = 10; // 初期値は10秒
            cacheLock = new ReaderWriterLock();
        }

        /// <summary>
        /// すべてのバッファを削除します。
        /// </summary>
        public void Clear()
        {
            try
            {
                // A timeout of -1 waits without limit for the writer lock.
                cacheLock.AcquireWriterLock(-1);
                entries.Clear();
            }
            finally
            {
                cacheLock.ReleaseWriterLock();
            }
        }

        /// <summary>
        /// 指定したフォルダのフォルダバッファを削除します。
        /// </summary>
        /// <param name="path">フォルダパスを指定します。</param>
        public void Remove(IPath path)
        {
            try
            {
                cacheLock.AcquireWriterLock(-1);

                // パスが格納されているバッファを探し
                foreach (CacheEntry s in entries)
                {
                    // Only the first matching entry is removed; returning straight after Remove
                    // means the enumeration is not continued over the changed list.
                    if (s.Matches(path))
                    {
                        // 格納されているバッファをArrayListから削除
                        entries.Remove(s);
                        return;
                    }
                }
            }
            finally
            {
                cacheLock.ReleaseWriterLock();
            }
        }

        /// <summary>
        /// 指定したフォルダのフォルダバッファを取得します。
        /// </summary>
        /// <param name="path">フォルダパスを指定します。</param>
        /// <returns>指定したフォルダのフォルダバッファを返します。</returns>
        public string GetContent(IPath path)
        {
            try
            {
                cacheLock.AcquireReaderLock(-1);

                // パスが格納されているバッファを探し
                foreach (CacheEntry s in entries)
                {
                    // The first entry whose key matches decides the result; a stale entry yields
                    // null just like a missing one and stays in the list until Load or Remove
                    // replaces it.
                    if (s.Matches(path))
                    {
                        // バッファの保持時間内かを判定する
                        if (s.IsFresh(lifetime))
                        {
                            // 保持時間内の時は格納された内容を返す
                            return s.Content;
                        }
                        else
                        {
                            // 有効期限が過ぎている時はnullを返す
                            return null;
                        }
                    }
                }
                return null;
            }
            finally
            {
                cacheLock.ReleaseReaderLock();
            }
        }

        /// <summary>
        /// 指定したフォルダのフォルダバッファの内容を更新します。
        /// </summary>
        /// <param name="data">格納するデータの本体を指定します。</param>
        /// <param name="path">フォルダパスを指定します。</param>
        public void Load(string data, IPath path)
        {
            // The path line goes in front of the data so the first block gets a header line, and a
            // line break is appended; a block is stored only when an empty line follows it.
            string text = path.Path + "\r\n" + data + "\r\n";
            StringReader sr = new StringReader(text);

            string block = string.Empty;
            // With path.Path '/pub/' and data 'a.txt\r\n\r\nsub:\r\nb.txt\r\n', the lines are
            // '/pub/', 'a.txt', '', 'sub:', 'b.txt', '', giving two entries: header '/pub/' with
            // a.txt, and header 'sub:' with b.txt.
            while (sr.Peek() != -1)
            {
                string s = sr.ReadLine();

                // 空行が続いた場合は、格納するデータがないので読み飛ばす
                if (s.Length == 0 && block.Length == 0) { continue; }

                // An empty line closes the current block; for a FilePath, its parent folder is
                // passed on, so relative headers are always resolved against a directory.
                if (s.Length == 0)
                {
                    // バッファに格納する値を作成する
                    CacheEntry entry = new CacheEntry(block, (path is DirectoryPath)?(DirectoryPath)path:path.Parent);
                    try
                    {
                        // The writer lock is taken separately for each block, so readers may see
                        // some blocks of a listing before the rest are stored.
                        cacheLock.AcquireWriterLock(-1);

                        // 古いバッファが存在するかを探し
                        foreach (CacheEntry old in entries)
                        {
                            // 古いバッファが存在したらその値を削除する
                            if (old.Key.Equals(entry.Key))
                            {
                                // Keys are compared after normalisation, so a reload of the same
                                // folder replaces its old entry rather than adding a second one.
                                entries.Remove(old);
                                break;
                            }
                        }

                        // バッファに値を追加する
                        entries.Add(entry);
                    }
                    finally
                    {
                        cacheLock.ReleaseWriterLock();
                    }

                    block = string.Empty;
                }
                else
                {
                    block += s + "\r\n";
                }

            }
            sr.Close();
        }

        /// <summary>
        /// フォルダバッファを格納するクラスです。
        /// </summary>
        private class CacheEntry
        {
            /// <summary>
            /// Normalised directory path taken from the block's first line; Matches compares paths
            /// against it as a plain string.
            /// </summary>
            public readonly string Key;
            /// <summary>
            /// The lines of the block after its header line.
            /// </summary>
            public readonly string Content;
            /// <summary>
            /// Set when the entry is built; IsFresh measures age from it.
            /// </summary>
            private DateTime created;

            public CacheEntry(string data, DirectoryPath directory)
            {
                // 取得したデータ本体を行単位に分割するクラス
                StringReader sr = new StringReader(data);

                // 情報採取元のフォルダパスを取得する
                Key = sr.ReadLine();
                
                // フォルダの区切り記号の表記を統一する
                Key = Key.Replace('\\', Path.DirectorySeparatorChar);

                // 末尾の:を削除する
                if (Key.EndsWith(":"))
                {
                    // A header such as 'sub:' loses its trailing colon before the separator is
                    // added.
                    Key = Key.Substring(0, Key.Length - 1);
                }

                // 末尾がパスの区切り記号でない場合はパスの区切り記号を付ける
                if (Key.EndsWith(Path.DirectorySeparatorChar.ToString()) == false)
                {
                    Key += Path.DirectorySeparatorChar;
                }

                // 目的のパスがルートから始まっていない場合は指定されたフォルダのパスを前に足す
                if (Key.StartsWith(Path.DirectorySeparatorChar.ToString()) == false)
                {
                    // With the separator '/' and directory.Path '/pub/', the header 'sub:' becomes
                    // 'sub/' and then '/pub/sub/'.
                    Key = directory.Path + Key;
                }

                // 不必要なカレント参照記号があったら削除して文字列を綺麗にする
                Key = Key.Replace("./", string.Empty);

                // 重複している区切り記号を削除
                {
                    // Replace works on non-overlapping pairs, so one pass turns three separators
                    // into two; the loop repeats until the length stops changing, leaving single
                    // separators.
                    int length = -1;
                    string separator = new string(Path.DirectorySeparatorChar, 1);
                    string doubleSeparator = new string(Path.DirectorySeparatorChar, 2);
                    while (length != Key.Length)
                    {
                        length = Key.Length;
                        Key = Key.Replace(doubleSeparator, separator);
                    }
                }

                // 情報本体を読み込む
                Content = sr.ReadToEnd();

                // StringReaderクラスを開放する
                sr.Close();

                created = DateTime.Now;
            }

            /// <summary>
            /// バッファが作成されてから指定秒数以内かを判定します。
            /// </summary>
            /// <param name="seconds">有効期間の秒数を指定します。</param>
            /// <returns>指定秒数以内だったらTrueを返します。</returns>
            public bool IsFresh(int seconds)
            {
                // Strictly less than: with 10 seconds, an entry is fresh for under 10 seconds
                // after creation and stale from then on.
                return DateTime.Now < created.AddSeconds(seconds);
            }

            /// <summary>
            /// 指定したパスがこのフォルダバッファの持ち主か判定します。
            /// </summary>
            /// <param name="path">フォルダバッファの持ち主かを判定するフォルダパスを指定します。</param>
            /// <returns>目的の持ち主だったらtrueを返します。</returns>
            public bool Matches(IPath path)
            {
                // A DirectoryPath must equal the key exactly, while a FilePath gets a separator
                // appended first; any other IPath never matches.
                if (path is DirectoryPath)
                {
                    return Key.Equals(path.Path);  // 指定したフォルダパスと格納されたパスが一致している場合はtrue返します。
                }
                else if (path is FilePath)
                {
                    return Key.Equals(path.Path + Path.DirectorySeparatorChar); // 指定したフォルダパスと格納されたパスが一致している場合はtrue返します。
                }
                return false;
            }
        }
    }
}
