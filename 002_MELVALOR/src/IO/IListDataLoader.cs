namespace MELVALOR.IO
{
	/// <summary>
	/// サーバー上にあるファイルリストよりデータの取得を行うようなクラスの
	/// 実装ために使用します。
	/// </summary>
	public interface IListDataLoader {
		/// <summary>
		/// サーバー上のファイルリストから、フォルダ、ファイルのリスト（配列）を生成し、返します。
		/// </summary>
		/// <param name="StringData">サーバー上のファイルリスト</param>
		/// <returns>サーバー上のファイルリスト（配列）</returns>
		ListData[] GetDatas(string StringData);
	}
}
