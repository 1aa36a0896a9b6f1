/*
 * Public FTP client. The constructor builds one shared set of helpers: a message log, a debug
 * logger, directory options and a command builder. Connect creates a ControlConnection, copies the
 * timeout, keep-alive interval and encoding into it, opens the socket and runs the logon sequence.
 * Every command goes through Execute, which blocks until the connection's thread finishes it.
 * Connection settings are stored here and pushed to a live connection, and builder settings are
 * forwarded to the builder.
 */
using System;

using System.Net;
using System.Threading;
using System.Text;
using System.Runtime.CompilerServices;

using MELVALOR.IO;
using MELVALOR.PathString;
using MELVALOR.Net.Command;

namespace MELVALOR.Net {
	/// <summary>
	/// FTPクライアント
	/// </summary>
	public class FtpClient {
		//==============================================
		// プロパティ
		//==============================================

		//==============================================
		//コマンドリスト
		private CommandList _CommandList;
		public CommandList CommandList {
			get {return _CommandList;}
		}


		//==============================================
		// イベントハンドラ宣言

		public event MessageReceiveHandler MessageReceive;

		protected virtual void OnMessageReceive(MessageArgs e) {
			if(MessageReceive != null)
				MessageReceive(this, e);
		}

		public event MessageSendHandler MessageSend;

		protected virtual void OnMessageSend(MessageArgs e) {
			if(MessageSend != null)
				MessageSend(this, e);
		}

		//       接続開始
		public event EventHandler ConnectionOpening;

		protected virtual void OnConnectionOpening(EventArgs e) {
			if(ConnectionOpening != null)
				ConnectionOpening(this,e);
		}


		//       接続完了
		public event EventHandler ConnectionOpened;

		protected virtual void OnConnectionOpened(EventArgs e) {
			if(ConnectionOpened != null)
				ConnectionOpened(this,e);
		}

		//       切断
		public event EventHandler ConnectionClosed;

		protected virtual void OnConnectionClosed(EventArgs e) {
			if(ConnectionClosed != null)
				ConnectionClosed(this,e);
		}


		//==============================================
		private readonly IFtpLogon _ServerLogon;
		internal IFtpLogon Logon {
			get {return _ServerLogon;}
		}


		//==============================================
		//保持サーバーアドレス
		private readonly System.Net.IPEndPoint _ServerAddress;
		internal System.Net.IPEndPoint ServerEndPoint {
			get {return _ServerAddress;}
		}

		//==============================================
		//デバッグ用ログ
		private readonly MessageLog _MessageLog;
		public MessageLog MessageLog {
			get {return _MessageLog;}
		}

		//==============================================
		//送受信クラス
		private readonly CommandBuilder _Builder;
		internal CommandBuilder Builder {
			get {return _Builder;}
		}

		//==============================================
		//対FTPサーバー通信クラス
		private ControlConnection _ConnectionHandler;


		//==============================================
		//コマンドユーザー送受信タイムアウト値
		private int _TimeOut;

		/// <summary>
		/// FTPサーバー応答のタイムアウト間隔を取得または設定する
		/// </summary>
		public int TimeOutInterval {
			get {return _TimeOut;}
			// In seconds. The value is stored here for the next Connect and, if a connection
			// exists, copied to it at once.
			set {
				_TimeOut = value;

				//オープン時に引き継ぎされるので弄る
				if(this._ConnectionHandler != null) {
					this._ConnectionHandler.TimeOutInterval = this._TimeOut;
				}
			}
		}
		//==============================================
		//連続送信間隔

		//Keep-Aliveメッセージ(No Operation)送信間隔
		private int _KeepAliveInterval;
		public int KeepAliveInterval {
			get {return _KeepAliveInterval;}
			// Seconds the message thread may sit idle before raising KeepAlive; the value is
			// stored for the next Connect and pushed to a live connection.
			set {
				_KeepAliveInterval = value;

				//オープン時に引き継ぎされるので弄りたおす
				if(this._ConnectionHandler != null)
					this._ConnectionHandler.KeepAliveInterval = this._KeepAliveInterval;
			}
		}

		//==============================================
		//ファイル名エンコード

		//コマンドライン用の初期化
		private Encoding _DefaultCommandEncoding;

