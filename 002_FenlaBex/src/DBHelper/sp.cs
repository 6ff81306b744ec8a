/*
 * Reads stored procedure names from a SQL Server database, derives each one's parameters, and
 * turns them into C# code: one namespace holding one class with a static wrapper method per
 * procedure. SP's constructor and its Provider setter both run Init, which lists every procedure
 * through INFORMATION_SCHEMA and then reopens the same connection to derive parameters for each.
 * Compile and CreateFile both get the namespace from Generate; one compiles it into an assembly
 * and the other writes source text to a file. Their overloads that take a name array first swap
 * the loaded list for just those procedures and derive their parameters again. TypeMapping holds
 * the static SqlDbType-to-CLR table that Generate uses for the wrapper argument types.
 */
namespace DBHelper {
	using System;
	using System.CodeDom;
	using System.ComponentModel;
	using System.CodeDom.Compiler;
	using System.Data;
	using System.Data.SqlClient;

	public class SP
	{
		/// <summary>
		/// Reused only for the procedure-list query, on the same connection that GetParameters
		/// opens and closes.
		/// </summary>
		private SqlCommand getSP;
		private SqlConnection conn;
		private CodeDomProvider cp;
		private ICodeGenerator codegen;
		private ICodeCompiler compiler;
		/// <summary>
		/// Shared by GetSPs, GetParameters and Generate; Generate emits a method only for entries
		/// whose Create flag is true.
		/// </summary>
		private SPCollection allsp;
		
		public SP(SqlConnection conn, CodeDomProvider cp)
		{
			this.conn = conn;
			getSP = new SqlCommand();
			getSP.Connection = conn;
			getSP.CommandType = CommandType.Text;
			// Init queries the database at once, so the connection must be valid and closed here;
			// GetSPs calls Open on it.
			Init(cp);
		}

		private void Init(CodeDomProvider cp)
		{
			this.cp = cp;
			compiler = cp.CreateCompiler();
			codegen = cp.CreateGenerator();
			allsp = new SPCollection();
			GetSPs();
			GetParameters();
		}

		public CodeDomProvider Provider
		{
			get { return cp; }
			// Setting a provider runs Init again, which builds a new list and reloads names and
			// parameters from the database, dropping any list assigned through Names.
			set { Init(value); }
		}

		[Bindable(true)]
		public SPCollection Names 
		{
			// Replacing the list derives no parameters, so Generate uses whatever parameters the
			// assigned entries already carry.
			set { allsp = value; }
			get { return allsp; }
		}

		private void GetSPs()
		{
			allsp.Clear();
			// The ORDER BY fixes the order in which names are added to the list.
			getSP.CommandText = "SELECT ROUTINE_NAME FROM INFORMATION_SCHEMA.ROUTINES WHERE (ROUTINE_TYPE = 'PROCEDURE') ORDER BY ROUTINE_NAME";
			conn.Open();
			// CloseConnection makes reader.Close close conn as well, so that GetParameters, which
			// runs next, can Open it again.
			SqlDataReader reader = getSP.ExecuteReader(CommandBehavior.CloseConnection);
			while (reader.Read())
				allsp.Add(reader.GetString(0));
			reader.Close();
		}

		/// <summary>
		/// Loads only the named procedures, with their parameters.
		/// </summary>
		private void GetSPs(string[] storedprocs)
		{
			// Names are not checked against the database here; GetParameters derives parameters
			// for each one, and a name that is not a procedure makes DeriveParameters fail.
			allsp.Clear();
			foreach (string name in storedprocs)
				allsp.Add(name);
			GetParameters();
		}

		public CompilerResults Compile(string[] storedprocs, string ns, string classname, string asmname)
		{
			GetSPs(storedprocs);
			return Compile(ns, classname, asmname);
		}

		public CompilerResults Compile(string ns, string classname, string asmname)
		{
			// compile
			CompilerParameters cparams = new CompilerParameters();
			// asmname is the output path handed to the compiler.
			cparams.OutputAssembly = asmname;
			// The generated code uses SqlClient and DataTable, hence the System.Data reference, and
			// System.Xml, where DataTable's interfaces are defined.
			// "/t:library" makes the output a DLL with no entry point.
			cparams.WarningLevel = 4;
			cparams.ReferencedAssemblies.Add("System.dll");
			cparams.ReferencedAssemblies.Add("System.Data.dll");
			cparams.ReferencedAssemblies.Add("System.Xml.dll");
			cparams.CompilerOptions = "/t:library";			
			CodeCompileUnit unit = new CodeCompileUnit();
			unit.Namespaces.Add(Generate(ns, classname));
			// Compile errors come back in the result's Errors collection rather than as an
			// exception.
			return compiler.CompileAssemblyFromDom(cparams, unit);
		}

