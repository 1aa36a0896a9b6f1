/*
 * List of sent and received messages, guarded by a lock, with a read cursor. ControlConnection
 * appends entries, readers walk them with Dequeue until Eof, and MoveFirst rewinds the cursor.
 * Append sets an unread flag, which Acknowledge clears while raising MessageNew.
 */
using System.Collections;

namespace MELVALOR.Net {
	/// <summary>
	/// ログ処理の記録を保持するクラス
	/// </summary>
	public class MessageLog{
		//ログイベントハンドラ
		public event System.EventHandler MessageNew;

		//メッセージの記録が行われた際のイベント
		protected virtual void OnMessageNew(System.EventArgs e) {
			if(MessageNew != null)
				MessageNew(this , e);
		}

		//同期オブジェクト
		private object _Lock;
		//メッセージ参照インデックス
		private int _CurrentIndex;
		//LogMessageDataコレクション
		private System.Collections.ArrayList _MessageList;
		//未読行フラグ
		private bool _Unreaded;

		//未読行フラグ
		internal bool HasUnread {
			get {return this._Unreaded;}
		}

		//インスタンスの初期化
		internal MessageLog() {
			_MessageList = new ArrayList();
			_Unreaded = false;
			_CurrentIndex = 0;

			//同期オブジェクト
			_Lock = new object();
		}

		//Eofメソッド-----------------------------------------------------------------
		/// <summary>
		/// ログが最終行に達しているかを報告する
		/// </summary>
		public bool Eof() {
			lock(_Lock) {
				// With 3 entries and the cursor at 3, Eof is true and Dequeue returns null.
				return _MessageList.Count <= this._CurrentIndex;
			}
		}

		//MoveFirstメソッド-----------------------------------------------------------
		/// <summary>
		/// 記録の読み出しを最初の行から再開するようにする
		/// </summary>
		public void MoveFirst() {
			lock(_Lock) {
				_CurrentIndex = 0;
			}
		}

		//Appendメソッド--------------------------------------------------------------
		//ログに保存
		internal void Append(MessageArgs item) {
			lock(_Lock) {
				//ログに保存
				_MessageList.Add(item);

				//未読行フラグ
				_Unreaded = true;
			}
		}

		//Dequeueメソッド-------------------------------------------------------------
		/// <summary>
		/// 記録から1行を取り出す
		/// </summary>
		/// <returns>記録の1行。最終行に達している場合はnull</returns>
		public MessageArgs Dequeue() {
			lock(_Lock) {
				if(_MessageList.Count <= this._CurrentIndex)
					return null;

				// Entries are not removed; only the cursor advances, so MoveFirst can replay them.
				MessageArgs message = (MessageArgs)_MessageList[this._CurrentIndex];

				this._CurrentIndex++;

				return message;
			}
		}

		//Clearメソッド----------------------------------------------
		/// <summary>
		/// ログの記録を全て削除する
		/// </summary>
		public void Clear() {
			lock(_Lock) {
				_MessageList.Clear();
				this._CurrentIndex = 0;
			}
		}

		//Acknowledge---------------------------------------
		//未読行フラグを初期化
		internal void Acknowledge() {
			// Clears the flag, then notifies MessageNew listeners on the calling thread.
			_Unreaded = false;

			//イベント発火
			OnMessageNew(System.EventArgs.Empty);
		}
	}
}
