/*
 * Exception carrying an FTP reply code, the command that was sent, and the server's text for that
 * code. Two constructors take a full response and look up the line that matches its code; the
 * third takes only a code and leaves Detail and Description empty.
 */
using System;
using MELVALOR.Net.Command;

namespace MELVALOR.Net {
	/// <summary>
	/// FTPサーバーがエラーを応答した場合の例外
	/// </summary>
	internal class FtpErrorException : Exception {
		/// <summary>応答コード</summary>
		internal readonly ReplyCode		 ErrorCode;
		/// <summary>応答コードの数値</summary>
		public readonly int				 ErrorNumber;
		/// <summary>送信したコマンド</summary>
		public readonly string			 Detail;
		/// <summary>ユーザー向けエラー文</summary>
		public readonly string			 Description;


		/// <summary>
		/// 例外を初期化するコンストラクタ
		/// </summary>
		/// <param name="Response">サーバーの応答</param>
		/// <param name="Command">送信したコマンド</param>
		internal FtpErrorException(FtpResponse Response , string Command) : base("予期せぬエラーが発生しました(code = " + Response.Code + ")\r\n" + Command + "\r\n" + Response.GetLine((int)Response.Code)) {
			// Description is the response line for the reply code, which is the same text appended
			// to the default message; ErrorNumber is the code's numeric value.
			ErrorCode		= Response.Code;
			Detail			= Command;
			Description		= Response.GetLine((int)ErrorCode);
			ErrorNumber		= (int)ErrorCode;
		}

		/// <summary>
		/// 例外を初期化するコンストラクタ
		/// </summary>
		/// <param name="Response">サーバーの応答</param>
		/// <param name="Command">送信したコマンド</param>
		/// <param name="Message">開発者向けエラー文</param>
		internal FtpErrorException(FtpResponse Response , string Command , string Message) : base(Message) {
			ErrorCode		= Response.Code;
			Detail			= Command;
			Description		= Response.GetLine((int)ErrorCode);
			ErrorNumber		= (int)ErrorCode;
		}

		/// <summary>
		/// 例外を初期化するコンストラクタ
		/// </summary>
		/// <param name="ReplyCode">応答コード</param>
		/// <param name="Message">開発者向けエラー文</param>
		internal FtpErrorException(ReplyCode ReplyCode , string Message) : base(Message) {
			// Used where no server response exists, so only the code and the developer message are
			// kept.
			this.ErrorCode	= ReplyCode;
			Detail			= String.Empty;
			Description		= String.Empty;
			ErrorNumber		= (int)ErrorCode;
		}
	}
}
