/*
 * Exception raised when a local port for an active-mode data connection cannot be prepared.
 */
using System;

namespace MELVALOR.Net {
	/// <summary>
	/// ポートの開設に失敗した場合の例外
	/// </summary>
	public class ActivePortOpenException : Exception {
		internal ActivePortOpenException() : base(" Active接続用のポート準備に失敗しました") {
		}
	}
}