		public void CreateFile(string[] storedprocs, string ns, string classname, string filename)
		{
			GetSPs(storedprocs);
			CreateFile(ns, classname, filename);
		}

		public void CreateFile(string ns, string classname, string filename)
		{
			// create file
			System.IO.StreamWriter sw = System.IO.File.CreateText(filename);
			CodeGeneratorOptions options = new CodeGeneratorOptions();
			options.BlankLinesBetweenMembers = true;
			// Three-space indents, and "C" bracing puts each brace on its own line.
			options.IndentString = "   ";
			options.BracingStyle = "C";
			codegen.GenerateCodeFromNamespace(Generate(ns, classname),sw,options);
			sw.Close();
		}

		private void GetParameters()
		{
			// One Open covers the derivation of every procedure in the list; the connection is
			// closed again after the loop.
			conn.Open();
			foreach (StoredProc sp in allsp)
			{
				SqlCommand sqlsp = new SqlCommand();
				sqlsp.Connection = conn;
				sqlsp.CommandText = sp.Name;
				sqlsp.CommandType = CommandType.StoredProcedure;
				// DeriveParameters asks the server for the procedure's parameter list, including
				// @RETURN_VALUE, and fills sqlsp.Parameters; SetCommand keeps the command with the
				// entry.
				SqlCommandBuilder.DeriveParameters(sqlsp);
				sp.SetCommand(sqlsp);
			}
			conn.Close();
		}