		/// <summary>
		/// FTPサーバー上でのファイル名のエンコーディング方式を取得または設定する
		/// </summary>
		public string FileNameCharset {
			get {return _DefaultCommandEncoding.WebName;}
			// Encoding.GetEncoding throws for an unknown name, which leaves the previous encoding
			// in place; the getter returns WebName, which may differ from the name that was set.
			set {
				_DefaultCommandEncoding = Encoding.GetEncoding(value);

				//オープン時に引き継ぎされるので弄る
				if(this._ConnectionHandler != null)
					this._ConnectionHandler.TextEncoding = _DefaultCommandEncoding;
			}
		}

		//==============================================
		//セッションキープフラグ
		private bool _KeepAlive;
		/// <summary>
		/// Only decides whether an idle KeepAlive event sends a NOOP; the event itself keeps firing
		/// either way.
		/// </summary>
		public bool KeepAlive {
			get {return _KeepAlive;}
			set {_KeepAlive = value;}
		}

		//==============================================
		//接続中フラグ
		private bool _Connected;
		public bool Connected {
			get {return _Connected;}
		}

		//==============================================
		//システム名
		private string _SystemName;

		/// <summary>
		/// 接続されたFTPサーバーのシステム名を取得する
		/// </summary>
		public string SystemName {
			get {
				// Queried from the server on the first read while connected, then cached. Close
				// resets it to null, so the next connection asks again.
				if(this._SystemName == null && this._ConnectionHandler != null && this._Connected == true) {
					this._SystemName = this.QuerySystemName();
				}
				return this._SystemName;
			}
		}
		//==============================================
		//ファイルシステムキャッシュ有効期限
		private int _FileSystemCacheValidityInterval;
		public int FileSystemCacheValidityInterval {
			get {return _FileSystemCacheValidityInterval;}
			set {_FileSystemCacheValidityInterval = value;}
		}

		//==============================================
		//フルパス指定禁止
		private DirectoryOptions _FtpEnvironment;

		/// <summary>
		/// 送受信時のフルパス指定を禁止する
		/// </summary>
		public bool NoFullPathAccess {
			// Writes through to the shared DirectoryOptions, so the builder and the connection see
			// the change immediately.
			get {return _FtpEnvironment.NoFullPathAccess;}
			set {_FtpEnvironment.NoFullPathAccess = value;}
		}



		//==============================================
		//デバッグログ
		private DebugLogger _DebugLog;

		/// <summary>
		/// ログファイル名を取得または設定する。
		/// </summary>
		/// <remarks>
		/// nullを設定するとログを記録しない。
		/// </remarks>
		public string DebugLogFileName {
			get {return _DebugLog.LogFileName;}
			// Setting a name writes the version header, then the current charset. When the name is
			// null, both calls return without writing anything.
			set {
				_DebugLog.LogFileName = value;
				_DebugLog.LogInfo("FileNameCharset  -> " + this.FileNameCharset);
			}
		}

		//==============================================
		//リストデータローダー

		//リストデータローダー
		private IListDataLoader _ListDataLoader;

		public IListDataLoader ListDataLoader {
			get {return _ListDataLoader;}
			set {_ListDataLoader = value;}
		}

		//==============================================
		//コネクションモード

		/// <summary>
		/// データコネクションのプロトコルモードを取得または設定する
		/// </summary>
		public ConnectionModes ConnectionMode {
			get {return this._Builder.ConnectionMode;}
			set {this._Builder.ConnectionMode = value;}
		}

		//==============================================
		//リスト取得コマンド

		/// <summary>
		/// 送受信に使用するリスト引数の形式を取得または設定する
		/// </summary>
		public ListType ListType {
			get {return this._Builder.ListFormat;}
			set {this._Builder.ListFormat = value;}
		}

		//==============================================
		//ファイルリストキャッシュの有効期限

		/// <summary>
		/// ファイルのリストキャッシュの有効期限を取得または設定する
		/// </summary>
		public int ListCacheValidityInterval {
			// Lifetime of the builder's list cache; once the cache is shared through
			// ListCacheSharing, this affects every client that uses it.
			get {return this._Builder.ListCache.Lifetime;}
			set {this._Builder.ListCache.Lifetime = value;}
		}


		//==============================================
		//NLSTコマンドのパラメータ

