/*
 * Creates a folder with MKD, using just its name when its parent is the session's current
 * directory and the full path otherwise. It then maps the reply to success or to an
 * FtpErrorException with a specific message.
 */
using System;
using MELVALOR.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// フォルダを作成するコマンドを表すクラスです。
    /// </summary>
    internal class MakeDirectory : FtpCommand
    {
        /// <summary>
        /// 作成するディレクトリを表すPathStringクラスのオブジェクトです。
        /// </summary>
        private readonly DirectoryPath directory;

        public MakeDirectory(DirectoryPath path)
        {
            directory = path;
        }

        protected override bool ExecuteCore()
        {
            // The short form depends on session.CurrentPath matching the server's working
            // directory.
            string command;

            // コマンドを作成する
            if (directory.Parent.Equals(session.CurrentPath))
            {
                // カレントディレクトリにディレクトリを作成する場合
                command = "MKD " + directory.Name;
            }
            else
            {
                // カレントディレクトリ以外にディレクトリを作成する場合
                command = "MKD " + directory.Path;
            }

            //　作成コマンドを送信
            SendCommand(command);

            // レスポンスの値
            switch (response.Code)
            {
                case ReplyCode.RequestedActionOkay:
                // Both RequestedActionOkay and PathCreated are accepted as a created folder.
                case ReplyCode.PathCreated:
                    // 作成に成功した場合
                    return true;

                case ReplyCode.FileUnavailable:
                    // 作成に失敗した時（存在しないディレクトリを参照しようとした時）
                    result = new FtpErrorException(response, command, "存在しないディレクトリを参照しようとしました。\r\n"
                                                    + directory.Path);
                    return false;

                // ServiceUnavailable is reported as an existing folder; like the FileUnavailable
                // case, the message names the full path even when only the name was sent.
                case ReplyCode.ServiceUnavailable:
                    // 作成に失敗した時（ファイル/フォルダがすでに存在する場合）
                    result = new FtpErrorException(response, command, "ディレクトリを作成できません。ディレクトリはすでに存在します。\r\n"
                                                    + directory.Path);
                    return false;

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
