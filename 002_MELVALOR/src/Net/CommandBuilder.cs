/*
 * Builds the command objects that FtpClient submits, using settings it holds: connection mode,
 * buffer sizes, list format, NLST option, list cache and directory options. Each transfer command
 * it creates gets the current mode and buffer sizes. Its TransferStarted and TransferCompleted
 * events are hooked to handlers that add the reported bytes to running send and receive totals.
 * List commands wrap such a transfer command together with the shared list cache and logger. The
 * control connection must be assigned before an active-mode transfer command is built, because its
 * local address is read at that moment.
 */
using MELVALOR.IO;
using MELVALOR.Net.Command;
using MELVALOR.PathString;

namespace MELVALOR.Net {
	/// <summary>
	/// 送受信コマンドを生成するクラス
	/// </summary>
	internal class CommandBuilder {
		//=========================================================
		// コネクションモード
		//=========================================================

		private ConnectionModes _ConnectionMode;

		/// <summary>
		/// コネクションモードを取得または設定する
		/// </summary>
		public ConnectionModes ConnectionMode {
			get {return _ConnectionMode;}
			set {_ConnectionMode = value;}
		}



		//=========================================================
		// デフォルトポートエントリ
		//=========================================================

		private PortEntry _PortEntry;

		/// <summary>
		/// アクティブコネクションモード接続時のポートエントリ
		/// </summary>
		public PortEntry LocalPortEntry {
			get {return _PortEntry;}
		}



		//=========================================================
		// コネクション
		//=========================================================

		//FTPのマスタコネクション
		private ControlConnection _Connection = null;
		//FTPのマスタコネクションを設定
		public ControlConnection ControlConnection {
			// Write-only; FtpClient.Connect assigns the live connection here so that active-mode
			// commands can read its local address.
			set {_Connection = value;}
		}



		//=========================================================
		// 送受信バッファサイズ
		//=========================================================

		private int _SendBufferSize;
		/// <summary>
		/// データ送信時のバッファサイズを取得または設定する
		/// </summary>
		public int SendBufferSize {
			get {return _SendBufferSize;}
			set {_SendBufferSize = value;}
		}

		private int _ReceiveBufferSize;
		/// <summary>
		/// データ受信時のバッファサイズを取得または設定する
		/// </summary>
		public int ReceiveBufferSize {
			get {return _ReceiveBufferSize;}
			set {_ReceiveBufferSize = value;}
		}

		//デフォルトバッファサイズ
		public const int DefaultSendBufferSize	 = 2048;
		/// <summary>
		/// Initial chunk sizes handed to each transfer command until a caller changes
		/// SendBufferSize or ReceiveBufferSize.
		/// </summary>
		public const int DefaultReceiveBufferSize = 2048;


		//=========================================================
		// NLSTコマンドのオプション
		//=========================================================

		//listコマンド形式
		private ListType _ListType;

		public ListType ListFormat {
			get {return _ListType;}
			set {_ListType = value;}
		}

		//NLSTコマンドのオプション
		private string _NLSTCommandOption;
		//NLSTコマンドパラメータ保持
		public string NlstOption {
			// Passed unchanged to every NameListCommand this class creates; the constructor starts
			// it as -al.
			get {return _NLSTCommandOption;}
			set {_NLSTCommandOption = value;}
		}



		//=========================================================
		// 送受信データ長
		//=========================================================

		//送信データ長
		private long _SendDataLen;
		//送信データ長
		public long SendDataLength {
			// Running byte total increased by OnSendData; a caller can assign zero to restart
			// counting.
			get {return _SendDataLen;}
			set {_SendDataLen = value;}
		}

		//受信データ長
		private long _ReceiveDataLen;
		//受信データ長
		public long ReceiveDataLength {
			get {return _ReceiveDataLen;}
			// Running byte total increased by OnReceiveData; assigning zero restarts counting.
			set {_ReceiveDataLen = value;}
		}


		//=========================================================
		// ファイルリストキャッシュ
		//=========================================================

		private DirectoryCache _ListCache;

		/// <summary>
		/// ディレクトリリストのキャッシュを取得または設定する
		/// </summary>
		public DirectoryCache ListCache {
			get {return _ListCache;}
			set {_ListCache = value;}
		}


		//デバッグログ
		private DebugLogger _DebugLog;

		//フルパス指定禁止フラグ
		private DirectoryOptions _FtpEnvironment;


		/// <summary>
		/// インスタンスを初期化します
		/// </summary>
		/// <param name="PortEntry">アクティブコネクションモード接続時のポートエントリ</param>
		/// <param name="msglog">デバッグログ</param>
		/// <param name="env">FTP接続環境</param>
		public CommandBuilder(PortEntry PortEntry,DebugLogger msglog , DirectoryOptions env) {
			// Defaults are active mode, 2048-byte chunks and -al for NLST, plus a new empty list
			// cache that FtpClient.ListCacheSharing may later replace.
			_ConnectionMode		= ConnectionModes.Active;
			_PortEntry			= PortEntry;
			_SendBufferSize		= DefaultSendBufferSize;
			_ReceiveBufferSize	= DefaultReceiveBufferSize;

			_NLSTCommandOption			= "-al";

			_DebugLog			= msglog;

			_ListCache			= new DirectoryCache();

			// This is the same DirectoryOptions instance FtpClient holds, so later changes to
			// NoFullPathAccess are seen here without copying.
			_FtpEnvironment		= env;
		}

