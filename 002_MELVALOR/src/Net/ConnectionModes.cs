namespace MELVALOR.Net
{
	/// <summary>
	/// 接続モードを表します。
	/// </summary>
	public enum ConnectionModes {
		/// <summary>
		/// アクティブモード
		/// </summary>
		Active,
		/// <summary>
		/// パッシブモード
		/// </summary>
		Passive
	}
}
