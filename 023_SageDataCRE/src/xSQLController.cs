/*
 * Drives a batch of statements through three stages. Parse turns the text into StoredProcedure
 * objects, and GenerateCode hands each one, with the stored connection, to the code generator.
 * Compile gathers every procedure's Code into one generated class, compiles it and attaches the
 * assembly and a class instance to each procedure so Execute can run. Initialize must come before
 * GenerateCode, because the connection is set only there.
 */
using System.Collections;

using Microsoft.CSharp;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Reflection;

namespace Sage.Data.CRE
{
	public class xSQLController
	{
		public xSQLController()
		{}

		public void Initialize(IDataBridge connection)
		{
			_dbConnection = connection;
		}

		/// <summary>
		/// A new parser per call keeps procedures from earlier calls out of the returned list.
		/// </summary>
		public ArrayList Parse(string storedProcedures)
		{
			xSQLParser parser = new xSQLParser();
			return parser.Parse( storedProcedures );
		}

		public void GenerateCode(ArrayList storedProcedures)
		{
			xSQLCodeGenerator codeGenerator = new xSQLCodeGenerator();

			foreach(StoredProcedure sp in storedProcedures)
				codeGenerator.GenerateCode( _dbConnection, sp );
		}

		public Assembly Compile(ArrayList storedProcedures, string nameSpace, string className, string fileName, string fileVersion, string assemblyVersion)
		{
			xSQLCodeGenerator codeGenerator = new xSQLCodeGenerator();
			CodeNamespace codeNamespace = codeGenerator.GenerateNamespace( nameSpace );
			CodeTypeDeclaration codeClass = codeGenerator.GenerateClass( codeNamespace, className );

			// Compile reads each procedure's Code, so Code must be filled before this call.
			foreach(StoredProcedure sp in storedProcedures)
				codeClass.Members.Add( sp.Code );

			xSQLCompiler sqlc = new xSQLCompiler();
			sqlc.FileVersion = fileVersion;
			sqlc.AssemblyVersion = assemblyVersion;

			Assembly spAssembly = sqlc.Compile(codeNamespace, fileName);

			// Set the assembly for all stored procedures
			foreach(StoredProcedure sp in storedProcedures)
			{
				sp.spAssembly = spAssembly;
				// Built from the same namespace and class names used to generate the code; each
				// procedure gets its own instance.
				sp.spClass = spAssembly.CreateInstance( nameSpace + "." + className );
			}

			return spAssembly;
		}

		private IDataBridge _dbConnection = null;
	}
}
