/*
 * Builds a directory fetch from a data command and a LIST download, and returns the downloaded
 * text to the base class as the listing to read into the cache.
 */
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// LISTコマンドでリストを受信し、その結果をキャッシュへ読み込みます。
	/// </summary>
	internal class ListCommand : FileCommand
	{
		private readonly ListDownload m_list;

		public ListCommand(DataCommand dataCommand, IPath path, DirectoryCache cache, DebugLogger logger) : base(path, cache, logger) {
			m_list = new ListDownload(dataCommand, path);
			AddCommand(dataCommand);
			AddCommand(m_list);
		}

		protected override string GetTransferTarget() {
			return m_list.Text;
		}
	}
}
