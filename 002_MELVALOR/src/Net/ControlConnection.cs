/*
 * Owns the control socket to the FTP server and a background thread that runs submitted commands
 * one at a time, in queue order. Submit can be called from any thread: it enqueues under the
 * pipeline lock, wakes the thread, and blocks on the completion lock until its command reports
 * IsComplete. The thread executes each command on the socket and forwards its messages to the
 * message log, the debug log and this class's events. It pulses waiters after each message and
 * after each command. An empty queue for the keep-alive interval raises KeepAlive, and the thread
 * ends after a command whose ClosesConnection is true.
 */
using System;
using System.Net.Sockets;
using System.Net;
using System.Text;
using System.Threading;
using System.Runtime.CompilerServices;

using MELVALOR.Net.Command;
using MELVALOR.PathString;

namespace MELVALOR.Net {
	
	/// <summary>
	/// 対FTPサーバー共通通信処理クラス
	/// 送受信スレッドの作成および、ネットワークストリームの管理を行う。
	/// </summary>
	internal class ControlConnection {
		//送受信時のイベント
		internal event MessageReceiveHandler MessageReceived;

		private void OnMessageReceived(MessageArgs e) {
			if(MessageReceived != null)
				MessageReceived(this,e);
		}

		internal event MessageSendHandler MessageSent;

		private void OnMessageSent(MessageArgs e) {
			if(MessageSent != null)
				MessageSent(this,e);
		}

		//キープアライブ間隔経過時
		public event EventHandler KeepAlive;

		private void OnKeepAlive(EventArgs e) {
			if(KeepAlive != null)
				KeepAlive(this,e);
		}


		//コンストラクタ
		public ControlConnection(System.Net.IPEndPoint addr, MessageLog msglog, DebugLogger debuglog , DirectoryOptions env) {
			_Address			= addr;
			_Pipeline			= new CommandQueue();
			_MessageLog			= msglog;

			//同期オブジェクト
			_PipelineSyncObj	= new Object();
			_CompletionSyncObj	= new Object();

			_DebugLog			= debuglog;

			_FtpEnvironment		= env;
		}

		//IPEndPointクラスのインスタンス
		private IPEndPoint _Address;

		//パイプライン
		private CommandQueue _Pipeline;

		//サーバーへのソケットコネクション
		private Socket _Socket;

		//受信のタイムアウト
		private int _Timeout;
		public int TimeOutInterval {
			get {return _Timeout;}
			set {_Timeout = value;}
		}

		//送受信スレッド
		private Thread _Thread;

		//送受信メッセージの記録
		private MessageLog _MessageLog;

		//キープアライブ送信間隔
		private int _KeepAliveInterval;
		public int KeepAliveInterval {
			get {return _KeepAliveInterval;}
			set {_KeepAliveInterval = value;}
		}

		/// <summary>
		/// ローカル側のエンドポイント
		/// </summary>
		public IPEndPoint LocalEndPoint {
			// Valid only after Open has created the socket; CloseSocket sets the socket back to
			// null.
			get {return (IPEndPoint)_Socket.LocalEndPoint;}
		}
						
		//FTPサーバーのデバッグログオブジェクト
		private DebugLogger _DebugLog;

		//同期オブジェクト
		private readonly Object _PipelineSyncObj;
		/// <summary>
		/// _PipelineSyncObj guards the queue and wakes the message thread; _CompletionSyncObj wakes
		/// callers blocked in Submit.
		/// </summary>
		private readonly Object _CompletionSyncObj;


		//内部デフォルト文字エンコード定義
		private Encoding _DefaultCommandEncoding;
		public Encoding TextEncoding {
			get {return _DefaultCommandEncoding;}
			set {_DefaultCommandEncoding = value;}
		}

		//フルパス指定禁止フラグ
		private DirectoryOptions _FtpEnvironment;

		//----------------------------------------------------------
		//内部
		//----------------------------------------------------------


