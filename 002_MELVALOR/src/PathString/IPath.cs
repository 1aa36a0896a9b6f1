namespace MELVALOR.PathString
{
    /// <summary>
    /// パスを表すオブジェクトのメンバを提供します。
    /// </summary>
    interface IPath
    {
        /// <summary>
        /// パスの文字列を返します。
        /// </summary>
        string Path { get; }

        /// <summary>
        /// 上位ディレクトリのオブジェクトを取得します。
        /// </summary>
        DirectoryPath Parent { get; }

        /// <summary>
        /// パスが指すファイルまたはディレクトリの名前を返します。
        /// </summary>
        string Name { get; }

        /// <summary>
        /// 指定したパスから、相対パスを取得します。
        /// </summary>
        /// <param name="otherPath">相対パスの文字列</param>
        /// <returns>取得したパスのオブジェクト</returns>
        IPath GetOtherPath(string otherPath);
    }
}
