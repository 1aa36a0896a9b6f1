/*
 * Asks the server for its working directory with PWD and, on a PathCreated reply, stores the
 * quoted path as session.CurrentPath.
 */
using System;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// PWD実行のコマンドを表すクラスです。
    /// </summary>
    internal class PrintWorkingDirectory : FtpCommand
    {
        public PrintWorkingDirectory() { }

        protected override bool ExecuteCore()
        {
            // The reply's whole Text is parsed, so for a multi-line reply the first pair of quotes
            // in any line is used.
            string command = "PWD";

            // コマンドを送信
            SendCommand(command);

            // レスポンスの値
            switch (response.Code)
            {
                // PathCreated is the only code treated as success here.
                case ReplyCode.PathCreated:
                    {
                        // カレントディレクトリを表すフォルダパスを、"で囲まれた部分から作成します
                        string[] parts = response.Text.Split('"');

                        // Splitting on '"' puts the first quoted text at index 1: for '257 "/pub"
                        // is current' it is /pub.
                        if (2 <= parts.Length)
                        {
                            string s = parts[1];
                            if (s.StartsWith("\""))
                            {
                                // "が最初にあったら削除する
                                s = s.Substring(1);
                            }
                            if (s.EndsWith("\""))
                            {
                                // "が最後にあったら削除する
                                s = s.Substring(0, s.Length - 1);
                            }

                            // カレントパスを設定する
                            session.CurrentPath = new PathString.DirectoryPath(s);
                        }
                    }
                    // Success is reported even when the reply has no quotes, in which case
                    // CurrentPath is left as it was.
                    return true;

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
