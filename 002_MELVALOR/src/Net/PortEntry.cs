/*
 * Hands out local listening ports for active-mode data connections from an inclusive range,
 * cycling through it. NextPort advances a shared counter under a lock and wraps back to StartPort
 * after EndPort. TryOpenConnection uses it to try listening on one port after another until one
 * starts or the attempt limit is reached. Because all callers share the counter, concurrent
 * callers get different ports.
 */
using System;
using System.Net;
using MELVALOR.Net.DataConnection;

namespace MELVALOR.Net
{
    /// <summary>
    /// 接続待ち受けポートの管理を行います。
    /// </summary>
    public class PortEntry
    {
        /// <summary>
        /// 次に接続待ちを開始するポート番号を取得します。
        /// </summary>
        internal int NextPort()
        {
            int port;
            lock (m_lock)
            {
                port = m_curPort;
                m_curPort++;
                // EndPort itself is handed out: with the defaults 5000 to 10000, the call that
                // returns 10000 moves the counter to 10001, which wraps it back to 5000.
                if (EndPort < m_curPort)
                {
                    m_curPort = StartPort;
                }
            }
            return port;
        }
        private int m_curPort;
        private object m_lock;

        /// <summary>
        /// 接続待ち受けポートの開始番号を取得します。
        /// </summary>
        public int StartPort
        {
            get { return m_startPort; }
        }
        private readonly int m_startPort;

        /// <summary>
        /// 接続待ち受けポートの終了番号を取得します。
        /// </summary>
        public int EndPort
        {
            get { return m_endPort; }
        }
        private readonly int m_endPort;

        /// <summary>
        /// 待ち受けポートの再取得回数を取得または設定します。
        /// </summary>
        public int OpenRetryCount
        {
            get { return m_openPortRetryCount; }
            set { m_openPortRetryCount = value; }
        }
        private int m_openPortRetryCount;

        /// <summary>
        /// PortEntry クラスの新しいインスタンスを初期化します。
        /// </summary>
        internal PortEntry()
            : this(5000, 10000)
        {

        }

        /// <summary>
        /// 開始ポートと終了ポートを指定して、
        /// PortEntry クラスの新しいインスタンスを初期化します。
        /// </summary>
        /// <param name="StartPort">接続待ちポートの開始ポート番号を指定します。</param>
        /// <param name="EndPort">接続待ちポートの終了ポート番号を指定します。</param>
        public PortEntry(int StartPort, int EndPort)
        {
            // Both bounds are inclusive and must satisfy 1 <= StartPort <= EndPort <= 65535; a
            // one-port range such as 6000 to 6000 is accepted.
            if (EndPort < StartPort || StartPort < 1
                || 65535 < EndPort)
            {
                throw new Exception("接続待ちポートの設定が不適切です");
            }
            m_startPort = StartPort;
            m_endPort = EndPort;
            m_curPort = m_startPort;
            m_lock = new object();
            m_openPortRetryCount = 3;
        }

        /// <summary>
        /// 空いているポートで待ち受けを開始します。
        /// 開始できない場合はnullを返します。
        /// </summary>
        /// <param name="ip">待ち受けを行うIPアドレス</param>
        /// <returns>待ち受けを開始したデータコネクション</returns>
        internal ActiveDataConnection TryOpenConnection(IPAddress ip)
        {
            var firstPort = NextPort();
            var curPort = firstPort;
            int i = 0;
            // The do-while always makes at least one attempt, even when OpenRetryCount is zero or
            // negative.
            do
            {
                var endPoint = new IPEndPoint(ip, curPort);
                var port = new ActiveDataConnection(endPoint);
                if (port.Connect())
                {
                    return port;
                }
                curPort = NextPort();
                i++;
            }
            while (m_openPortRetryCount > i && curPort != firstPort);

            return null;
        }
    }
}
