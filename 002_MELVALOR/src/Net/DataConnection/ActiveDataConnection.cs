/*
 * Provides the listening side of an active-mode data connection. Connect opens a TcpListener on
 * the given endpoint and marks the object ready; Prepare then blocks until the server connects,
 * stops the listener and takes the stream. GetPortArgument formats that same endpoint as the
 * argument the server needs to reach it.
 */
using System.Net;
using System.Net.Sockets;

namespace MELVALOR.Net.DataConnection
{
	/// <summary>
	/// データコネクションをアクティブモードで行います。
	/// </summary>
    class ActiveDataConnection : DataTransfer
	{
		/// <summary>
		/// 待ち受けを行うEndPoint。
		/// </summary>
		IPEndPoint m_endPoint;

		/// <summary>
		/// 待ち受けを行うTcpListener。
		/// </summary>
		TcpListener m_tcpListener;

		/// <summary>
		/// 待ち受けを行うエンドポイントを指定し、生成します。
		/// </summary>
		/// <param name="endPoint">待ち受けを行うエンドポイント</param>
		public ActiveDataConnection(IPEndPoint endPoint) {
			m_endPoint = endPoint;
			isConnected = false;
		}

		/// <summary>
		/// TcpListenerによる指定したポート、EndPointでの待ち受けを開始します。
		/// </summary>
		/// <returns>待ち受けを開始できた場合にTrue。</returns>
		public override bool Connect() {
			m_tcpListener = new TcpListener(m_endPoint);
			try {
				m_tcpListener.Start();
			} catch (SocketException) {
				// False lets PortEntry.TryOpenConnection move on to another port.
				return false;
			}
			isReady = true;
			return true;
		}

		/// <summary>
		/// サーバーからの接続を待ちます。
		/// </summary>
		/// <returns>接続されるまで、スレッドはBlockされます。</returns>
		protected override bool Prepare() {
			client = m_tcpListener.AcceptTcpClient();
			// The listener stops after the first accepted client, so each instance serves one
			// transfer.
			m_tcpListener.Stop();
			stream = client.GetStream();
			isConnected = true;
			return true;
		}

		/// <summary>
		/// クライアントが接続を待っているIPアドレスとポートを、RFC959で定められた文字列形式に変換して返します。
		/// </summary>
		/// <returns>IPアドレスとポートを、RFC959で定められた文字列</returns>
		public string GetPortArgument() {
			byte[] ipByte = m_endPoint.Address.GetAddressBytes();
			string argument = ipByte[0].ToString() + ",";
			argument += ipByte[1].ToString() + ",";
			argument += ipByte[2].ToString() + ",";
			argument += ipByte[3].ToString() + ",";
			// The port is split into high and low bytes: port 5001 gives 5001/256 = 19 and 5001 -
			// 19*256 = 137, so the argument ends with 19,137.
			argument += (m_endPoint.Port / 256).ToString() + ",";
			argument += (m_endPoint.Port - ((m_endPoint.Port / 256) * 256)).ToString();
			return argument;
		}
	}
}
