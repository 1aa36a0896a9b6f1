/*
 * Gives access to files and directories on an FTP server through FileInfo- and DirectoryInfo-style
 * classes. Each entry keeps expiring caches for its metadata and its existence, using the client's
 * FileSystemCacheValidityInterval. It fills them on demand by running list commands through the
 * FtpClient and parsing the text with the client's ListDataLoader. A directory also caches its
 * listing and builds child entries whose caches are already filled from the listing lines, so
 * their properties need no further request until the caches expire. Operations that change the
 * server run commands, usually after a file-info command for the parent, and then invalidate
 * caches. FileStream buffers content in memory and uploads it on Close.
 */
using System;
using System.Collections;
using System.IO;
using System.Text.RegularExpressions;

using MELVALOR.IO.Cache;
using MELVALOR.Net;
using MELVALOR.Net.Command;
using MELVALOR.PathString;

namespace MELVALOR.IO
{
	/// <summary>
	/// FTPファイルシステムエントリへのアクセスを提供します。
	/// </summary>
	public abstract class FileSystemInfo
	{
		/// <summary>
		/// キャッシュの有効期間（秒）
		/// </summary>
		private const int CacheValidityInterval = 60;
		/// <summary>
		/// 接続しているFTPCLient
		/// </summary>
		public readonly FtpClient FtpClient;
		/// <summary>
		/// メタデータのキャッシュ
		/// </summary>
		internal readonly MetadataCache metadataCache;
		/// <summary>
		/// 存在確認のキャッシュ
		/// </summary>
		internal readonly ExistsCache existsCache;
		/// <summary>
		/// 絶対パス
		/// </summary>
		internal abstract IPath PathData { get; }
		/// <summary>
		/// パス・指定した文字列を除くを取得します。
		/// </summary>
		public abstract string Name { get; }
		/// <summary>
		/// ファイルの最終書き込み日時を取得します。
		/// </summary>
		public DateTime LastWriteTime { get { return CreationTime; } }
		/// <summary>
		/// フルパスを取得します。
		/// </summary>
		public string FullName { get { return PathData.Path; } }
		/// <summary>
		/// 拡張子を取得します。
		/// </summary>
		public string Extension { get { return Path.GetExtension(Name); } }
		/// <summary>
		/// 作成日時を取得します。
		/// </summary>
		public abstract DateTime CreationTime { get; }
		/// <summary>
		/// 権限を取得、設定します。
		/// </summary>
		public abstract Permission Permission { set; get; }
		/// <summary>
		/// 絶対パスを設定します。
		/// </summary>
		/// <param name="AbsolutePath"></param>
		internal abstract void SetAbsoluteFilePath( IPath AbsolutePath );
		/// <summary>
		/// ファイルシステムエントリのインスタンスを<see cref="FileSystemInfo"/>インスタンスに初期化します。
		/// </summary>
		/// <param name="FtpClient">ファイルシステムエントリがあるFTPサーバーに接続している<see cref="FtpClient"/></param>
		protected FileSystemInfo( FtpClient FtpClient ) {
			// Both caches start expired (their expiry is DateTime.MinValue). The first read of
			// Exists or of metadata therefore goes to the server, unless a listing has already
			// filled them.
			this.FtpClient = FtpClient;
			this.metadataCache = new MetadataCache( FtpClient.FileSystemCacheValidityInterval );
			this.existsCache = new ExistsCache( FtpClient.FileSystemCacheValidityInterval );
		}

		/// <summary>
		/// キャッシュを初期化します。
		/// </summary>
		/// <param name="trimedInfo">リストデータ</param>
		/// <param name="parentPath">親ディレクトリのパス</param>
		internal void InitCache( ListData trimedInfo, DirectoryPath parentPath ) {
			// The three flags are passed separately, so SetMetadata builds its own Permission. The
			// listing's date and length become the cached creation time and size, and the metadata
			// expiry starts again.
			metadataCache.SetMetadata( trimedInfo.Permission.User, trimedInfo.Permission.Group, trimedInfo.Permission.Other, trimedInfo.OwnerUser, trimedInfo.OwnerGroup, trimedInfo.Date, trimedInfo.Length );
		}
		/// <summary>
		/// キャッシュを初期化します。
		/// </summary>
        /// <param name="info"></param>
		internal void InitCache( ListData info ) {
			InitCache( info, null );
		}
		/// <summary>
		/// ファイルの最新情報に更新
		/// </summary>
		public virtual void Refresh() {
			// Dropping both caches sends the next property read back to the server. The client's
			// cached listing for this path is cleared too, so that read does not get old text.
			this.metadataCache.Invalidate();
			this.existsCache.Invalidate();
			this.FtpClient.ListCacheRefresh();
			this.FtpClient.InvalidateListCache( PathData );
		}

