/*
 * Supplies the WPF settings for the XAML generator. It maps the Widget and SuppressWidgetMember
 * generator attributes to WPF-specific attribute types, reports the platform name WPF, and creates
 * a WpfTypeBuilder bound to this generator.
 */
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using System;

namespace Infragistics.ApiGenerator
{
    class WpfApiGenerator : XamlApiGenerator
    {
        internal WpfApiGenerator(ApiGeneratorInfo generatorInfo)
            : base(generatorInfo)
        {
        }

        internal override GeneratorAttributeInfo CreateAttributeInfo()
        {
            // Only one attribute set is given here; the second argument is null.
            return new GeneratorAttributeInfo(
                new[]
                {
                    Tuple.Create(GeneratorAttribute.Widget, typeof(System.Runtime.CompilerServices.WpfWidgetAttribute)),
                    Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(System.Runtime.CompilerServices.WpfSuppressWidgetMemberAttribute))
                },
                null);
        }

        protected override string PlatformName
        {
            get { return "WPF"; }
        }

        internal override TypeBuilderBase CreateTypeBuilder()
        {
            return new WpfTypeBuilder(this);
        }
    }
}
