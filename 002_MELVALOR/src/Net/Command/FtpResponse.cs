/*
 * Collects the lines of one FTP reply as they are parsed. Each Parse call takes one complete line
 * from the received text, reads its three-digit code, and checks whether a '-' after the code
 * marks a continuation. The body goes into the stored entry for that code or a new one. Code and
 * Text follow the latest line, and IncompleteCount tells the receive loop whether a final line has
 * arrived.
 */
using System;
using System.Collections;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// コマンドの受信結果を格納するクラスです。
    /// </summary>
    internal class FtpResponse
    {
        /// <summary>
        /// 1行につき1項目で、内容を格納したリストです。
        /// </summary>
        private ArrayList lines;

        /// <summary>
        /// 継続していないレスポンス行の数を取得します。
        /// </summary>
        public int IncompleteCount {
            // Counts stored codes whose last line had no '-' continuation; FtpCommand treats any
            // count above zero as a finished reply.
            get {
                int count = 0;
                foreach (ResponseLine s in lines) { if (! s.Continues) { count++; } }
                return count;
            }
        }

        /// <summary>
        /// <see cref="FtpResponse"/>の新しいインスタンスを初期化します。
        /// </summary>
        public FtpResponse()
        {
            lines = new ArrayList();
            text = string.Empty;
        }

        /// <summary>
        /// <see cref="FtpResponse"/>の新しいインスタンスを初期化します。
        /// </summary>
        public FtpResponse(FtpResponse source, ReplyCode code)
        {
            // Shares the source's line list and text but replaces the code; SendCommand uses this
            // to report ResponseTimeout while keeping whatever text had arrived.
            lines = source.lines;
            text = source.text;
            this.code = (int)code;
        }

        /// <summary>
        /// FTPコマンドに対するサーバのレスポンスを空にします。
        /// </summary>
        public void Reset()
        {
            // Must be called before reusing the object for another command, since a completed line
            // left here makes the next wait return at once.
            lines = new ArrayList(); // レスポンスの行
            text = string.Empty; // ＦＴＰコマンドに対しサーバのレスポンス
            code = 0; // ＦＴＰコマンドに対しサーバのレスポンスの値
        }

        /// <summary>
        /// FTPコマンドに対するサーバのレスポンスの種類を調査する事が可能です。
        /// </summary>
        /// <param name="compare">比較を行うレスポンス情報を指定します。</param>
        /// <returns>指定された値の情報が含まれている場合はTrue返します。</returns>
        public bool HasCompletedCode(ReplyCode compare)
        {
            foreach (ResponseLine s in lines)
            {
                // Matches only a finished line of that code, so a '150-' line alone does not
                // count.
                if (s.Code == (int)compare && ! s.Continues) { return true; }
            }
            return false;
        }

        /// <summary>
        /// FTPコマンドに対するサーバのレスポンスの値です。
        /// </summary>
        public ReplyCode Code {
            get { return (ReplyCode)code; }
        }
        private int code = 0;

        /// <summary>
        /// FTPコマンドに対するサーバのレスポンスです。
        /// </summary>
        public string Text {
            get { return text; }
        }
        private string text;

        /// <summary>
        /// 指定した種類のコマンドに対するレスポンス情報を取得します。
        /// </summary>
        /// <param name="compare">比較を行うレスポンス情報を指定します。</param>
        /// <returns>指定された値の情報を返します。</returns>
        public string GetLine(int compare)
        {
            // Returns the first stored body for the code, including any lines merged into it, or
            // null when none exists.
            foreach (ResponseLine s in lines) { if (s.Code == compare) { return s.Text; } }
            return null;
        }

        /// <summary>
        /// サーバからのデータ受け取り用文字列の格納を行うメソッドです。
        /// </summary>
        /// <param name="dat">格納するデータを指定します。</param>
        /// <param name="rowsplitstring">改行文字列を指定します。</param>
        /// <returns>格納し終わらなかったデータを返します。</returns>
        public string Parse(string dat, string rowsplitstring)
        {
            string rest = dat;

            // Without a complete line nothing is consumed and the input comes back unchanged,
            // which is how the caller's loop knows to read more.
            if (rest.IndexOf(rowsplitstring) != -1)
            {
                string line = rest.Substring(0, rest.IndexOf(rowsplitstring) + rowsplitstring.Length);
                rest = rest.Substring(line.Length);

                int lineCode;
                bool continues;
                // For '226 Done\r\n' the code is 226 and line[3] is a space, so Continues is
                // false; '226-Start\r\n' sets it true.
                if (IsNumeric(line, 0, 3))
                {
                    lineCode = int.Parse(line.Substring(0, 3));
                    continues = (line[3] == '-'); // 応答行の第４文字目はコードが継続しているかを判別する。
                }
                else
                {
                    // 数値データのない文
                    lineCode = ((ResponseLine)lines[lines.Count - 1]).Code;
                    // A line without a leading code belongs to the last stored entry and is
                    // treated as continuing.
                    continues = true;
                }

                // サーバーからの応答の本文を取得する（コードのない行は行全体が本文）
                string body = IsNumeric(line, 0, 3) ? line.Substring(4) : line;

                // 同じコードの行がなければ新しく格納する
                ResponseLine entry = new ResponseLine(lineCode);
                // A line whose code was seen before is merged into that entry, and the entry's
                // Continues takes the new line's value.
                foreach (ResponseLine r in lines)
                {
                    if (r.Code == lineCode)
                    {
                        r.Append(body);
                        r.Continues = continues;
                        entry = null;
                        break;
                    }
                }

                // 新しく格納する際
                if (entry != null)
                {
                    entry.Append(body);
                    entry.Continues = continues;
                    lines.Add(entry);
                }

                // Text keeps the raw lines with their codes and line breaks, in arrival order.
                text += line;
                code = lineCode;
            }

            return rest;
        }

        /// <summary>
        /// 指定した範囲の文字が数字かどうかを判定するメソッドです。
        /// </summary>
        /// <param name="str">参照する文字数が1文字以上ある情報を指定します。</param>
        /// <param name="index">添え字を指定します。</param>
        /// <param name="count">参照する文字数を指定します。</param>
        /// <returns>文字を数値として認識できたら、trueを返します。</returns>
        private bool IsNumeric(string str, int index, int count)
        {
            for (int position = index; position < index + count; position++)
            {
                // 文字数が指定した数より小さい場合
                if (str.Length <= position) { return false; }

                char c = str[position];
                // Only ASCII digits count; a string shorter than index + count is not numeric.
                if (c != '0' && c != '1' && c != '2' && c != '3' && c != '4' && c != '5' && c != '6' && c != '7' && c != '8' && c != '9')
                {
                    // キャラクタを数値として解釈できない場合
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// One entry per reply code, holding the concatenated bodies.
        /// </summary>
        private class ResponseLine
        {
            public readonly int Code;
            public bool Continues;
            private string text;

            public string Text {
                get { return text; }
            }

            public ResponseLine(int code)
            {
                Code = code;
            }

            public void Append(string value)
            {
                text += value;
            }
        }
    }
}
