/*
 * Finds an image inside a screen rectangle through a native ImageSearch export. The constructor
 * compiles a small wrapper class at run time so the DllImport path points at the DLL in the
 * application's base directory that matches the process bitness. ExecuteProcess reads the four
 * corner coordinates and the image path from the request, calls the export through reflection and
 * reports the returned ANSI string as JSON.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using AgilityFramework.PipeManager;
using Microsoft.CSharp;
using Newtonsoft.Json;
using Properties = AgilityHelpers.Properties;

#pragma warning disable 

public sealed class ImageSearchStep : PipeProcessStep
{
    [DllImport("ImageSearchDLLx32.dll", EntryPoint = "ImageSearch")]
    public static extern IntPtr ImageSearch(int left, int top, int right, int bottom, string imagePath);

    /// <summary>
    /// A 64-bit process loads ImageSearchDLLx64.dll and a 32-bit one loads ImageSearchDLLx32.dll.
    /// </summary>
    private static readonly string Architecture = Environment.Is64BitProcess ? "64" : "32";
    /// <summary>
    /// Doubled braces become literal braces in the interpolated source, while the base directory
    /// and bitness are filled in.
    /// </summary>
    private readonly string codeStr = $@"
        using System.Runtime.InteropServices;
        using System;
    
        public static class Win32Helper
        {{
            [DllImport(@""{AppDomain.CurrentDomain.BaseDirectory}ImageSearchDLLx{Architecture}.dll"", EntryPoint = ""ImageSearch"")]
            public static extern IntPtr ImageSearch(int left, int top, int right, int bottom, string imagePath);
        }}";
    private Assembly assembly;
    private CompilerParameters parameters = new CompilerParameters { GenerateInMemory = true };
    private CSharpCodeProvider provider = new CSharpCodeProvider();
    private readonly Type Win32Helper;
    private readonly MethodInfo imageSearchMethodInfo;

    public ImageSearchStep()
    {


        // Compilation errors throw here, so constructing the step, and with it the registry,
        // fails.
        Compile(provider.CompileAssemblyFromSource(parameters, codeStr));
        this.Win32Helper = assembly.GetType("Win32Helper");
        this.imageSearchMethodInfo = this.Win32Helper.GetMethod("ImageSearch", new Type[] { typeof(int), typeof(int), typeof(int), typeof(int), typeof(string) });
    }

    private void Compile(CompilerResults compilerResults)
    {
        if (compilerResults.Errors.Count > 0)
        {
            string errors = string.Empty;
            foreach (CompilerError error in compilerResults.Errors)
            {
                // Each error adds one line with its text and position, and the whole list is
                // trimmed into the exception message.
                errors += $"Error: {error.ErrorText} Line: {error.Line} Column: {error.Column}\n";
            }

            throw new Exception("Compilation Error:\n" + errors.Trim());
        }

        assembly = compilerResults.CompiledAssembly;
    }

    public IntPtr? InvokeSearch(object[] args)
    {
        // The target object is ignored because ImageSearch is static, and the boxed IntPtr unboxes
        // to the nullable type.
        return this.imageSearchMethodInfo.Invoke(this.assembly, args) as IntPtr?;
    }

    public override void ExecuteProcess(Dictionary<string, string> arguments)
    {
        // Coordinates go through int.Parse, so a missing key or non-numeric text throws and the
        // reply reports failure.
        var result = (IntPtr)InvokeSearch(new object[] { int.Parse(arguments[Properties.Resources.x1]),
                        int.Parse(arguments[Properties.Resources.y1]),
                        int.Parse(arguments[Properties.Resources.x2]),
                        int.Parse(arguments[Properties.Resources.y2]),
                        arguments[Properties.Resources.ImageSearchPath] });
        IsSuccess = result != IntPtr.Zero;
        // A zero pointer yields a null string, which serializes as null.
        DataResponse = JsonConvert.SerializeObject(Marshal.PtrToStringAnsi(result));
    }
}
