/*
 * Waits for a server reply by calling SendCommand with null instead of a command text, and keeps
 * the reply text as Message.
 */
namespace MELVALOR.Net.Command
{
	/// <summary>
	/// サーバーからのレスポンスのみを受け取ります。
	/// </summary>
	internal class ResponseCommand : FtpCommand
	{
		/// <summary>
		/// 受け取ったメッセージを返します。
		/// </summary>
		public string Message { get { return m_message; } }
		private string m_message;

		public ResponseCommand() {
		}

		/// <summary>
		/// サーバーからのレスポンスを受け取ります。
		/// </summary>
		/// <returns>メッセージを取得できた場合はTrue。</returns>
		protected override bool ExecuteCore() {
			// A reply with null text fails without setting result; only a false from SendCommand
			// produces the timeout error below.
			if (base.SendCommand(null)) {
				m_message = response.Text;
				return m_message != null;
			}
			result = new FtpErrorException(response, string.Empty, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
			return false;
		}
	}
}
