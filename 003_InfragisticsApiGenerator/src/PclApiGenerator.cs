/*
 * Generator for the XfPcl platform that builds its types with PclTypeBuilder.
 */
using System;
using System.Runtime.CompilerServices;

namespace Infragistics.ApiGenerator
{
	internal class PclApiGenerator : ApiGenerator
	{
		internal PclApiGenerator(ApiGeneratorInfo generatorInfo) : base(generatorInfo)
		{
		}

		internal override GeneratorAttributeInfo CreateAttributeInfo()
		{
			// The first attribute set is null, so only the second set is given, mapping Widget and
			// SuppressWidgetMember to the Xam attribute types.
			return new GeneratorAttributeInfo(null, new[] {
				Tuple.Create(GeneratorAttribute.SuppressWidgetMember, typeof(XamSuppressWidgetMemberAttribute)),
				Tuple.Create(GeneratorAttribute.Widget, typeof(XamWidgetAttribute))
			});
		}

		internal override TypeBuilderBase CreateTypeBuilder()
		{
			return new PclTypeBuilder(this);
		}
	}	
}
