using System.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// アップロードするデータを保持します。
	/// </summary>
	internal partial class UploadBuffer : FtpCommand
	{
		/// <summary>
		/// データコマンド、送信するコマンド、対象のパスを指定して生成します。
		/// </summary>
		public UploadBuffer(DataCommand dataCommand, string command, IPath path) {
			m_dataCommand = dataCommand;
			m_buffer = new MemoryStream();
			m_path = path;
			m_command = command;
		}
	}
}
