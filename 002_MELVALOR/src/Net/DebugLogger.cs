/*
 * Appends timestamped send, receive, list and info entries to a text log file, and does nothing
 * while no file name is set. Each entry opens the file in append mode, writes a title line and an
 * optional detail line, and closes the file. I/O errors are swallowed, so a logging failure does
 * not reach the caller.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace MELVALOR.Net {
	/// <summary>
	/// 送受信時にログ出力するクラス
	/// </summary>
	internal class DebugLogger {

		//ログファイル名
		private string _LogFileName;

		/// <summary>
		/// ログファイル名を取得または設定する
		/// </summary>
		public string LogFileName {
			get {
				return this._LogFileName;
			}
			set {
				this._LogFileName = value;
				if(this._LogFileName == null)
					return;

				//ログ開始行にバージョンを記録
				FileVersionInfo version = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
				// The first line records the executing assembly's file version; version 1.2.3
				// gives "Logging Start << MELVALOR.DLL Version 1.2.3 >>".
				string text = "Logging Start << MELVALOR.DLL Version " + version.FileMajorPart.ToString() + "." + version.FileMinorPart.ToString() + "." + version.FileBuildPart.ToString() + " >>";
				Write(text , null);
			}
		}


		public DebugLogger() {
			this._LogFileName = null;
		}

		//送信メッセージ
		public void LogSendMessage(string message) {
			//ログファイルが指定されていないとき
			if(this._LogFileName == null)
				return;

			Write("Send Message" , message);
		}

		//受信メッセージ
		public void LogReceiveMessage(string message) {
			if(this._LogFileName == null)
				return;

			Write("Receive Message" , message);
		}

		//リストデータ
		public void LogListData(string data) {
			if(this._LogFileName == null)
				return;

			Write("List Data" , data);
		}

		//情報
		public void LogInfo(string message) {
			if(this._LogFileName == null)
				return;

			Write(message , null);
		}

		//ログファイルへ書き出し
		private void Write(string title , string detail) {
			// Locks on the file name string, so writes that use this name from the message thread
			// and from other threads are serialized.
			lock(this._LogFileName) {
				try {
					using(FileStream stream = new FileStream(this._LogFileName , FileMode.Append , FileAccess.Write)) {
						using(StreamWriter writer = new StreamWriter(stream)) {
							//日時とメッセージ
							writer.WriteLine("[" + DateTime.Now.ToString("HH:mm:ss") + "] " + title);
							if(detail != null)
								writer.WriteLine(detail);
						}
					}
				}
				catch {
				}
			}
		}
	}
}
