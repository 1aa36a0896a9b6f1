/*
 * Lazily asks the server which commands it supports through HelpCommand and caches the answer for
 * the life of the object. The plain and SITE lists are fetched separately, each on the first read
 * of its list or its error flag while the client is connected. A failed fetch still caches an
 * empty array and sets the matching error flag, so the request is not repeated. Before any fetch,
 * a disconnected client gives a null list and an error flag of true.
 */
using System;
using MELVALOR.Net.Command;

namespace MELVALOR.Net
{
    /// <summary>
    /// FtpClientで実行可能なコマンドのリストを保持し、操作するためのクラスです。
    /// </summary>
    public class CommandList
    {
        private FtpClient _client;
        private string[] _commands;
        private string[] _siteCommands;
        private bool _commandError;
        private bool _siteCommandError;

        /// <summary>
        /// サーバーがサポートしているコマンドのリストを取得します。
        /// </summary>
        public string[] Commands
        {
            get
            {
                // Null means not fetched yet; while disconnected this getter returns null rather
                // than an empty array, and a later read after connecting fetches the list.
                if (_commands == null
                    && _client.Connected)
                {
                    GetCommands();
                }
                return _commands;
            }
        }

        /// <summary>
        /// サーバーがサポートしているSITEコマンドのリストを取得します。
        /// </summary>
        public string[] SiteCommands
        {
            get
            {
                if (_siteCommands == null
                    && _client.Connected)
                {
                    SiteGetCommands();
                }
                return _siteCommands;
            }
        }

        /// <summary>
        /// コマンドの取得に失敗したか、サーバーがHELPコマンドをサポートしていない場合、
        /// 取得できたコマンドリストは空の配列になります。
        /// このプロパティは、そのような場合にTrueを返します。
        /// </summary>
        public bool CommandError
        {
            get
            {
                if (_commands == null)
                {
                    if (_client.Connected)
                    {
                        GetCommands();
                    }
                    else
                    {
                        // Nothing has been fetched and there is no connection, so an error is
                        // reported without contacting the server.
                        return true;
                    }
                }
                return _commandError;
            }
        }

        /// <summary>
        /// コマンドの取得に失敗したか、サーバーがSITE HELPコマンドを、サポートしていない場合、
        /// 取得できたコマンドリストは空の配列になります。
        /// このプロパティは、そのような場合にTrueを返します。
        /// </summary>
        public bool SiteCommandError
        {
            get
            {
                if (_siteCommands == null)
                {
                    if (_client.Connected)
                    {
                        SiteGetCommands();
                    }
                    else
                    {
                        return true;
                    }
                }
                return _siteCommandError;
            }
        }

        /// <summary>
        /// FtpClientを指定して、コマンドリストを初期化します。
        /// </summary>
        /// <param name="client">所属するFtpClient</param>
        internal CommandList(FtpClient client)
        {
            // _siteCommands keeps its default null here, so the SITE list is also fetched on first
            // use.
            _commands = null;
            _client = client;
            _commandError = false;
            _siteCommandError = false;
        }

        /// <summary>
        /// サーバーがサポートしているコマンドのリストを取得します。
        /// </summary>
        private void GetCommands()
        {
            var command = new HelpCommand();
            _client.Execute(command);
            if (!command.HasFailed)
            {
                _commands = command.Lines;
            }
            else
            {
                // The empty array marks the list as fetched, so later reads neither retry nor
                // return null.
                _commandError = true;
                _commands = new string[0];
            }
        }

        /// <summary>
        /// サーバーがサポートしているSITEコマンドのリストを取得します。
        /// </summary>
        private void SiteGetCommands()
        {
            var command = new HelpCommand("SITE");
            _client.Execute(command);
            if (!command.HasFailed)
            {
                _siteCommands = command.Lines;
                foreach (string s in _siteCommands)
                {
                    // The word SITE appearing in the reply to HELP SITE is treated as the server
                    // not listing SITE subcommands, for example when it answers with its general
                    // command list; the list is then emptied and flagged as an error.
                    if (s.Equals("SITE"))
                    {
                        _siteCommands = new string[0];
                        _siteCommandError = true;
                        return;

                    }
                }
            }
            else
            {
                _siteCommands = new string[0];
                _siteCommandError = true;
            }
        }
    }
}