		/// <summary>
		/// コネクションモードに則ったデータ転送コマンドを返します
		/// </summary>
		/// <returns>データ転送コマンド</returns>
		internal DataCommand CreateTransferCommand() {
			// Active mode reads the local address of the control connection, so that connection
			// must be assigned and open first. A mode other than Active or Passive returns null
			// before any handler is hooked.
			DataCommand command = null;

			//コネクションモード
			switch(_ConnectionMode) {
				case ConnectionModes.Active :
					command = new ActivePortCommand(_PortEntry,_Connection.LocalEndPoint.Address,this._SendBufferSize,this._ReceiveBufferSize);
					break;
				case ConnectionModes.Passive :
					command = new PassiveCommand(this._SendBufferSize,this._ReceiveBufferSize);
					break;
				default	:
					return null;
			}

			// Every transfer command built here feeds the byte totals: TransferStarted adds to the
			// send total and TransferCompleted adds to the receive total.
			command.TransferStarted += new InternalMessageHandler(OnSendData);
			command.TransferCompleted += new InternalMessageHandler(OnReceiveData);

			return command;
		}


		//------------------------------------------------------------------------------------------
		// ファイルリスト取得コマンド
		//------------------------------------------------------------------------------------------

		//リスト形式に従ってディレクトリのリスト取得コマンドを生成する
		internal FileCommand CreateListCommand(DirectoryPath path) {

			// NLSTExtend and NLST differ only in the boolean passed to NameListCommand; LIST and
			// any other value fall back to ListCommand.
			switch(this._ListType) {
				case ListType.NLSTExtend	:
					return new NameListCommand(CreateTransferCommand(),this._NLSTCommandOption,true,path,this._ListCache,this._DebugLog);
				case ListType.NLST			:
					return new NameListCommand(CreateTransferCommand(),this._NLSTCommandOption,false,path,this._ListCache,this._DebugLog);
				case ListType.LIST			:
				default						:
					return new ListCommand(CreateTransferCommand(),path,this._ListCache,this._DebugLog);
			}
		}

		//リスト形式に従ってファイルのリスト取得コマンドを生成する
		internal FileCommand CreateNameListCommand(FilePath path) {

			// For a single file both NLST variants pass false, so the extended flag is never set
			// on this path.
			switch(this._ListType) {
				case ListType.NLST			:
				case ListType.NLSTExtend	:
					return new NameListCommand(CreateTransferCommand(),this._NLSTCommandOption,false,path,this._ListCache,this._DebugLog);
				case ListType.LIST			:
				default						:
					return new ListCommand(CreateTransferCommand(),path,this._ListCache,this._DebugLog);
			}
		}

		//------------------------------------------------------------------------------------------
		// パーミッション変更コマンド
		//------------------------------------------------------------------------------------------

		internal FtpCommand CreateChmodCommand(Permission permission, IPath path) {
			// Runs as one composite: first change to the parent directory, then send SITE CHMOD
			// with the bare name, so the name resolves in that directory. For a file a.txt this
			// produces CHMOD followed by the permission code and a.txt.
			FtpCommand changedir = new ChangeDirectory(path.Parent);
			string text = string.Concat("CHMOD ", permission.PermissionCode, " ", path.Name);
			FtpCommand chmod = new SiteCommand(text);
			FtpCommand[] commands = new FtpCommand[2];
			commands[0] = changedir;
			commands[1] = chmod;
			return new CompositeCommand(commands);
		}

		//------------------------------------------------------------------------------------------
		// ファイル情報取得前のディレクトリ移動コマンド
		//------------------------------------------------------------------------------------------

		internal FtpCommand CreateFileInfoCommand(DirectoryPath path) {
			// When full paths are not allowed, the directory is entered first so that later
			// commands can use names relative to it. Otherwise an EmptyCommand is returned, so the
			// caller always has a command to submit.
			if(_FtpEnvironment.NoFullPathAccess) {
				return new ChangeDirectory(path);
			}
			return new EmptyCommand();
		}

		/// <summary>
		/// Adds each reported byte count to the send total.
		/// </summary>
		private void OnSendData(object c, TransferProgressArgs e) {
			_SendDataLen += e.BytesTransferred;
		}

		/// <summary>
		/// Adds each reported byte count to the receive total.
		/// </summary>
		private void OnReceiveData(object c, TransferProgressArgs e) {
			_ReceiveDataLen += e.BytesTransferred;
		}
	}
}
