namespace MELVALOR.Net.Command
{
	/// <summary>
	/// サーバーからの返信コードを表します。
	/// 返信コードが取得できない場合などのために、独自のコードも含みます。
	/// </summary>
	internal enum ReplyCode {
		/// <summary>
		/// データコネクションは既に開いており、転送を開始します。
		/// </summary>
		DataConnectionAlreadyOpen = 125,
		/// <summary>
		/// ファイルステータスは正常。
		/// </summary>
		FileStatusOkay = 150,
		/// <summary>
		/// 正常。
		/// </summary>
		CommandOkay = 200,
		/// <summary>
		/// ファイルステータス。
		/// </summary>
		FileStatus = 213,
		/// <summary>
		/// ヘルプメッセージ。
		/// </summary>
		HelpMessage = 214,
		/// <summary>
		/// システムの種類。
		/// </summary>
		SystemTypeReply = 215,
		/// <summary>
		/// データコネクションを閉じる。
		/// </summary>
		ClosingDataConnection = 226,
		/// <summary>
		/// パッシブモードに入った。
		/// </summary>
		EnteringPassiveMode = 227,
		/// <summary>
		/// 処理完了。
		/// </summary>
		RequestedActionOkay = 250,
		/// <summary>
		/// パスが作成された。
		/// </summary>
		PathCreated = 257,
		/// <summary>
		/// さらなるコマンドを必要とする。
		/// </summary>
		RequestFilePending = 350,
		/// <summary>
		/// 文法誤り。
		/// </summary>
		SyntaxErrorInArguments = 501,
		/// <summary>
		/// サービスが利用できない。
		/// </summary>
		ServiceUnavailable = 521,
		/// <summary>
		/// ファイル、またはディレクトリが見つからない時
		/// </summary>
		FileUnavailable = 550,
		/// <summary>
		/// ファイル名が許可されない時
		/// </summary>
		FileNameNotAllowed  =553,
		/// <summary>
		/// 応答がなかったようです。
		/// </summary>
		ResponseTimeout = 10001,
		/// <summary>
		/// 接続がありません。
		/// </summary>
		NoConnection = 10002,
		/// <summary>
		/// ローカルでの処理に失敗しました。
		/// </summary>
		LocalFailure = 10003,
		/// <summary>
		/// 不明な応答です。
		/// </summary>
		UnknownReply = 10004
	}
}
