/*
 * Logs out by sending the commands that logon.Exit supplies, feeding each reply's text into the
 * next call, until Exit reports that nothing more is to be sent.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// サーバーからのログアウトを行うコマンドを扱うクラスです。
    /// </summary>
    internal class ExitCommand : FtpCommand
    {
        private IFtpLogon logon;

        /// <summary>
        /// Quitコマンドかどうかを取得します。
        /// </summary>
        public override bool ClosesConnection {
            // True tells callers that running this command ends the control connection.
            get { return true; }
        }

        /// <summary>
        /// Quitコマンドのインスタンスを初期化します。
        /// </summary>
        /// <param name="logon">ログアウト時に送信するコマンドを決めるオブジェクトを指定します。</param>
        public ExitCommand(IFtpLogon logon)
        {
            this.logon = logon;
        }

        protected override bool ExecuteCore()
        {
            // 最初に接続したサーバへ切断する為に、nullを代入する
            string topHostName = null;

            // 下位サーバから上位サーバへ切断していく、接続をキャンセルされたり、上位サーバーへと接続できなくなるまで繰り返す。
            string command;
            bool continues;
            // The first Exit call gets null; each later call gets the text of the last reply.
            do
            {
                // ログアウトに使うコマンドを取得する
                continues = logon.Exit(topHostName, out command);

                // サーバのログアウトを行う
                if (SendCommand(command))
                {
                    // 上位サーバーのログアウトに成功
                    topHostName = response.Text;
                }
                else
                {
                    // サーバへの切断に失敗したらエラーとして処理を抜ける
                    result = new FtpErrorException(response, string.Empty, "サーバーからのレスポンスがありませんでした。\r\n"
                                                    + "通信はタイムアウトしました。");
                    // A false SendCommand means no reply arrived in time or the socket closed, so
                    // the loop stops with a stored timeout error.
                    return false;
                }

                // 上位サーバのログアウトを行わない
                if (topHostName == null) { return false; }
            }
            while (continues);
            return true;
        }
    }
}
