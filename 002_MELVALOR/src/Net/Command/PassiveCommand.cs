/*
 * Sets up a passive-mode data connection. It sends PASV and reads the address and port from the
 * parenthesised numbers in the reply. It then connects a PassiveDataConnection there with the
 * configured buffer sizes and forwards its progress events through the DataCommand handlers.
 */
using System;
using System.Net;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// PASV実行のコマンドを表すクラスです。
    /// </summary>
    internal class PassiveCommand : DataCommand
    {
        /// <summary>
        /// PASV実行時の送信バッファのサイズを指定します。
        /// </summary>
        private int sendBufferSize;

        /// <summary>
        /// PASV実行時の受信バッファのサイズを指定します。
        /// </summary>
        private int receiveBufferSize;

        /// <summary>
        /// PASV実行のコマンドのインスタンスを初期化します。
        /// </summary>
        /// <param name="sendSize">送信バッファのサイズを指定します。</param>
        /// <param name="receiveSize">受信バッファのサイズを指定します。</param>
        public PassiveCommand(int sendSize, int receiveSize)
        {
            sendBufferSize = sendSize;
            receiveBufferSize = receiveSize;
        }

        protected override bool ExecuteCore()
        {
            string command = "PASV";

            //　コマンドを送信
            SendCommand(command);

            // レスポンスの値
            switch (response.Code)
            {
                case ReplyCode.EnteringPassiveMode:
                    {
                        // 新規データ通信用のアドレスとポート番号を表す文字を取得します
                        string enter_response = response.Text; //227 Entering passive mode (h1,h2,h3,h4,p1,p2)

                        // 括弧の中の文字列を取得する
                        string temp = enter_response.Substring(enter_response.IndexOf('(') + 1);
                        // Keeps the text between the first '(' and the next ')'; if no ')'
                        // follows, Substring throws and Execute reports a failure.
                        temp = temp.Substring(0, temp.IndexOf(')'));

                        // Six comma-separated numbers: four address bytes, then the port's high
                        // and low byte; p1=19 and p2=137 give 19*256+137 = 5001.
                        string[] data = temp.Split(',');

                        // データコネクション接続用IPAddress を作成
                        IPAddress ip = IPAddress.Parse(data[0].Trim() +"."+
                                       data[1].Trim() +"."+
                                       data[2].Trim() +"."+
                                       data[3].Trim());

                        // データコネクションの接続先ポートを作成
                        int port = int.Parse(data[4].Trim()) * 256 + int.Parse(data[5].Trim());

                        // データコネクションを用意
                        dataConnection = new MELVALOR.Net.DataConnection.PassiveDataConnection(new IPEndPoint(ip, port));
                        // Buffer sizes are set before Connect is called.
                        dataConnection.SendBufferSize = sendBufferSize;
                        dataConnection.ReceiveBufferSize = receiveBufferSize;

                        // 接続に失敗したらエラーを返す
                        if (dataConnection.Connect() == false)
                        {
                            // A failed connect is reported as LocalFailure, with no server reply
                            // passed in.
                            result = new FtpErrorException(ReplyCode.LocalFailure, "データコネクションの接続に失敗しました");
                            return false;
                        }

                        // Handlers are attached only after a successful connect; as in
                        // ActivePortCommand, SendProgress feeds TransferStarted and
                        // ReceiveProgress feeds TransferCompleted.
                        dataConnection.SendProgress += new InternalMessageHandler(HandleTransferStarted);
                        dataConnection.ReceiveProgress += new InternalMessageHandler(HandleTransferCompleted);
                        return true;
                    }

                case ReplyCode.ResponseTimeout:
                    // サーバーからのレスポンスがなかった時
                    result = new FtpErrorException(response, command, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
                    return false;

                default:
                    // それ以外の状態
                    result = new FtpErrorException(response, command);
                    return false;
            }
        }
    }
}
