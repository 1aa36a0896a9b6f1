/*
 * Succeeds without sending anything, yet Execute still marks it complete like any other command.
 */
namespace MELVALOR.Net.Command
{
    /// <summary>
    /// サーバーへ何も送信しないコマンドを表すクラスです。
    /// </summary>
    internal class EmptyCommand : FtpCommand
    {
        public EmptyCommand() {}

        protected override bool ExecuteCore()
        {
            return true;
        }
    }
}
