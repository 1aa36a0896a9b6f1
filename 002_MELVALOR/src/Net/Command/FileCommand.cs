/*
 * Looks up a file name for a path in a DirectoryCache and only runs the child commands when the
 * cache has no entry for it. After the children succeed, the data from GetTransferTarget is
 * logged, loaded into the cache under the path, and the name is read from the cache again.
 */
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// キャッシュを使ってファイルの情報を取得するコマンドの基底クラスです。
	/// </summary>
	internal abstract class FileCommand : CompositeCommand
	{
		/// <summary>
		/// 取得したファイル名を返します。
		/// </summary>
		public string FileName { get { return m_fileName; } }

		private readonly IPath m_path;
		private readonly DirectoryCache m_cache;
		private readonly DebugLogger m_logger;
		private string m_fileName;

		/// <summary>
		/// 対象のパス、キャッシュ、ロガーを指定して生成します。
		/// </summary>
		public FileCommand(IPath path, DirectoryCache cache, DebugLogger logger) : base(new FtpCommand[0]) {
			// The base gets an empty list, so any child commands must be added through AddCommand.
			m_path = path;
			m_cache = cache;
			m_logger = logger;
		}

		/// <summary>
		/// キャッシュからファイル名を取得し、なければコマンドを実行してキャッシュを更新します。
		/// </summary>
		/// <returns>ファイル名を取得できた場合はTrue。</returns>
		protected override bool ExecuteCore() {
			m_fileName = m_cache.GetContent(m_path);
			if (m_fileName != null) {
				return true;
			}
			if (!base.ExecuteCore()) {
				return false;
			}
			m_logger.LogListData(GetTransferTarget());
			// GetTransferTarget is called twice here, so a subclass must return the same data each
			// time; if the cache still has no entry afterwards, false is returned without setting
			// result.
			m_cache.Load(GetTransferTarget(), m_path);
			m_fileName = m_cache.GetContent(m_path);
			return m_fileName != null;
		}

		/// <summary>
		/// 転送で取得したデータを返します。
		/// </summary>
		protected abstract string GetTransferTarget();
	}
}
