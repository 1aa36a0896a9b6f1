/*
 * Thrown by ControlConnection.Open when the socket connect or the server greeting fails.
 */
using System;

namespace MELVALOR.Net {
	/// <summary>
	/// サーバーへの接続に失敗した場合の例外
	/// </summary>
	public class ServerConnectException : Exception {
		internal ServerConnectException() : base("サーバーへの接続に失敗しました") {
		}
	}
}
