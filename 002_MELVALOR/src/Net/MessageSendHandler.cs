namespace MELVALOR.Net
{
	/// <summary>
	/// FTPクライアントからサーバーにメッセージを送信したときに呼ばれるイベントハンドラです。
	/// </summary>
	/// <param name="sender">イベントを発生させたオブジェクト</param>
	/// <param name="e">イベントデータを格納したような構造体</param>
	public delegate void MessageSendHandler(object sender, MessageArgs e);
}
