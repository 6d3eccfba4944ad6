/*
 * Compiles a CodeDom namespace into an assembly with the C# provider, together with a helper
 * source read from an embedded resource. An empty target file means a temporary in-memory build
 * whose output file is deleted afterwards. Otherwise, version and other assembly attributes are
 * prepended and the assembly is written to the resolved path.
 */
using System.CodeDom;
using System.CodeDom.Compiler;
using System.IO;
using System.Reflection;
using Microsoft.CSharp;
using Sage.Configuration;

namespace Sage.Data.CRE
{
	/// <summary>
	/// Summary description for xSQLCompiler.
	/// </summary>
	internal class xSQLCompiler
	{
		/// <summary>
		/// These defaults apply when the caller sets no version; FileVersion feeds both the file
		/// version and the informational version attributes.
		/// </summary>
		private string _fileVersion = "1.0.0.0";
		private string _assemblyVersion = "1.0.0.0";

		public string FileVersion
		{
			get { return _fileVersion; }
			set { _fileVersion = value; }
		}

		public string AssemblyVersion
		{
			get { return _assemblyVersion; }
			set { _assemblyVersion = value; }
		}

		public Assembly Compile(CodeNamespace nameSpace, string targetFile)
		{
			bool temporary = (targetFile.Length == 0);
			// Allocate and compile the code...
			CSharpCodeProvider cp = new CSharpCodeProvider();
			ICodeGenerator gcs = cp.CreateGenerator();			
			ICodeCompiler ccs = cp.CreateCompiler();
			StringWriter sw = new StringWriter();			
			CodeGeneratorOptions cgo = new CodeGeneratorOptions();
			cgo.BlankLinesBetweenMembers = false;
			cgo.BracingStyle = "C";	//Others are Block and C
			// The helper code is compiled beside the generated namespace as a second source, since
			// its using directives cannot follow a namespace.
			gcs.GenerateCodeFromNamespace(nameSpace, sw, cgo);
			string source = sw.ToString();

			//Only add the attributes if we're generating to file
			if (!temporary)
			{
				// Each line is prepended, so the using directives added last end up at the top,
				// ahead of every attribute, as C# requires.
				source = "[assembly: AssemblyDelaySign(false)]" + source;
				source = "[assembly: AssemblyKeyFile(\"\")]" + source;
				source = string.Format("[assembly: AssemblyFileVersionAttribute(\"{0}\")]", this._fileVersion) + source;
				source = string.Format("[assembly: AssemblyInformationalVersionAttribute(\"{0}\")]", this._fileVersion) + source;				
				source = string.Format("[assembly: AssemblyVersion(\"{0}\")]", this._assemblyVersion) + source;
				source = "[assembly: AssemblyCompany(\"Sage Software, Inc.\")]\r\n" + source;						
				source = "[assembly: AssemblyCopyright(\"© 2005 Sage Software, Inc. All rights reserved.\")]" + source;				
				source = "[assembly: AssemblyTrademark(\"® 2005 Sage Software, Inc. All rights reserved.\")]" + source;				
				source = "[assembly: AssemblyKeyName(\"SolvinorKey\")]\r\n" + source;				
				source = "using System.Reflection;\r\nusing System.Runtime.CompilerServices;\r\n\r\n"+ source;
			}

			CompilerParameters cps = new CompilerParameters();

			if (temporary)
			{
				// GetTempFileName creates the file, and the finally block below deletes it whether
				// or not compilation succeeds.
				cps.OutputAssembly = Path.GetTempFileName();
				cps.GenerateInMemory = true;
			}
			else
			{
				cps.OutputAssembly = PathRegistrar.ResolveUrl(targetFile);
				cps.GenerateInMemory = false;
			}
			// Without this the compiled goodies will not run...
			cps.GenerateExecutable = false;

			cps.ReferencedAssemblies.Add(Paths.SharedFolderItem("Sage.Data.CRE.Interfaces.dll"));
			cps.ReferencedAssemblies.Add("System.dll");
			cps.ReferencedAssemblies.Add("System.Xml.dll");
			cps.ReferencedAssemblies.Add("System.Data.dll");
						
			// The generated namespace and the helper code are compiled as two separate sources
			// into one assembly.
			CompilerResults compile = ccs.CompileAssemblyFromSourceBatch(cps, new string[] { source, GetHelperCode() });

			// Now check the results
			try
			{
				// All errors are gathered into one exception message giving the number, text, line
				// and column of each.
				if (compile.Errors.HasErrors)
				{
					string errors = "";
					foreach (CompilerError e in compile.Errors)
					{
						errors += string.Format("{0}: {1} ({2},{3})\n", e.ErrorNumber, e.ErrorText, e.Line, e.Column);
					}

					throw new xSQLCompilerException("Compiler errors\n" + errors);
				}
			}
			finally
			{
				if (temporary)
				{
					if (File.Exists(cps.OutputAssembly))
					{
						// Delete the temporary output file
						File.Delete(cps.OutputAssembly);
					}
				}
			}
			return compile.CompiledAssembly;
		}

		private string GetHelperCode()
		{
			Stream stream = this.GetType().Assembly.GetManifestResourceStream("Sage.Data.CRE.Relational.HelperFunctions.cs");
			TextReader reader = new StreamReader(stream);
			string snippet = reader.ReadToEnd();
			return snippet;
		}
	}
}