		//接続オープンメソッド（Main)
		public string Open() {

			// IPv4 TCP only; if the connect fails, the socket is closed before
			// ServerConnectException is thrown.
			_Socket = new Socket(AddressFamily.InterNetwork , SocketType.Stream , ProtocolType.Tcp);

			try {
				_Socket.Connect(_Address);
			}
			catch(SocketException) {
				_Socket.Close();
				throw new ServerConnectException();
			}

			// A background thread, so an open connection does not keep the process alive.
			_Thread = new Thread(new ThreadStart(MessageThread));
			_Thread.IsBackground = true;
			_Thread.Name = "MELVALOR コネクションスレッド";
			_Thread.Start();


			//ここからメインスレッド
			ResponseCommand command = new ResponseCommand();
			// This first command only reads the server greeting; its text is returned to
			// FtpClient, which hands it to the logon command.
			Submit(command);

			if(command.HasFailed)
				throw new ServerConnectException();

			return command.Message;
		}

		
		//クローズメソッド（Main）
		public void CloseSocket() {
			//まず閉じてOSにメモリ開放発行
			if(_Socket != null) {
				_Socket.Close();
				_Socket = null;
			}
		}
		

		//パイプライン追加メソッド（Main)
		public void Submit(FtpCommand command) {

			//送信スレッド待機ロック
			Monitor.Enter(_PipelineSyncObj);
			//コマンド追加
			_Pipeline.Enqueue(command);
			//スレッド再開
			Monitor.PulseAll(_PipelineSyncObj);
			//待機ロック解除
			Monitor.Exit(_PipelineSyncObj);

			//メッセージスレッドがコマンドを完了するまで待機
			lock(_CompletionSyncObj) {
				// The loop rechecks IsComplete because the completion lock is also pulsed for
				// every message and for other callers' commands.
				while(!command.IsComplete)
					Monitor.Wait(_CompletionSyncObj);
			}
		}

		//メッセージスレッド
		private void MessageThread() {

			FtpCommand command;

			do {

				//待機ロック取得
				Monitor.Enter(_PipelineSyncObj);

				// Monitor.Wait gives up after KeepAliveInterval seconds with nothing queued and
				// raises KeepAlive on this thread while the pipeline lock is held; then waiting
				// resumes.
				while(_Pipeline.Count == 0)
				{
					//コマンド送信用パイプライン待機
					if(!Monitor.Wait(_PipelineSyncObj , new TimeSpan(0,0,0,_KeepAliveInterval))) {
						//キープアライブ通知
						OnKeepAlive(System.EventArgs.Empty);
					}
				}

				//ロックはずす
				Monitor.Exit(_PipelineSyncObj);
				
				//最初にたまってるコマンドを取り出します
				command = _Pipeline.Dequeue();
	
				//サイドイベントへ登録
				command.MessageSent += new MessageSendHandler(OnCommandMessageSent);
				// The handlers are attached only while this command runs and are removed right
				// after it finishes.
				command.MessageReceived	+= new MessageReceiveHandler(OnCommandMessageReceived);

				command.Execute(_Socket,this._Timeout,this._DefaultCommandEncoding,this._FtpEnvironment);

				command.MessageSent -= new MessageSendHandler(OnCommandMessageSent);
				command.MessageReceived -= new MessageReceiveHandler(OnCommandMessageReceived);

				//同期オブジェクトイベント発火
				Monitor.Enter(_CompletionSyncObj);
				// Wakes every blocked Submit caller; each one checks its own command's IsComplete.
				Monitor.PulseAll(_CompletionSyncObj);
				Monitor.Exit(_CompletionSyncObj);


			} while(command.ClosesConnection == false);
		}

		//FTPサーバへの送信系割り込みハンドラ
		private void OnCommandMessageSent(object command , MessageArgs e) {

			// Runs on the message thread: records the message, logs it, forwards it to FtpClient,
			// then wakes waiters.
			_MessageLog.Append(e);
			_DebugLog.LogSendMessage(e.Message);
			OnMessageSent(e);

			//待機中のスレッドを再開させる
			Monitor.Enter(_CompletionSyncObj);
			Monitor.PulseAll(_CompletionSyncObj);
			Monitor.Exit(_CompletionSyncObj);
		}

		//FTPサーバからの受信系割り込みハンドラ
		private void OnCommandMessageReceived(object command , MessageArgs e) {

			_MessageLog.Append(e);
			_DebugLog.LogReceiveMessage(e.Message);
			OnMessageReceived(e);

			//待機中のスレッドを再開させる
			Monitor.Enter(_CompletionSyncObj);
			Monitor.PulseAll(_CompletionSyncObj);
			Monitor.Exit(_CompletionSyncObj);
		}

	}
}
