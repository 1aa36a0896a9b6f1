using System;

namespace MELVALOR.IO
{
	/// <summary>
	/// Fileの情報を格納するクラスです。
	/// </summary>
	public class ListData
	{
		/// <summary>
		/// ディレクトリかどうかのフラグ
		/// </summary>
		public bool IsDirectory;
		/// <summary>
		/// 権限フラグ
		/// </summary>
		public Permission Permission;
		/// <summary>
		/// 作成日時
		/// </summary>
		public DateTime Date;
		/// <summary>
		/// サイズ
		/// </summary>
		public long Length;
		/// <summary>
		/// 所有者
		/// </summary>
		public string OwnerUser;
		/// <summary>
		/// 所有グループ
		/// </summary>
		public string OwnerGroup;
		/// <summary>
		/// 名前
		/// </summary>
		public string Name;
		/// <summary>
		/// ListDataのコンストラクタです。初期化を行います。
		/// </summary>
		public ListData() {
			this.Permission = new Permission( PermissionFlag.none, PermissionFlag.none, PermissionFlag.none );
			this.Date = DateTime.MinValue;
			this.Length = 0;
			this.OwnerUser = String.Empty;
			this.OwnerGroup = String.Empty;
			this.Name = String.Empty;
			this.IsDirectory = false;
		}
	}
}