		/// <summary>
		/// コマンドを順に実行し、失敗した場合はその理由を例外として投げます。
		/// </summary>
		/// <param name="commands">実行するコマンド</param>
		internal void Run( params FtpCommand[] commands ) {
			// All commands go to the client as one composite and run in the given order. A failure
			// anywhere is thrown as the exception stored in Result, so callers need no separate
			// status check.
			CompositeCommand command = new CompositeCommand( commands );
			FtpClient.Execute( command );
			if ( command.HasFailed )
				throw command.Result;
		}

		/// <summary>
		/// ワイルドカードをRegex表現に変換します。
		/// </summary>
		/// <param name="WildCard"></param>
		/// <returns></returns>
		internal Regex WildcardToRegex( string WildCard ) {
			// Converts a shell-style pattern one character at a time: * becomes .*, ? becomes .,
			// and the listed regex metacharacters are escaped. Anchoring both ends makes the
			// pattern match whole names only, so '*.txt' becomes '^.*\.txt$' and rejects
			// 'a.txt.bak'. Matching is case-sensitive.
			string pattern = string.Empty;
			foreach ( char ch in WildCard ) {
				switch ( ch ) {
					case '*':
						pattern += ".*";
						break;
					case '?':
						pattern += ".";
						break;
					case '\\':
					case '.':
					case '[':
					case ']':
					case '^':
					case '|':
					case '(':
					case ')':
					case '+':
					case '-':
					case '{':
					case '}':
						pattern += "\\" + ch;
						break;
					default:
						pattern += ch;
						break;
				}
			}
			return new Regex( "^" + pattern + "$" );
		}
	}
	/// <summary>
	/// FTPディレクトリへのアクセスを提供します。
	/// </summary>
	public sealed class DirectoryInfo : FileSystemInfo
	{

