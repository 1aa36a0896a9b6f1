/*
 * Renames a file or folder with the two-step RNFR/RNTO exchange. RNFR must get RequestFilePending
 * before RNTO is sent, and only RequestedActionOkay on RNTO counts as success.
 */
using System;
using MELVALOR.IO;
using MELVALOR.PathString;

namespace MELVALOR.Net.Command
{
    /// <summary>
    /// ファイルの名前を変更するコマンドを表すクラスです。
    /// </summary>
    internal class RenameCommand : FtpCommand
    {
        /// <summary>
        /// 変更元のパスを表すPathStringクラスのオブジェクトです。
        /// </summary>
        private readonly IPath source;

        /// <summary>
        /// 変更後のパスを表すPathStringクラスのオブジェクトです。
        /// </summary>
        private readonly IPath destination;

        /// <summary>
        /// Renameコマンドのインスタンスを初期化します。
        /// </summary>
        /// <param name="rename_from">変更元のパスを表すPathStringクラスのオブジェクトです。</param>
        /// <param name="rename_to">変更後のパスを表すPathStringクラスのオブジェクトです。</param>
        public RenameCommand(IPath rename_from, IPath rename_to)
        {
            source = rename_from;
            destination = rename_to;
        }

        protected override bool ExecuteCore()
        {
            // 名前の変更するパスを格納する変数
            string from_path, to_path;

            // コマンドを作成する
            if (source.Parent.Equals(session.CurrentPath) && destination.Parent.Equals(session.CurrentPath))
            {
                // 変更元と変更後のパスがカレントディレクトリにある場合はファイル・フォルダ名だけを格納する
                from_path = source.Name;
                // Short names are used only when both source and destination sit in the current
                // directory; otherwise both are sent as full paths.
                to_path = destination.Name;
            }
            else
            {
                // カレントディレクトリにない場合はフルネームで格納する
                from_path = source.Path;
                to_path = destination.Path;
            }

            //　名前変更前のファイル・フォルダの名前を送信
            string command = "RNFR " + from_path;
            SendCommand(command);
            switch(response.Code)
            {
                // RequestFilePending is the only accepted reply; it means the server is waiting
                // for RNTO.
                case ReplyCode.RequestFilePending:
                    // サーバーにRnFrコマンドの送信に成功した時
                    break;

                case ReplyCode.ResponseTimeout:
                    // サーバーからのレスポンスがなかった時
                    result = new FtpErrorException(response, command, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
                    return false;

                default:
                    // それ以外の状態
                    result = new FtpErrorException(response, command);
                    // A rejected RNFR returns before RNTO is sent, so nothing is renamed.
                    return false;
            }

            // コマンド実行前に格納されたレスポンスの情報を破棄する
            response.Reset();

            // 名前変更後のファイル・フォルダの名前を送信
            command = "RNTO " + to_path;
            // The Reset just above is required: the completed RNFR reply would otherwise satisfy
            // ReceiveResponse at once and RNTO's own reply would not be read.
            SendCommand(command);
            switch( response.Code )
            {
                case ReplyCode.RequestedActionOkay:
                    // 成功した場合
                    return true;

                case ReplyCode.ResponseTimeout:
                    // サーバーからのレスポンスがなかった時
                    result = new FtpErrorException(response, command, "サーバーからのレスポンスがありませんでした。\r\n通信はタイムアウトしました。");
                    return false;

                // Because command was reassigned, the error names RNTO here and RNFR in the
                // earlier switch.
                default:
                    // それ以外の状態
                    result = new FtpErrorException(response, command);
                    return false;
            }
        }
    }
}
