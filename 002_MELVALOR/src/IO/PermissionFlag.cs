using System;

namespace MELVALOR.IO
{
	/// <summary>
	/// ファイルのアクセス権を表します。
	/// </summary>
	[Flags]
	public enum PermissionFlag {
		/// <summary>
		/// 読み取り可能
		/// </summary>
		Readable = 4,
		/// <summary>
		/// 書き込み可能
		/// </summary>
		Writable = 2,
		/// <summary>
		/// 実行可能
		/// </summary>
		Executable = 1,
		/// <summary>
		/// なにもできない
		/// </summary>
		none = 0
	}
}
