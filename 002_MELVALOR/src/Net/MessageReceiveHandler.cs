namespace MELVALOR.Net
{
	/// <summary>
	/// FTPクライアントにサーバーからのメッセージが送信されてきたときに
	/// 呼ばれるイベントハンドラです。
	/// </summary>
	/// <param name="sender">イベントを発生させたオブジェクトです。</param>
	/// <param name="e">イベントデータです。</param>
	public delegate void MessageReceiveHandler(object sender, MessageArgs e);
}
