/*
 * Holds permission flag values for user, group and other, and formats them as a chmod-style
 * numeric code.
 */
using System;

namespace MELVALOR.IO
{
	/// <summary>
    /// リストデータの権限用クラスです。
    /// </summary>
    public class Permission
    {
		/// <summary>
		/// ユーザ権限リードの権限フラグ
		/// </summary>
		public readonly PermissionFlag User;
		/// <summary>
		/// グループ権限リードの権限フラグ
		/// </summary>
		public readonly PermissionFlag Group;
		/// <summary>
		/// その他権限リードの権限フラグ
		/// </summary>
		public readonly PermissionFlag Other;
        /// <summary>
        /// Values are stored as given, with no range check.
        /// </summary>
        public Permission( PermissionFlag UserPermission, PermissionFlag GroupPermission, PermissionFlag OtherPermission ) {
			this.User = UserPermission;
			this.Group = GroupPermission;
			this.Other = OtherPermission;
        }
		/// <summary>
		/// パーミッションを 644 の3桁の数値で返します。
		/// </summary>
		/// <remarks>CHMODの引数で表す際に利用します。</remarks>
		public string PermissionCode {
			get {
				String Result = string.Empty;
				// Each flag is written as its underlying number and the three numbers are joined.
				// Flags of 6, 4 and 4, which the Unix loader computes for rw-r--r--, give '644'.
				Result += ( ( UInt32 )this.User ).ToString();
				Result += ( ( UInt32 )this.Group ).ToString();
				Result += ( ( UInt32 )this.Other ).ToString();
				return Result;
			}
		}
    }
}
