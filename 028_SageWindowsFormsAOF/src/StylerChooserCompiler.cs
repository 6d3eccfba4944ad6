/*
 * Turns a list of StyleFilter rules for a data-bound grid into C# source, compiles it in memory
 * and returns the assembly holding a StyleChooser class. Compile first runs GenerateStatements.
 * That method builds the column-name tables through GetHash and uses ParsePseudoCode to rewrite
 * each filter's criteria, text formula and watermark into one if-block. GenerateCode then wraps
 * those blocks in a ChooseStyle method, and CompileCode appends the embedded helper source and
 * compiles. Statements accumulate in _parsedCriteria, which is never cleared, so a repeated
 * Compile on one instance would emit each block twice.
 */
namespace Sage.Windows.Forms.AOF 
{
	using System;
	using System.Collections;
	using System.Collections.Specialized;
	using System.Reflection;
	using System.CodeDom;
	using System.Drawing;
	using System.CodeDom.Compiler;
	using System.IO;
	using Microsoft.CSharp;
	using Syncfusion;
	using Syncfusion.Windows.Forms.Grid;
	using System.Data;
	
	public class StylerChooserCompiler
	{
		#region Const
		/// <summary>
		/// Each of these names appears both inside generated snippet text and as a ChooseStyle
		/// parameter name in GenerateCode, so the two stay in step only through these constants.
		/// </summary>
		const string StyleInfo = "StyleInfo";
		const string WaterMarks = "waterMarks";
		const string StyleArray = "Styles";
		const string Grid = "Grid";
		const string RowIndex = "RowIndex";
		const string ColIndex = "ColIndex";
		const string columnLookup = "columnLookup";
		const string CurrentRow = "CurrentRow";
		const string CurrentColumn = "CurrentColumn";
		const string CurrentTable = "CurrentTable";
		#endregion
		
		//hashtable with external indexing [field name][colindex]
		Hashtable _hashTableExternal;
		//hashtable with grid indexing [field name][gridindex]
		Hashtable _hashTableInternal;

		GridDataBoundGrid _grid;
		/// <summary>
		/// One generated if-block per filter, in filter order; GenerateCode copies them as the body
		/// of ChooseStyle.
		/// </summary>
		private StringCollection _parsedCriteria = new StringCollection();		
		/// <summary>
		/// StyleFilter items; a filter's position here is also the index of its style in the Styles
		/// list that the generated code reads.
		/// </summary>
		ArrayList _criteria;
		public StylerChooserCompiler(ArrayList criteriaList, GridDataBoundGrid grid)
		{
			_criteria = criteriaList;
			_grid = grid;
		}

		/// <summary>
		/// GenerateStatements must run first, because GenerateCode only copies what it left in
		/// _parsedCriteria.
		/// </summary>
		public Assembly Compile()
		{
			GenerateStatements();
			return CompileCode(GenerateCode());
		}
		
		#region Control Functions
		//This will create the hashtable if it isn't present
		public Hashtable GetHash()
		{
			// Built once per instance, so columns added to the grid later are not seen;
			// Hashtable.Add throws ArgumentException if two bound columns share a mapping name.
			if(_hashTableExternal == null)
			{
				_hashTableExternal = new Hashtable();
				_hashTableInternal = new Hashtable();
			
				for(int columnIndex = 0;columnIndex<_grid.GridBoundColumns.Count;columnIndex++)
				{
					GridBoundColumn gridColumn = _grid.GridBoundColumns[columnIndex];
					// The external table maps the mapping name to the grid's column index,
					// matching how the generated code compares columnLookup entries with ColIndex;
					// the internal table maps it to the position in GridBoundColumns, which
					// ParsePseudoCode uses to reach the column's style.
					_hashTableExternal.Add(gridColumn.MappingName, _grid.DataBoundGridModel.NameToColIndex(gridColumn.MappingName));
					_hashTableInternal.Add(gridColumn.MappingName, columnIndex);
				}
			}		
			return _hashTableExternal;
		}
		#endregion

		#region Code Generation

