using CompilerCore;
using System;
using System.Collections.Generic;

namespace Infragistics.Translator
{
	internal class FromCSharpTranslator
	{
		/// <summary>
		/// Builds global properties for opening the project. Configuration is always set; overrides
		/// are "name=value" pairs and may replace it.
		/// </summary>
		public static IDictionary<string, String> GetPropertyMap(
			ILogger log,
			TranslatorParameters parameters)
		{
			Dictionary<string, string> properties = new Dictionary<string, string>();
			properties.Add("Configuration", parameters.Configuration);

			string overriddenProperties = parameters.OverriddenProperties;

			if (string.IsNullOrEmpty(overriddenProperties))
			{
				return properties;
			}

			// this is a workaround for the VS2015 project system, it seems this project system change the semicolon (";")
			// delimiter of the "Properties" argument value to double underscore ("__")
			overriddenProperties = overriddenProperties.Replace("__", ";");
			ILoggerEx exLog = log as ILoggerEx;
			if (exLog != null)
				exLog.LogMessage("processing overridden properties: " + overriddenProperties);

			// Entries without "=" are skipped. Because Split breaks on every "=", a value
			// containing "=" is cut at its first one, e.g. "A=b=c" stores A as "b". Later
			// duplicates overwrite earlier ones.
			foreach (string value in overriddenProperties.Split(';'))
			{
				string[] pair = value.Split('=');
				if (pair.Length < 2)
					continue;
				if (exLog != null)
					exLog.LogMessage("collecting property: " + pair[0] + ", value: " + pair[1]);
				properties[pair[0]] = pair[1];
			}

			return properties;

		}
	}
}
