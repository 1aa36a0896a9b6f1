/*
 * Parses Unix ls-style FTP listings into ListData objects by trying a list of regular expressions
 * on each line. The default patterns cover lines with both owner and group, lines with only an
 * owner, and a variant whose month and day carry the 月/日 suffixes. Pattrens exposes the pattern
 * sources and can replace them all at once. GetDatas splits the text into lines. CreateData takes
 * the first pattern that matches and maps its named groups to permissions, owner, size, name and
 * type. CreateDate rebuilds the timestamp and guesses the year when only a time is shown.
 */
using System;
using System.Text.RegularExpressions;
using System.Globalization;
using System.Collections;

namespace MELVALOR.IO
{
	/// <summary>
	/// UNIX形式のFTPサーバから返ってくる文字列から、その情報を解析して、<see cref="ListData" />クラスのインスタンス化する機能をサポートするクラスです。
	/// </summary>
	public class UnixListDataLoader : IListDataLoader
	{
		/// <summary>
		/// バイトサイズあり月英単語
		/// </summary>
		private const string RegexTypeOne = @"(?<Permission>[ldrwxsStT\-]{10}) +[^ ]+ +(?<User>[^ ]+) +(?<Group>[^ ]+) +(?<Length>[\d]+) +(?<Month>[\w]+) +(?<Day>[\d]+) +((?<Year>[\d]+)|(?<Hour>[\d]+):+(?<Minute>[\d]+)) +(?<Name>.+)";
		/// <summary>
		/// バイトサイズなし月英単語
		/// </summary>
		private const string RegexTypeTwo = @"(?<Permission>[ldrwxsStT\-]{10}) +[^ ]+ +(?<User>[^ ]+) +(?<Length>[\d]+) +(?<Month>[\w]+) +(?<Day>[\d]+) +((?<Year>[\d]+)|(?<Hour>[\d]+):+(?<Minute>[\d]+)) +(?<Name>.+)";
		/// <summary>
		/// バイトサイズあり月数字日本語
		/// </summary>
		private const string RegexTypeThree = @"(?<Permission>[ldrwxsStT\-]{10}) +[^ ]+ +(?<User>[^ ]+) +(?<Group>[^ ]+) +(?<Length>[\d]+) +(?<Month>[\d]+)月 +(?<Day>[\d]+)日 +((?<Year>[\d]+)|(?<Hour>[\d]+):+(?<Minute>[\d]+)) +(?<Name>.+)";
		/// <summary>
		/// 年の表記がなく、ファイルの日付が現在よりもこの分数以上進んでいた場合、エラーではなく、一年前のデータとして扱われます。
		/// </summary>
		private const int LimitMinutes = 60;

        /// <summary>
        /// LIST情報の書式
        /// </summary>
        public string[] Pattrens
        {
            // The getter returns the source text of each compiled pattern, in the order they are
            // tried.
            get
            {
                string[] result = new string[this.UnixRegexList.Count];
                for (int i = 0; i < this.UnixRegexList.Count; i++)
                {
                    result[i] = this.UnixRegexList[i].ToString();
                }

                return result;
            }
            // Setting replaces every pattern, including the three defaults. Each string is
            // compiled at once, so an invalid pattern throws here, and a null array throws when
            // enumerated. Custom patterns must use the same group names (Permission, User, Name,
            // and optionally Group, Length, Month, Day, Year, Hour, Minute, Second) for CreateData
            // and CreateDate to read them.
            set
            {
                this.UnixRegexList = new ArrayList();
                foreach (string p in value)
                {
                    this.UnixRegexList.Add(new Regex(p, RegexOptions.Compiled));
                }
            }
        }

        /// <summary>
        /// UNIXサーバーリストの書式解析用正規表現の配列
        /// </summary>
        private ArrayList UnixRegexList;

        /// <summary>
        /// UnixListDataLoaderクラスの新しいインスタンスを初期化します。
        /// </summary>
        public UnixListDataLoader()
        {
            // Order matters: the pattern with a group column is tried before the one without, and
            // the first successful match wins.
            this.UnixRegexList = new ArrayList();
            this.UnixRegexList.Add(new Regex(RegexTypeOne, RegexOptions.Compiled));
            this.UnixRegexList.Add(new Regex(RegexTypeTwo, RegexOptions.Compiled));
            this.UnixRegexList.Add(new Regex(RegexTypeThree, RegexOptions.Compiled));
        }