		private void GenerateStatements()
		{
			//Setup hashtable
			GetHash();

			// Each filter yields if(columns && (criteria)) { apply Styles[x]; set text; draw
			// watermark }, and the last two parts are empty when their formula is empty.
			for(int x=0;x<_criteria.Count;x++)
			{
				string codeString = ((StyleFilter)_criteria[x]).Criteria;
				string formattedCodeString = "";
				formattedCodeString = ParsePseudoCode(codeString);
				string columnSetFormattedString = "true";
				// A null ColumnSet leaves the test as true, so the block may apply to any column;
				// otherwise it is limited to the listed columns.
				if(((StyleFilter)_criteria[x]).ColumnSet != null )
				{					
					columnSetFormattedString = "";
					
					foreach(string filteredField in ((StyleFilter)_criteria[x]).ColumnSet)
					{
						// For ColumnSet {"Name","Qty"} this loop produces two terms, each ending
						// in "|| \r\n". Trimming the last separator and adding parentheses gives
						// ((int)columnLookup["Name"] == ColIndex || \r\n(int)columnLookup["Qty"]
						// == ColIndex ).
						columnSetFormattedString += String.Format("(int)columnLookup[\"{0}\"] == " + ColIndex +" {1}" , filteredField, "|| \r\n");
					}

					// The string is longer than one separator only if at least one field was
					// added; an empty ColumnSet falls back to true, the same as null.
					if(columnSetFormattedString.Length > ("|| \r\n").Length)
					{
						columnSetFormattedString = String.Format("({0})", columnSetFormattedString.Substring(0,columnSetFormattedString.Length - ("|| \r\n").Length));
					}
					else
					{
						columnSetFormattedString = "true";
					}
				}

				//Setup CellText Push based on this formula.
				string cellTextFormattedCodeString = ParsePseudoCode(((StyleFilter)_criteria[x]).TextFormula);
				string cellTextPush = "";
				
				if(cellTextFormattedCodeString.Length != 0)
				{
					// The formula result goes through ToString, so numeric or boolean formulas are
					// accepted as cell text.
					cellTextPush = String.Format("{0}.Text = ({1}).ToString();",StyleInfo,cellTextFormattedCodeString);
				}
				
				//Create Watermark
				
				string watermarkFormattedCodeString = "";
				watermarkFormattedCodeString = ParsePseudoCode(((StyleFilter)_criteria[x]).Watermark);
				string watermarkInsert = "";

				if(watermarkFormattedCodeString.Length!=0)
				{  //we need this condition because margin is being set even if the watermark isn't included in the user defined style set
					// margin is declared inside each filter's own braces, so several watermarked
					// filters do not clash; BuildImage fills it through ref and it feeds the text
					// margin below.
					watermarkInsert +=  String.Format("int margin = 0;\r\n\t\t");
					watermarkInsert += String.Format("{0}.BackgroundImage = ImageBuilder.BuildImage({1}, {3}.GetCellRenderer({4}, {5}).GetCellClientRectangle({4}, {5}, {0}, true), {0}.Font.GdipFont, {0}.Interior.ForeColor, {0}.Interior.BackColor, StringAlignment.{2}, {6}, ref margin);", StyleInfo, watermarkFormattedCodeString, ((StyleFilter)_criteria[x]).WatermarkAlignment.ToString(), Grid, RowIndex, ColIndex,WaterMarks);
					// Far alignment reserves the margin on the right and Near on the left; Center
					// sets no text margin.
					if(((StyleFilter)_criteria[x]).WatermarkAlignment == StringAlignment.Far)
					{
						watermarkInsert += String.Format("\r\n\t\t{0}.TextMargins.Right = margin;", StyleInfo);
					}
					else if(((StyleFilter)_criteria[x]).WatermarkAlignment == StringAlignment.Near)
					{
						watermarkInsert += String.Format("\r\n\t\t{0}.TextMargins.Left = margin;", StyleInfo);
					}
				}

				// Braces are doubled because this is a String.Format template. {1} is the filter's
				// index into Styles, so ChooseStyle tests filters in list order and a later match
				// modifies the style after an earlier one.
				const string constructor = 
						"if({4} && ({0}))\r\n" +
						"	{{\r\n" +
						"		 {2}.ModifyStyle((GridStyleInfo){3}[{1}], Syncfusion.Styles.StyleModifyType.Changes);\r\n" +
						"		{5}\r\n" +
						"		{6}\r\n" +
						"	}}\r\n" 
						;				

				formattedCodeString = String.Format(constructor,formattedCodeString,x,StyleInfo, StyleArray,columnSetFormattedString, cellTextPush, watermarkInsert);

				//Add generated statement
				_parsedCriteria.Add(formattedCodeString);
			}	

		}
		