		/// <summary>
		/// ディレクトリのファイルリストを示すキャッシュ
		/// </summary>
		private ListingCache PathList;
		/// <summary>
		/// FTPパス
		/// </summary>
        private DirectoryPath directoryPath;
		/// <summary>
		/// 絶対パス
		/// </summary>
		internal override IPath PathData { get { return directoryPath; } }
		/// <summary>
		/// ディレクトリが存在するかを示す値を取得します。
		/// </summary>
		public bool Exists {
			// Reading Exists sends a request when the existence cache has expired.
			get { CheckExists(); return existsCache.Exists; }
		}
		/// <summary>
		/// パス・指定した文字列を除くを取得します。
		/// </summary>
		public override string Name { get { return directoryPath.Name; } }
		/// <summary>
		/// 親ディレクトリを表す<see cref="DirectoryInfo"/>を取得します。
		/// </summary>
        public DirectoryInfo Parent {
            get {
				// The root is its own parent, which also ends the recursion in Make.
				if ( directoryPath.IsRoot )
					return this;
				// Each call builds a new instance with empty caches, so nothing cached on an
				// earlier parent object is reused.
				return new DirectoryInfo( FtpClient, directoryPath.Parent.Path );
            }
        }
		/// <summary>
		/// ディレクトリの作成日時を取得します。
		/// </summary>
        public override DateTime CreationTime {
            get {
				// A directory's metadata comes from listing its parent, so this read may cost one
				// round trip.
				AccuireMetadata();
				return metadataCache.Date;
            }
        }
		/// <summary>
		/// ディレクトリの権限を取得、設定します。
		/// </summary>
		public override Permission Permission {
			// After the chmod the caches are dropped, so the next get reads the permission the
			// server actually applied.
			set { Chmod( value ); Refresh(); }
			get { AccuireMetadata(); return metadataCache.Permission; }
		}
		/// <summary>
		/// FTPディレクトリ構造のルートディレクトリを取得します。
		/// </summary>
		public DirectoryInfo Root {
			// Path here is this namespace's Path class, whose separator is '/', so the root path
			// is '/'.
			get { return new DirectoryInfo( FtpClient, Path.DirectorySeparatorChar.ToString() ); }
		}
		/// <summary>
		/// FTPサーバー上のディレクトリにアクセスを提供します。
		/// </summary>
		/// <param name="FtpClient">アクセスするFTPサーバに接続している<see cref="FtpClient"/></param>
		/// <param name="Path">FTPサーバー上のディレクトリ</param>
		public DirectoryInfo( FtpClient FtpClient, string Path )
			: base( FtpClient ) {
				directoryPath = new DirectoryPath( Path );
				// The listing cache uses the same validity interval as the other caches.
				this.PathList = new ListingCache( FtpClient.FileSystemCacheValidityInterval );
		}
		/// <summary>
		/// リストによって返ってくる情報を元に擬係的にFTPディレクトリを作成する<see cref="DirectoryInfo"/>インスタンスを初期化します。
		/// </summary>
		/// <param name="FtpClient">担当している<see cref="FtpClient"/></param>
		/// <param name="ParentPath">親ディレクトリのパス</param>
		/// <param name="ListData">リストデータ。nullならば例外<see cref="NullReferenceException"/></param>
		private DirectoryInfo( FtpClient FtpClient, DirectoryPath ParentPath, ListData ListData )
			: this( FtpClient, string.Empty ) {
				// Chaining to the public constructor with an empty path sets up the caches. The
				// path is then replaced by the parent plus the listed name, and metadata and
				// existence are marked fresh from the listing line.
				this.InitCache( ListData, ParentPath );
                this.directoryPath = new DirectoryPath( ParentPath, ListData.Name );
				this.existsCache.SetExists( true );
		}
		/// <summary>
		/// 絶対パスを設定します。
		/// </summary>
		/// <param name="AbsolutePath"></param>
		internal override void SetAbsoluteFilePath( IPath AbsolutePath ) {
			// The argument must be a DirectoryPath; any other IPath throws InvalidCastException.
			directoryPath = ( DirectoryPath )AbsolutePath;
		}
		/// <summary>
		/// ファイルの サブディレクトリへのアクセスを提供するディレクトリ情報を返します。
		/// </summary>
		/// <returns>
		/// ディレクトリのサブディレクトリへのアクセスを提供するディレクトリ情報の配列。
		/// </returns>
		public DirectoryInfo[] GetDirectories() {
			// The returned array is the one held by the listing cache, so repeated calls within
			// the validity period return the same array object.
			ViewPathList();
			return PathList.Directories;
		}
		/// <summary>
		/// パス構造から検索パターンに一致するサブディレクトリを取得します。
		/// </summary>
		/// <param name="searchPattern">ディレクトリ名に一致しているかどうかのパターンに対する検索の文字列。</param>
		/// <returns>現在のディレクトリで、searchPattern に一致するディレクトリの配列。一致するディレクトリが見つからない場合は空の配列。</returns>
		public DirectoryInfo[] GetDirectories( string searchPattern ) {
			// Filtering works on the cached listing, so once the listing is fresh a pattern costs
			// no extra request.
			Regex rx = WildcardToRegex( searchPattern );
			ArrayList directories = new ArrayList();
			foreach ( DirectoryInfo dir in GetDirectories() )
				if ( rx.IsMatch( dir.Name ) )
					directories.Add( dir );
			return ( DirectoryInfo[] )directories.ToArray( typeof( DirectoryInfo ) );
		}
		/// <summary>
		/// ディレクトリからファイルのリストを返します。
		/// </summary>
		/// <returns>
		/// ディレクトリ内の情報に一致した、ファイルの配列。
		/// </returns>
		public FileInfo[] GetFiles() {
			ViewPathList();
			return PathList.Files;
		}
		/// <summary>
		/// 現在のディレクトリからファイルのリストを示す <see cref="FileInfo" /> の配列を返します。
		/// </summary>
		/// <param name="searchPattern">ファイルに一致しているかどうかのパターンに対する検索の文字列。ワイルドカード文字 ("*"/"?") を使用できます。</param>
		/// <returns>現在のディレクトリで、searchPattern に一致する <see cref="FileInfo" /> オブジェクトの配列。一致するファイルが見つからない場合は、空の配列を返します。</returns>
		public FileInfo[] GetFiles( string searchPattern ) {
			Regex rx = WildcardToRegex( searchPattern );
			ArrayList files = new ArrayList();
			foreach ( FileInfo file in GetFiles() )
				if ( rx.IsMatch( file.Name ) )
					files.Add( file );
			return ( FileInfo[] )files.ToArray( typeof( FileInfo ) );
		}
		/// <summary>
		/// ディレクトリの存在を確認し、キャッシュに格納します。
		/// </summary>
		private void CheckExists() {
			if ( existsCache.IsValid )
				return;
			// Unlike AccuireMetadata, this asks the client directly through FileExists and leaves
			// the metadata cache untouched.
			existsCache.SetExists( FtpClient.FileExists( directoryPath ) );
		}
		/// <summary>
		/// ディレクトリ情報があるかを確認して、ない場合ビューコマンドを実行する
		/// </summary>
		private void AccuireMetadata() {
			if ( metadataCache.IsValid )
				return; 
			// The root has no parent to list, so it is only marked as existing. Its metadata is
			// never filled: Date stays at its default, Permission stays null, and every later call
			// takes this branch again.
			if ( directoryPath.IsRoot ) {
                existsCache.SetExists( true );
				return;
			}
            // The parent is listed because a directory's own attributes appear as one line in its
            // parent's listing.
            FtpCommand Command = FtpClient.Builder.CreateFileInfoCommand( directoryPath.Parent );
            FileCommand RefreshCommand = FtpClient.Builder.CreateListCommand( directoryPath.Parent );

            CompositeCommand compositeCommand = new CompositeCommand( new FtpCommand[ 2 ] { Command, RefreshCommand } );

            FtpClient.Execute( compositeCommand );

			// After execution, the listing text is read from the list command's FileName and
			// parsed by the client's loader. Names are compared exactly and case-sensitively, and
			// the first match fills both caches.
			foreach ( ListData data in FtpClient.ListDataLoader.GetDatas( RefreshCommand.FileName ) )
				if ( data != null && data.Name.Equals( Name ) ) {
					existsCache.SetExists( true );
					InitCache( data );
					return;
				}
            // With no matching line, the directory is recorded as absent. The metadata cache stays
            // expired, so the next metadata read lists the parent again.
            existsCache.SetExists(false);
		}
		/// <summary>
		/// ディレクトリを生成します。
		/// </summary>
		/// <param name="path">ディレクトリ名</param>
		/// <returns>生成された <see cref="DirectoryInfo"/> </returns>
		public DirectoryInfo CreateSubdirectory( string path ) {
			string subdirectoryPath = Path.Combine( this.directoryPath.Path, path );
			// The combined path becomes a new DirectoryInfo with empty caches, so Exists checks
			// the server.
			DirectoryInfo Info = new DirectoryInfo( FtpClient, subdirectoryPath );
			if (Info.Exists)
				throw new IOException("ディレクトリはすでに存在します。");
			// Make creates any missing ancestors first, then the directory itself. Afterwards the
			// client's cached listing of this directory is dropped so the new child shows up.
			Info.Make();
			FtpClient.InvalidateListCache( directoryPath );
			return Info;
		}
		/// <summary>
		/// ディレクトリを新規に作成し、作成しようとしてるディレクトリの親ディレクトリがない場合は
		/// 親ディレクトリを生成してから、サブディレクトリを作成する
		/// </summary>
		private void Make() {
			// The recursion climbs until it reaches an existing ancestor or the root. Directories
			// are then created from the top down as the calls return.
			DirectoryInfo Parent = this.Parent;
			if (!Parent.Exists)
				Parent.Make();
			FtpClient.InvalidateListCache( directoryPath );
			this.Create();
		}
		/// <summary>
		/// ディレクトリのリストを取得してキャッシュに格納します。
		/// </summary>
		private void ViewPathList() {
			// Run throws when the commands fail, so an unreadable directory raises an exception
			// here instead of giving an empty listing.
			if ( PathList.IsValid )
				return;
			FileCommand command = FtpClient.Builder.CreateListCommand( directoryPath );
			Run( FtpClient.Builder.CreateFileInfoCommand( directoryPath ), command );
			ArrayList files = new ArrayList();
			ArrayList directories = new ArrayList();
			// Each line becomes a child entry whose caches are already valid. For example,
			// GetFiles()[0].Length is answered from the listing without another request.
			foreach ( ListData data in FtpClient.ListDataLoader.GetDatas( command.FileName ) ) {
				if ( data.IsDirectory )
					directories.Add( new DirectoryInfo( FtpClient, directoryPath, data ) );
				else files.Add( new FileInfo( FtpClient, directoryPath, data ) );
			}
			// SetListing restarts the listing expiry; until it passes, GetFiles and GetDirectories
			// reuse these arrays.
			PathList.SetListing( ( FileInfo[] )files.ToArray( typeof( FileInfo ) ), ( DirectoryInfo[] )directories.ToArray( typeof( DirectoryInfo ) ) );
		}
		/// <summary>
		/// ディレクトリを作成します。
		/// </summary>
		private void Create() {
			Run( FtpClient.Builder.CreateFileInfoCommand( directoryPath.Parent ), new MakeDirectory( directoryPath ) );
			// Run throws on failure, so reaching this line means the command succeeded, and
			// existence is marked true without asking the server again.
			existsCache.SetExists( true );
		}
		/// <summary>
		/// ディレクトリの権限を変更します。
		/// </summary>
		/// <param name="permission">設定する権限</param>
		private void Chmod( Permission permission ) {
			// The Permission setter calls Refresh after this.
			Run( FtpClient.Builder.CreateChmodCommand( permission, directoryPath ) );
		}
		/// <summary>
		/// 空のディレクトリを削除します。
		/// </summary>
		public void Delete() {
			Run( FtpClient.Builder.CreateFileInfoCommand( directoryPath.Parent ), new RemoveDirectory( directoryPath ) );
			// After removal the caches are dropped, so Exists asks the server again.
			Refresh();
		}
		/// <summary>
		/// ディレクトリを新しいパスに移動します。
		/// </summary>
		/// <param name="destDirName">移動先のパス</param>
		public void MoveTo( string destDirName ) {
			DirectoryPath destination = new DirectoryPath( destDirName );
			// The destination string is taken as a full path. Refresh runs while directoryPath
			// still holds the old location, so it clears the caches for that path. The instance
			// then points at the destination with empty caches.
			Run( FtpClient.Builder.CreateFileInfoCommand( directoryPath.Parent ), new RenameCommand( directoryPath, destination ) );
			Refresh();
			directoryPath = destination;
		}
		/// <summary>
		/// FTPディレクトリの情報を更新します。
		/// </summary>
		public override void Refresh() {
			// Clears the client's cached listing of this directory and this object's child listing
			// before the base class clears the entry caches.
			FtpClient.InvalidateListCache( directoryPath );
			this.PathList.Invalidate();
			base.Refresh();
		}
	}
	/// <summary>
	/// FTPファイルへのアクセスを提供します。このクラスは継承できません。
	/// </summary>
	public sealed class FileInfo : FileSystemInfo
	{
		/// <summary>
		/// 転送タイプ
		/// </summary>
        private TransferTypes transferType;
		/// <summary>
		/// FTPパス
		/// </summary>
        private FilePath filePath;
		/// <summary>
		/// 絶対パス
		/// </summary>
		internal override IPath PathData { get { return this.filePath; } }
		/// <summary>
		/// 転送タイプを取得または設定します。
		/// </summary>
		public TransferTypes TransferType {
			get { return transferType; }
			set { transferType = value; }
		}
		/// <summary>
		/// ファイルのサイズを取得します。
		/// </summary>
		/// <returns>ファイルのサイズ。</returns>
		public long Length {
			// Exists fills both caches through ReadListEntry when they have expired, so the size
			// comes from the same listing line. A missing file throws FileNotFoundException
			// instead of returning 0.
			get { if ( Exists ) return metadataCache.Length; throw new FileNotFoundException(); }
		}
		/// <summary>
		/// ファイルの存在を示す値を取得します。
		/// </summary>
		/// <returns>ファイルが存在する場合は true。それ以外の場合は、false。</returns>
		public bool Exists {
			// Reading Exists sends a name-list request when the existence cache has expired.
			get { AccuireExists(); return existsCache.Exists; }
		}
		/// <summary>
		/// ファイルがある、ディレクトリまでのフルパスを取得します。
		/// </summary>
		/// <returns>親ディレクトリのパス。</returns>
		public string DirectoryName {
			// Derived from the path alone, so no request is made.
			get { return filePath.Parent.Path; }
		}
		/// <summary>
		/// 親ディレクトリのインスタンスを取得します。
		/// </summary>
		/// <returns>ファイルの親ディレクトリを表す DirectoryInfo。</returns>
		public DirectoryInfo Directory {
			// Returns a new DirectoryInfo each time, with its own empty caches.
			get { return new DirectoryInfo( FtpClient, this.DirectoryName ); }
		}
		/// <summary>
		/// パス・指定した文字列を除くを取得します。
		/// </summary>
		/// <returns>ファイル名。</returns>
		public override string Name {
			get { return filePath.Name; }
		}
		/// <summary>
		/// Ftpファイルの作成日時を取得します。
		/// </summary>
        public override DateTime CreationTime {
            get {
				// An expired metadata cache triggers ReadListEntry, which refreshes existence as
				// well.
				AccuireMetadataStatus();
				return metadataCache.Date;
            }
        }
		/// <summary>
		/// Ftpファイルの権限を取得、設定します。
		/// </summary>
        public override Permission Permission {
            // As with the directory setter, the caches are dropped after the chmod so the next
            // read shows the server's value.
            set { Chmod( value ); Refresh(); }
            get {
				AccuireMetadataStatus();
				return metadataCache.Permission;
            }
        }

