/*
 * Exception for a server that did not answer in time, created with either a default message or a
 * custom one.
 */
using System;

namespace MELVALOR.Net {
	/// <summary>
	/// 応答なしが認められた場合の例外
	/// </summary>
	public class ResposeTimeOutException : Exception {
		internal ResposeTimeOutException() : base("サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。") {
		}

		internal ResposeTimeOutException(string Message) : base(Message) {
		}
	}
}
