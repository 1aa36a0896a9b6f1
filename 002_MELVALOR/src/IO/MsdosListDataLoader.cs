/*
 * Parses MS-DOS style FTP directory listings into ListData objects. GetDatas splits the text into
 * lines and passes each one to CreateData. CreateData uses RemoveDelimiter to cut three
 * space-separated tokens (date, time, and either <DIR> or a size) and treats the rest of the line
 * as the name. Lines that cannot be split or parsed are dropped rather than reported.
 */
using System;
using System.Text.RegularExpressions;
using System.Globalization;
using System.Collections;

namespace MELVALOR.IO
{
    /// <summary>
	/// リストの例：09-08-50 PM <DIR>          PHP5
	/// 					09-10-07 PM      ?             24 readme.txt
    /// </summary>
    public class MsdosListDataLoader : IListDataLoader
    {
		/// <summary>
		/// ファイルの日付が現在よりもこの分数以上進んでいた場合、
		/// エラーではなく、一年前のデータとして扱われます。
		/// </summary>
		private const int LimitMinutes = 60;
		/// <summary>
		/// FTPサーバから取得した文字列を<see cref="ListData" />クラスのインスタンスに変換します。
		/// </summary>
		/// <param name="StringData">FTPサーバから返ってきた文字列</param>
		/// <returns>取得した文字列を変換した<see cref="ListData" />クラスのインスタンスの配列</returns>
		/// <example>
		/// <code>
		/// ListData[] Datas = new MsdosListDataLoader().GetDatas( "09-08-50 PM <DIR>          PHP5\r\n09-10-07 PM      ?             24 readme.txt"  );
		/// </code>
		/// </example>
		public ListData[] GetDatas( string StringData ) {
            // Line endings are turned into \n first, so CRLF and LF input split the same way. A
            // trailing newline yields an empty last line; CreateData turns it into null and the
            // loop skips it.
            ArrayList ListDatas = new ArrayList();										// ストレージを動的確保
			String[] Datas = StringData.Replace( "\r\n", "\n" ).Split( '\n' );
            foreach ( String StringRange in Datas ) {
                ListData Data = this.CreateData( StringRange );						// CreateDataを呼んでListDataを作成
                if ( Data != null )
                    ListDatas.Add( Data );											// ArrayListにリストを登録
            }
            return ( ListData[] )ListDatas.ToArray( typeof( ListData ) );			// ArrayListを配列に
		}
		/// <summary>
		/// 一行分のリスト表記を，<see cref="ListData" />クラスのインスタンスに変換します。
		/// </summary>
		/// <param name="StringData">一行分のリスト表記</param>
		/// <returns> <see cref="ListData" />インスタンス</returns>
		private ListData CreateData( String StringData ) {
			ListData Data;
			String Rest;
			int i;
			String MonthDayTime;
			const Int32 FirstKirikabu = 3;
			DateTimeFormatInfo DateTimeFormat;
			String[] DateTimeFormats;

			String[] Datas = new String[ 4 ];
			try {
				Data = new ListData();
				Rest = StringData;
				// Each pass cuts one token off Rest. If any of the three tokens is the last thing
				// on the line, RemoveDelimiter sets Rest to null and the line is rejected, so a
				// valid line must have a name after the size column.
				for ( i = 0; i < FirstKirikabu; i++ ) {
					Datas[ i ] = this.RemoveDelimiter( ref Rest );
					if ( Rest == null )
						return null;
				}

				// Name
				Datas[ FirstKirikabu ] = Rest.TrimStart();
				// Only leading spaces are trimmed from the name, so names that contain spaces keep
				// them. A size column that is neither <DIR> (in any case) nor a number makes
				// Int64.Parse throw, and the outer catch returns null.
				if ( Datas[ 2 ].ToLower().Equals( "<dir>" ) ) {
					Data.IsDirectory = true;
					Data.Length = 0;
				}
				else {
					Data.IsDirectory = false;
					Data.Length = Int64.Parse( Datas[ 2 ] );
				}
				// The listing has no permission column, so every entry gets read, write and
				// execute for user, group and other.
				PermissionFlag User = PermissionFlag.Readable | PermissionFlag.Writable | PermissionFlag.Executable;
				PermissionFlag Group = PermissionFlag.Readable | PermissionFlag.Writable | PermissionFlag.Executable;
				PermissionFlag Other = PermissionFlag.Readable | PermissionFlag.Writable | PermissionFlag.Executable;
				Data.Permission = new Permission( User, Group, Other );
				MonthDayTime = Datas[ 0 ] + " " + Datas[ 1 ];
				DateTimeFormat = DateTimeFormatInfo.InvariantInfo;
				// 'AM' and 'PM' are literals joined directly to the minutes, so the time token
				// must look like 09:09PM. The formats are tried in order with the invariant
				// culture, and that token parses as 09:09.
				DateTimeFormats = new String[] { "MM'-'dd'-'yy hh':'mm'PM'", "MM'-'dd'-'yy hh':'mm'AM'" };
				try {
					Data.Date = DateTime.ParseExact( MonthDayTime, DateTimeFormats, DateTimeFormat, DateTimeStyles.None );
					// ParseExact treats PM only as literal text, so 12 hours are added here:
					// 09:09PM becomes 21:09.
					if ( Datas[ 1 ].EndsWith( "PM" ) )
						Data.Date = Data.Date.AddHours( 12 );
				}
				catch {
					// An unparseable date does not reject the line. It becomes DateTime.MinValue,
					// which the future-date check below never moves.
					Data.Date = DateTime.MinValue;
				}
				// 時刻表記の場合、未来の日付は一年前として扱う
				if ( MonthDayTime.IndexOf( ':' ) != -1 )
					if ( DateTime.Now.AddMinutes( MsdosListDataLoader.LimitMinutes ) < Data.Date )
						Data.Date = Data.Date.AddYears( -1 );
				Data.OwnerUser = String.Empty;
				Data.OwnerGroup = String.Empty;
				Data.Name = Datas[ FirstKirikabu ];
				return Data;
			}
			catch {
				// Any exception while building the entry marks the line as unparseable, and
				// GetDatas leaves it out.
				return null;
			}
		}
		/// <summary>
		/// 先頭の区切り文字を読み飛ばし、次の区切り文字までの文字列を切り出します。
		/// </summary>
		/// <param name="StringData">文字列。切り出した残りが設定され、区切り文字がなければnull。</param>
		/// <returns>切り出した文字列</returns>
		private String RemoveDelimiter( ref String StringData ) {
			// Walks the string once. Spaces before the first non-space are skipped, then
			// characters are collected up to the next space. For '  09:09PM  <DIR>' the result is
			// '09:09PM', and StringData becomes '  <DIR>'.
			String Result = string.Empty;
			bool HadChar = false;
			for ( int i = 0; i < StringData.Length; i++ ) {
				char c = StringData[ i ];
				if ( HadChar )
				{
					if ( c != ' ' )
						Result += c;
					else
					{
						// The remainder keeps the space that ended the token; the next call skips
						// it as a leading space.
						StringData = StringData.Substring( i );
						return Result;
					}
				}
				else if ( c != ' ' )
				{
					Result += c;
					HadChar = true;
				}
			}
			// Reaching the end means no space followed the token, or the string was empty or all
			// spaces. A null remainder tells the caller nothing is left, but the token collected
			// so far is still returned.
			StringData = null;
			return Result;
		}
    }
}
