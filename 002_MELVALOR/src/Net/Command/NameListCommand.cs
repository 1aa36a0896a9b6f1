/*
 * Works like the LIST variant but builds an NLST download. When addSuffix is set, an R is appended
 * to the option text, so "-al" becomes "-alR". The decoded listing is returned to the base class.
 */
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// NLSTコマンドでリストを受信し、その結果をキャッシュへ読み込みます。
	/// </summary>
	internal class NameListCommand : FileCommand
	{
		private readonly NameListDownload m_nameList;

		public NameListCommand(DataCommand dataCommand, string command, bool addSuffix, IPath path, DirectoryCache cache, DebugLogger logger) : base(path, cache, logger) {
			if (addSuffix) {
				m_nameList = new NameListDownload(dataCommand, command + "R", path);
			} else {
				m_nameList = new NameListDownload(dataCommand, command, path);
			}
			AddCommand(dataCommand);
			AddCommand(m_nameList);
		}

		protected override string GetTransferTarget() {
			return m_nameList.Text;
		}
	}
}
