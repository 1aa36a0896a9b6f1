using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// データを送信し、その結果をキャッシュへ読み込みます。
	/// </summary>
	internal partial class StoreCommand : FileCommand
	{
		private readonly UploadBuffer m_upload;

		public StoreCommand(DataCommand dataCommand, string command, bool addSuffix, IPath path, DirectoryCache cache, DebugLogger logger) : base(path, cache, logger) {
			if (addSuffix) {
				m_upload = new UploadBuffer(dataCommand, command + "R", path);
			} else {
				m_upload = new UploadBuffer(dataCommand, command, path);
			}
			AddCommand(dataCommand);
			AddCommand(m_upload);
		}

		protected override string GetTransferTarget() {
			return m_upload.Text;
		}
	}
}
