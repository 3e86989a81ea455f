using System.CodeDom.Compiler;
using System.Diagnostics;
using System.Globalization;
using System.Resources;

[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0")]
[DebuggerNonUserCode]
internal sealed class Resources2
{
	internal Resources2()
	{
	}

	internal static ResourceManager GetResourceManager()
	{
		if (Resources2.resourceManager == null)
		{
			Resources2.resourceManager = new ResourceManager(StringTable.Get(664353126), typeof(Resources2).Assembly);
		}
		return Resources2.resourceManager;
	}

	internal static CultureInfo GetCulture()
	{
		return Resources2.culture;
	}

	internal static void SetCulture(CultureInfo value)
	{
		Resources2.culture = value;
	}

	private static ResourceManager resourceManager;

	private static CultureInfo culture;
}
