/*
 * Holds a normalized file path that starts with the separator, has no doubled separators and,
 * unlike a directory path, must not end with one. Parent and Name split the string at its last
 * separator, and GetOtherPath builds a path to another file in the same directory through the
 * DirectoryPath-based constructor. Whether the file exists is never checked.
 */
using System;

namespace MELVALOR.PathString
{
    /// <summary>
    /// ファイルを指すパスを表します。
    /// ファイルが存在するかどうかは、このクラスにとって重要な問題ではありません。
    /// </summary>
    class FilePath : IPath
    {
        #region メンバ変数
        /// <summary>
        /// パス文字列。
        /// </summary>
        private readonly string PathName;

        /// <summary>
        /// パス文字列を返します。
        /// </summary>
        public string Path { get { return PathName; } }

        /// <summary>
        /// このオブジェクトが参照するパスの、上位るディレクトリを指すオブジェクトを返します。
        /// </summary>
        public DirectoryPath Parent
        {
            get
            {
                string path = PathName;
                // For \dir\f.txt the cut gives \dir, which DirectoryPath turns into \dir\; a
                // top-level file such as \f.txt cuts to an empty string and yields the root.
                path = path.Substring(0, path.LastIndexOf(IO.Path.DirectorySeparatorChar));
                return new DirectoryPath(path);
            }
        }

        /// <summary>
        /// このオブジェクトが参照するパスのファイル名を返します。
        /// </summary>
        public string Name
        {
            get
            {
                // Everything after the last separator is the name, so \dir\f.txt gives f.txt and
                // the separator-only path gives an empty string.
                string name = PathName.Substring(PathName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1);
                return name;
            }
        }
        #endregion

        #region コンストラクタ
        /// <summary>
        /// 絶対パスで、ファイルを指すパスを表すオブジェクトを生成します。
        /// </summary>
        /// <param name="pathString">絶対パスのファイルパス文字列</param>
        public FilePath(string pathString)
        {
            string buffer = pathString;
            string slash = IO.Path.DirectorySeparatorChar + "";
            string doubleSlash = slash + slash;

            // 同じスラッシュが二つ連続しているとGetFilesでArgumentExceptionになる。
            while (buffer.IndexOf(doubleSlash) != -1)
            {
                // Collapsing comes first so that the checks below see at most one separator in a
                // row.
                buffer = buffer.Replace(doubleSlash, slash);
            }
            // スラッシュのみのパスの場合。
            if (buffer.Equals(IO.Path.DirectorySeparatorChar.ToString()))
            {
                // The separator alone is kept as is, returning before the trailing-separator check
                // would reject it.
                PathName = buffer;
                return;
            }
            // 最後がスラッシュの場合、ファイルではなくディレクトリのパスの為、除外。
            if (buffer.EndsWith(IO.Path.DirectorySeparatorChar.ToString()))
            {
                // A trailing separator marks a directory path, so such input is rejected with
                // ArgumentException instead of being trimmed.
                throw new ArgumentException("ファイルのパスではありません", "pathString");
            }

            // パスの始まりに必要な文字が足りない場合に追加する。
            if (!buffer.StartsWith(IO.Path.DirectorySeparatorChar.ToString()))
            {
                // An input such as dir\f.txt becomes \dir\f.txt.
                buffer = IO.Path.DirectorySeparatorChar + buffer;
            }

            PathName = buffer;
        }

        /// <summary>
        /// 相対パスで、ファイルを指すパスを表すオブジェクトを生成します。
        /// </summary>
        /// <param name="directory">相対パスの元になるディレクトリへのオブジェクト</param>
        /// <param name="otherPath">相対パスのファイルパス文字列</param>
        public FilePath(DirectoryPath directory, string otherPath)
            : this(directory.Path + otherPath)
        {

        }
        #endregion

        /// <summary>
        /// 指定したパスから、相対パスを取得します。
        /// </summary>
        /// <param name="otherPath">相対パスのファイルパス文字列</param>
        /// <returns>上位ディレクトリから見た相対パスのオブジェクト</returns>
        public IPath GetOtherPath(string otherPath)
        {
            // The new path sits in the same directory: for \dir\f.txt and g.txt the result is
            // \dir\g.txt.
            return new FilePath(Parent, otherPath);
        }
        #region Objectの基底クラスの継承元
        public override bool Equals(object obj)
        {
            // A FilePath never equals a DirectoryPath, even with the same string, because the type
            // is checked first.
            return obj is FilePath && this.PathName.Equals(((FilePath)obj).PathName);
        }

        public override int GetHashCode()
        {
            return this.PathName.GetHashCode();
        }
        #endregion
    }
}
