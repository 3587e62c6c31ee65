/*
 * XAML-based generator for UWP. It registers the core converters, maps the namespace, widget and
 * member-name attributes to the UWP attribute types, creates a UwpTypeBuilder, reports "UWP" as
 * its platform name and turns on INotifyPropertyChanged.
 */
using System;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using Infragistics.Helpers;
using Microsoft.CodeAnalysis;
using Microsoft.CodeAnalysis.CSharp.Syntax;
using Microsoft.CodeAnalysis.CSharp;
using Microsoft.CodeAnalysis.Editing;
using r = Infragistics.Translator;

namespace Infragistics.ApiGenerator
{
	internal class UwpApiGenerator : XamlApiGenerator
	{
		internal UwpApiGenerator(ApiGeneratorInfo generatorInfo)
			: base(generatorInfo)
		{
			Converters.AddCoreConverters(this);
		}

		internal override GeneratorAttributeInfo CreateAttributeInfo()
		{
			// Both attribute sets are given here. WidgetNamespace appears in each, mapped to
			// UwpWidgetNamespaceAttribute in the first set and to NativeWidgetNamespaceAttribute
			// in the second.
			return new GeneratorAttributeInfo(
				new[] {
					Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(UwpWidgetNamespaceAttribute)),
					Tuple.Create(GeneratorAttribute.Widget, typeof(UwpWidgetAttribute)),
					Tuple.Create(GeneratorAttribute.WidgetMemberName, typeof(UwpWidgetMemberNameAttribute))
				},
				new[] {
					Tuple.Create(GeneratorAttribute.WidgetNamespace, typeof(NativeWidgetNamespaceAttribute))
				}
			);
		}

		internal override TypeBuilderBase CreateTypeBuilder()
		{
			return new UwpTypeBuilder(this);
		}

		protected override string PlatformName { get { return "UWP"; } }

		protected internal override bool ShouldImplementINotifyPropertyChanged() { return true; }
	}	
}
