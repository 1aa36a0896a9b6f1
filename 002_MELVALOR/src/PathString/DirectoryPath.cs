/*
 * Holds a normalized directory path in which the separator starts and ends the string and never
 * appears twice in a row, so the root is the separator alone. Parent, Name and GetOtherPath derive
 * their results by cutting that string at separator positions, and GetRelativePath climbs through
 * Parent until the other path has the current one as a prefix. Equality and hashing use the
 * normalized string, so inputs that normalize alike compare equal.
 */
using System;

namespace MELVALOR.PathString
{
    /// <summary>
    /// ディレクトリのパスなどを扱うためのクラスです。
    /// </summary>
    class DirectoryPath : IPath
    {
        #region メンバ変数
        /// <summary>
        /// パス文字列。
        /// </summary>
        private readonly string PathName;

        /// <summary>
        /// ルートパスであるかどうか。
        /// </summary>
        private bool PathIsRoot;

        /// <summary>
        /// パス文字列を返します。
        /// </summary>
        public string Path { get { return PathName; } }

        /// <summary>
        /// 最後の\を除いたパス文字列を返します。
        /// </summary>
        private string TrimmedPath
        {
            get
            {
                if (PathIsRoot)
                {
                    return PathName;
                }
                // Drops the trailing separator so the last directory name can be found; with \ as
                // the separator, \a\b\ becomes \a\b.
                return PathName.Substring(0, PathName.Length - 1);
            }
        }

        /// <summary>
        /// ルートパスであるかどうかを返します。
        /// </summary>
        public bool IsRoot { get { return PathIsRoot; } }

        /// <summary>
        /// このオブジェクトが参照するパスの、上位るディレクトリを指すオブジェクトを返します。
        /// </summary>
        public DirectoryPath Parent
        {
            get
            {
                if (PathIsRoot)
                {
                    // The root has no parent, so reading Parent on it throws.
                    throw new Exception();
                }
                //一番下の文字が\なのでそれを省いて検索
                string path = TrimmedPath;
                // Cutting at the last separator gives the parent, which the constructor normalizes
                // again: \a\b\ becomes \a\, and \a\ cuts to an empty string that the constructor
                // turns into the root.
                path = path.Substring(0, path.LastIndexOf(IO.Path.DirectorySeparatorChar));
                return new DirectoryPath(path);
            }
        }

        /// <summary>
        /// このオブジェクトが参照するパスの、ディレクトリ名を返します。
        /// </summary>
        public string Name
        {
            get
            {
                if (PathIsRoot)
                {
                    return PathName;
                }
                else
                {
                    // For \a\b\ the trailing separator is removed and the part after the last
                    // remaining separator, b, is returned.
                    string name = PathName.Substring(0, PathName.Length - 1);
                    name = name.Substring(name.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1);
                    return name;
                }
            }
        }
        #endregion

        #region コンストラクタ
        /// <summary>
        /// ルートパスを表す、新しいインスタンス。
        /// </summary>
        public DirectoryPath()
        {
            PathName = IO.Path.DirectorySeparatorChar + "";
            PathIsRoot = true;
        }

        /// <summary>
        /// パスを表す、新しいオブジェクトを初期化します。
        /// パスの最後に\がついていない場合は、最後に\がつけられます。
        /// このオブジェクトで参照するパスのファイル名には、
        /// ディレクトリ名以外のものが使われてはいけません。
        /// </summary>
        /// <param name="pathString">パス文字列</param>
        public DirectoryPath(string pathString)
        {
            string buffer = pathString;
            string slash = IO.Path.DirectorySeparatorChar + "";
            string doubleSlash = slash + slash;
            // 同じスラッシュが二つ連続しているとGetFilesでArgumentExceptionになる。
            while (buffer.IndexOf(doubleSlash) != -1)
            {
                // Replacing repeatedly collapses any run of separators, so a\\\b ends up as a\b.
                buffer = buffer.Replace(doubleSlash, slash);
            }
            // ルートパスであるか。
            if (buffer.Equals(IO.Path.DirectorySeparatorChar.ToString()))
            {
                PathIsRoot = true;
                PathName = buffer;
                return;
            }
            // 最後にスラッシュが足りない場合に付け加える。
            if (!buffer.EndsWith(IO.Path.DirectorySeparatorChar.ToString()))
            {
                // An input with neither end separated, such as a\b, becomes \a\b\ after this step
                // and the next.
                buffer += IO.Path.DirectorySeparatorChar;
            }
            // パスの始まりに必要な文字が足りない場合に追加する。
            if (!buffer.StartsWith(IO.Path.DirectorySeparatorChar.ToString()))
            {
                buffer = IO.Path.DirectorySeparatorChar + buffer;
            }
            PathName = buffer;
            // An empty input reaches here as the separator alone, so this recheck marks it as the
            // root.
            PathIsRoot = PathName.Equals(IO.Path.DirectorySeparatorChar.ToString());
        }

