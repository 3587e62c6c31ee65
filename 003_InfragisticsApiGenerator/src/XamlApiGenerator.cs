/*
 * Abstract base for XAML-platform generators; it only forwards generator info to ApiGenerator.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp.Syntax;

namespace Infragistics.ApiGenerator
{
    internal abstract class XamlApiGenerator : ApiGenerator
    {
        protected XamlApiGenerator(ApiGeneratorInfo generatorInfo)
            : base(generatorInfo)
        {
        }
    }
}
