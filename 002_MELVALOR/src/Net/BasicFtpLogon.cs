using System;

namespace MELVALOR.Net {

	/// <summary>
	/// ログオン時のコマンド列を指定したIDとPWで生成して返すログオンインターフェイス
	/// </summary>
	/// <example>
	/// <code>
	///		FtpClient client = new FtpClient(new BasicFtpLogon("user","*****") , IPAddress.Parse("10.0.2.2") , 21);
	/// </code>
	/// </example>
	public class BasicFtpLogon : IFtpLogon, ICloneable {

		//接続ユーザー名
		private string _UserID;

		//接続パスワード
		private string _Password;

		//Logonが完了状態を返すフラグ
		private bool _Logon;


		/// <summary>
		/// このクラスのコンストラクタ
		/// </summary>
		/// <param name="UserID">接続ユーザー名</param>
		/// <param name="Password">パスワード</param>
		public BasicFtpLogon(string UserID	, string Password) {
			_UserID		= UserID;
			_Password	= Password;
			_Logon		= false;
		}

		bool IFtpLogon.Connection(string Response , out string Command	, out string MaskedCommand) {

			MaskedCommand = null;

			if(Response.Length < 3) {
				Command = null;
				return false;
			}
			switch(Response.Substring(0,3)) {
				case "220" :
					Command = "USER " + _UserID;
					return true;
				case "331" :
					Command = "PASS " + _Password;
					MaskedCommand = "PASS ********";
					return true;
				//コネクション確立ステップ完了(簡略化)
				case "230" :
					Command = null;
					_Logon = true;
					return false;
			}

			Command = null;
			return false;
		}
		bool IFtpLogon.Exit(string Response , out string Command) {
			//接続終了
			Command = "QUIT";
	
			return false;	
		}

		void IFtpLogon.Initialize() {
			//初期化
			_Logon = false;
		}

		bool IFtpLogon.Logon {
			get {return _Logon;}
		}

		/// <summary>
		/// クラスのインスタンスを複製します
		/// </summary>
		/// <returns>新しい <see cref="MELVALOR.Net.BasicFtpLogon"/> クラスのインスタンス</returns>
		public object Clone() {
			return new BasicFtpLogon(_UserID,_Password);
		}
	}
}
