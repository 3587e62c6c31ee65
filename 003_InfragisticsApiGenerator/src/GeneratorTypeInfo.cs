/*
 * Holds per-type settings for generated API wrappers: original and target names, namespace,
 * delegates converting to and from the internal type, and flags for generation, suppression,
 * licensing and conversion-only use. CreateSuppressedInfo builds an entry from a Roslyn type
 * symbol, reusing its name and passing identity conversions.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    internal class GeneratorTypeInfo
    {
        internal readonly bool AutoGenerate;
        internal readonly string OriginalName;
        internal readonly string Name;
        internal readonly string Namespace;
        /// <summary>
        /// Null for suppressed entries.
        /// </summary>
        internal readonly ExpressionSyntax CompilationConstant;
        internal readonly TypeConversion ConvertToInternal;
        internal readonly TypeConversion ConvertFromInternal;
        internal readonly bool IsSuppressed;
        /// <summary>
        /// Writable, unlike the readonly fields, so it can be set after construction; no
        /// constructor sets it, so it starts false.
        /// </summary>
        internal bool IsLicensed;
        internal bool IsConversionOnly;

        internal GeneratorTypeInfo(string originalName, string name, string @namespace, TypeConversion convertToInternalType, TypeConversion convertFromInternalType, bool autoGenerate, ExpressionSyntax compilationConstant, bool isConversionOnly = false)
        {
            OriginalName = originalName;
            Name = name;
            Namespace = @namespace;
            ConvertFromInternal = convertFromInternalType;
            ConvertToInternal = convertToInternalType;
            AutoGenerate = autoGenerate;
            CompilationConstant = compilationConstant;
            IsConversionOnly = isConversionOnly;
        }

        /// <summary>
        /// Sets readonly IsSuppressed, which only a constructor can assign, and turns off
        /// auto-generation.
        /// </summary>
        private GeneratorTypeInfo(INamedTypeSymbol suppressedSymbol) :
            this(suppressedSymbol.Name, suppressedSymbol.Name, GeneratorUtilities.GetNamespace(suppressedSymbol), NoConversion, NoConversion, false, null)
        {
            IsSuppressed = true;
        }

        /// <summary>
        /// Identity conversion: returns its second argument unchanged, ignoring the others.
        /// </summary>
        private readonly static TypeConversion NoConversion = (s, e, i) => e;

        internal string FullName
        {
            get
            {
                // Namespace "A.B" with Name "C" gives "A.B.C"; a null or empty namespace gives
                // "C".
                if (string.IsNullOrEmpty(this.Namespace))
                {
                    return Name;
                }
                return this.Namespace + "." + Name;
            }
        }

        internal static GeneratorTypeInfo CreateSuppressedInfo(INamedTypeSymbol symbol)
        {
            return new GeneratorTypeInfo(symbol);
        }
    }
}
