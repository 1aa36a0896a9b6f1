using System.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// ダウンロードしたデータを保持します。
	/// </summary>
	internal partial class DownloadStream : FtpCommand
	{
		/// <summary>
		/// データコマンドと対象のパスを指定して生成します。
		/// </summary>
		/// <param name="dataCommand">データコネクションを扱うコマンド</param>
		/// <param name="path">ダウンロードするパス</param>
		public DownloadStream(DataCommand dataCommand, IPath path) {
			m_dataCommand = dataCommand;
			m_stream = new MemoryStream();
			m_path = path;
		}
	}
}