		/// <summary>
		/// This parses a simple string that uses square braces to contain columns that are replaced with the value of the column.  Using [[   ]] allows the inclusion of a square brace in the string.
		/// </summary>
		/// <param name="parseString">A formula using the bracket functions</param>
		/// <returns>The formula with the column references replaced by code reading the cell values</returns>
		/// <remarks>
		/// If a bracketed name is not a column of the grid an ArgumentException is thrown.
		///</remarks>
		
		private string ParsePseudoCode(string parseString)
		{
			string returnString = "";
			// Consumes parseString from the left, taking one bracket group or the plain remainder
			// per pass, until nothing is left.
			while(parseString.Length > 0)
			{
				// IndexOf("[") can only equal IndexOf("[[") here, so this branch runs when the
				// first bracket opens a double bracket. For "a[[x]]b" the slice from one past the
				// first "[" to just past the first "]" is "[x]", giving "a[x]b".
				if(parseString.IndexOf("[[") != -1 && parseString.IndexOf("[") >= parseString.IndexOf("[["))
				{
					returnString += parseString.Substring(0,parseString.IndexOf("[["));
					returnString += parseString.Substring(parseString.IndexOf("[[")+1,parseString.IndexOf("]]") - parseString.IndexOf("[["));
					parseString = parseString.Substring(parseString.IndexOf("]]")+2);
				}
				else if(parseString.IndexOf("[") != -1 && parseString.IndexOf("]") > parseString.IndexOf("["))
				{
					// Text before the bracket is kept as written; the name inside must be a bound
					// column's mapping name.
					string preString = parseString.Substring(0,parseString.IndexOf("["));
					string columnString = parseString.Substring(parseString.IndexOf("[")+1,parseString.IndexOf("]") - (parseString.IndexOf("[")+1));
				
					if(_hashTableInternal[columnString] == null)
					{
						throw new ArgumentException(String.Format("GridDynamicStyleSetupAgent: Error parsing criteria.  {0} is not a valid column.",columnString));
					}
					else
					{						
						Type colType = null;
						GridBoundColumn col = _grid.GridBoundColumns[(int)_hashTableInternal[columnString]];
						if(col != null)
						{
							// The column's CellValueType decides the cast in the emitted code; an
							// unset type is treated as string.
							colType = col.StyleInfo.CellValueType;
						}
						if(colType == null)
						{
							colType = typeof(string);
						}

						if(colType == typeof(string))
						{
							returnString += String.Format(
								"{0} new StringComparer(({3})Convert.ChangeType(Grid.Model[{2},(int)columnLookup[\"{1}\"]].Text,typeof({3})))" , 
								preString, 
								columnString, 
								RowIndex, 
								colType.ToString());
						}
						else
						{
							// For "a > [Qty]" with type System.Int32 this emits "a >
							// (System.Int32)Convert.ChangeType(Grid.Model[RowIndex,(int)columnLookup["Qty"]].Text,typeof(System.Int32))",
							// so the value is read from the cell each time ChooseStyle runs.
							returnString += String.Format(							
								"{0} ({3})Convert.ChangeType(Grid.Model[{2},(int)columnLookup[\"{1}\"]].Text,typeof({3}))" , 
								preString, 
								columnString, 
								RowIndex,
								colType.ToString());
						}

					}
					
					parseString = parseString.Substring(parseString.IndexOf("]")+1);
				}
				else
				{
					// A "[" with no later "]" also ends up here and is copied unchanged.
					returnString += parseString;
					parseString = "";
				}
			}

			// AND and OR in any case become C# operators only when they have a space on both
			// sides: "x AND y" becomes "x && y", but "xANDy" is left alone.
			System.Text.RegularExpressions.Regex regComparison = new System.Text.RegularExpressions.Regex(@"(?i) AND ");
			System.Text.RegularExpressions.Regex regComparison2 = new System.Text.RegularExpressions.Regex(@"(?i) OR ");
			returnString = regComparison.Replace(returnString," && ");
			returnString = regComparison2.Replace(returnString," || ");							

			return returnString;
		}

