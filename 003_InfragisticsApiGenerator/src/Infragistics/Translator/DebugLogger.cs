/*
 * Keeps one shared instance of a logger that throws away every error, warning and message it is
 * given.
 */
using CompilerCore;
using System;

namespace Infragistics.Translator
{
	public class DebugLogger : StringLogger
	{
		public static readonly DebugLogger Instance = new DebugLogger();

		protected override void LogError(String message) {}

		protected override void LogMessage(String message) {}

		protected override void LogWarning(String message) {}
	}
}