		public CodeNamespace Generate(string ns, string classname){
			CodeNamespace codenamespace = new CodeNamespace(ns);
			codenamespace.Imports.Add(new CodeNamespaceImport("System"));
			codenamespace.Imports.Add(new CodeNamespaceImport("System.Data"));
			codenamespace.Imports.Add(new CodeNamespaceImport("System.Data.SqlClient"));
			CodeTypeDeclaration codeclass = new CodeTypeDeclaration(classname);
			codeclass.IsClass = true;

			foreach (StoredProc sp in allsp){
				if (sp.Create == true){
					// @RETURN_VALUE must not become a wrapper argument. Removing it changes the
					// stored collection, so a second Generate call no longer finds it, which the
					// Contains check allows for.
					if(sp.Parameters.Contains("@RETURN_VALUE"))
					{
						sp.Parameters.Remove(sp.Parameters["@RETURN_VALUE"]);
					}
					CodeMemberMethod codemethod = new CodeMemberMethod();
					codemethod.Name = sp.Name;
					codemethod.ReturnType = new CodeTypeReference("System.Int32");
					codemethod.Attributes = MemberAttributes.Static | MemberAttributes.Public;
					// Wrapper signature: connection, then table, then one argument for each
					// remaining procedure parameter in derived order.
					CodeParameterDeclarationExpression connectionparameter =new CodeParameterDeclarationExpression(
						typeof(SqlConnection), "connection");
					codemethod.Parameters.Add(connectionparameter);
					codemethod.Parameters.Add(new CodeParameterDeclarationExpression(typeof(DataTable), "table"));
					codemethod.Statements.Add(new CodeVariableDeclarationStatement(
						typeof(SqlCommand), "cmd",
						new CodeObjectCreateExpression(typeof(SqlCommand))));
					codemethod.Statements.Add(new CodeVariableDeclarationStatement(typeof(int),"result",
						new CodePrimitiveExpression(0)));					
					CodeSnippetExpression cmd = new CodeSnippetExpression("cmd");
					codemethod.Statements.Add(new CodeAssignStatement(
						new CodePropertyReferenceExpression(cmd, "Connection"),
						new CodeVariableReferenceExpression("connection")));
					codemethod.Statements.Add(new CodeSnippetExpression("cmd.CommandText = \"" + sp + "\""));
					codemethod.Statements.Add(new CodeSnippetExpression("cmd.CommandType = CommandType.StoredProcedure"));
					CodeStatementCollection outputs = new CodeStatementCollection();
					foreach (SqlParameter p in sp.Parameters)
					{
						// The argument name drops "@" and adds a suffix, so "@Count" becomes
						// "Count_param"; its type comes from TypeMapping.
						CodeParameterDeclarationExpression param = new CodeParameterDeclarationExpression(
							TypeMapping.Mapping[p.SqlDbType], p.ParameterName.Replace("@","")+"_param");
						// InputOutput becomes ref, Output becomes out, and every other direction
						// stays a plain input argument.
						if(p.Direction == ParameterDirection.InputOutput)
						{
							param.Direction = FieldDirection.Ref;
						}
						if(p.Direction == ParameterDirection.Output)
						{
							param.Direction = FieldDirection.Out;
						}
						codemethod.Parameters.Add(param);
						// An out argument has no value to send; the size lets an output come back whole.
						codemethod.Statements.Add(new CodeSnippetExpression(
							string.Format("cmd.Parameters.Add(\"{0}\", SqlDbType.{1}, {2}){3}",
							p.ParameterName, p.SqlDbType, p.Size, param.Direction == FieldDirection.Out ? "" : ".Value = " + param.Name)));
						// For ref and out arguments the command parameter gets the same direction,
						// and a copy-back statement such as Count_param =
						// ((int)(cmd.Parameters["@Count"].Value)) is queued in outputs to run
						// after execution.
						if(param.Direction != FieldDirection.In)
						{
							codemethod.Statements.Add(new CodeSnippetExpression(string.Format(
								"cmd.Parameters[\"{0}\"].Direction = ParameterDirection.{1}", p.ParameterName, p.Direction)));
							outputs.Add(new CodeAssignStatement(new CodeVariableReferenceExpression(param.Name),
								new CodeCastExpression(param.Type, new CodeSnippetExpression("cmd.Parameters[\"" + p.ParameterName + "\"].Value"))));
						}
					}
					// The generated method opens the connection before its try block, so the
					// finally clause that closes it only runs once Open has succeeded.
					codemethod.Statements.Add(new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("connection"),"Open"));
					// Begin the try block.
					CodeTryCatchFinallyStatement tryBlock = new CodeTryCatchFinallyStatement();
					// A non-null table means the result set is read into it; with a null table the
					// else branch runs ExecuteNonQuery instead, and result becomes its
					// affected-row count.
					CodeConditionStatement ifOp = new CodeConditionStatement(
						new CodeBinaryOperatorExpression(
						new CodeVariableReferenceExpression("table"),
						CodeBinaryOperatorType.IdentityInequality,
						new CodePrimitiveExpression(null)));
					ifOp.TrueStatements.Add(new CodeVariableDeclarationStatement(
						typeof(SqlDataReader), "reader", new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("cmd"), "ExecuteReader")));
					// Columns are made only for an empty schema, from each field's reader name and
					// type, and the table is then named after the procedure. An existing schema is
					// kept, and because rows are filled by position through ItemArray, its column
					// order must match the result set.
					CodeConditionStatement op = new CodeConditionStatement(
						new CodeBinaryOperatorExpression(
						new CodeSnippetExpression("table.Columns.Count"),
						CodeBinaryOperatorType.ValueEquality,
						new CodePrimitiveExpression(0)));
					op.TrueStatements.Add(
						new CodeAssignStatement(
						new CodeVariableReferenceExpression("table.TableName"),
						new CodeSnippetExpression("\"" + sp + "\"")));
					CodeIterationStatement iter = new CodeIterationStatement(
						new CodeVariableDeclarationStatement(typeof(int), "i", new CodePrimitiveExpression(0)),
						new CodeBinaryOperatorExpression(
						new CodeVariableReferenceExpression("i"),
						CodeBinaryOperatorType.LessThan,
						new CodePropertyReferenceExpression(
						new CodeVariableReferenceExpression("reader"), "FieldCount")),
						new CodeSnippetStatement("i = i + 1"));
					iter.Statements.Add(
						new CodeVariableDeclarationStatement(
						typeof(Type), "type", new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("reader"), "GetFieldType",
						new CodeExpression[]{new CodeVariableReferenceExpression("i")})));
					iter.Statements.Add(
						new CodeVariableDeclarationStatement(
						typeof(string), "name", new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("reader"), "GetName",
						new CodeExpression[]{new CodeVariableReferenceExpression("i")})));
					iter.Statements.Add(
						new CodeMethodInvokeExpression(
						new CodePropertyReferenceExpression(
						new CodeVariableReferenceExpression("table"), "Columns"), "Add",
						new CodeExpression[]{
												new CodeVariableReferenceExpression("name"),
												new CodeVariableReferenceExpression("type")}));
					op.TrueStatements.Add(iter);
					ifOp.TrueStatements.Add(op);
					// Old rows are removed so the table holds only this call's result set.
					ifOp.TrueStatements.Add(new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("table"), "Clear"));
					// iteration loop.
					CodeIterationStatement loop = new CodeIterationStatement(
						new CodeSnippetStatement(""), 
						new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("reader"), "Read"),
						new CodeSnippetStatement("result = result + 1"));
					// The loop has an empty initializer, runs while reader.Read() returns true and
					// adds one to result per pass, so three rows leave the table with three rows
					// and result at 3.
					loop.Statements.Add(
						new CodeVariableDeclarationStatement(typeof(DataRow), "row", new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("table"), "NewRow")));
					loop.Statements.Add(
						new CodeVariableDeclarationStatement(
						typeof(object[]), "rowdata", new CodeArrayCreateExpression(typeof(object),
						new CodePropertyReferenceExpression(
						new CodeVariableReferenceExpression("reader"), "FieldCount"))));
					// GetValues copies the current row into an array sized to FieldCount, which
					// then becomes the new row's ItemArray.
					loop.Statements.Add(
						new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("reader"), "GetValues",
						new CodeVariableReferenceExpression("rowdata")));
					loop.Statements.Add(
						new CodeAssignStatement(
						new CodePropertyReferenceExpression(
						new CodeVariableReferenceExpression("row"), "ItemArray"),
						new CodeVariableReferenceExpression("rowdata")));
					loop.Statements.Add(
						new CodeMethodInvokeExpression(
						new CodePropertyReferenceExpression(
						new CodeVariableReferenceExpression("table"), "Rows"), "Add",
						new CodeVariableReferenceExpression("row")));
					ifOp.TrueStatements.Add(loop);
					// The reader is closed before the copy-back statements run, since a command's
					// output parameter values are set only once its reader is closed.
					ifOp.TrueStatements.Add(new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("reader"), "Close"));
					// set result
					ifOp.FalseStatements.Add(
						new CodeAssignStatement(
						new CodeVariableReferenceExpression("result"),
						new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("cmd"), "ExecuteNonQuery")));

					// The outputs go after the branch, so they run on both the reader path and the
					// ExecuteNonQuery path.
					tryBlock.TryStatements.Add(ifOp);
					// The procedure's outputs go back to the ref and out arguments.
					tryBlock.TryStatements.AddRange(outputs);
					// Add the catch statements to the block.
					CodeCatchClause ccc = new CodeCatchClause("ex",new CodeTypeReference("SqlException"));
					ccc.Statements.Add(new CodeThrowExceptionStatement(
						new CodeVariableReferenceExpression("ex")));
					tryBlock.CatchClauses.Add(ccc);

					// Closes the caller's connection on success and on error alike.
					tryBlock.FinallyStatements.Add(new CodeMethodInvokeExpression(
						new CodeVariableReferenceExpression("connection"),"Close"));
					codemethod.Statements.Add(tryBlock);
					codemethod.Statements.Add(new CodeMethodReturnStatement(
						new CodeVariableReferenceExpression("result")));
					codeclass.Members.Add(codemethod);
				}
			}
			// The class is added even when no entry is flagged, which yields an empty class.
			codenamespace.Types.Add(codeclass);
			return codenamespace;
		}
	}

	/// <summary>
	/// Static lookup from a SqlDbType to the CLR type used for a wrapper argument and its cast.
	/// </summary>
	public class TypeMapping 
	{
		private static SqlDbTypeToTypeAssociation map;

		public static SqlDbTypeToTypeAssociation Mapping 
		{
			get { return map; }
		}

		static TypeMapping() 
		{
			// Runs once, before Mapping is first read, so the table is complete by the time
			// Generate looks up any type.
			map = new SqlDbTypeToTypeAssociation();
			map.Add(SqlDbType.BigInt, typeof(long));
			map.Add(SqlDbType.Binary, typeof(byte[]));
			map.Add(SqlDbType.Bit, typeof(bool));
			map.Add(SqlDbType.Char, typeof(string));
			map.Add(SqlDbType.DateTime, typeof(DateTime));
			map.Add(SqlDbType.Decimal, typeof(decimal));
			map.Add(SqlDbType.Float, typeof(double));
			map.Add(SqlDbType.Image, typeof(byte[]));
			map.Add(SqlDbType.Int, typeof(int));
			map.Add(SqlDbType.Money, typeof(decimal));
			map.Add(SqlDbType.NChar, typeof(string));
			map.Add(SqlDbType.NText, typeof(string));
			map.Add(SqlDbType.NVarChar, typeof(string));
			map.Add(SqlDbType.Real, typeof(float));
			map.Add(SqlDbType.SmallDateTime, typeof(DateTime));
			map.Add(SqlDbType.SmallInt, typeof(short));
			map.Add(SqlDbType.SmallMoney, typeof(decimal));
			map.Add(SqlDbType.Text, typeof(string));
			map.Add(SqlDbType.Timestamp, typeof(DateTime));
			map.Add(SqlDbType.TinyInt, typeof(byte));
			map.Add(SqlDbType.UniqueIdentifier, typeof(Guid));
			map.Add(SqlDbType.VarBinary, typeof(byte[]));
			map.Add(SqlDbType.VarChar, typeof(string));
			// Variant has no single CLR type, so its arguments are typed as object.
			map.Add(SqlDbType.Variant, typeof(object));

		}
	}	 
}
