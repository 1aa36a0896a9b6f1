using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// データを受信し、その結果をキャッシュへ読み込みます。
	/// </summary>
	internal partial class RetrieveCommand2 : FileCommand
	{
		private readonly DownloadStream m_download;

		public RetrieveCommand2(DataCommand dataCommand, IPath path, DirectoryCache cache, DebugLogger logger) : base(path, cache, logger) {
			m_download = new DownloadStream(dataCommand, path);
			AddCommand(dataCommand);
			AddCommand(m_download);
		}

		protected override string GetTransferTarget() {
			return m_download.Text;
		}
	}
}
