/*
 * Event data for one control message: its text, its type, and the local time at which the object
 * was created.
 */
using System;

namespace MELVALOR.Net {
	/// <summary>
	/// ログ処理引数を与えるクラス
	/// </summary>
	public class MessageArgs : EventArgs {

		//メッセージ文字列
		public readonly string Message;

		//メッセージの種類
		public readonly MessageTypes Type;

		//メッセージの発生日時
		public readonly DateTime Date;

		public MessageArgs(string Message , MessageTypes Type) {
			this.Message	= Message;
			this.Type		= Type;
			this.Date		= DateTime.Now;
		}
	}
}
