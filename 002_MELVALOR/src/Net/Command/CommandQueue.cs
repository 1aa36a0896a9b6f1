/*
 * A first-in, first-out queue of FtpCommand objects that several threads may share: Enqueue
 * appends, Dequeue takes the oldest, and Count reports the size.
 */
using System;
using System.Collections;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// FTPコマンドのキューです。
    /// </summary>
    internal class CommandQueue
    {
        /// <summary>
        /// コマンドを格納するリストです。
        /// </summary>
        private ArrayList commands;

        public int Count {
            get {
                lock (commands) { return commands.Count; }
            }
        }

        public CommandQueue()
        {
            // The Synchronized wrapper makes single calls atomic; the lock statements on that same
            // object also cover multi-step sequences.
            commands = ArrayList.Synchronized(new ArrayList());
        }

        /// <summary>
        /// FTPコマンドをキューに追加します。
        /// </summary>
        /// <param name="command">FTPコマンドのオブジェクトを指定します。</param>
        public void Enqueue(FtpCommand command)
        {
            lock (commands) { commands.Add(command); }
        }

        /// <summary>
        /// キューからFTPコマンドを取り出します。
        /// </summary>
        /// <returns>キューからFTPコマンドのオブジェクトを返します。</returns>
        /// <exception cref="InvalidOperationException">キューが空の時</exception>
        public FtpCommand Dequeue()
        {
            FtpCommand command;

            lock (commands)
            {
                // Check, read and remove happen under one lock, so two threads cannot take the
                // same command; an empty queue throws instead of returning null.
                if (commands.Count == 0) { throw new InvalidOperationException(); }

                command = (FtpCommand)commands[0];
                commands.RemoveAt(0);
            }

            return command;
        }
    }
}
