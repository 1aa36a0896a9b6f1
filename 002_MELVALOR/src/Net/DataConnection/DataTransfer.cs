/*
 * Base class for one FTP data connection. Subclasses open the socket in Prepare and set
 * isConnected; this class then copies bytes between that socket and a caller's stream. Receive
 * reads from the network into the output stream until the server closes it, and Send writes the
 * input stream to the network until the input ends. Both raise progress events at most about every
 * 100 ms and report any remaining bytes at the end. Both disconnect before returning true or
 * false.
 */
using System;
using System.IO;
using System.Net.Sockets;

namespace MELVALOR.Net.DataConnection {
	/// <summary>
	/// データコネクションクラスのベース
	/// </summary>
	internal abstract class DataTransfer {
		//==============================================
		// イベントハンドラ
		//==============================================

		/// <summary>データ受信イベントハンドラ</summary>
		public event InternalMessageHandler ReceiveProgress;

		/// <summary>
		/// データ受信イベント
		/// </summary>
		/// <param name="e">イベント引数</param>
		protected virtual void OnReceiveProgress(TransferProgressArgs e) {
			if(ReceiveProgress != null)
				ReceiveProgress(this, e);
		}

		/// <summary>データ送信イベントハンドラ</summary>
		public event InternalMessageHandler SendProgress;

		/// <summary>
		/// データ送信イベント
		/// </summary>
		/// <param name="e">イベント引数</param>
		protected virtual void OnSendProgress(TransferProgressArgs e) {
			if(SendProgress != null)
				SendProgress(this, e);
		}

		//==============================================
		// プロパティ
		//==============================================

		//==============================================
		// 接続中フラグ

		/// <summary>
		/// 接続済かを示すフラグ
		/// </summary>
		public bool IsConnected {
			get {return isConnected;}
		}

		// 準備完了フラグ

		/// <summary>
		/// データ転送の準備が完了しているかを示すフラグ
		/// </summary>
		public bool IsReady {
			get {return isReady;}
		}

		// 切断フラグ

		/// <summary>
		/// データコネクションが切断済かを示すフラグ
		/// </summary>
		public bool IsClosed {
			get {return isClosed;}
		}

		//==============================================
		// 送信バッファサイズ

		private int _SendBufferSize = 2048;

		/// <summary>
		/// データを送信する時の送信バッファのサイズ
		/// </summary>
		public int SendBufferSize {
			get {return _SendBufferSize;}
			set {_SendBufferSize = value;}
		}

		//==============================================
		// 受信バッファサイズ

		private int _ReceiveBufferSize = 2048;

		/// <summary>
		/// データを受信する時の受信バッファのサイズ。
		/// </summary>
		public int ReceiveBufferSize {
			get {return _ReceiveBufferSize;}
			set {_ReceiveBufferSize = value;}
		}

		//==============================================
		// 内部メンバ
		//==============================================

		// 接続中フラグ
		protected bool isConnected;

		// 準備完了フラグ
		protected bool isReady;

		// 切断フラグ
		protected bool isClosed;

		// TCPクライアントのインスタンス
		protected TcpClient client = null;

		// TCPクライアントのデータストリームのインスタンス
		protected NetworkStream stream = null;

		//==============================================
		// コンストラクタ
		//==============================================

		/// <summary>
		/// このクラスのコンストラクタ
		/// </summary>
		public DataTransfer() {

		}

		//==============================================
		// 接続
		//==============================================

		/// <summary>
		/// データコネクションを接続します
		/// </summary>
		/// <returns>処理成否</returns>
		public abstract bool Connect();

		/// <summary>
		/// データ転送の準備を行います
		/// </summary>
		/// <returns>処理成否</returns>
		protected abstract bool Prepare();

		//==============================================
		// 切断子
		//==============================================
		protected bool Disconnect() {
			// Marks the connection closed first. The stream and client are closed only when a
			// client exists, and the method returns true in every case.
			isClosed = true;

			if(client != null) {
				stream.Close();
				client.Close();
			}
			client = null;
			isConnected = false;

			return true;
		}

