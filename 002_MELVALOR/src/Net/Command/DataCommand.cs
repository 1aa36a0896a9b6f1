/*
 * Base for commands that set up a data connection. A subclass's ExecuteCore stores the connection
 * in dataConnection and attaches HandleTransferStarted and HandleTransferCompleted to its progress
 * events. Those handlers re-raise the events as TransferStarted and TransferCompleted with this
 * command as the sender, so listeners subscribe once to the command instead of to the connection.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// データコネクションへの接続状態が必要なコマンドの抽象クラスです。
    /// </summary>
    internal abstract class DataCommand : FtpCommand
    {
        /// <summary>
        /// 送信データコネクションの接続完了イベントです。
        /// </summary>
        private InternalMessageHandler transferStarted;

        /// <summary>
        /// 送信データコネクションの接続完了イベントを取得します。
        /// </summary>
        public event InternalMessageHandler TransferStarted
        {
            // Synchronized accessors lock on this instance, so concurrent subscribe and
            // unsubscribe calls do not lose handlers.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { this.transferStarted += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { this.transferStarted -= value; }
        }

        /// <summary>
        /// 送信データコネクションを接続完了時のイベントを処理するメソッドです。
        /// </summary>
        /// <param name="args">TransferProgressArgsのインスタンスです。</param>
        protected virtual void OnTransferStarted(TransferProgressArgs args)
        {
            // イベント処理メソッドの呼び出し
            if (transferStarted != null) { transferStarted(this, args); }
        }

        /// <summary>
        /// 送信データコネクションの切断完了イベントです。
        /// </summary>
        private InternalMessageHandler transferCompleted;

        /// <summary>
        /// 送信データコネクションの切断完了イベントです。
        /// </summary>
        public event InternalMessageHandler TransferCompleted
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { this.transferCompleted += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { this.transferCompleted -= value; }
        }

        /// <summary>
        /// 送信データコネクションを切断完了時のイベントを処理するメソッドです。
        /// </summary>
        /// <param name="args">TransferProgressArgsのインスタンスです。</param>
        protected virtual void OnTransferCompleted(TransferProgressArgs args)
        {
            // イベント処理メソッドの呼び出し
            if (transferCompleted != null) { transferCompleted(this, args); }
        }

        /// データコネクションを取得します。
        /// データコネクションが接続されていない時はnullを返します。
        public MELVALOR.Net.DataConnection.DataTransfer DataConnection {
            get { return dataConnection; }
        }
        /// <summary>
        /// Null until a subclass's ExecuteCore assigns it; commands such as RetrieveCommand read it
        /// through DataConnection after this command has run.
        /// </summary>
        protected MELVALOR.Net.DataConnection.DataTransfer dataConnection;

        public DataCommand() {}

        /// <summary>
        /// データコネクションの接続完了イベントを処理するメソッドです。
        /// </summary>
        /// <param name="sender">イベントの送信元です。</param>
        /// <param name="args">転送の状態を保持するTransferProgressArgsのインスタンスです。</param>
        protected void HandleTransferStarted(object sender, TransferProgressArgs args)
        {
            // Drops the connection's sender and passes the same args on, so subscribers see the
            // command as the source.
            OnTransferStarted(args);
        }

        /// <summary>
        /// データコネクションの切断完了イベントを処理するメソッドです。
        /// </summary>
        /// <param name="sender">イベントの送信元です。</param>
        /// <param name="args">転送の状態を保持するTransferProgressArgsのインスタンスです。</param>
        protected void HandleTransferCompleted(object sender, TransferProgressArgs args)
        {
            // Same forwarding for the completion side; OnTransferCompleted is virtual, so a
            // subclass can override it to act before or instead of the subscribers.
            OnTransferCompleted(args);
        }
    }
}
