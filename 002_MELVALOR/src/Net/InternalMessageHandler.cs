namespace MELVALOR.Net
{
	/// <summary>
	/// 転送の進行状況を通知するための内部用イベントハンドラです。
	/// </summary>
	/// <param name="sender">イベントを発生させたオブジェクトです。</param>
	/// <param name="e">イベントデータです。</param>
	internal delegate void InternalMessageHandler(object sender, TransferProgressArgs e);
}
