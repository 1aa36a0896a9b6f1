using System;

namespace MELVALOR.Net
{
	/// <summary>
	/// FTPサーバーへのログオンに関するクラスが実装するメソッドです。
	/// </summary>
	public interface IFtpLogon : ICloneable {
		/// <summary>
		/// 接続時に実行すべきメソッドです。
		/// </summary>
		/// <param name="Receive">FTPサーバーから送られてきたレスポンスメッセージ</param>
		/// <param name="Send">FTPサーバーへ送信するコマンドメッセージ</param>
		/// <param name="LogMessage">ユーザーが取得したいメッセージが格納された戻り値</param>
		/// <returns>接続に成功した場合はTrue、失敗した場合はFalse</returns>
		bool Connection(string Receive, out string Send, out string LogMessage);

		/// <summary>
		/// 切断時に実行すべきメソッドです。
		/// </summary>
		/// <param name="Receive">FTPサーバーから送られてきたレスポンスメッセージ</param>
		/// <param name="Send">FTPサーバーへ送信するコマンドメッセージ</param>
		/// <returns>切断成功時にTrue、失敗した場合にFalse</returns>
		bool Exit(string Receive, out string Send);

		/// <summary>
		/// ログオン前に初期化したい場合に呼ばれるメソッドです。
		/// </summary>
		void Initialize();

		/// <summary>
		/// サーバーからの応答を取得します。
		/// </summary>
		bool Logon {get;}
	}
}