		private CodeNamespace GenerateCode()
		{
			CodeNamespace nameSpaceObject;
			nameSpaceObject = new CodeNamespace("Sage.Windows.Forms.AOF");
            
			nameSpaceObject.Imports.Add(new CodeNamespaceImport("System"));
			nameSpaceObject.Imports.Add(new CodeNamespaceImport("System.Data"));
			nameSpaceObject.Imports.Add(new CodeNamespaceImport("System.Collections"));
			nameSpaceObject.Imports.Add(new CodeNamespaceImport("System.Windows.Forms"));
			nameSpaceObject.Imports.Add(new CodeNamespaceImport("System.Drawing"));
			nameSpaceObject.Imports.Add(new CodeNamespaceImport("Syncfusion.Windows.Forms.Grid"));

			// The generated class is public StyleChooser in namespace Sage.Windows.Forms.AOF with
			// IStyleChooser as base; no return type is set, so ChooseStyle returns void.
			CodeTypeDeclaration type = new CodeTypeDeclaration("StyleChooser");
			type.IsClass = true;
			type.BaseTypes.Add(typeof(IStyleChooser));
			type.Attributes = MemberAttributes.Public;
			nameSpaceObject.Types.Add(type);

			CodeMemberMethod mthd = new CodeMemberMethod();
			mthd.Attributes = MemberAttributes.Public;
			mthd.Name = "ChooseStyle";
			type.Members.Add(mthd);

			// Parameter names come from the same constants the snippets use; the order and types
			// below form ChooseStyle's signature.
			CodeParameterDeclarationExpression param = new CodeParameterDeclarationExpression("Syncfusion.Windows.Forms.Grid.GridControlBase",Grid);
			mthd.Parameters.Add(param);

			CodeParameterDeclarationExpression columnParam= new CodeParameterDeclarationExpression("System.Collections.Hashtable", columnLookup);
			mthd.Parameters.Add(columnParam);


			CodeParameterDeclarationExpression styleArrayParam;		
			styleArrayParam = new CodeParameterDeclarationExpression("System.Collections.ArrayList", StyleArray);
			mthd.Parameters.Add(styleArrayParam);

			CodeParameterDeclarationExpression waterMarkParam;		
			waterMarkParam = new CodeParameterDeclarationExpression("System.Collections.Hashtable", WaterMarks);
			mthd.Parameters.Add(waterMarkParam);

			CodeParameterDeclarationExpression rowIndexParam = new CodeParameterDeclarationExpression("System.Int32",RowIndex);
			mthd.Parameters.Add(rowIndexParam);

			CodeParameterDeclarationExpression colIndexParam = new CodeParameterDeclarationExpression("System.Int32",ColIndex);
			mthd.Parameters.Add(colIndexParam);

			CodeParameterDeclarationExpression styleInfoParam = new CodeParameterDeclarationExpression("Syncfusion.Windows.Forms.Grid.GridStyleInfo",StyleInfo);
			// StyleInfo is passed by ref, so the generated ModifyStyle, Text and margin
			// assignments act on the caller's variable.
			styleInfoParam.Direction = FieldDirection.Ref;
			mthd.Parameters.Add(styleInfoParam);

			// No generated statement uses CurrentRow, CurrentColumn or CurrentTable. They are
			// there for criteria text, which reaches the code unchanged apart from brackets and
			// AND/OR.
			CodeParameterDeclarationExpression rowParam= new CodeParameterDeclarationExpression("System.Data.DataRow",CurrentRow);
			mthd.Parameters.Add(rowParam);
			CodeParameterDeclarationExpression colParam= new CodeParameterDeclarationExpression("System.Data.DataColumn",CurrentColumn);
			mthd.Parameters.Add(colParam);
			CodeParameterDeclarationExpression tableParam= new CodeParameterDeclarationExpression("System.Data.DataTable",CurrentTable);
			mthd.Parameters.Add(tableParam);

			foreach(string st in _parsedCriteria)
			{
				mthd.Statements.Add(new CodeSnippetStatement(st));
			}

			return nameSpaceObject;

		}

