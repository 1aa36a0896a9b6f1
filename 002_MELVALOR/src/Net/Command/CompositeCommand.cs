/*
 * Runs a list of child commands in order as one command and re-raises the messages they send and
 * receive as its own events. ExecuteCore subscribes to each child's MessageSent and
 * MessageReceived only while RunCommand runs that child, then unsubscribes. The first child whose
 * HasFailed is set ends the loop, its Result becomes this command's result, and later children are
 * not run. An empty list runs nothing and succeeds.
 */
using System.Collections;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// 複数のコマンドをまとめて実行するコマンドです。
	/// </summary>
	internal class CompositeCommand : FtpCommand
	{
		/// <summary>
		/// 実行するコマンドのリストです。
		/// </summary>
		private ArrayList m_commands;

		/// <summary>
		/// 実行するコマンドを指定して生成します。
		/// </summary>
		/// <param name="commands">実行するコマンド</param>
		public CompositeCommand(params FtpCommand[] commands) {
			m_commands = new ArrayList(commands);
		}

		/// <summary>
		/// 実行するコマンドを追加します。
		/// </summary>
		/// <param name="command">追加するコマンド</param>
		protected void AddCommand(FtpCommand command) {
			m_commands.Add(command);
		}

		/// <summary>
		/// 子コマンドを順に実行し、失敗した子コマンドの結果で失敗します。
		/// </summary>
		/// <returns>すべての子コマンドが成功した場合はTrue。</returns>
		protected override bool ExecuteCore() {
			foreach (FtpCommand command in m_commands) {
				command.MessageSent += new MessageSendHandler(OnChildMessageSent);
				command.MessageReceived += new MessageReceiveHandler(OnChildMessageReceived);
				RunCommand(command);
				// Unsubscribing with a new delegate instance works because delegates compare by
				// target and method, so the child does not keep a reference to this command.
				command.MessageSent -= new MessageSendHandler(OnChildMessageSent);
				command.MessageReceived -= new MessageReceiveHandler(OnChildMessageReceived);
				if (command.HasFailed) {
					result = command.Result;
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// 子コマンドが送信したメッセージを通知します。
		/// </summary>
		private void OnChildMessageSent(object sender, MessageArgs e) {
			RaiseMessageSent(e);
		}

		/// <summary>
		/// 子コマンドが受信したメッセージを通知します。
		/// </summary>
		private void OnChildMessageReceived(object sender, MessageArgs e) {
			RaiseMessageReceived(e);
		}
	}
}