		/// <summary>
		/// ファイルリスト取得用の引数を取得または設定する
		/// </summary>
		public string NLSTCommandOption {
			get {return this._Builder.NlstOption;}
			set {this._Builder.NlstOption = value;}
		}


		//==============================================
		//送信データ長

		/// <summary>
		/// データ送信量を取得または設定する
		/// </summary>
		public long SendDataLength {
			// Running totals kept by the builder's transfer handlers; assign zero to restart
			// counting.
			get {return this._Builder.SendDataLength;}
			set {this._Builder.SendDataLength = value;}
		}

		//==============================================
		//受信データ長

		/// <summary>
		/// データ受信量を取得または設定する
		/// </summary>
		public long ReceiveDataLength {
			get {return this._Builder.ReceiveDataLength;}
			set {this._Builder.ReceiveDataLength = value;}
		}

		//==============================================
		//送信バッファサイズ

		/// <summary>
		/// ファイルデータ送信のバッファサイズを取得または設定する
		/// </summary>
		public int SendBufferSize {
			// Read by the builder when it creates the next transfer command; transfers already
			// built keep the size they were given.
			get {return this._Builder.SendBufferSize;}
			set {this._Builder.SendBufferSize = value;}
		}


		//==============================================
		//受信バッファサイズ

		/// <summary>
		/// ファイルデータ受信のバッファサイズを取得または設定する
		/// </summary>
		public int ReceiveBufferSize {
			get {return this._Builder.ReceiveBufferSize;}
			set {this._Builder.ReceiveBufferSize = value;}
		}


		//==============================================
		//コンストラクタ
		//==============================================

		/// <summary>
		/// このクラスのコンストラクタ
		/// </summary>
		/// <param name="FtpLogon">ログオンシーケンスを定義するインターフェイス</param>
		/// <param name="Address">コネクションを行うサーバーのIPアドレス</param>
		/// <param name="Port">コネクションを行うサーバーのコネクションポート番号</param>
		/// <example>
		/// <code>FtpClient client = new FtpClient(new BasicFtpLogon("user" , "********") , IPAddress.Parse("10.0.2.2") , 21);</code>
		/// </example>
		public FtpClient(IFtpLogon FtpLogon, System.Net.IPAddress Address, int Port):this(FtpLogon, Address, Port, new PortEntry()) {
		}


		/// <summary>
		/// このクラスのコンストラクタ
		/// </summary>
		/// <param name="FtpLogon">ログオンシーケンスを定義するインターフェイス</param>
		/// <param name="Address">コネクションを行うサーバーのIPアドレス</param>
		/// <param name="Port">コネクションを行うサーバーのコネクションポート番号</param>
		/// <param name="LocalPortEntry">ポート番号空間を保持するオブジェクト</param>
		/// <example>
		/// <code>FtpClient client = new FtpClient(new BasicFtpLogon("user" , "********") , IPAddress.Parse("10.0.2.2") , 21 , new PortEntry());</code>
		/// </example>
		public FtpClient(IFtpLogon FtpLogon, System.Net.IPAddress Address, int Port, PortEntry LocalPortEntry) {

			//サーバーログオンクラス
			_ServerLogon	= FtpLogon;

			//サーバーアドレスリソース確立
			_ServerAddress = new IPEndPoint(Address,Port);

			//切断状態に設定
			_Connected = false;

			//メッセージログ
			_MessageLog = new MessageLog();

			//リストデータローダー
			_ListDataLoader = new UnixListDataLoader();

			//フルパス指定禁止フラグ初期化
			_FtpEnvironment = new DirectoryOptions();


			//キャッシュ有効時間
			this._FileSystemCacheValidityInterval	= 5;

			//基本コマンド送受信の待ち時間
			this._TimeOut							= 20;

			//キープアライブ送信間隔
			this._KeepAliveInterval					= 30;

			//エンコーディング初期化
			_DefaultCommandEncoding 				= System.Text.Encoding.GetEncoding("sjis");


			// Connect holds this lock for its whole run, so two concurrent calls cannot both
			// create a connection. The defaults set above are a cache interval of 5, a 20-second
			// timeout, a 30-second keep-alive interval and the sjis encoding for file names.
			_Lock			= new object();

			//送受信した内容をログに吐くオブジェクト初期化
			_DebugLog		= new DebugLogger();

			//送受信オブジェクト
			_Builder		= new CommandBuilder(LocalPortEntry,_DebugLog,_FtpEnvironment);

			//有効なFTPサーバコマンドを定義
			_CommandList 	= new CommandList(this);

			//システム名初期化
			_SystemName = null;

		}

