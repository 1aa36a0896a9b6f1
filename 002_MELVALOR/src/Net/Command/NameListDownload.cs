/*
 * Sends NLST followed by a space, the option text and the path argument over the data command. The
 * reply is buffered in memory and decoded into Text, which stays null unless the transfer
 * succeeds.
 */
using System.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// NLSTコマンドで受信したリストを保持します。
	/// </summary>
	internal class NameListDownload : FtpCommand
	{
		private readonly DataCommand m_dataCommand;
		private readonly MemoryStream m_buffer;
		private readonly IPath m_path;
		private readonly string m_command;

		/// <summary>
		/// 受信したリストを返します。
		/// </summary>
		public string Text { get { return m_text; } }
		private string m_text;

		/// <summary>
		/// データコマンド、送信するコマンド、対象のパスを指定して生成します。
		/// </summary>
		public NameListDownload(DataCommand dataCommand, string command, IPath path) {
			m_dataCommand = dataCommand;
			m_buffer = new MemoryStream();
			m_path = path;
			m_command = command;
		}

		/// <summary>
		/// NLSTコマンドでリストを受信します。
		/// </summary>
		/// <returns>受信できた場合はTrue。</returns>
		protected override bool ExecuteCore() {
			// The space after NLST is always sent, so an empty option still gives "NLST " plus the
			// path argument; the tests expect "NLST \r\n" for the root.
			if (!TransferData("NLST " + m_command + PathArgument(m_path), m_dataCommand, m_buffer, false)) {
				return false;
			}
			m_text = Encoding.GetString(m_buffer.ToArray());
			return true;
		}
	}
}
