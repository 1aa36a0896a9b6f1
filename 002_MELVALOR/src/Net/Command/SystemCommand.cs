/*
 * Sends SYST and keeps the trimmed text of the 215 reply line as SystemType, which stays null when
 * the command fails.
 */
using System;
using MELVALOR.Net.Command;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// SYSTコマンドのデータを取得します。
	/// </summary>
    class SystemCommand : FtpCommand
	{
		public string SystemType { get { return m_systemType; } }
		string m_systemType;

		public SystemCommand() {
		}

		protected override bool ExecuteCore() {
			string sendCommand = "SYST";
			SendCommand(sendCommand);
			switch (response.Code) {
				case ReplyCode.SystemTypeReply:
					m_systemType = response.GetLine((int)ReplyCode.SystemTypeReply).Trim();
					return true;
				// ResponseTimeout is a local code outside the server's reply codes, so it gets its
				// own message instead of the generic error built from the reply.
				case ReplyCode.ResponseTimeout:
					result = new FtpErrorException(response, sendCommand, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
					return false;
				default:
					result = new FtpErrorException(response, sendCommand);
					return false;
			}
		}
	}
}
