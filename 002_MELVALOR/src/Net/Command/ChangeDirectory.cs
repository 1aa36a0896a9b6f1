/*
 * Moves the server's working directory to a target and keeps session.CurrentPath in step with it.
 * When the session forbids full paths, the route from the current path is walked one step at a
 * time, with CDUP for '..' and CWD for any other step, and a missing folder triggers a single
 * restart from the root. Otherwise one CWD with the full path is sent. ChangeTo sends each command
 * and turns the reply into true or a stored FtpErrorException.
 */
using System;
using System.Collections;
using MELVALOR.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// カレントディレクトリを変更するコマンドを表すクラスです。
    /// </summary>
    internal class ChangeDirectory : FtpCommand
    {
        /// <summary>
        /// 移動先のディレクトリを表すPathStringクラスのオブジェクトです。
        /// </summary>
        private readonly DirectoryPath target;

        /// <summary>
        /// Changeコマンドのインスタンスを初期化します。
        /// </summary>
        /// <param name="directory">移動先のディレクトリを表すPathStringクラスのオブジェクトです。</param>
        public ChangeDirectory(DirectoryPath directory)
        {
            target = directory;
        }

        /// <summary>
        /// When the session forbids full paths, GetRelativePath supplies the steps from the current
        /// path to the target, and a '..' step means one level up; try_recommand allows exactly one
        /// restart from the root.
        /// </summary>
        protected override bool ExecuteCore()
        {
            // 絶対パスでのアクセスが禁止されているサーバー対応
            if (session.NoFullPathAccess)
            {
                // 目的のディレクトリまでの移動経路をキューに格納します
                Queue steps = new Queue(session.CurrentPath.GetRelativePath(target));

                // ルートからの再実行は1回だけ行う
                bool try_recommand = true;

                // Each pass starts with an empty response because of the Reset at the end of the
                // loop body; otherwise the previous step's completed reply would satisfy
                // ReceiveResponse at once and the new reply would go unread.
                while (0 < steps.Count)
                {
                    // 次の移動先を取り出す
                    string step = (string)steps.Dequeue();

                    // カレントディレクトリを変更する
                    // 変更できなかった場合
                    if (ChangeTo(step) == false)
                    {
                        // フォルダ階層が見つからないことが原因の失敗の場合
                        if (response.Code == ReplyCode.FileUnavailable && try_recommand != false)
                        {
                            // recommand禁止
                            try_recommand = false;

                            // カレントフォルダの再設定
                            steps = new Queue();
                            // On the first FileUnavailable the remaining steps are discarded and
                            // the route restarts with the separator alone, sent as CWD to the
                            // root, followed by every step from an empty DirectoryPath to the
                            // target; try_recommand is cleared so a second miss returns false.
                            steps.Enqueue(Path.DirectorySeparatorChar.ToString());

                            // 再度目的のディレクトリを探す
                            //（トップディレクトリに戻って移動し直す）
                            foreach (string s in new DirectoryPath().GetRelativePath(target))
                            {
                                steps.Enqueue(s);
                            }
                        }
                        else
                        {
                            // Any other failure, or a second FileUnavailable, stops here; steps
                            // already taken have updated CurrentPath, so it still matches where
                            // the server actually is.
                            return false;
                        }
                    }
                    else
                    {
                        // CurrentPath is updated only after the server accepts the step, using
                        // Parent for '..' and appending any other step as a child.
                        if (step.Equals(".."))
                        {
                            // カレントディレクトリを変更する
                            session.CurrentPath = session.CurrentPath.Parent;
                        }
                        else
                        {
                            // カレントディレクトリを変更する
                            session.CurrentPath = new DirectoryPath(session.CurrentPath,step);
                        }
                    }

                    // コマンド実行前に格納されたレスポンスの情報を破棄する
                    response.Reset();
                }

                return true;
            }
            else
            {
                // 絶対参照ができるサーバーの場合

                // 既に移動しているのでメッセージを送信する必要がない場合は移動した事にして終了する
                if (session.CurrentPath.Equals(target)) { return true; }

                // 目的のディレクトリへ直接移動する
                if (ChangeTo(target.Path))
                {
                    // 移動する場所のフルパスをカレントパスに設定する
                    session.CurrentPath = target;
                    return true;
                }

                // CurrentPath changes only after a successful CWD, so after a failure the session
                // keeps its previous path; an equal current path returned earlier without any
                // traffic.
                return false;
            }
        }

        /// <summary>
        /// カレントディレクトリを変更を実行するコマンドです。
        /// </summary>
        /// <param name="directory">カレントディレクトリを表す文字列です。</param>
        /// <returns>コマンドの実行に成功したらtrueを返します。</returns>
        private bool ChangeTo(string directory)
        {
            // コマンド処理を決める
            string command;
            // '..' maps to CDUP; every other string, including the separator used for the root,
            // goes to CWD as its argument.
            if (directory.Equals(".."))
            {
                command = "CDUP";
            }
            else
            {
                command = "CWD " + directory;
            }

            //　コマンドを送信
            SendCommand(command);

            // レスポンスの値
            switch (response.Code)
            {
                case ReplyCode.RequestedActionOkay:
                    // Successに成功した場合
                    return true;

                // Both codes produce the same message, which names the overall target rather than
                // the step that failed.
                case ReplyCode.SyntaxErrorInArguments:
                // 失敗した時
                case ReplyCode.FileUnavailable:
                    // 失敗した時
                    result = new FtpErrorException(response, command, "存在しないディレクトリを参照しようとしました。\r\n"
                                                    + target.Path);
                    return false;

                case ReplyCode.ResponseTimeout:
                    // サーバーからのレスポンスがなかった時
                    result = new FtpErrorException(response, command, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
                    return false;

                default:
                    // それ以外の状態
                    result = new FtpErrorException(response, command);
                    return false;
            }
        }
    }
}
