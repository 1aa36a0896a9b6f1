/*
 * Sends LIST for one path over the given data command, collects the reply bytes in a memory stream
 * and decodes them with the inherited Encoding into Text. Text stays null until ExecuteCore
 * succeeds; a failed transfer returns false and leaves it unset.
 */
using System.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// LISTコマンドで受信したリストを保持します。
	/// </summary>
	internal class ListDownload : FtpCommand
	{
		private readonly DataCommand m_dataCommand;
		private readonly MemoryStream m_stream;
		private readonly IPath m_path;

		/// <summary>
		/// 受信したリストを返します。
		/// </summary>
		public string Text { get { return m_text; } }
		private string m_text;

		/// <summary>
		/// データコマンドと対象のパスを指定して生成します。
		/// </summary>
		/// <param name="dataCommand">データコネクションを扱うコマンド</param>
		/// <param name="path">ダウンロードするパス</param>
		public ListDownload(DataCommand dataCommand, IPath path) {
			m_dataCommand = dataCommand;
			m_stream = new MemoryStream();
			m_path = path;
		}

		/// <summary>
		/// LISTコマンドでリストを受信します。
		/// </summary>
		/// <returns>受信できた場合はTrue。</returns>
		protected override bool ExecuteCore() {
			if (!TransferData("LIST" + PathArgument(m_path), m_dataCommand, m_stream, false)) {
				return false;
			}
			// ToArray copies every byte written so far, whatever the stream's current position.
			m_text = Encoding.GetString(m_stream.ToArray());
			return true;
		}
	}
}
