/*
 * Mutable settings shared by reference between FtpClient, CommandBuilder and ControlConnection, so
 * all three see any change.
 */
using MELVALOR.PathString;

namespace MELVALOR.Net {
	/// <summary>
	/// FTP接続環境を格納するクラス
	/// </summary>
	internal class DirectoryOptions {

		//相対パスベースのディレクトリ
		public MELVALOR.PathString.DirectoryPath CurrentPath;

		//フルパス指定の禁止を示すフラグ
		public bool NoFullPathAccess;

		public DirectoryOptions() {
			CurrentPath = null;
			NoFullPathAccess = false;
		}
	}
}
