using Infragistics.Translator;
using Microsoft.CodeAnalysis;
using System;

namespace Infragistics.ApiGenerator
{
    /// <summary>
    /// Unspecified is the first member and so the value zero, which is what a default or
    /// uninitialized TargetPlatform field holds.
    /// </summary>
    public enum TargetPlatform
    {
        Unspecified,
        WPF,
        WF,
        iOS,
        Android,
        UWP,
        XF,
        XfPcl,
        XfIos,
        XfAndroid,
        XfUwp,
        Core
    }

    /// <summary>
    /// Values are single bits, so options combine with bitwise OR; for example
    /// SeparateIWidgetExternalImpl | CreateIWidgetInternalImpl is 0x05.
    /// </summary>
    [Flags]
    public enum ApiGeneratorOptions
    {
        /// <summary>
        /// None is zero, so a test such as (options &amp; None) != 0 is always false; check it by
        /// equality instead.
        /// </summary>
        None = 0,
        SeparateIWidgetExternalImpl = 0x01,
        IncludeDescriptionAttributes = 0x02,
        CreateIWidgetInternalImpl = 0x04,
        InternalClassesInSeparateAssembly = 0x08,
        UsePortableCompilerServicesNamespace = 0x10,
        ExcludeDefaultCtorComment = 0x20,
        /// <summary>
        /// Any new option needs the next unused bit, 0x80, or it would overlap an existing flag.
        /// </summary>
        SkipPublicMembersWithNonPublicTypes = 0x40,
    }

    internal enum GeneratorAttribute
    {
        Widget,
        WidgetNamespace,
        WidgetMemberName,
        SuppressWidgetMember,
        WidgetDependencyProperty,
        WidgetDefaultNumber,
        WidgetDefaultBoolean,
        WidgetDefaultString,
        WidgetFontProperty,
        MainWidget
    }

    internal enum PixelBasedType
    {
        Dip,
        Sp
    }

    /// <summary>
    /// Flags enum with one bit in use; None as zero means no split item flags are set.
    /// </summary>
    [Flags]
    internal enum SplitPropertyItemFlags
    {
        None = 0,
        SpPixelBased = 0x01,
    }
}


namespace Infragistics.Translator
{
    /// <summary>
    /// Extension of ILogger interface that allow to log messages to MSBuild errors/warnings/messages output.
    /// </summary>
    /// <remarks>
    /// <para class="body">
    /// Superset of the ILogger interface that is specific to generating MSBuild messages.
    /// ILogger consumers should check if the instance also implements this interface (instead of ILogger alone)
    /// in order to be able to log messages in MSBuild format.
    /// </para>
    /// </remarks>
    public interface ILoggerEx : ILogger
    {
        /// <summary>
        /// Called by the translator to log a generic message with user-friendly text that can contain formatting markers
        /// (e.g. '{0}')
        /// </summary>
        void LogMessage(
            string message, params object[] messageArgs);

        /// <summary>
        /// Called by the translator to log an error or warning event.
        /// </summary>
        void LogMessage(
            string subcategory, string code, string helpKeyword, string file,
            int lineNumber, int columnNumber, int endLineNumber, int endColumnNumber,
            string message, params object[] messageArgs);
    }
}