		private Assembly CompileCode(System.CodeDom.CodeNamespace nameSpace)
		{
			CSharpCodeProvider provider = new CSharpCodeProvider();
			ICodeGenerator generator  = provider.CreateGenerator();
			ICodeCompiler compiler = provider.CreateCompiler();
			System.IO.StringWriter sw = new StringWriter();
			CodeGeneratorOptions options = new CodeGeneratorOptions();
			options.BlankLinesBetweenMembers = false;
			options.BracingStyle = "C";
			generator.GenerateCodeFromNamespace(nameSpace, sw, options);

			// The helper source is concatenated after the namespace, so it compiles in the same
			// unit as the generated statements.
			string code = sw.ToString();

			//add helper
			code += GetHelperCode();

			CompilerParameters prms = new CompilerParameters();
			// GetTempFileName creates an empty file; the finally block below removes it whether or
			// not compilation failed.
			prms.OutputAssembly = Path.GetTempFileName();
			prms.GenerateInMemory = true;           
			prms.GenerateExecutable = false;

			// Syncfusion and interface assemblies are referenced by full path under the shared
			// install folder, framework assemblies by file name.
			string installFolder = Sage.Configuration.Paths.SharedFolder;

			prms.ReferencedAssemblies.Add(Path.Combine(installFolder,"Syncfusion.Shared.dll"));
			prms.ReferencedAssemblies.Add(Path.Combine(installFolder,"Syncfusion.Grid.dll"));
			prms.ReferencedAssemblies.Add(Path.Combine(installFolder,"Sage.Windows.Forms.AOF.Interfaces.dll"));
			prms.ReferencedAssemblies.Add("System.dll");
			prms.ReferencedAssemblies.Add("System.Xml.dll");
			prms.ReferencedAssemblies.Add("System.Windows.Forms.dll");
			prms.ReferencedAssemblies.Add("System.Data.dll");
			prms.ReferencedAssemblies.Add("System.Drawing.dll");
			
			CompilerResults results = compiler.CompileAssemblyFromSource(prms, code);

			try 
			{
				if (results.Errors.HasErrors)
				{
					string errors = "";
					foreach (CompilerError error in results.Errors)
						errors += String.Format("{0}: {1} ({2},{3})\n", error.ErrorNumber, error.ErrorText, error.Line, error.Column);

					// Each error becomes a line such as "CS1002: ; expected (12,40)", and the
					// lines together are inserted into the localized CompilerErrors message.
					throw new FormatException(String.Format(StringTable.GetString("CompilerErrors"), errors));
				}

			}
			finally
			{
 				if (File.Exists(prms.OutputAssembly))
					File.Delete(prms.OutputAssembly);
			}
			return results.CompiledAssembly;
			
		}

		private string GetHelperCode()
		{			
			// The resource is looked up in this class's own assembly; if no resource has this
			// name, the stream is null and StreamReader throws.
			Stream helperStream = this.GetType().Assembly.GetManifestResourceStream("Sage.Windows.Forms.AOF.StringComparer.cs");
			TextReader reader = new StreamReader(helperStream);
			return reader.ReadToEnd();
		}
		
		#endregion		
	}
}