		//==============================================
		// サーバーからクライアントへのデータ転送
		// (RETRコマンドなど)
		//==============================================
		/// <summary>
		/// 指定したストリームにデータを転送します
		/// </summary>
		/// <param name="outputstream">データの書き出し先ストリーム</param>
		/// <param name="timeout">タイムアウト秒数</param>
		/// <returns>処理成否</returns>
		public bool Receive(Stream outputstream,int timeout) {
			// Prepare runs the subclass's connection setup. If it fails, or leaves isConnected
			// false, the connection is torn down and false is returned.
			if(!Prepare() || !isConnected) {
				Disconnect();
				return false;
			}
			if(isConnected) {
				//進捗状況割り込み用
				DateTime updatetime = DateTime.MinValue;
				// updatetime starts at MinValue so the first chunk is reported at once; donebytes
				// collects the bytes read since the last report.
				int donebytes = 0;

				//受信のタイムアウトを設定
				//タイムアウト＆バッファ設定
				client.ReceiveTimeout = timeout * 1000;
				// The timeout is given in seconds, so 20 becomes 20000 ms. The socket buffer is
				// four times the chunk size, so 2048 gives 8192.
				client.ReceiveBufferSize = _ReceiveBufferSize * 4;

				// バッファサイズ
				byte[] buf = new byte[_ReceiveBufferSize];

				int readlength;
				while(true) {
					try {
						// Read returns 0 once the server closes the data connection; the following
						// zero-length write copies nothing and the loop breaks right after.
						readlength = stream.Read(buf,0,buf.Length);

						//書き出し先へ転送
						outputstream.Write(buf,0,readlength);
					}
					catch {
						//通信異常、または書き出し先の異常
						Disconnect();

						// Any read or write error ends the transfer: the connection is closed,
						// what was already written is flushed, and false is returned.
						outputstream.Flush();
						return false;
					}

					if(readlength == 0)	
						break;

					donebytes += readlength;

					//進捗通知が必要かどうか
					if(updatetime < DateTime.Now) {
						// Reports come at most about once per 100 ms, with bytes accumulating in
						// between. For example, 2048-byte chunks arriving every 10 ms give a first
						// report of 2048 bytes, then reports of about 20480 bytes.
						OnReceiveProgress(new TransferProgressArgs(donebytes));

						donebytes = 0;
						updatetime = DateTime.Now.AddMilliseconds(100);
					}
				}
				if(donebytes != 0) {
					// Bytes read after the last report are sent here, so the event counts add up
					// to the whole transfer.
					OnReceiveProgress(new TransferProgressArgs(donebytes));
				}
			}

			//受信の切断
			Disconnect();

			//とりあえず外部出力ストリームにはフラッシュ
			outputstream.Flush();

			//正常終了
			return true;
		}

		//==============================================
		// クライアントからサーバーへのデータ転送
		// (STORコマンドなど)
		//==============================================

		/// <summary>
		/// 指定したストリームからデータを読み込み、サーバーへ転送します。
		/// </summary>
		/// <param name="inputstream">データ読み込み元のストリーム</param>
		/// <param name="timeout">タイムアウト秒数</param>
		/// <returns>処理成否</returns>
		public bool Send(Stream inputstream,int timeout) {
			// Same setup check as Receive: a failed Prepare or a missing connection ends the
			// upload with false.
			if(!Prepare() || !isConnected) {
				Disconnect();
				return false;
			}
			if(isConnected) {
				//進捗状況割り込み用
				DateTime updatetime = DateTime.MinValue;
				int donebytes = 0;

				//送信のタイムアウトを設定
				//タイムアウト＆バッファ設定
				client.SendTimeout = timeout * 1000;
				client.SendBufferSize = _SendBufferSize * 4;

				// バッファサイズ
				byte[] buf = new byte[_SendBufferSize];

				while(true) {
					int readlength;
					try {
						readlength = inputstream.Read(buf,0,buf.Length);
						// A zero-length read means the input stream is exhausted, which ends the
						// upload normally.
						if(readlength == 0)	
							break;

						stream.Write(buf,0,readlength);
					} catch {
						//通信異常、または読み込み元の異常
						Disconnect();

						// No flush is needed here, because the caller's stream is only read from.
						return false;
					}
	
					donebytes += readlength;

					//進捗通知が必要かどうか
					if(updatetime < DateTime.Now) {
						OnSendProgress(new TransferProgressArgs(donebytes));

						donebytes = 0;
						updatetime = DateTime.Now.AddMilliseconds(100);
					}

				}
				if(donebytes != 0) {
					// Bytes sent after the last report are reported here, so the totals stay
					// complete.
					OnSendProgress(new TransferProgressArgs(donebytes));
				}
			}

			//送信の切断
			Disconnect();

			//正常終了
			return true;
		}
	}
}