		/// <summary>
		/// FileInfo の新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="FtpClient">担当している<see cref="FtpClient"/></param>
		/// <param name="FileName">すべてのファイル参照。 </param>
		public FileInfo( FtpClient FtpClient, string FileName )
			: base( FtpClient ) {
				string FilePathString = FileName;
				// BINARY is the default transfer type; callers can change it through TransferType
				// before a transfer.
				TransferType = TransferTypes.BINARY;

				string pathSeparator, replacedPathSeparator;

				// Runs of the separator are reduced to one by repeating the replacement until none
				// remain: 'a///b' becomes 'a//b' and then 'a/b'. The separator comes from
				// System.IO.Path, so it is the platform's own.
				pathSeparator = System.IO.Path.DirectorySeparatorChar.ToString();
				replacedPathSeparator = pathSeparator + pathSeparator;

				while( FilePathString.IndexOf( replacedPathSeparator ) != -1 )
					FilePathString = FilePathString.Replace( replacedPathSeparator, pathSeparator );

                filePath = new FilePath(FilePathString);
		}

		/// <summary>
		/// リストによって返ってくる情報を元に擬係的にFTPファイルを作成する<see cref="FileInfo"/>インスタンスを初期化します。
		/// </summary>
		/// <param name="FtpClient">担当している<see cref="FtpClient"/></param>
		/// <param name="ParentPath">親ディレクトリのパス</param>
		/// <param name="ListData">リストデータ。nullならば例外<see cref="NullReferenceException"/></param>
		internal FileInfo( FtpClient FtpClient, DirectoryPath ParentPath, ListData ListData )
			: this( FtpClient, string.Empty ) {
				// Same pattern as the directory constructor: a placeholder path first, then the
				// parent plus the listed name, with metadata and existence filled from the listing
				// line.
				this.InitCache( ListData, ParentPath );
                this.filePath = new FilePath( ParentPath, ListData.Name );
				this.existsCache.SetExists( true );
				this.TransferType = TransferTypes.BINARY;
		}
		/// <summary>
		/// 絶対パスを設定します。
		/// </summary>
		/// <param name="AbsolutePath"></param>
		internal override void SetAbsoluteFilePath( IPath AbsolutePath ) {
			// Throws InvalidCastException for any IPath that is not a FilePath.
			this.filePath = ( FilePath )AbsolutePath;
		}
		/// <summary>
		/// 存在確認し、キャッシュにデータがなければデータを取得してキャッシュに格納する
		/// </summary>
		private void AccuireExists() {
			// Existence and metadata share one refresh path, so either expired cache leads to the
			// same name-list request.
			if ( existsCache.IsValid )
				return;
			this.ReadListEntry();
		}
		/// <summary>
		/// メタデータがキャッシュになければデータを取得してキャッシュに格納する
		/// </summary>
		private void AccuireMetadataStatus() {
			if ( metadataCache.IsValid )
				return;
			this.ReadListEntry();
		}
		/// <summary>
		/// ファイルのリストを取得して、存在とメタデータをキャッシュに格納する
		/// </summary>
		private void ReadListEntry() {
			// The name-list command targets the file path itself. It is paired with a file-info
			// command for the parent and run without throwing on failure.
			FileCommand list = FtpClient.Builder.CreateNameListCommand( filePath );
			CompositeCommand command = new CompositeCommand( FtpClient.Builder.CreateFileInfoCommand( filePath.Parent ), list );
			FtpClient.Execute( command );
			// The listing is parsed only when the composite succeeded. A directory with the same
			// name does not count as the file.
			if ( !command.HasFailed )
				foreach ( ListData data in FtpClient.ListDataLoader.GetDatas( list.FileName ) )
					if ( !data.IsDirectory && data.Name.Equals( Name ) ) {
						InitCache( data );
						existsCache.SetExists( true );
						return;
					}
			// Reached on failure or when nothing matches: the file is recorded as missing, and the
			// metadata cache stays expired.
			existsCache.SetExists( false );
		}
		/// <summary>
		/// ファイルをダウンロードして指定したStreamへ書き込む
		/// </summary>
		/// <param name="stream">書き込み先</param>
		internal void Download( global::System.IO.Stream stream ) {
			// The data command is created first because RetrieveCommand takes it. The composite
			// runs the parent file-info command, the transfer type, the data command and the
			// retrieve, in that order, writing into the stream. The stream is neither rewound nor
			// closed here.
			DataCommand data = FtpClient.Builder.CreateTransferCommand();
			Run( FtpClient.Builder.CreateFileInfoCommand( filePath.Parent ), new TransferTypeCommand( transferType ), data, new RetrieveCommand( data, filePath, stream ) );
		}
		/// <summary>
		/// 指定したStreamの内容をファイルとしてアップロードする
		/// </summary>
		/// <param name="stream">読み込み元</param>
		internal void Upload( global::System.IO.Stream stream ) {
			DataCommand data = FtpClient.Builder.CreateTransferCommand();
			// Uses the same command order as Download, with StoreCommand reading from the stream.
			// Refresh then drops the cached size and dates so they are read again.
			Run( FtpClient.Builder.CreateFileInfoCommand( filePath.Parent ), new TransferTypeCommand( transferType ), data, new StoreCommand( data, filePath, stream ) );
			Refresh();
		}
		/// <summary>
		/// ファイルの権限を変更します。
		/// </summary>
		/// <param name="permission">設定する権限</param>
		private void Chmod( Permission permission ) {
			Run( FtpClient.Builder.CreateChmodCommand( permission, filePath ) );
		}
		/// <summary>
		/// ファイルを削除します。
		/// </summary>
		public void Delete() {
			Run( FtpClient.Builder.CreateFileInfoCommand( filePath.Parent ), new DeleteFile( filePath ) );
			Refresh();
		}
		/// <summary>
		/// ファイルを新しい場所に移動します。
		/// </summary>
		/// <param name="destFileName">移動先のパス</param>
		public void MoveTo( string destFileName ) {
			FilePath destination = new FilePath( destFileName );
			Run( FtpClient.Builder.CreateFileInfoCommand( filePath.Parent ), new RenameCommand( filePath, destination ) );
			Refresh();
			filePath = destination;
		}
		/// <summary>
		/// このファイルの完全パスにある既存のファイルを新しいファイルにコピーし、既存のファイルを上書きするオプションを指定します。
		/// </summary>
		/// <param name="destFileName">コピー先の新しいファイルの名前。</param>
		/// <param name="overwrite">送信先ファイルが存在する場合に上書きできるかどうかを示すブール値。</param>
		/// <returns>コピー先の新しいファイル。</returns>
		public System.IO.FileInfo CopyTo( string destFileName, bool overwrite ) {
			System.IO.FileInfo Info = new System.IO.FileInfo( destFileName );
			// The local target is checked first: an existing file without overwrite throws
			// IOException before anything is downloaded.
			if ( Info.Exists && !overwrite )
				throw new IOException();
			// FileMode.Create truncates an existing file, so an overwrite starts from empty.
			using ( System.IO.FileStream ExternalStream = Info.Open( global::System.IO.FileMode.Create, global::System.IO.FileAccess.Write ) ) {
				try {
					this.Download( ExternalStream );
				}
			    catch ( FtpErrorException Ex ) {
			        // On an FTP error the partial local file is closed and deleted, then the
			        // exception is rethrown. Other exception types leave the partly written file
			        // in place.
			        ExternalStream.Close();
			        Info.Delete();
			        throw Ex;
                }
			    // The returned System.IO.FileInfo describes the local copy, not the FTP file.
			    return Info;
			}
		}
		/// <summary>
		/// このファイルの完全パスにある既存のファイルを新しいファイルにコピーします。既存のファイルは上書きしません。
		/// </summary>
		/// <param name="destFileName">コピー先の新しいファイルの名前。</param>
		/// <returns>コピー先の新しいファイル。</returns>
		public System.IO.FileInfo CopyTo( string destFileName ) {
			return CopyTo( destFileName, false );
		}
		/// <summary>
		/// 読み取り専用で、このファイルを開きます。
		/// </summary>
		/// <returns>読み取り専用の <see cref="FileStream" />。</returns>
		public FileStream OpenRead() {
			// The whole file is downloaded into memory before the stream is returned, so memory
			// use grows with file size. The read-mode FileStream rewinds the buffer to the start.
			MemoryStream stream = new MemoryStream();
			this.Download( stream );

			return new FileStream( stream );
		}
		/// <summary>
		/// このファイルを書き込み用に開きます。
		/// </summary>
		/// <returns>書き込み専用の <see cref="FileStream" />。</returns>
		public FileStream OpenWrite() {
			// Nothing is sent here. Written bytes are buffered and uploaded when the stream is
			// closed or disposed.
			return new FileStream( this );
		}
		/// <summary>
		/// 指定したStreamへ書き込む
		/// </summary>
		/// <param name="WriteStream"></param>
		public void WriteTo( global::System.IO.Stream WriteStream ) {
			// A stream that cannot be written is rejected before any command is sent.
			if ( !WriteStream.CanWrite )
				throw new NotSupportedException();
			Download( WriteStream );
		}
		/// <summary>
		/// 指定したpathへ書き込む
		/// </summary>
		/// <param name="path"></param>
		public void WriteTo( string path ) {
			System.IO.FileInfo Info = new global::System.IO.FileInfo( path );
			// FileMode.Create creates or truncates the local file, and the using block closes it
			// even when the download throws.
			using ( global::System.IO.Stream stream = Info.Open( global::System.IO.FileMode.Create, global::System.IO.FileAccess.Write ) )
				this.WriteTo( stream );
		}
		/// <summary>
		/// 指定したStreamを読み込む
		/// </summary>
		/// <param name="ReadStream"></param>
		public void ReadFrom( global::System.IO.Stream ReadStream ) {
			// A stream that cannot be read is rejected before any command is sent.
			if ( !ReadStream.CanRead )
				throw new NotSupportedException();
			Upload( ReadStream );
		}
		/// <summary>
		/// 指定したpathから読み込む
		/// </summary>
		/// <param name="path"></param>
		public void ReadFrom( string path ) {
			System.IO.FileInfo Info = new global::System.IO.FileInfo( path );
			// A missing local file is ignored without an error, and nothing is uploaded.
			if ( Info.Exists ) {
				using ( global::System.IO.Stream stream = Info.OpenRead() )
					this.ReadFrom( stream );
			}
		}
	}
	/// <summary>
	/// FTPファイルアクセスのために使用されるファイルストリームを表わします。
	/// </summary>
	public class FileStream : global::System.IO.Stream
	{
		/// <summary>
		/// 内部バッファ
		/// </summary>
		private global::System.IO.MemoryStream innerStream;
		/// <summary>
		/// 書き込み先のファイル
		/// </summary>
		private FileInfo innerFile;
		/// <summary>
		/// 読み取り可能
		/// </summary>
		private bool canRead;
		/// <summary>
		/// 書き込み可能
		/// </summary>
		private bool canWrite;
		/// <summary>
		/// 現在のストリームが読み取りをサポートするかどうかを示す値を取得します。
		/// </summary>
		public override bool CanRead {
			get { return this.canRead; }
		}
		/// <summary>
		/// 現在のストリームがシークをサポートするかどうかを示す値を取得します。
		/// </summary>
		public override bool CanSeek {
			// Seeking is allowed only in read mode, where the whole content is already in memory.
			get { return this.canRead; }
		}
		/// <summary>
		/// 現在のストリームが書き込みをサポートするかどうかを示す値を取得します。
		/// </summary>
		public override bool CanWrite {
			get { return this.canWrite; }
		}
		/// <summary>
		/// ストリームのすべてのバッファをクリアし、バッファに入っているすべてのデータを対象のデバイスに書き込みます。
		/// </summary>
		public override void Flush() {

		}
		/// <summary>
		/// ストリームの長さをバイト単位で取得します。
		/// </summary>
		public override long Length {
			get { return innerStream.Length; }
		}
		/// <summary>
		/// ストリームの現在の位置を取得または設定します。
		/// </summary>
		public override long Position {
			// Position maps straight onto the buffer, even in write mode where Seek is refused.
			get { return innerStream.Position; }
			set { innerStream.Position = value; }
		}
		/// <summary>
		/// 読み取りモードでＦＴＰファイルストリームを開きます。
		/// </summary>
		/// <param name="Stream">ファイルの内容を格納したストリーム</param>
		internal FileStream( global::System.IO.MemoryStream Stream ) {
			this.innerStream = Stream;
			this.canRead = true;
			this.canWrite = false;
			// The buffer is rewound because Download leaves it positioned at its end.
			this.innerStream.Position = 0;
		}
		/// <summary>
		/// 書き込みモードでＦＴＰファイルストリームを開きます。
		/// </summary>
		/// <param name="file">書き込み先のファイル</param>
		internal FileStream( FileInfo file ) {
			// Write mode starts with an empty buffer; innerFile is the target that Close uploads
			// to.
			this.innerStream = new global::System.IO.MemoryStream();
			this.innerFile = file;
			this.canRead = false;
			this.canWrite = true;
		}
		/// <summary>
		/// 現在のストリーム内の位置を設定します。
		/// </summary>
		/// <param name="offset">origin からのバイト オフセット。</param>
		/// <param name="origin">新しい位置を取得するために使用する参照ポイント。</param>
		/// <returns>オフセットを origin パラメータで計算された後の、現在のストリーム内の新しい位置。</returns>
		public override long Seek( long offset, global::System.IO.SeekOrigin origin ) {
			if ( this.CanSeek )
				return innerStream.Seek( offset, origin );
			throw new NotSupportedException();
		}
		/// <summary>
		/// 現在のストリームの長さを設定します。
		/// </summary>
		/// <param name="value">現在のストリームの望ましい長さ。</param>
		public override void SetLength( long value ) {
			// The length is set by the downloaded content and changes only through Write.
			throw new NotSupportedException();
		}
		/// <summary>
		/// ストリームから、バイト シーケンスを読み込み、読み取ったバイト数分だけストリーム内の位置を進めます。
		/// </summary>
		/// <param name="buffer">データを格納するバッファ。</param>
		/// <param name="offset">データの格納開始位置とするバイト オフセットバッファ。 </param>
		/// <param name="count">現在のソースから読み込む最大のバイト数。</param>
		/// <returns>バッファに読み込まれた総バイト数。</returns>
		public override int Read( byte[] buffer, int offset, int count ) {
			if ( this.CanRead )
				return innerStream.Read( buffer, offset, count );
			throw new NotSupportedException();
		}
		/// <summary>
		/// バッファからストリームにバイトのシーケンスを書き込み、書き込んだバイト数分だけストリーム内の位置を進めます。
		/// </summary>
		/// <param name="buffer">ストリームに書き込むデータを格納しているバッファ。</param>
		/// <param name="offset">ストリームへのコピーを開始する、バッファ内のオフセット。</param>
		/// <param name="count">ストリームに書き込むバイト数。 </param>
		public override void Write( byte[] buffer, int offset, int count ) {
			if ( this.CanWrite )
				innerStream.Write( buffer, offset, count );
			else throw new NotSupportedException();
		}
		/// <summary>
		/// 現在のストリームを閉じて、現在のストリームに関連付けられているすべてのリソース (ソケットおよびファイル ハンドルなど) を解放します。
		/// </summary>
		public override void Close() {
			// Stream.Dispose calls Close, so a using block over an OpenWrite stream triggers the
			// upload here.
			if ( this.canWrite )
			{
				global::System.IO.MemoryStream TargetStream = new global::System.IO.MemoryStream();
				// WriteTo copies the whole buffer whatever the Position, so the copy holds every
				// written byte and is rewound to 0 for the upload.
				innerStream.WriteTo( TargetStream );
				TargetStream.Position = 0;
				// canWrite is cleared before the upload, so a second Close, or a Close after a
				// failed upload, never uploads again.
				this.canWrite = false;
				innerFile.Upload( TargetStream );
			}
			// The buffer is released in both modes.
			innerStream.Close();
		}
	}
}