		/// <summary>
		/// FTPサーバから取得した文字列を<see cref="ListData" />クラスのインスタンスに変換します。
		/// </summary>
		/// <param name="StringData">FTPサーバから返ってきた文字列</param>
		/// <returns>取得した文字列を変換した<see cref="ListData" />クラスのインスタンスの配列</returns>
		/// <example>
		/// <code>
		/// ListData[] Datas = new UnixListDataLoader().GetDatas( "drwxrwxr-x   2 22       22            4096 Apr 10  2006 zend-guard" );
		/// </code>
		/// </example>
		public ListData[] GetDatas( string StringData ) {
            // Lines are split the same way as in the MS-DOS loader: CRLF becomes LF, and lines
            // that yield null are dropped.
            ArrayList ListDatas = new ArrayList();							// ストレージを動的確保
			String[] Datas = StringData.Replace( "\r\n", "\n" ).Split( '\n' ); ;
            foreach ( String StringRange in Datas ) {
                ListData Data = this.CreateData( StringRange );				// CreateDataを呼んでListDataを作成
                if ( Data != null )
                    ListDatas.Add( Data );									// ArrayListにリストを登録
            }
            return ( ListData[] )ListDatas.ToArray( typeof( ListData ) );	// ArrayListを配列に
		}
		/// <summary>
		/// 一行分のリスト表記を解析し，<see cref="ListData" />クラスのインスタンスに変換します。
		/// </summary>
		/// <param name="StringData">一行分のリスト表記</param>
		/// <returns>一行分のリストが示す<see cref="ListData" />インスタンス。該当がなかった場合はnull。</returns>
        private ListData CreateData( String StringData ) {
            try
            {
                Match Info = null;
                // Info holds the last match attempted. After the loop it is successful only if
                // some pattern matched; it stays null only when the pattern list is empty.
                foreach (Regex rx in this.UnixRegexList)
                {
                    Info = rx.Match(StringData);
                    if (Info.Success)
                    {
                        break;
                    }
                }
                if (Info == null || !Info.Success)
                {
                    return null;
                }

                ListData Data = new ListData();
                //ファイル属性
                string permission = Info.Groups["Permission"].Value;

                string OwnerPermission, GroupPermission, OtherPermission;
                // Character 0 of the permission field is the entry type (d, l or -), so the three
                // rwx triplets start at positions 1, 4 and 7.
                OwnerPermission = permission.Substring( 1, 3 );
                GroupPermission = permission.Substring( 4, 3 );
                OtherPermission = permission.Substring( 7, 3 );

                // Each triplet becomes one octal digit: r adds 4, w adds 2, and x, s or t add 1.
                // Uppercase S or T add nothing. For example, rwxr-xr-- gives 7, 5 and 4.
                PermissionFlag User = ( PermissionFlag )( ( OwnerPermission[ 0 ] == 'r' ? 4 : 0 ) + ( OwnerPermission[ 1 ] == 'w' ? 2 : 0 ) + ( "xst".IndexOf( OwnerPermission[ 2 ] ) != -1 ? 1 : 0 ) );
                PermissionFlag Group = ( PermissionFlag )( ( GroupPermission[ 0 ] == 'r' ? 4 : 0 ) + ( GroupPermission[ 1 ] == 'w' ? 2 : 0 ) + ( "xst".IndexOf( GroupPermission[ 2 ] ) != -1 ? 1 : 0 ) );
                PermissionFlag Other = ( PermissionFlag )( ( OtherPermission[ 0 ] == 'r' ? 4 : 0 ) + ( OtherPermission[ 1 ] == 'w' ? 2 : 0 ) + ( "xst".IndexOf( OtherPermission[ 2 ] ) != -1 ? 1 : 0 ) );
                Data.Permission = new Permission( User, Group, Other );
                // The owner-only pattern has no Group group. Groups["Group"] then returns an
                // unsuccessful group whose Value is empty, so OwnerGroup becomes an empty string.
                Data.OwnerUser = Info.Groups[ "User" ].Value;
                Data.OwnerGroup = Info.Groups[ "Group" ].Value;
                // An empty Length can only come from a custom pattern without that group; it is
                // stored as 0.
                Data.Length = Info.Groups["Length"].Value == string.Empty ? 0 : Int64.Parse(Info.Groups["Length"].Value);
                Data.Date = this.CreateDate( Info );
                String Name = Info.Groups[ "Name" ].Value;
                // For a symbolic link the name text reads 'name -> target', and everything from
                // the space before the arrow is cut off. A link line without '->' makes Substring
                // throw, and the catch below returns null.
                if ( permission[ 0 ] == 'l' )
                    Name = Name.Substring( 0, Name.IndexOf( "->" ) - 1 );
                //ファイル名
                if ( permission[ 0 ] == 'd' )
                    Data.IsDirectory = true;
                else Data.IsDirectory = false;
                // Only the part after the last slash is kept, so a server that lists full paths
                // still yields plain names.
                if ( Name.IndexOf( '/' ) == -1 )
                    Data.Name = Name;
                else Data.Name = Name.Substring( Name.LastIndexOf( '/' ) + 1 );
                // The current-directory and parent-directory entries are left out, so callers
                // never see them as children.
                if ( Data.Name.Equals( "." ) || Data.Name.Equals( ".." ) )
                    return null;
                return Data;
            }
            catch
            {
                return null;
            }
        }

