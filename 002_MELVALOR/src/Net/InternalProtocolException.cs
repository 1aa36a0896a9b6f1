/*
 * Exception with no message, signalling an internal processing error.
 */
using System;

namespace MELVALOR.Net {
	/// <summary>
	/// 内部処理の異常を表す例外
	/// </summary>
	internal class InternalProtocolException : Exception {
		internal InternalProtocolException():base() {
		}
	}
}