		//==============================================
		//ログオンメソッド
		//==============================================

		/// <summary>
		/// FTPサーバーへ接続を試みる
		/// </summary>
		/// <remarks>
		/// Connectメソッドの戻り値ではなく、例外で処理を区別すること。
		/// ServerConnectException : サーバーへの接続失敗
		/// </remarks>
		/// <returns>処理成否</returns>
		public bool Connect() {
			// Returns false when already connected. A failed socket connect or a missing greeting
			// surfaces as ServerConnectException from Open, not as a false return.
			lock(_Lock) {
				//接続中かチェック
				if(this._Connected) return false;

				//接続開始通知
				OnConnectionOpening(System.EventArgs.Empty);

				//送受信初期化
				this._ConnectionHandler								= new ControlConnection(this._ServerAddress,this._MessageLog,this._DebugLog,this._FtpEnvironment);
				// Settings are copied in before Open, so the message thread uses them from the
				// first command onward.
				this._ConnectionHandler.TimeOutInterval				= this._TimeOut;
				this._ConnectionHandler.KeepAliveInterval			= this._KeepAliveInterval;
				this._ConnectionHandler.TextEncoding				= this._DefaultCommandEncoding;

				//FTPサーバのコマンド送受信時に捕捉してみる
				this._ConnectionHandler.MessageSent		+= new MessageSendHandler(OnConnectionMessageSend);
				this._ConnectionHandler.MessageReceived		+= new MessageReceiveHandler(OnConnectionMessageReceive);
				this._ConnectionHandler.KeepAlive		+= new EventHandler(OnConnectionKeepAlive);

				//送受信クラスのマスタコネクションに対FTPサーバ通信クラスのインスタンスを代入
				this._Builder.ControlConnection = this._ConnectionHandler;


				// Open returns the greeting, which the logon command uses as its first response;
				// for example, a 220 reply leads BasicFtpLogon to send USER.
				string response = this._ConnectionHandler.Open();
				//サーバへの接続完了
				this._Connected = true;

				//ログオンシーケンス初期化
				this._ServerLogon.Initialize();

				//ログオンシーケンスコマンド生成
				LogonCommand	command = new LogonCommand(this._ServerLogon,response);
				// A one-element sequence; each step is submitted in order, and any failure stops
				// the loop.
				FtpCommand[] commandseq = {command};


				//ログオンシーケンス
				foreach(FtpCommand tmpsequence in commandseq) {
					//送信・受信完了を確認
					//失敗時は強制切断
					_ConnectionHandler.Submit(tmpsequence);

					//失敗したら切断
					if(tmpsequence.HasFailed) {
						// Close runs while _Connected is still true, so it sends the exit command
						// and releases the socket before false is returned.
						this.Close();
						this._Connected = false;
						return false;
					}
				}

				//接続完了通知
				OnConnectionOpened(System.EventArgs.Empty);

				//カレントディレクトリ取得
				PrintWorkingDirectory pwdcommand = new PrintWorkingDirectory();
				// Asks the server for the working directory once logged on; Connect returns true
				// whatever this command's HasFailed reports.
				this.Execute(pwdcommand);

				return true;
			}

		}

		//==============================================
		//Closeメソッド
		//==============================================

		/// <summary>
		/// FTPサーバーへの接続を中断する
		/// </summary>
		public void Close() {
			// Does nothing when not connected. Errors from the exit command are ignored, so the
			// socket is still closed and the handlers removed if the server is gone.
			if(_Connected) {
				//切断命令の送受信
				try {
					ExitCommand message = new ExitCommand(this._ServerLogon);
					this._ConnectionHandler.Submit(message);
				} catch(Exception) {
				}

				//ソケットクローズ
				this._ConnectionHandler.CloseSocket();

				//イベントハンドラ解放
				this._ConnectionHandler.MessageSent -= new MessageSendHandler(OnConnectionMessageSend);
				// Removed so that a discarded connection no longer calls into this client.
				this._ConnectionHandler.MessageReceived -= new MessageReceiveHandler(OnConnectionMessageReceive);
				this._ConnectionHandler.KeepAlive -= new EventHandler(OnConnectionKeepAlive);



				//コネクションクラスとネットワークストリームを切断
				this._ConnectionHandler = null;

				// ConnectionClosed fires after the state is reset, so its handlers see Connected
				// as false.
				this._Connected		= false;
				OnConnectionClosed(System.EventArgs.Empty);

				this._SystemName		= null;
			}
		}