		/// <summary>
		/// リスト情報から時間情報を取り出して、<see cref="DateTime" />クラスのインスタンスを作成します
		/// </summary>
		/// <param name="Info">一行分のリストの正規表現オブジェクト。</param>
		/// <returns>リストの示す作成日時</returns>
		private DateTime CreateDate( Match Info ) {
			// Builds a space-separated 'year month day hour minute second' string from the groups,
			// using a default for each group that is empty.
			String Result = string.Empty;

			// GET Year
			String Year = Info.Groups[ "Year" ].Value;
			// A missing year means the listing showed a time instead. The current year is assumed
			// here and corrected below if needed.
			if ( Year != string.Empty )
                Result = Info.Groups[ "Year" ].Value.PadLeft( 4, '0' );
			else Result = DateTime.Now.ToString( "yyyy" );
            

			// GET Month
			String Month = Info.Groups[ "Month" ].Value;
			// The month is used as captured: an English abbreviation such as Apr for the first two
			// patterns, and digits for the third.
			Result += " " + ( Month == string.Empty ? "01" : Info.Groups[ "Month" ].Value );

			// GET Day
			String Day = Info.Groups[ "Day" ].Value;
            // Day, hour and minute are padded to two digits so the dd, HH and mm specifiers accept
            // them; '5' becomes '05'.
            Result += " " + ( Day == string.Empty ? "01" : Info.Groups["Day"].Value.PadLeft(2, '0'));

			// GET Hour
			String Hour = Info.Groups[ "Hour" ].Value;
            Result += " " + ( Hour == string.Empty ? "00" : Info.Groups["Hour"].Value.PadLeft(2, '0'));

			// GET Minute
			String Minute = Info.Groups[ "Minute" ].Value;
            Result += " " + ( Minute == string.Empty ? "00" : Info.Groups["Minute"].Value.PadLeft(2, '0'));

			// GET Second
			String Second = Info.Groups[ "Second" ].Value;
            // None of the default patterns has a Second group, so seconds are normally 00.
            Result += " " + ( Second == string.Empty ? "00" : Info.Groups["Second"].Value.PadLeft(2, '0'));

			DateTimeFormatInfo DateTimeFormat;
			String[] DateTimeFormats;
			DateTime MakeDate;
			DateTimeFormat = DateTimeFormatInfo.InvariantInfo;			// カルチャ情報はInvariantInfoを使う
			// The three formats differ only in the month: M and MM read numeric months, and MMM
			// reads English abbreviations under the invariant culture. Example: month Apr, day 5,
			// time 9:07 and no year give '<current year> Apr 05 09 07 00', which the MMM format
			// accepts.
			DateTimeFormats = new String[] { "yyyy M dd HH mm ss", "yyyy MM dd HH mm ss", "yyyy MMM dd HH mm ss" };
			try
			{
				MakeDate = DateTime.ParseExact( Result, DateTimeFormats, DateTimeFormat, DateTimeStyles.None );
			}
			catch
			{
				// A string that no format accepts yields DateTime.MinValue instead of rejecting
				// the line.
				MakeDate = DateTime.MinValue;
			}
			// 年の表記がない場合、未来の日付は一年前として扱う
			if ( Year.Length == 0 )
				if ( DateTime.Now.AddMinutes( UnixListDataLoader.LimitMinutes ) < MakeDate )
					MakeDate = MakeDate.AddYears( -1 );
			// When the year was guessed and the result lies more than LimitMinutes (60) ahead of
			// now, it has been moved back one year. A time-only entry dated later in the calendar
			// than today therefore counts as last year's.
			return MakeDate;
		}
	}
}
