/*
 * Implements ILogger and ILoggerEx explicitly: each call is turned into one finished string and
 * passed to one of three protected hooks, for errors, warnings or messages. Subclasses must supply
 * the warning and error hooks, while the message hook does nothing unless overridden. The detailed
 * overloads add the file location, code, subcategory and help keyword before the message. Because
 * the members are explicit, callers reach them only through an ILogger or ILoggerEx reference.
 */
using System;

namespace Infragistics.Translator
{
	public abstract class StringLogger : ILoggerEx
	{
		protected abstract void LogWarning(String message);

		protected abstract void LogError(String message);

		/// <summary>
		/// The body is empty, so ILoggerEx message calls are formatted and then dropped unless a
		/// subclass overrides this.
		/// </summary>
		protected virtual void LogMessage(String message)
		{

		}

		private static String GetMessage(String message, params Object[] messageArgs)
		{
			// With null or empty args the message is passed through unformatted, so braces in it are kept
			// as-is; with one or more args, String.Format runs and stray braces
			// throw FormatException.
			return ((messageArgs != null && messageArgs.Length > 0) ? String.Format(message, messageArgs) : message);
		}

		/// <summary>
		/// Example: file "a.cs", positions 3,5 to 3,9, subcategory "S", code "E1", help "H" and
		/// message "m" give "a.cs(3,5:3,9) S (E1):, Help:H, Message:m". A null part becomes empty
		/// text.
		/// </summary>
		private static String GetDetailedMessage(
			String subcategory,
			String errorCode,
			String helpKeyword,
			String file,
			Int32 lineNumber,
			Int32 columnNumber,
			Int32 endLineNumber,
			Int32 endColumnNumber,
			String message,
			params Object[] messageArgs)
		{
			return String.Format(
				"{0}({1},{2}:{3},{4}) {5} ({6}):, Help:{7}, Message:{8}",
				file, lineNumber, columnNumber, endLineNumber, endColumnNumber, subcategory, errorCode, helpKeyword, GetMessage(message, messageArgs));
		}

		/// <summary>
		/// The error, warning and message overloads all format first and only then reach the hook,
		/// so a bad format string throws even in a subclass that discards output.
		/// </summary>
		void ILogger.LogError(String message, params Object[] messageArgs)
		{
			LogError(GetMessage(message, messageArgs));
		}

		void ILogger.LogError(String subcategory,
		   String errorCode,
		   String helpKeyword,
		   String file,
		   Int32 lineNumber,
		   Int32 columnNumber,
		   Int32 endLineNumber,
		   Int32 endColumnNumber,
		   String message,
		   params Object[] messageArgs)
		{
			LogError(GetDetailedMessage(subcategory, errorCode, helpKeyword, file, lineNumber, columnNumber, endLineNumber, endColumnNumber, message, messageArgs));
		}

		void ILogger.LogWarning(String message, params Object[] messageArgs)
		{
			LogWarning(GetMessage(message, messageArgs));
		}

		void ILogger.LogWarning(String subcategory, String warningCode, String helpKeyword, String file, Int32 lineNumber, Int32 columnNumber, Int32 endLineNumber, Int32 endColumnNumber, String message, params Object[] messageArgs)
		{
			LogWarning(GetDetailedMessage(subcategory, warningCode, helpKeyword, file, lineNumber, columnNumber, endLineNumber, endColumnNumber, message, messageArgs));
		}

		void ILoggerEx.LogMessage(String message, params Object[] messageArgs)
		{
			LogMessage(GetMessage(message, messageArgs));
		}

		void ILoggerEx.LogMessage(String subcategory, String code, string helpKeyword, string file, int lineNumber, int columnNumber, int endLineNumber, int endColumnNumber, string message, params object[] messageArgs)
		{
			LogMessage(GetDetailedMessage(subcategory, code, helpKeyword, file, lineNumber, columnNumber, endLineNumber, endColumnNumber, message, messageArgs));
		}
	}
}
