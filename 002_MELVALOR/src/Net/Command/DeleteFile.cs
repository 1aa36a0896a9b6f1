/*
 * Deletes one file on the server with DELE, sending just the file name when it lies in the
 * session's current directory and the full path otherwise. It then maps the reply to success or a
 * stored FtpErrorException.
 */
using System;
using MELVALOR.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// ファイルを削除するコマンドを表すクラスです。
    /// </summary>
    internal class DeleteFile : FtpCommand
    {
        /// <summary>
        /// 削除するファイルを表すPathStringクラスのオブジェクトです。
        /// </summary>
        private readonly FilePath file;

        public DeleteFile(FilePath path)
        {
            file = path;
        }

        protected override bool ExecuteCore()
        {
            // The short form relies on session.CurrentPath matching the server's working
            // directory, which ChangeDirectory keeps in step.
            string command;

            // コマンドを作成する
            if (file.Parent.Equals(session.CurrentPath))
            {
                // 目的のパスが現在のカレントディレクトリの下の場合は相対パスで削除する
                command = "DELE " + file.Name;
            }
            else
            {
                // 目的のパスが現在のカレントディレクトリの下にない場合は絶対パスで削除する
                command = "DELE " + file.Path;
            }

            // コマンドを送信してファイルを削除する
            SendCommand(command);

            // レスポンスの値
            switch (response.Code)
            {
                // Either ClosingDataConnection or RequestedActionOkay counts as a successful
                // deletion.
                case ReplyCode.ClosingDataConnection:
                case ReplyCode.RequestedActionOkay:
                    // 削除に成功した場合
                    return true;

                // The message names the full path even when only the short name was sent.
                case ReplyCode.FileUnavailable:
                    // 削除に失敗した時
                    {
                        string msg = "ファイル又は、フォルダの削除に失敗しました。\r\n"
                                     + "ファイル又は、フォルダ " + file.Path + " は存在しないか、アクセスできない状態です。";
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
