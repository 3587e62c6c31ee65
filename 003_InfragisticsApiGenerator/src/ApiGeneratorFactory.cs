/*
 * Maps a target platform to the ApiGenerator subclass that handles it, builds that subclass from
 * the shared generator info, and calls Initialize on it before returning it. The three
 * Xamarin.Forms renderer platforms recurse once to get the generator for the matching native
 * platform (iOS, Android or UWP), then wrap it with a factory for the matching renderer type
 * builder.
 */
namespace Infragistics.ApiGenerator
{
	/// <summary>
	/// Creates instances of the <see cref="ApiGenerator"/> to match the <see cref="TargetPlatform"/>.
	/// </summary>
	public static class ApiGeneratorFactory
	{
		/// <summary>
		/// Creates the appropriate generator.
		/// </summary>
		/// <param name="platform">The target platform.</param>
		/// <param name="generatorInfo">Contains the <see cref="ApiGeneratorInfo.Compilation"/> containing the C# code, including the compilation references.</param>
		/// <returns></returns>
		public static ApiGenerator CreateGenerator(TargetPlatform platform, ApiGeneratorInfo generatorInfo)
		{
			ApiGenerator result;
			switch (platform)
			{
				case TargetPlatform.Unspecified: result = new ApiGenerator(generatorInfo); break;
				case TargetPlatform.Core: result = new CoreApiGenerator(generatorInfo); break;
				case TargetPlatform.WF: result = new WinFormApiGenerator(generatorInfo); break;
				case TargetPlatform.WPF: result = new WpfApiGenerator(generatorInfo); break;
				case TargetPlatform.iOS: result = new XamarinIOSApiGenerator(generatorInfo); break;
				case TargetPlatform.Android: result = new XamarinAndroidApiGenerator(generatorInfo); break;
				case TargetPlatform.UWP: result = new UwpApiGenerator(generatorInfo); break;
				case TargetPlatform.XF: result = new XamarinFormsApiGenerator(generatorInfo); break;
				case TargetPlatform.XfPcl: result = new PclApiGenerator(generatorInfo); break;
				// The inner CreateGenerator call returns an iOS generator that has already been
				// initialized and uses the same generatorInfo as the wrapper. The lambda builds
				// the renderer type builder from the two arguments the wrapper passes it.
				case TargetPlatform.XfIos: result = new XamarinFormsRendererApiGenerator(CreateGenerator(TargetPlatform.iOS, generatorInfo), generatorInfo, (xf, n) => new XamarinRendererIOSTypeBuilder(xf, n)); break;
				case TargetPlatform.XfAndroid: result = new XamarinFormsRendererApiGenerator(CreateGenerator(TargetPlatform.Android, generatorInfo), generatorInfo, (xf, n) => new XamarinRendererAndroidTypeBuilder(xf, n)); break;
				case TargetPlatform.XfUwp: result = new XamarinFormsRendererApiGenerator(CreateGenerator(TargetPlatform.UWP, generatorInfo), generatorInfo, (xf, n) => new XamarinRendererUWPTypeBuilder(xf, n)); break;
				// Any value not listed above, such as a cast integer, falls back to the plain base
				// generator, just as Unspecified does.
				default:
					result = new ApiGenerator(generatorInfo);
					break;
			}

			// Every generator returned here, and every native generator wrapped by the recursive
			// calls, has had Initialize called on it.
			result.Initialize();
			return result;
		}
	}
}
