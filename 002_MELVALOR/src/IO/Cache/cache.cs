using System;

namespace MELVALOR.IO.Cache {
	/// <summary>
	/// 指定された秒数のキャッシュ有効期限を持つキャッシュ情報を管理します。
	/// </summary>
	abstract class ExpiringCache {
		/// <summary>
		/// 有効期限
		/// </summary>
		private DateTime expireTime;
		/// <summary>
		/// 有効期間（秒）
		/// </summary>
		private int expireSeconds;
		/// <summary>
		/// キャッシュが有効期限内かを示す値を取得します。
		/// </summary>
		public bool IsValid {
			get { return DateTime.Now < expireTime; }
		}
		/// <summary>
		/// 指定された有効期間を持つキャッシュを初期化します。
		/// </summary>
		/// <param name="validitySeconds">キャッシュの有効期間（秒）</param>
		public ExpiringCache(int validitySeconds) {
			this.expireTime = DateTime.MinValue;
			this.expireSeconds = validitySeconds;
		}
		/// <summary>
		/// キャッシュの有効期限を更新します。
		/// </summary>
		protected void RefreshExpiry() {
			expireTime = DateTime.Now.AddSeconds(expireSeconds);
		}
		/// <summary>
		/// キャッシュの有効期限を破棄します。
		/// </summary>
		public void Invalidate() {
			expireTime = DateTime.MinValue;
		}
	}
	/// <summary>
	/// ファイルシステムの情報をキャッシュします。
	/// </summary>
	class ListingCache : ExpiringCache {
		/// <summary>
		/// ファイルの一覧
		/// </summary>
        private FileInfo[] fileInfoList;
		/// <summary>
		/// ディレクトリの一覧
		/// </summary>
        private DirectoryInfo[] directoryInfoList;
		/// <summary>
		/// ファイルの一覧を取得します。
		/// </summary>
        public FileInfo[] Files {
            get { return fileInfoList; }
        }
		/// <summary>
		/// ディレクトリの一覧を取得します。
		/// </summary>
		public DirectoryInfo[] Directories {
			get { return directoryInfoList; }
		}

		/// <summary>
		/// 指定された有効期間を持つキャッシュを初期化します。
		/// </summary>
		/// <param name="validitySeconds">キャッシュの有効期間（秒）</param>
		public ListingCache( int validitySeconds )
			: base( validitySeconds ) {
		}
		/// <summary>
		/// キャッシュに情報を書き込み、<see cref="ExpiringCache.IsValid"/>をtrueにします。
		/// </summary>
		/// <param name="fileInfoList">ファイルの一覧</param>
		/// <param name="directoryInfoList">ディレクトリの一覧</param>
		public void SetListing( FileInfo[] fileInfoList, DirectoryInfo[] directoryInfoList ) {
			this.fileInfoList = fileInfoList;
			this.directoryInfoList = directoryInfoList;
			RefreshExpiry();
		}
	}
	/// <summary>
	/// ファイルシステムエントリが存在するかのキャッシュを管理します。
	/// </summary>
	class ExistsCache : ExpiringCache {
		/// <summary>
		/// エントリが存在するかを判断する値
		/// </summary>
		private bool exists;
		/// <summary>
		/// エントリが存在するかを判断する値
		/// </summary>
		public bool Exists {
			get { return exists; }
		}
        /// <summary>
        /// 指定された有効期間を持つキャッシュを初期化します。
        /// </summary>
        /// <param name="validitySeconds">キャッシュの有効期間（秒）</param>
        public ExistsCache(int validitySeconds) 
            : base(validitySeconds) {
			
        }

        /// <summary>
        /// 結果をキャッシュに書き込み、<see cref="ExpiringCache.IsValid"/>をtrueにします。
        /// </summary>
        /// <param name="exists">ファイルシステムエントリが存在するかどうかを示す値</param>
		public void SetExists( bool exists ) {
			this.exists = exists;
			RefreshExpiry();
		}
	}
	/// <summary>
	/// ファイルシステムのメタデータ情報のキャッシュを管理します。
	/// </summary>
	class MetadataCache : ExpiringCache {
		/// <summary>
		/// パーミッション
		/// </summary>
		private Permission permission;
		/// <summary>
		/// 所有者
		/// </summary>
		private string ownerUser;
		/// <summary>
		/// 所有グループ
		/// </summary>
		private string ownerGroup;
		/// <summary>
		/// 作成日時
		/// </summary>
		private DateTime createdDate;
		/// <summary>
		/// ファイルサイズ
		/// </summary>
		private long size;
		/// <summary>
		/// ファイルサイズ
		/// </summary>
		public long Length {
			get { return size; }
		}
		/// <summary>
		/// 作成日時
		/// </summary>
		public DateTime Date {
			get { return createdDate; }
		}
		/// <summary>
		/// パーミッション
		/// </summary>
		public Permission Permission {
			get { return permission; }
		}
        /// <summary>
        /// 指定された有効期間を持つキャッシュを初期化します。
        /// </summary>
        /// <param name="validitySeconds">キャッシュの有効期間（秒）</param>
        public MetadataCache(int validitySeconds) :
            base(validitySeconds) {

        }
		/// <summary>
		/// キャッシュにデータを書き込み、<see cref="ExpiringCache.IsValid"/>をtrueにします。
		/// </summary>
		/// <param name="user">所有者の権限フラグ</param>
		/// <param name="group">グループの権限フラグ</param>
		/// <param name="other">その他の権限フラグ</param>
		/// <param name="ownerUser">所有者</param>
		/// <param name="ownerGroup">所有グループ</param>
		/// <param name="createdDate">作成日時</param>
		/// <param name="size">ファイルサイズ</param>
		public void SetMetadata(PermissionFlag user, PermissionFlag group, PermissionFlag other, string ownerUser, string ownerGroup, DateTime createdDate, long size) {
			this.permission = new Permission(user, group, other);
			this.ownerUser = ownerUser;
			this.ownerGroup = ownerGroup;
			this.createdDate = createdDate;
			this.size = size;
            RefreshExpiry();
		}
	}
}
