/*
 * A thread-safe first-in, first-out record of the messages a command sends and receives.
 * FtpCommand adds a QueuedMessage, tagged Sent or Received, for each line it writes and each block
 * it reads, and a reader takes them out with Dequeue.
 */
using System.Collections;
using MELVALOR.IO;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// メッセージ格納用キューのクラス
    /// </summary>
    internal class MessageQueue
    {
        /// メッセージを格納するキューです。
        private Queue queue = Queue.Synchronized(new Queue());

        /// <summary>
        /// メッセージ数を取得します。
        /// </summary>
        public int Count {
            get {
                // Locking on the synchronized wrapper uses the same lock its own methods take.
                lock (queue) { return queue.Count; }
            }
        }

        /// <summary>
        /// キューにメッセージを追加する
        /// </summary>
        /// <param name="message">追加するメッセージ</param>
        public void Enqueue(QueuedMessage message)
        {
            queue.Enqueue(message);
        }

        /// <summary>
        /// キューからメッセージを取得・削除する
        /// </summary>
        /// <returns>取得したメッセージ</returns>
        public QueuedMessage Dequeue()
        {
            // Throws InvalidOperationException when empty, so check Count first.
            return (QueuedMessage)queue.Dequeue();
        }

        /// <summary>
        /// 格納するメッセージを含んだクラスの宣言
        /// </summary>
        public class QueuedMessage
        {
            /// <summary>
            /// 送受信した情報を判断する為の値を取得します。
            /// </summary>
            public readonly MessageDirection direction;

            /// <summary>
            /// 送受信したデータの情報を格納したクラスのインスタンスです。
            /// </summary>
            public readonly MessageArgs args;

            /// <summary>
            /// Pairs the direction with the event args that were raised for the message.
            /// </summary>
            public QueuedMessage(MessageDirection direction, MessageArgs args)
            {
                this.direction = direction;
                this.args = args;
            }

            /// <summary>
            /// データの送受信を見分ける為の値を表します。
            /// </summary>
            public enum MessageDirection
            {
                /// <summary>
                /// データの送信を示す値です。
                /// </summary>
                Sent = 0,

                /// <summary>
                /// データの受信を示す値です。
                /// </summary>
                Received = 1,
            }
        }
    }
}
