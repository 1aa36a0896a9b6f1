using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// キャッシュを使ってファイルの情報を取得するコマンドの基底クラスです。
	/// </summary>
	internal abstract partial class FileCommand : CompositeCommand
	{
		/// <summary>
		/// 取得したファイル名を返します。
		/// </summary>
		public string FileName { get { return m_fileName; } }

		/// <summary>
		/// 対象のパス、キャッシュ、ロガーを指定して生成します。
		/// </summary>
		public FileCommand(IPath path, DirectoryCache cache, DebugLogger logger) : base(new FtpCommand[0]) {
			m_path = path;
			m_cache = cache;
			m_logger = logger;
		}

		/// <summary>
		/// キャッシュからファイル名を取得し、なければコマンドを実行してキャッシュを更新します。
		/// </summary>
		/// <returns>ファイル名を取得できた場合はTrue。</returns>
		protected override bool ExecuteCommand() {
			m_fileName = m_cache.GetContent(m_path);
			if (m_fileName != null) {
				return true;
			}
			if (!base.ExecuteCommand()) {
				return false;
			}
			m_logger.LogListData(GetTransferTarget());
			m_cache.Load(GetTransferTarget(), m_path);
			m_fileName = m_cache.GetContent(m_path);
			return m_fileName != null;
		}
	}
}
