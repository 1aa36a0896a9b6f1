/*
 * Base class for every command run over the FTP control connection. Execute runs at most once: it
 * stores the socket, timeout, encoding and session, calls the subclass's ExecuteCore, and turns
 * its result or any exception into HasFailed and Result. SendCommand writes one command line, then
 * ReceiveResponse reads and parses until the FtpResponse holds a completed reply, carrying
 * unparsed text over in pendingText. A missing reply becomes a ResponseTimeout code that
 * subclasses switch on. Sent and received text is queued in Messages and raised as events, and
 * TransferData and PathArgument give data-transfer commands a shared request sequence.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Text;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// FTPコマンドの実行を表す抽象クラスです。
    /// </summary>
    internal abstract class FtpCommand
    {
        /// <summary>
        /// FTPのメッセージの区切り記号です。
        /// </summary>
        private const string NewLine = "\r\n";

        /// <summary>
        /// データ受信用バッファのサイズです。
        /// </summary>
        private const int ReceiveBufferLength = 10 * 1024;

        /// <summary>
        /// メッセージ受信時のイベント処理メソッドです。
        /// </summary>
        private MessageReceiveHandler messageReceived;

        /// <summary>
        /// メッセージ受信時のイベントを取得します。
        /// </summary>
        internal event MessageReceiveHandler MessageReceived
        {
            // Synchronized accessors lock on the instance, so concurrent subscriptions are not
            // lost.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { this.messageReceived += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { this.messageReceived -= value; }
        }

        /// <summary>
        /// メッセージ受信時のイベントを発生させます。
        /// </summary>
        /// <param name="args">MessageArgsクラスのインスタンスです。</param>
        protected void RaiseMessageReceived(MessageArgs args)
        {
            // メッセージ格納用キューにイベント情報を格納します
            Messages.Enqueue(new MessageQueue.QueuedMessage(MessageQueue.QueuedMessage.MessageDirection.Received, args));

            // イベント処理メソッドの呼び出し
            if (messageReceived != null)
            {
                // Handlers run on the receiving thread, after the message has already been queued.
                messageReceived(this, args);
            }
        }

        /// <summary>
        /// メッセージ送信時のイベントを処理するメソッドです。
        /// </summary>
        private MessageSendHandler messageSent;

        /// <summary>
        /// メッセージ送信時のイベントを取得します。
        /// </summary>
        internal event MessageSendHandler MessageSent
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { this.messageSent += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { this.messageSent -= value; }
        }

        /// <summary>
        /// メッセージ送信時のイベントを発生させます。
        /// </summary>
        /// <param name="args">MessageArgsクラスのインスタンスです。</param>
        protected void RaiseMessageSent(MessageArgs args)
        {
            // メッセージ格納用キューにイベント情報を格納します
            Messages.Enqueue(new MessageQueue.QueuedMessage(MessageQueue.QueuedMessage.MessageDirection.Sent, args));

            // イベント処理メソッドの呼び出し
            if (messageSent != null)
            {
                // Runs before the bytes are written to the socket.
                messageSent(this, args);
            }
        }

        /// 送受信メッセージを格納するクラスのインスタンスです。
        public readonly MessageQueue Messages = new MessageQueue();

        /// <summary>
        /// コマンドの実行が完了したかどうかを取得します。
        /// </summary>
        public bool IsComplete { get { return isComplete; } }

        /// <summary>
        /// コマンドの実行が完了したかどうかを示す値です。
        /// </summary>
        private bool isComplete;

        /// <summary>
        /// コマンドの実行に失敗したかどうかを取得します。
        /// </summary>
        public bool HasFailed {
            get { return hasFailed; }
        }

        /// <summary>
        /// コマンドの実行に失敗したかどうかを示す値です。
        /// </summary>
        private bool hasFailed = false;

        /// <summary>
        /// サーバーとのコントロールコネクションを取得します。
        /// </summary>
        protected System.Net.Sockets.Socket Connection {
            // Null outside Execute, because Execute clears the socket when it finishes.
            get { return socket; }
        }

        /// <summary>
        /// コントロールコネクションを表すSocketクラスのオブジェクトです。
        /// </summary>
        private System.Net.Sockets.Socket socket;

        /// <summary>
        /// センドコマンドのタイムアウト時間を取得します。
        /// </summary>
        protected int Timeout {
            // ReceiveResponse treats this value as seconds of silence.
            get { return timeout; }
        }

        /// <summary>
        /// センドコマンドのタイムアウト時間を表す値です。
        /// </summary>
        private int timeout;

        /// <summary>
        /// コマンドの実行に失敗した時の理由を取得します。
        /// </summary>
        public FtpErrorException Result {
            get { return result; }
        }

        /// <summary>
        /// Quitコマンドかどうかを取得します。
        /// </summary>
        public virtual bool ClosesConnection {
            // ExitCommand overrides this to return true.
            get { return false; }
        }

        /// <summary>
        /// エンコード方式を取得します。
        /// </summary>
        protected System.Text.Encoding Encoding {
            get { return encoding; }
        }

        /// <summary>
        /// エンコード方式を表す値です。
        /// </summary>
        private System.Text.Encoding encoding;

        /// <summary>
        ///  受信済みでまだレスポンスとして処理していない文字列です。
        /// </summary>
        private string pendingText = string.Empty;

        /// コマンド実行の失敗時、その理由を格納したクラスのインスタンスです。
        protected FtpErrorException result;

        /// 前回受信したメッセージの情報を格納するクラスのインスタンスです。
        protected FtpResponse response;

        /// 現在のクライアント情報を格納するクラスのインスタンスです。
        protected DirectoryOptions session;

        public FtpCommand()
        {
            // Each command has its own response object, so replies never mix between commands;
            // within a command, subclasses call Reset before reusing it.
            this.response = new FtpResponse();
        }

        /// <summary>
        /// コントロールコネクションを指定してコマンドを実行します。
        /// </summary>
        /// <param name="connection">コマンドの実行に使用するコントロールコネクションです。</param>
        /// <param name="sendTimeout">センドコマンドのタイムアウト時間です。</param>
        /// <param name="textEncoding">エンコード方式を指定します。</param>
        /// <param name="options">現在のクライアント情報を指定します。</param>
        public void Execute(System.Net.Sockets.Socket connection, int sendTimeout, System.Text.Encoding textEncoding, DirectoryOptions options)
        {
            // A completed command is never run again, even when it failed.
            if (isComplete) { return; }

            // Context is held in fields for the duration of this run, so SendCommand and nested
            // RunCommand calls can use it.
            socket = connection; timeout = sendTimeout; encoding = textEncoding; session = options;

            try
            {
                // コマンド処理を実行する
                hasFailed = ! ExecuteCore();
            }
            catch
            {
                // Any exception from ExecuteCore, including parse errors and exceptions thrown on
                // purpose, ends as a failure with an UnknownReply result instead of reaching the
                // caller.
                hasFailed = true;
                result = new FtpErrorException(ReplyCode.UnknownReply, "コマンド処理が失敗しました。");
            }

            isComplete = true;
            // Dropping the socket reference after the run keeps a finished command from touching
            // the connection.
            socket = null;
        }

        /// <summary>
        /// 現在のコントロールコネクションと設定を使って別のコマンドを実行します。
        /// </summary>
        /// <param name="command">これから実行するコマンドを指定します。</param>
        protected void RunCommand(FtpCommand command)
        {
            // The nested command keeps its own response and result; the caller must read them from
            // that command.
            command.Execute(socket, timeout, encoding, session);
        }

        /// <summary>
        /// コマンドの送信とレスポンスの受信を行います。
        /// </summary>
        /// <param name="command">サーバーへ送信するコマンドを指定します。nullの場合は受信のみ行います。</param>
        /// <returns>コマンドの送受信に成功したらtrueを返します。</returns>
        protected bool SendCommand(string command)
        {
            return SendCommand(command, null);
        }

        /// <summary>
        /// コマンドの送信とレスポンスの受信を行います。
        /// </summary>
        /// <param name="command">サーバーへ送信するコマンドを指定します。nullの場合は受信のみ行います。</param>
        /// <param name="displayText">メッセージ送信イベントに渡す文字列を指定します。</param>
        /// <returns>コマンドの送受信に成功したらtrueを返します。</returns>
        protected bool SendCommand(string command, string displayText)
        {
            // コマンドの送信
            if (command != null)
            {
                // With a null command nothing is sent and only the next reply is read, as
                // TransferData does for the completion reply.
                WriteCommand(command, displayText);
            }

            // コマンドのレスポンスを受信する
            if (ReceiveResponse())
            {
                // レスポンスの受信に成功した場合
                return true;
            }

            // レスポンスの受信に失敗した場合、タイムアウトを設定する
            response = new FtpResponse(response, ReplyCode.ResponseTimeout); //Timeoutレスポンス情報を値として格納する

            // コマンド処理が失敗したことを示す値を返す
            return false;
        }

        /// <summary>
        /// コマンドをサーバーに送信します。
        /// </summary>
        /// <param name="command">送信するコマンドを指定します。</param>
        /// <param name="displayText">メッセージ送信イベントに渡す文字列を指定します。nullの場合は送信するコマンドを渡します。</param>
        private void WriteCommand(string command, string displayText)
        {
            // Embedded CR and LF are removed, so one call sends exactly one line; 'CWD a\r\nDELE
            // b' would otherwise reach the server as two commands.
            string text = command.Replace("\r", string.Empty).Replace("\n", string.Empty) + NewLine;

            // 送信したメッセージ情報をイベントに渡す
            if (displayText == null) { RaiseMessageSent(new MessageArgs(text, MessageTypes.Send)); }
            else { RaiseMessageSent(new MessageArgs(displayText + NewLine, MessageTypes.Send)); }

            // 送信メッセージをバイト配列に変換する
            byte[] data = encoding.GetBytes(text);

            // A send error is swallowed here; the failure shows up only through the reply wait
            // that follows.
            try
            {
                // 送信メッセージを送信する。
                socket.Send(data);
            }
            catch (System.Net.Sockets.SocketException)
            {
                // 送信エラーは無視する
            }
        }

        /// <summary>
        /// サーバーからコマンドへのレスポンスを受信します。
        /// </summary>
        /// <returns>レスポンスの受信に成功したらtrueを返します。</returns>
        private bool ReceiveResponse()
        {
            // 前回のメッセージから作成したレスポンスを格納する
            pendingText = response.Parse(pendingText, NewLine);
            // Text left over from an earlier read may already hold the whole reply, in which case
            // the socket is not read at all.
            if (0 < response.IncompleteCount) { return true; } // レスポンスの値が存在する場合は成功

            // 前回評価した未処理データの文字数
            int lastLength = 0;

            // 最後に受信した時刻を取得する
            DateTime lastReceived = DateTime.Now;

            // Polls the socket: it reads whatever is available and parses it, and otherwise sleeps
            // 5 ms. The wait ends on a completed reply, a lost connection or the timeout. The
            // timeout counts from the last received data, not from the start, so a slow but steady
            // reply is not cut off; at the timeout the wait still succeeds if all text is parsed
            // and a finished line exists.
            while (true)
            {
                // サーバーとの接続が確認できなくなったらエラーとして終了する
                if (socket.Connected == false) { return false; }

                // 最後に通信した時刻からセンドコマンドのタイムアウト時間を超えている場合
                if (lastReceived.AddSeconds(timeout) < DateTime.Now)
                {
                    // タイムアウトした場合
                    return pendingText.Length == 0 && 0 < response.IncompleteCount;
                }

                // サーバーに送られた情報がある場合
                if (socket.Available != 0)
                {
                    // 最終アクセス時刻を更新する。
                    lastReceived = DateTime.Now;

                    // 送信されてきた情報を文字列型に変換する
                    pendingText += ReceiveText();

                    // 直前に評価した未処理データの文字数と、現在の未処理データの文字数を比較して
                    // 文字数が一致していたら新規データの受信に戻る
                    while (lastLength != pendingText.Length)
                    {
                        // レスポンスのデータを評価する
                        lastLength = pendingText.Length;

                        // レスポンスの取得に成功していたら成功として処理を抜ける
                        pendingText = response.Parse(pendingText, NewLine);
                        // Parse takes one line per call, so the inner loop repeats until a call
                        // consumes nothing; for '220-Hi\r\n220 Ready\r\n' the first pass stores a
                        // continuing 220 line and the second completes it, making IncompleteCount
                        // 1.
                        if (0 < response.IncompleteCount) { return true; }
                    }
                }
                else
                {
                    // Subclasses can override OnIdle to do work while no data is waiting.
                    OnIdle();

                    // 処理の負荷軽減の為スリープを挟む
                    System.Threading.Thread.Sleep(5);
                }
            }
        }

        /// <summary>
        /// サーバーからのレスポンスを受信します。
        /// </summary>
        /// <returns>データの受信に失敗した場合には空の文字列が返ります。</returns>
        private string ReceiveText()
        {
            // 受信したデータを格納するバッファを作成します。
            byte[] buffer = new byte[ReceiveBufferLength];

            // 文字列型に変更したサーバーからの応答を格納するローカル変数
            string text;

            // Reads at most ReceiveBufferLength (10 * 1024) bytes per call and raises the received
            // text before returning it.
            try
            {
                // サーバーからのレスポンスを受信します。
                int length = socket.Receive(buffer);

                // 受信したデータを指定された形式の文字列に変換します。
                text = encoding.GetString(buffer, 0, length);

                // メッセージ受信イベントを発生させる
                RaiseMessageReceived(new MessageArgs(text, MessageTypes.Receive));
            }
            catch (SocketException)
            {
                // サーバーとの通信が切断された場合は空の文字列が返ります。
                text = string.Empty;
            }

            // 値を返します
            return text;
        }

        /// <summary>
        /// データコネクションを使うコマンドを送信し、転送の後で完了のレスポンスを受信します。
        /// </summary>
        /// <param name="command">サーバーへ送信するコマンドを指定します。</param>
        /// <param name="dataCommand">データコネクションを用意したコマンドを指定します。</param>
        /// <param name="stream">送信するデータ、または受信したデータを書き込むストリームを指定します。</param>
        /// <param name="upload">送信する場合はtrueを指定します。</param>
        /// <returns>転送に成功したらtrueを返します。</returns>
        protected bool TransferData(string command, DataCommand dataCommand, Stream stream, bool upload)
        {
            // Step one: the command must get a preliminary FileStatusOkay or
            // DataConnectionAlreadyOpen; any other code, including ResponseTimeout, fails before
            // the data connection is touched.
            SendCommand(command);
            if (response.Code != ReplyCode.FileStatusOkay && response.Code != ReplyCode.DataConnectionAlreadyOpen)
            {
                if (response.Code == ReplyCode.ResponseTimeout)
                {
                    result = new FtpErrorException(response, command, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
                }
                else
                {
                    result = new FtpErrorException(response, command);
                }
                return false;
            }

            // upload selects Send with the stream, otherwise Receive; both get the same timeout.
            // dataCommand must already have run, so its DataConnection is set.
            bool transferred = upload ? dataCommand.DataConnection.Send(stream, timeout) : dataCommand.DataConnection.Receive(stream, timeout);

            // 転送完了のレスポンスを受信する
            response.Reset();
            // Reset comes first: the preliminary reply is complete, so without it ReceiveResponse
            // would return at once and the completion reply would never be read.
            SendCommand(null);
            // Success needs both the transfer result and a ClosingDataConnection or
            // RequestedActionOkay reply.
            if (transferred && (response.Code == ReplyCode.ClosingDataConnection || response.Code == ReplyCode.RequestedActionOkay))
            {
                return true;
            }
            result = new FtpErrorException(response, command);
            return false;
        }

        /// <summary>
        /// カレントディレクトリから見たパスを、コマンドの引数として返します。
        /// </summary>
        /// <param name="path">引数にするパスを指定します。</param>
        /// <returns>先頭に空白を付けた引数。カレントディレクトリ自身の場合は空の文字列です。</returns>
        protected string PathArgument(IPath path)
        {
            // The leading space lets callers append the result straight to a verb, as in 'RETR' +
            // ' a.txt'; the current directory itself gives an empty string, leaving the verb
            // without an argument.
            if (path is DirectoryPath && path.Equals(session.CurrentPath)) { return string.Empty; }
            if (path is FilePath && path.Parent.Equals(session.CurrentPath)) { return " " + path.Name; }
            return " " + path.Path;
        }

        /// <summary>
        /// Returns false to mark failure; Result then holds whatever the subclass stored in result.
        /// </summary>
        protected abstract bool ExecuteCore();

        /// <summary>
        /// Called from the receive loop each time no data is waiting, just before the 5 ms sleep.
        /// </summary>
        protected virtual void OnIdle()
        {
        }
    }
}
