/*
 * Sends NOOP and succeeds only on CommandOkay, serving as a simple probe that the control
 * connection still answers.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// NOOP実行のコマンドを表すクラスです。
    /// </summary>
    internal class NoOpCommand : FtpCommand
    {
        public NoOpCommand() { }

        protected override bool ExecuteCore()
        {
            string command = "NOOP";

            //　コマンドを送信
            SendCommand(command);
            // A ResponseTimeout here means SendCommand got no reply within Timeout seconds of
            // silence, or the socket closed.
            switch (response.Code)
            {
                case ReplyCode.CommandOkay:
                    // 成功した場合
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
