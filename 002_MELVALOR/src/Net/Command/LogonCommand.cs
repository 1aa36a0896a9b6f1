/*
 * Logs on by exchanging commands chosen by logon.Connection. The site string goes into the first
 * call and each reply's text into the next; when Connection returns false, the outcome is
 * logon.Logon.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// サーバーへのログオンを表すコマンドを扱うクラスです。
    /// </summary>
    internal class LogonCommand : FtpCommand
    {
        /// <summary>
        /// 接続先の情報を表す文字列を格納します。
        /// </summary>
        private readonly string siteString;

        /// <summary>
        /// ログオン時の認証を行うオブジェクトです。
        /// </summary>
        private readonly IFtpLogon logon;

        /// <summary>
        /// Connectコマンドのインスタンスを初期化します。
        /// </summary>
        /// <param name="logon">ログオン時のパスワード認証を行うオブジェクトを指定します。</param>
        /// <param name="site">接続先の情報を表す文字列を指定します。</param>
        public LogonCommand(IFtpLogon logon, string site)
        {
            this.logon = logon;
            siteString = site;
        }

        protected override bool ExecuteCore()
        {
            //サイト情報文字列
            string reply = siteString;

            while (reply != null)
            {
                string command, displayText;
                // displayText is what the sent-message event and Messages record, which can differ
                // from the command actually sent.
                if (logon.Connection(reply, out command, out displayText))
                {
                    // 接続コマンドの時、格納できるメッセージは1つの為、同じものが残らないように空にする
                    response.Reset();

                    // 接続コマンドの実行
                    if (SendCommand(command, displayText))
                    {
                        // 受信したレスポンスを次の接続処理に渡す
                        reply = response.Text;
                    }
                    else
                    {
                        // サーバへの接続に失敗したらエラーとして処理を抜ける
                        result = new FtpErrorException(response, string.Empty, "サーバーからのレスポンスがありませんでした。\r\n"
                                                        + "通信はタイムアウトしました。");
                        return false;
                    }
                }
                else
                {
                    // 接続処理が終わったらログオンの結果を返す
                    if (logon.Logon == false) { return false; }
                    // Reaching this line means logon.Logon was true; when it is false the method
                    // returns false without setting result.
                    return true;
                }
            }
            // Reached only when the site string is null; after a successful send, reply holds
            // response.Text.
            return false;
        }
    }
}
