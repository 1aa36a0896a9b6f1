/*
 * Switches the data representation with TYPE: ASCII sends 'TYPE A', BINARY sends 'TYPE I', and
 * CommandOkay is the only reply taken as success.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// 転送タイプを変更するコマンドを扱うクラスです。
    /// </summary>
    internal class TransferTypeCommand : FtpCommand
    {
        /// <summary>
        /// データの転送タイプを表す値です。
        /// </summary>
        private readonly TransferTypes transferType;

        /// <summary>
        /// Typeコマンドのインスタンスを初期化します。
        /// </summary>
        /// <param name="type">データの転送タイプを表します。</param>
        public TransferTypeCommand(TransferTypes type)
        {
            transferType = type;
        }

        /// <summary>
        /// command starts empty and is filled only by the two cases of the switch.
        /// </summary>
        protected override bool ExecuteCore()
        {
            // コマンドの文字列
            string command = string.Empty;

            // コマンド処理を決める
            switch (transferType)
            {
                case TransferTypes.ASCII:
                    // データタイプがASCIIの場合
                    command = "TYPE A";
                    break;

                case TransferTypes.BINARY:
                    // データタイプがBINARYの場合
                    command = "TYPE I";
                    break;
            }

            // The server applies the chosen type to later data transfers on this control
            // connection.
            SendCommand(command);
            switch (response.Code)
            {
                case ReplyCode.CommandOkay:
                    // 成功した場合
                    return true;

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
