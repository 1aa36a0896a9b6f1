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
		/// <summary>サーバーからの応答</summary>
		public readonly string			 Detail;
		/// <summary>ユーザー向けエラー文</summary>
		public readonly string			 Description;


		/// <summary>
		/// 例外を初期化するコンストラクタ
		/// </summary>
		/// <param name="Sender">サーバーの応答</param>
		/// <param name="Reponse">サーバーからの応答</param>
		internal FtpErrorException(FtpResponse Sender , string Reponse) : base("予期せぬエラーが発生しました(code = " + Sender.Code + ")\r\n" + Reponse + "\r\n" + Sender.GetLine((int)Sender.Code)) {
			ErrorCode		= Sender.Code;
			Detail			= Reponse;
			Description		= Sender.GetLine((int)ErrorCode);
			ErrorNumber		= (int)ErrorCode;
		}

		/// <summary>
		/// 例外を初期化するコンストラクタ
		/// </summary>
		/// <param name="Sender">サーバーの応答</param>
		/// <param name="Reponse">サーバーからの応答</param>
		/// <param name="Message">開発者向けエラー文</param>
		internal FtpErrorException(FtpResponse Sender , string Reponse , string Message) : base(Message) {
			ErrorCode		= Sender.Code;
			Detail			= Reponse;
			Description		= Sender.GetLine((int)ErrorCode);
			ErrorNumber		= (int)ErrorCode;
		}

		/// <summary>
		/// 例外を初期化するコンストラクタ
		/// </summary>
		/// <param name="ReplyCode">応答コード</param>
		/// <param name="Message">開発者向けエラー文</param>
		internal FtpErrorException(ReplyCode ReplyCode , string Message) : base(Message) {
			this.ErrorCode	= ReplyCode;
			Detail			= String.Empty;
			Description		= String.Empty;
			ErrorNumber		= (int)ErrorCode;
		}
	}
}
