/*
 * On first use, this hooks the app domain's assembly and resource resolve events, then loads an
 * assembly named after this assembly's simple name plus '&&'. An assembly request with that prefix
 * is answered by reading the manifest resource of the same name into bytes and loading them.
 * Resource requests are answered from the loaded assembly. The empty Initialize only forces the
 * static constructor to run.
 */
using System;
using System.Reflection ;
using System.IO;
namespace Ticketing { class EmbeddedAssemblyLoader { static  readonly    Assembly resourceAssembly; static EmbeddedAssemblyLoader(){ AppDomain.CurrentDomain.ResourceResolve += new ResolveEventHandler( OnResourceResolve);AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler( OnAssemblyResolve );Assembly executing = Assembly.GetExecutingAssembly();String resourceName = GetResourceName(executing); resourceAssembly = Assembly.Load(resourceName );
} internal static void Initialize(){} private static Assembly OnAssemblyResolve( Object sender , ResolveEventArgs args )  { Assembly executing = Assembly.GetExecutingAssembly();String resourceName = GetResourceName(executing); if ( args .Name.StartsWith(resourceName ))  { Stream stream = executing.GetManifestResourceStream( resourceName ); byte[] data = BinaryStreamReader.ReadBytes(System.Convert.ToInt64( 97 ),stream);  return Assembly.Load(data);  } return null;}private static string GetResourceName( Assembly assembly)
{
string name = assembly.FullName;
		int commaIndex = name.IndexOf(',');
		// A full name such as "App, Culture=neutral" becomes "App&&".
		if (commaIndex >= 0) name = name.Substring(0, commaIndex);return name+'&' + '&';
} private static Assembly OnResourceResolve( Object sender, ResolveEventArgs args )
{ if ( resourceAssembly != null)
  { foreach( string manifestName  in resourceAssembly.GetManifestResourceNames()) { if (manifestName == args.Name )return resourceAssembly; }
    return null; } return resourceAssembly; }
}}
