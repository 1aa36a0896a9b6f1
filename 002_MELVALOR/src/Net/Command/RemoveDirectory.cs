/*
 * Removes a folder with RMD, sending just its name when its parent is the session's current
 * directory and the full path otherwise. It then turns the reply into success or a stored
 * FtpErrorException.
 */
using MELVALOR.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// フォルダを削除するコマンドを表すクラスです。
    /// </summary>
    internal class RemoveDirectory : FtpCommand
    {
        /// <summary>
        /// 削除するディレクトリを表すPathStringクラスのオブジェクトです。
        /// </summary>
        private readonly DirectoryPath directory;

        /// <summary>
        /// The path is kept as given; whether the name or the full path is sent is decided when the
        /// command runs.
        /// </summary>
        public RemoveDirectory(DirectoryPath path)
        {
            directory = path;
        }

        protected override bool ExecuteCore()
        {
            // The short form relies on session.CurrentPath matching the server's working
            // directory.
            string command;

            // コマンドを作成する
            if (directory.Parent.Equals(session.CurrentPath))
            {
                // 目的のフォルダがカレントディレクトリに存在する場合
                command = "RMD " + directory.Name;
            }
            else
            {
                // カレントディレクトリに目的のフォルダが存在しない場合
                command = "RMD " + directory.Path;
            }

            // コマンドを送信してディレクトリを削除する
            SendCommand(command);

            // 受信したレスポンス
            switch (response.Code)
            {
                case ReplyCode.RequestedActionOkay:
                // RequestedActionOkay and PathCreated are both accepted as a removed folder.
                case ReplyCode.PathCreated:
                    // 削除に成功した場合
                    return true;

                // The message names the full path even when only the name was sent, and covers
                // missing and inaccessible folders alike.
                case ReplyCode.FileUnavailable:
                    // 削除に失敗した時
                    {
                        string msg = "ファイル又は、フォルダの削除に失敗しました。\r\n"
                                     + "ファイル又は、フォルダ " + directory.Path + " は存在しないか、アクセスできない状態です。";
                        result = new FtpErrorException(response, command, msg);
                        return false;
                    }

                case ReplyCode.ResponseTimeout:
                    // サーバーからのレスポンスがなかった時
                    result = new FtpErrorException(response, command, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
                    return false;

                default:
                    // それ以外の状態
                    result = new FtpErrorException(response, command);
                    return false;
            }
        }
    }
}
