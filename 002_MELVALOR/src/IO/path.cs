namespace MELVALOR.IO
{
	/// <summary>
	/// パス操作のコレクションです。
	/// </summary>
	public class Path
	{
		/// <summary>
		/// セパレータ
		/// </summary>
		public static readonly char DirectorySeparatorChar = '/';

		/// <summary>
		/// 2 つの文字列を組み合わせて 1 つのパスにします。
		/// </summary>
		/// <param name="path1">結合する最初のパス。</param>
		/// <param name="path2">結合する 2 番目のパス。</param>
		/// <returns><paramref name="path2" /> がルート (たとえば、"\\") でない限り、<paramref name="path1" /> の末尾に <paramref name="path2" /> を付けたもの。その場合、<paramref name="path2" /> を返します。</returns>
		public static string Combine( string path1, string path2 ) {
			return System.IO.Path.Combine( path1, path2 );
		}
		/// <summary>
		/// 指定したファイルの名前から拡張子を返します。
		/// </summary>
		/// <param name="path">ファイルのパス情報。</param>
		/// <returns>ファイル名の拡張子を表す文字列。</returns>
		public static string GetExtension( string path ) {
			return System.IO.Path.GetExtension( path );
		}
		/// <summary>
		/// Pathのコンストラクタアクセスを禁止します。
		/// </summary>
		private Path() {
			
		}
	}
}
