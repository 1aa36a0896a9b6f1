/*
 * Downloads one file. It sends RETR with the path relative to the current directory where
 * possible, and TransferData copies the data from the connection that dataCommand prepared into
 * the output stream.
 */
using MELVALOR.PathString;
using System.IO;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// ファイルをダウンロードするコマンドを表すクラスです。
    /// </summary>
    internal class RetrieveCommand : FtpCommand
    {
        /// <summary>
        /// ダウンロードするファイルを表すPathStringクラスのインスタンスです。
        /// </summary>
        private FilePath file;

        /// <summary>
        /// データコネクションを用意したコマンドのインスタンスです。
        /// </summary>
        private DataCommand dataCommand;

        /// <summary>
        /// ダウンロードしたデータを格納するストリームです。
        /// </summary>
        private Stream stream;

        public RetrieveCommand(DataCommand command, FilePath path, Stream output)
        {
            dataCommand = command;
            file = path;
            stream = output;
        }

        protected override bool ExecuteCore()
        {
            // false selects receiving; dataCommand must have run first so its DataConnection is
            // set.
            return TransferData("RETR" + PathArgument(file), dataCommand, stream, false);
        }
    }
}
