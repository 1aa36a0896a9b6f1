/*
 * Uploads the contents of a stream to a server file path through a single TransferData call, using
 * the data connection held by the given DataCommand.
 */
using MELVALOR.IO;
using MELVALOR.PathString;
using System.IO;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// ファイルをアップロードするコマンドを表すクラスです。
    /// </summary>
    internal class StoreCommand : FtpCommand
    {
        /// <summary>
        /// アップロードするファイルを表すPathStringクラスのインスタンスです。
        /// </summary>
        private FilePath file;

        /// <summary>
        /// データコネクションを用意したコマンドのインスタンスです。
        /// </summary>
        private DataCommand dataCommand;

        /// <summary>
        /// アップロードするデータを格納したストリームです。
        /// </summary>
        private Stream stream;

        public StoreCommand(DataCommand command, FilePath path, Stream input)
        {
            dataCommand = command;
            file = path;
            stream = input;
        }

        protected override bool ExecuteCore()
        {
            // The command text is STOR followed directly by whatever PathArgument returns for the
            // file; the stream is handed to TransferData and not read or closed here.
            return TransferData("STOR" + PathArgument(file), dataCommand, stream, true);
        }
    }
}
