/*
 * Sends HELP, with or without an argument, and turns the reply text into a flat array of words.
 * Only a reply coded 214 counts as success; any other code stores an error in result and leaves
 * Lines null.
 */
using System;
using System.Collections;
using System.IO;

namespace MELVALOR.Net.Command
{
	/// <summary>
	/// HELPコマンドで、サーバーがサポートしているコマンドのリストを取得します。
	/// </summary>
	internal class HelpCommand : FtpCommand
	{
		/// <summary>
		/// 取得したコマンドのリストを返します。
		/// </summary>
		public string[] Lines { get { return m_lines; } }
		private string[] m_lines;
		private readonly string m_argument;

		/// <summary>
		/// HELPコマンドの引数を指定して生成します。
		/// </summary>
		/// <param name="argument">HELPコマンドの引数</param>
		public HelpCommand(string argument) {
			// The leading space separates the argument from the command, so an argument of SITE
			// sends HELP SITE, while the parameterless constructor sends bare HELP.
			m_argument = " " + argument;
		}

		public HelpCommand() {
			m_argument = string.Empty;
		}

		/// <summary>
		/// HELPコマンドを送信し、レスポンスからコマンドのリストを取得します。
		/// </summary>
		/// <returns>成功した場合はTrue、失敗した場合はFalse。</returns>
		protected override bool ExecuteCore() {
			string sendCommand = "HELP" + m_argument;
			SendCommand(sendCommand);
			if (response.Code != ReplyCode.HelpMessage) {
				result = new FtpErrorException(response, sendCommand);
				return false;
			}
			StringReader reader = new StringReader(response.Text);
			ArrayList list = new ArrayList();
			while (reader.Peek() != -1) {
				string line = reader.ReadLine();
				// Lines starting with the reply code, such as 214- or 214 lines, are skipped;
				// other lines are split on spaces with empty pieces dropped, so a line of " USER
				// PASS" adds USER and PASS.
				if (!line.StartsWith(((int)response.Code).ToString())) {
					foreach (string word in line.Split(' ')) {
						if (word.Length != 0) {
							list.Add(word);
						}
					}
				}
			}
			m_lines = (string[])list.ToArray(typeof(string));
			return true;
		}
	}
}
