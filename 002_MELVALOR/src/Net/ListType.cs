namespace MELVALOR.Net
{
	/// <summary>
	/// サーバーに求めるリストのタイプを表します。
	/// </summary>
	public enum ListType {
		/// <summary>
		/// 一般的なサーバーのファイルリストを同義語です。
		/// UNIXの場合は、"ls -l"コマンドのような出力となります。
		/// 必要であればCustomList.IListDataLoaderに対応する自作インターフェースを作ってくだ
		/// さい。このインターフェースはCustomListBaseから派生可能です。
		/// </summary>
		LIST,
		/// <summary>
		/// ファイル名のリストを取得します。フォルダからのデータは
		/// 取得できません。Windows IIS以外はワイルドカードが使用可能です。
		/// また初期状態のWindows IIS用のthttpdを除き、ファイル名はフルパスで送られます。
		/// サーバーに依存があるので不安定な部分があります。
		/// </summary>
		NLST,
		/// <summary>
		/// ファイルのリストを取得します。サーバー依存が大きいので正確に
		/// 動作しないこともあります。大きなリストを取得する場合は
		/// 時間がかかることがあります。
		/// </summary>
		NLSTExtend
	}
}