        /// <summary>
        /// 指定したディレクトリパスからの相対パスを、新しいオブジェクトとして返します。
        /// </summary>
        /// <param name="directory">相対パスの元になるディレクトリのパスのオブジェクト</param>
        /// <param name="otherPath">相対パスのパスの文字列</param>
        public DirectoryPath(DirectoryPath directory, string otherPath)
            : this(directory.Path + otherPath)
        {

        }
        #endregion

        /// <summary>
        /// 上位ディレクトリから見た、指定したパスのオブジェクトを取得します。
        /// ルートパスの場合は自身を返します。
        /// </summary>
        /// <param name="otherPath">取得するディレクトリのパス</param>
        /// <returns>取得したパスのオブジェクト</returns>
        public IPath GetOtherPath(string otherPath)
        {
            // The root has no parent to resolve against, so the root itself is returned and
            // otherPath is ignored.
            if (PathIsRoot)
            {
                return this;
            }
            else
            {
                // Otherwise otherPath names a sibling: for \a\b\ and c the result is \a\c\.
                return new DirectoryPath(Parent, otherPath);
            }
        }

        /// <summary>
        /// 現在自身が参照しているパスから見た、指定のパスの、相対パスを取得します。
        /// </summary>
        /// <param name="otherPath">取得したいパス</param>
        /// <returns>
        /// []内に適切な文字列を入れてください。
        /// f:テスト用のファイル、d1:一つ目のテスト用のディレクトリ、d2:二つ目のテスト用のディレクトリ
        /// 自身、OtherPathの順
        /// f, ".."			[..]+f
        /// f, d1		d1 + [..]+f
        /// d1, d2		d1 + [..]+d2 + [..]
        /// d1, d1/f	d1 + f
        /// d2, d1/f	d2 + [..]+d1/f
        /// </returns>
        public string[] GetRelativePath(DirectoryPath otherPath)
        {
            System.Collections.ArrayList parents = new System.Collections.ArrayList();
            DirectoryPath tmpPath = this;
            // Every normalized path starts with the root, so the climb stops at the root at the
            // latest. For this \a\b\ and other \a\c\d\, one .. is added before \a\ matches, and
            // the remainder c\d\ then adds c and d, giving .., c, d.
            while (!otherPath.Path.StartsWith(tmpPath.Path))
            {
                parents.Add("..");
                tmpPath = tmpPath.Parent;
            }
            string children = otherPath.Path.Substring(tmpPath.Path.Length);
            // Splitting leaves empty pieces around separators, which are dropped; when the other
            // path is this path or below it, no .. appears.
            foreach (string slush in children.Split(IO.Path.DirectorySeparatorChar))
            {
                if (slush.Length != 0)
                {
                    parents.Add(slush);
                }
            }
            return (string[])parents.ToArray(typeof(string));
        }
        #region Objectの基底クラスの継承元
        public override bool Equals(object obj)
        {
            // The normalized strings are compared exactly, so the comparison is case-sensitive.
            return obj is DirectoryPath && this.PathName.Equals(((DirectoryPath)obj).PathName);
        }

        public override int GetHashCode()
        {
            // Hashing the same string keeps Equals and GetHashCode consistent when paths are used
            // as keys.
            return this.PathName.GetHashCode();
        }
        #endregion
    }
}
