/*
 * Sends a server-specific instruction as 'SITE ' followed by the given text and accepts
 * CommandOkay or RequestedActionOkay as success.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// サーバーの固有命令を実行するコマンドを表すクラスです。
    /// </summary>
    internal class SiteCommand : FtpCommand
    {
        /// <summary>
        /// 実行の際に追加して送る文字列を指定します。
        /// </summary>
        private readonly string order;

        /// <summary>
        /// Sendコマンドのインスタンスを初期化します。
        /// </summary>
        /// <param name="order">実行命令を指定します。</param>
        public SiteCommand(string order)
        {
            this.order = order;
        }

        protected override bool ExecuteCore()
        {
            // The order text is sent as given; WriteCommand strips any line breaks in it, so it
            // cannot add a second command line.
            string command = "SITE " + order;

            // コマンドの送信
            SendCommand(command);

            // レスポンスの値
            switch (response.Code)
            {
                case ReplyCode.CommandOkay:
                case ReplyCode.RequestedActionOkay:
                    return true;

                // A timeout gets a fixed message; any other code is passed with the reply to
                // FtpErrorException.
                case ReplyCode.ResponseTimeout:
                    result = new FtpErrorException(response, command, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
                    return false;

                default:
                    result = new FtpErrorException(response, command);
                    return false;
            }
        }
    }
}
