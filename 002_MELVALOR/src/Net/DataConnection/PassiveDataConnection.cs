/*
 * Connects out to the endpoint on which the server waits for a passive-mode transfer. The object
 * is ready from construction because nothing listens locally; Connect opens the socket and stream,
 * and Prepare only records that the connection is in use.
 */
using System.Net;
using System.Net.Sockets;

namespace MELVALOR.Net.DataConnection
{
	/// <summary>
	/// データコネクションをパッシブモードで行います。
	/// </summary>
    class PassiveDataConnection : DataTransfer
	{
		/// <summary>
		/// サーバーが接続を待っているポートなどが含まれているIPEndPoint
		/// </summary>
		IPEndPoint m_endPoint;

		/// <summary>
		/// IPEndPointを指定してインスタンスを生成します。
		/// </summary>
		/// <param name="endPoint">サーバーが接続を待っているポートなどが含まれているIPEndPoint</param>
		public PassiveDataConnection(IPEndPoint endPoint) {
			m_endPoint = endPoint;
			isReady = true;
			isConnected = false;
		}

		/// <summary>
		/// 指定したEndPointへ接続します。
		/// </summary>
		/// <returns>接続できた場合にTrue。</returns>
		public override bool Connect() {
			client = new TcpClient();
			try {
				client.Connect(m_endPoint);
			} catch {
				client.Close();
				client = null;
				return false;
			}
			stream = client.GetStream();
			return true;
		}

		/// <summary>
		/// 接続済みのフラグを立てます。
		/// </summary>
		/// <returns>無条件でTrueを返します。</returns>
		protected override bool Prepare() {
			isConnected = true;
			return true;
		}
	}
}