		//==============================================
		//リスト参照
		//==============================================

		/// <summary>
		/// ディレクトリリストキャッシュを共有する
		/// </summary>
		/// <param name="baseclient">ディレクトリリストキャッシュ共有を同期する基盤クライアント</param>
		public void ListCacheSharing(FtpClient baseclient) {
			//キャッシュ共有
			this._Builder.ListCache = baseclient._Builder.ListCache;

		}

		/// <summary>
		/// ディレクトリリストキャッシュを削除する
		/// </summary>
		public void ListCacheRefresh() {
			// Clears the cache object itself, so every client sharing it through ListCacheSharing
			// loses its listings too.
			this._Builder.ListCache.Clear();
		}

		/// <summary>
		/// 指定したパスのリストキャッシュを無効化する
		/// </summary>
		/// <param name="path">無効化するパス</param>
		internal void InvalidateListCache(IPath path) {
			// A non-root directory also drops its parent's listing, because that listing contains
			// the directory's own entry; removing /a/b/ also removes /a/.
			this._Builder.ListCache.Remove(path);
			//ディレクトリの場合は上位ディレクトリのキャッシュも無効化する
			if(path is DirectoryPath && !((DirectoryPath)path).IsRoot) {
				this._Builder.ListCache.Remove(path.Parent);
			}

		}

		/// <summary>
		/// 指定したディレクトリが存在するかを確認する。
		/// リストキャッシュに存在しない場合は通信を行って確認する。
		/// </summary>
		/// <param name="path">確認するディレクトリ</param>
		/// <returns>存在する場合はtrue</returns>
		internal bool FileExists(DirectoryPath path) {
			//リストキャッシュに存在すれば確認済み
			if(this._Builder.ListCache.GetContent(path) != null) {
				// A cached listing counts as proof of existence without contacting the server.
				// Otherwise a CWD is tried and its success is the answer; as a side effect, the
				// server's working directory moves there.
				return true;
			}
			ChangeDirectory  command = new ChangeDirectory(path);
			this.Execute(command);
			return !command.HasFailed;
		}

		/// <summary>
		/// コマンドをFTPサーバーへ送信する
		/// </summary>
		/// <param name="command">送信するコマンド</param>
		internal void Execute(FtpCommand command) {
			// Throws before submitting anything when there is no open session; otherwise blocks
			// until the message thread completes the command.
			if(this._ConnectionHandler == null || !this._Connected) {
				throw new InvalidOperationException("FTPセッションが確立していません");
			}
			this._ConnectionHandler.Submit(command);
		}


		//==============================================
		//QuerySystemName
		//==============================================

		internal string QuerySystemName() {
			SystemCommand command = new SystemCommand();
			this.Execute(command);
			return command.SystemType;
		}

		//FTPサーバへの送信メッセージ
		private void OnConnectionMessageSend(object sender , MessageArgs e) {
			OnMessageSend(e);
		}

		//FTPサーバからの受信メッセージ
		private void OnConnectionMessageReceive(object sender , MessageArgs e) {
			OnMessageReceive(e);
		}

		//キープアライブ間隔経過時
		private void OnConnectionKeepAlive(object sender , EventArgs e) {
			if(this._KeepAlive) {
				// This handler runs on the message thread while it holds the pipeline lock.
				// Submitting from there would wait on that same thread forever, so the NOOP is
				// sent from a new background thread.
				Thread thread = new Thread(new ThreadStart(SendNoOp));
				thread.IsBackground = true;
				thread.Start();
			}
		}

		//Keep-Aliveメッセージ送信
		private void SendNoOp() {
			NoOpCommand command = new NoOpCommand();
			//Closeで解放済みなら送信しない
			ControlConnection handler = this._ConnectionHandler;
			if(handler != null)
				handler.Submit(command);
		}

		private readonly object _Lock;
	}
}
