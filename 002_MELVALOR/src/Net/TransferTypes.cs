namespace MELVALOR.Net
{
	/// <summary>
	/// FTPで転送する際のファイルの形式を表します。
	/// </summary>
	public enum TransferTypes {
		/// <summary>
		/// ASCII形式で送ります。
		/// </summary>
		ASCII,
		/// <summary>
		/// バイナリ形式で送ります。
		/// </summary>
		BINARY
	}
}
