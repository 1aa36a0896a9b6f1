/*
 * Sets up an active-mode data connection. It asks the PortEntry for a listening connection on the
 * given local address and applies the buffer size to both directions. It then announces the
 * endpoint to the server with PORT, and on CommandOkay forwards the connection's progress events
 * through the DataCommand handlers.
 */
using System.Net;
using MELVALOR.Net.DataConnection;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// PORT実行のコマンドを表すクラスです。
    /// </summary>
    internal class ActivePortCommand : DataCommand
    {
        /// <summary>
        /// Source of the listening connection; TryOpenConnection on it yields null when no
        /// connection can be opened.
        /// </summary>
        private PortEntry portEntry;

        /// <summary>
        /// PORT実行コマンドで使用するIPアドレスです。
        /// </summary>
        private readonly IPAddress address;

        /// <summary>
        /// PORT実行時の送受信バッファのサイズを指定します。
        /// </summary>
        private int bufferSize;

        /// <summary>
        /// PORT実行時のデータコネクション受け入れのタイムアウト時間を取得又は設定します。
        /// </summary>
        private int acceptTimeout;

        /// <summary>
        /// PORT実行のコマンドのインスタンスを初期化します。
        /// </summary>
        /// <param name="entry">使用できるポート情報を指定します。</param>
        /// <param name="localAddress">PORT実行コマンドで使用するIPアドレスを指定します。</param>
        /// <param name="size">送受信バッファのサイズを指定します。</param>
        /// <param name="timeout">データコネクション受け入れのタイムアウト時間を指定します。</param>
        public ActivePortCommand(PortEntry entry, IPAddress localAddress, int size, int timeout)
        {
            portEntry = entry;
            address = localAddress;
            bufferSize = size;
            acceptTimeout = timeout;
        }

        protected override bool ExecuteCore()
        {
            // 待ち受けを開始できるポートを探す
            ActiveDataConnection connection = portEntry.TryOpenConnection(address);
            // A null connection ends the command by throwing; Execute catches any exception, so
            // the caller sees HasFailed with an UnknownReply result rather than a server reply.
            if (connection == null)
            {
                throw new ActivePortOpenException();
            }
            connection.SendBufferSize = bufferSize;
            connection.ReceiveBufferSize = bufferSize;
            // Stored before PORT is sent, so DataConnection is already set even when the server
            // rejects the command.
            dataConnection = connection;

            string command = "PORT " + connection.GetPortArgument();
            SendCommand(command);
            switch (response.Code)
            {
                case ReplyCode.CommandOkay:
                    // Handlers are attached only after the server accepts PORT; SendProgress feeds
                    // TransferStarted and ReceiveProgress feeds TransferCompleted.
                    dataConnection.SendProgress += new InternalMessageHandler(HandleTransferStarted);
                    dataConnection.ReceiveProgress += new InternalMessageHandler(HandleTransferCompleted);
                    return true;

                case ReplyCode.ResponseTimeout:
                    // サーバーからのレスポンスがなかった時
                    result = new FtpErrorException(response, command, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
                    return false;

                default:
                    result = new FtpErrorException(response, command);
                    return false;
            }
        }
    }
}
