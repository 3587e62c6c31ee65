/*
 * Base API generator that registers the core converters when it is constructed.
 */
namespace Infragistics.ApiGenerator
{
	internal class CoreApiGenerator : ApiGenerator
	{
		internal CoreApiGenerator(ApiGeneratorInfo generatorInfo)
			: base(generatorInfo)
		{
			Converters.AddCoreConverters(this);
		}
	}
}
