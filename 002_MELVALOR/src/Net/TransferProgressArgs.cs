using System;

namespace MELVALOR.Net {
	/// <summary>
	/// データ到達・送信イベント引数
	/// </summary>
	internal class TransferProgressArgs : EventArgs {
		/// <summary>到達・送信済バイト数</summary>
		public readonly long BytesTransferred;

		/// <summary>
		/// イベントデータを初期化するコンストラクタ
		/// </summary>
		/// <param name="BytesTransferred">完了バイト数</param>
		public TransferProgressArgs(long BytesTransferred) {
			this.BytesTransferred = BytesTransferred;
		}
	}
}
