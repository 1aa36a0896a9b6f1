namespace MELVALOR.Net
{
	/// <summary>
	/// FTPサーバーとの間でやり取りされたメッセージの種類を表します。
	/// </summary>
	public enum MessageTypes {
		/// <summary>
		/// FTPサーバーへ送信したメッセージです。
		/// </summary>
		Send,
		/// <summary>
		/// FTPサーバーから受け取ったメッセージです。
		/// </summary>
		Receive
	}
}
