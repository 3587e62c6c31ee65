/*
 * Builds renderer APIs by pairing a Xamarin Forms generator with a native-platform generator
 * supplied by the caller. A caller-supplied factory receives both and builds the type builder.
 */
using System;
using Microsoft.CodeAnalysis;

namespace Infragistics.ApiGenerator
{
    internal class XamarinFormsRendererApiGenerator : ApiGenerator
    {
        private readonly XamarinFormsApiGenerator _xfGenerator;
        private readonly ApiGenerator _nativeGenerator;
        private readonly Func<XamarinFormsApiGenerator, ApiGenerator, XamarinRendererTypeBuilder> _typeBuilderFactory;

        internal XamarinFormsRendererApiGenerator(ApiGenerator nativeGenerator, ApiGeneratorInfo generatorInfo, Func<XamarinFormsApiGenerator, ApiGenerator, XamarinRendererTypeBuilder> typeBuilderFactory)
            : base(generatorInfo)
        {
            // The factory is asked for TargetPlatform.XF with the same generator info. The cast
            // throws InvalidCastException if it returns another type.
            _xfGenerator = (XamarinFormsApiGenerator)ApiGeneratorFactory.CreateGenerator(TargetPlatform.XF, generatorInfo);
            _nativeGenerator = nativeGenerator;
            _typeBuilderFactory = typeBuilderFactory;
        }

        internal override TypeBuilderBase CreateTypeBuilder()
        {
            // Each call invokes the factory again, always with the same two generators.
            return _typeBuilderFactory(this._xfGenerator, this._nativeGenerator);
        }

    }

}
