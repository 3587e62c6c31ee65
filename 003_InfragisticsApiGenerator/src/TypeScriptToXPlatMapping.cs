using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Infragistics.Translator;

namespace Infragistics.ApiGenerator
{
}
