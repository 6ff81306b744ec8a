// Stand-in for Microsoft SQL Server, for the tests and the example (stubs/; not the product).
// A small TDS 7.4 server on 127.0.0.1 that answers what System.Data.SqlClient sends from this
// project's code: pre-login without encryption, login, SQL batches, RPC calls (sp_executesql, and
// stored procedures with input and output parameters and a return status), transactions, result
// sets, row counts and errors. Statements run on SQLite (Mono.Data.Sqlite), one SQLite connection
// per client connection. Stored procedures (CREATE PROCEDURE name @p type [= default] [OUTPUT], ...
// AS body) are kept in INFORMATION_SCHEMA.ROUTINES, an SQLite file beside the database, and run
// statement by statement (';' ends one): DECLARE, SET @v = ..., SELECT @v = ..., EXEC (@sql),
// RETURN [n] and any SQLite statement, with the variables bound as parameters.
// T-SQL forms it translates: @@IDENTITY, SCOPE_IDENTITY(), N'...', INT IDENTITY(1,1),
// OFFSET n ROWS FETCH NEXT m ROWS ONLY, and + in what is assigned to a character variable.
// Usage: mono SqlServer.exe <port> <database file>
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Mono.Data.Sqlite;

namespace SqlServerStandIn
{
	public class SqlServer
	{
		private TcpListener listener;
		private string file;

		public int Port
		{
			get { return ((IPEndPoint)listener.LocalEndpoint).Port; }
		}

		public static void Main(string[] args)
		{
			SqlServer server = new SqlServer(int.Parse(args[0]), args[1]);
			Console.WriteLine("Listening on 127.0.0.1:" + server.Port);
			Thread.Sleep(Timeout.Infinite);
		}

		/// <summary>Listens on 127.0.0.1 (port 0: a free one) and serves each client on a thread.</summary>
		public SqlServer(int port, string file)
		{
			this.file = Path.GetFullPath(file);
			listener = new TcpListener(IPAddress.Loopback, port);
			listener.Start();
			new Thread(Accept) { IsBackground = true }.Start();
		}

		private void Accept()
		{
			while (true)
			{
				Session session = new Session(listener.AcceptTcpClient(), file);
				new Thread(session.Run) { IsBackground = true }.Start();
			}
		}
	}

	class Variable
	{
		public object Value;
		public bool Text;
	}

	class Session
	{
		const byte Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;
		const RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.Singleline;
		static long transactions;
		TcpClient client;
		NetworkStream net;
		SqliteConnection db;
		MemoryStream output;
		BinaryWriter w;
		byte[] transaction = new byte[0];

		public Session(TcpClient client, string file)
		{
			this.client = client;
			net = client.GetStream();
			db = new SqliteConnection("Data Source=" + file + ";Version=3");
			db.Open();
			Sql("PRAGMA busy_timeout = 10000");
			Sql("ATTACH DATABASE '" + file + ".schema' AS INFORMATION_SCHEMA");
			Sql("CREATE TABLE IF NOT EXISTS INFORMATION_SCHEMA.ROUTINES (ROUTINE_NAME TEXT PRIMARY KEY, ROUTINE_TYPE TEXT, ROUTINE_DEFINITION TEXT)");
		}

		public void Run()
		{
			try
			{
				byte type, status;
				byte[] message;
				while ((message = Read(out type, out status)) != null)
				{
					output = new MemoryStream();
					w = new BinaryWriter(output, Encoding.Unicode);
					if ((status & 0x18) != 0 && transaction.Length > 0)
					{
						// The client resets a pooled connection: what it left open is rolled back.
						Sql("ROLLBACK");
						transaction = new byte[0];
					}
					switch (type)
					{
						case 0x12: PreLogin(); break;
						// The login record in the message is not read, so any user name, password
						// and database name is accepted and the session always reports master. SQL
						// Server, by contrast, authenticates the login and switches to the
						// database the client asked for.
						case 0x10: Login(); break;
						case 0x01: Batch(message); break;
						case 0x03: Rpc(message); break;
						case 0x0E: TransactionRequest(message); break;
						// An attention is only acknowledged here. Each request has already run to
						// its end before the next packet is read, so nothing is cancelled. SQL
						// Server, by contrast, stops the batch that is running.
						case 0x06: DoneToken(Done, 0x20, 0, 0); break;
					}
					Send();
				}
			}
			catch (IOException)
			{
			}
			finally
			{
				db.Dispose();
				client.Close();
			}
		}

		byte[] Read(out byte type, out byte status)
		{
			MemoryStream message = new MemoryStream();
			byte[] header = new byte[8];
			type = status = 0;
			do
			{
				if (!Fill(header))
				{
					return null;
				}
				if (message.Length == 0)
				{
					type = header[0];
					status = header[1];
				}
				byte[] body = new byte[(header[2] << 8 | header[3]) - 8];
				if (!Fill(body))
				{
					return null;
				}
				message.Write(body, 0, body.Length);
			}
			while ((header[1] & 1) == 0);
			return message.ToArray();
		}

		bool Fill(byte[] buffer)
		{
			for (int done = 0, n; done < buffer.Length; done += n)
			{
				if ((n = net.Read(buffer, done, buffer.Length - done)) == 0)
				{
					return false;
				}
			}
			return true;
		}

		void Send()
		{
			byte[] data = output.ToArray();
			byte id = 1;
			for (int start = 0; start < data.Length || start == 0; start += 4088, id++)
			{
				int length = Math.Min(4088, data.Length - start);
				bool last = start + length >= data.Length;
				net.Write(new byte[] { 0x04, (byte)(last ? 1 : 0), (byte)((length + 8) >> 8), (byte)(length + 8), 0, 0x34, id, 0 }, 0, 8);
				net.Write(data, start, length);
				if (last)
				{
					break;
				}
			}
		}

		void PreLogin()
		{
			// VERSION, ENCRYPTION (2: not supported, so the client sends everything in clear), INSTOPT, MARS.
			byte[] ids = { 0, 1, 2, 4 };
			byte[][] values = { new byte[] { 11, 0, 0, 0, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[] { 0 } };
			int offset = ids.Length * 5 + 1;
			for (int i = 0; i < ids.Length; i++)
			{
				w.Write(ids[i]);
				w.Write(new byte[] { (byte)(offset >> 8), (byte)offset, 0, (byte)values[i].Length });
				offset += values[i].Length;
			}
			w.Write((byte)0xFF);
			foreach (byte[] value in values)
			{
				w.Write(value);
			}
		}

		void Login()
		{
			EnvChange(1, BVarChar("master"), BVarChar(""));
			// Collation Chinese_PRC_CI_AS: LCID 0x0804, so varchar travels in code page 936.
			EnvChange(7, BVarByte(TypeInfo.Collation), BVarByte(new byte[0]));
			MemoryStream ack = new MemoryStream();
			BinaryWriter a = new BinaryWriter(ack, Encoding.Unicode);
			a.Write(new byte[] { 1, 0x74, 0, 0, 4 });
			a.Write(BVarChar("SQL Server stand-in"));
			a.Write(new byte[] { 11, 0, 0, 0 });
			w.Write((byte)0xAD);
			w.Write((ushort)ack.Length);
			w.Write(ack.ToArray());
			DoneToken(Done, 0, 0, 0);
		}

		void Batch(byte[] message)
		{
			int start = BitConverter.ToInt32(message, 0);
			string text = Encoding.Unicode.GetString(message, start, message.Length - start);
			try
			{
				// The procedure text is stored as it came and is parsed only when it is executed.
				// SQL Server checks the syntax at CREATE PROCEDURE and rejects a faulty body then.
				// ALTER PROCEDURE is not recognised and goes to SQLite as an ordinary statement.
				Match create = Regex.Match(text, @"^\s*CREATE\s+PROC(EDURE)?\s+([\w\[\]\.]+)", Options);
				Match drop = Regex.Match(text, @"^\s*DROP\s+PROC(EDURE)?\s+([\w\[\]\.]+)\s*;?\s*$", Options);
				if (create.Success)
				{
					Sql("INSERT INTO INFORMATION_SCHEMA.ROUTINES VALUES (@name, 'PROCEDURE', @definition)", "@name", Name(create.Groups[2].Value), "@definition", text);
				}
				else if (drop.Success)
				{
					Sql("DELETE FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_NAME = @name", "@name", Name(drop.Groups[2].Value));
				}
				else
				{
					Execute(text, new Dictionary<string, Variable>(StringComparer.OrdinalIgnoreCase), Done);
				}
				DoneToken(Done, 0, 0, 0);
			}
			catch (Exception e)
			{
				ErrorToken(e);
				DoneToken(Done, 0x02, 0, 0);
			}
		}

		void Rpc(byte[] message)
		{
			BinaryReader r = new BinaryReader(new MemoryStream(message), Encoding.Unicode);
			r.ReadBytes(r.ReadInt32() - 4);
			ushort length = r.ReadUInt16();
			string proc = length == 0xFFFF ? (r.ReadUInt16() == 10 ? "sp_executesql" : "") : Name(new string(r.ReadChars(length)));
			r.ReadUInt16();
			List<string> names = new List<string>();
			List<bool> outputs = new List<bool>();
			List<TypeInfo> types = new List<TypeInfo>();
			List<object> values = new List<object>();
			while (r.BaseStream.Position < message.Length)
			{
				names.Add(new string(r.ReadChars(r.ReadByte())));
				outputs.Add((r.ReadByte() & 1) != 0);
				types.Add(TypeInfo.Read(r));
				values.Add(types[types.Count - 1].ReadValue(r));
			}
			try
			{
				Dictionary<string, Variable> scope = new Dictionary<string, Variable>(StringComparer.OrdinalIgnoreCase);
				int status = 0;
				if (proc == "sp_executesql")
				{
					for (int i = 2; i < names.Count; i++)
					{
						scope[names[i]] = new Variable { Value = values[i], Text = types[i].IsText };
					}
					Execute((string)values[0], scope, DoneInProc);
				}
				else if (proc.StartsWith("sp_procedure_params"))
				{
					ProcedureParameters(Name((string)values[0]));
				}
				else
				{
					string body;
					string[] declared = Procedure(proc, out body);
					for (int i = 0; i < declared.Length; i++)
					{
						Match p = Parameter(declared[i]);
						int sent = names.FindIndex(n => string.Equals(n, p.Groups[1].Value, StringComparison.OrdinalIgnoreCase));
						sent = sent < 0 && i < names.Count && names[i] == "" ? i : sent;
						Variable v = new Variable { Text = Regex.IsMatch(p.Groups[2].Value, "char|text", Options) };
						if (sent >= 0)
						{
							v.Value = values[sent];
						}
						else if (p.Groups[3].Success)
						{
							v.Value = Query("SELECT " + p.Groups[3].Value, scope, null, false);
						}
						else
						{
							throw new Exception("Procedure or function '" + proc + "' expects parameter '" + p.Groups[1].Value + "', which was not supplied.");
						}
						scope[p.Groups[1].Value] = v;
					}
					status = Execute(body, scope, DoneInProc);
				}
				w.Write((byte)0x79);
				w.Write(status);
				for (int i = 0; i < names.Count; i++)
				{
					if (outputs[i])
					{
						w.Write((byte)0xAC);
						w.Write((ushort)i);
						w.Write(BVarChar(names[i]));
						w.Write((byte)1);
						w.Write(0u);
						w.Write((ushort)1);
						types[i].Write(w);
						types[i].WriteValue(w, scope.ContainsKey(names[i]) ? scope[names[i]].Value : values[i]);
					}
				}
				DoneToken(DoneProc, 0, 0, 0);
			}
			catch (Exception e)
			{
				ErrorToken(e);
				DoneToken(DoneProc, 0x02, 0, 0);
			}
		}

		void TransactionRequest(byte[] message)
		{
			int start = BitConverter.ToInt32(message, 0);
			try
			{
				switch (BitConverter.ToUInt16(message, start))
				{
					case 5:
						// This is SQLite's BEGIN, which fails when a transaction is already open
						// on this connection. In SQL Server, a nested BEGIN TRANSACTION only
						// raises @@TRANCOUNT.
						Sql("BEGIN");
						transaction = BitConverter.GetBytes(Interlocked.Increment(ref transactions));
						EnvChange(8, BVarByte(transaction), BVarByte(new byte[0]));
						break;
					case 7:
						Sql("COMMIT");
						EnvChange(9, BVarByte(new byte[0]), BVarByte(transaction));
						transaction = new byte[0];
						break;
					case 8:
						Sql("ROLLBACK");
						EnvChange(10, BVarByte(new byte[0]), BVarByte(transaction));
						transaction = new byte[0];
						break;
					default:
						// Only begin, commit and rollback are served. Any other transaction
						// manager request, such as saving a transaction, gets an error here, while
						// SQL Server carries it out.
						throw new NotSupportedException("Transaction request " + BitConverter.ToUInt16(message, start) + " is not supported.");
				}
				DoneToken(Done, 0, 0, 0);
			}
			catch (Exception e)
			{
				ErrorToken(e);
				DoneToken(Done, 0x02, 0, 0);
			}
		}

		/// <summary>Runs statements one by one and sends their results; returns the RETURN status.</summary>
		int Execute(string text, Dictionary<string, Variable> scope, byte done)
		{
			// Statements end only at ';' here, so two statements with no semicolon between them
			// are handled as one, while SQL Server needs no separator. Control flow such as IF,
			// WHILE or BEGIN ... END is not interpreted and goes to SQLite as it stands.
			foreach (string part in Split(text, ';'))
			{
				string s = part.Trim();
				Match m;
				if (s.Length == 0)
				{
					continue;
				}
				if ((m = Regex.Match(s, @"^DECLARE\s+(.*)$", Options)).Success)
				{
					foreach (string declaration in Split(m.Groups[1].Value, ','))
					{
						Match d = Parameter(declaration);
						scope[d.Groups[1].Value] = new Variable { Text = Regex.IsMatch(d.Groups[2].Value, "char|text", Options) };
						if (d.Groups[3].Success)
						{
							Assign(scope, d.Groups[1].Value, "SELECT " + d.Groups[3].Value);
						}
					}
				}
				else if ((m = Regex.Match(s, @"^(SET|SELECT)\s+(@\w+)\s*=\s*(.*)$", Options)).Success)
				{
					Assign(scope, m.Groups[2].Value, "SELECT " + m.Groups[3].Value);
				}
				else if (Regex.IsMatch(s, @"^SET\s", Options))
				{
					// A session option such as SET NOCOUNT ON: SQLite has none of them.
				}
				else if ((m = Regex.Match(s, @"^RETURN\b\s*(.*)$", Options)).Success)
				{
					return m.Groups[1].Value.Trim().Length == 0 ? 0 : Convert.ToInt32(Query("SELECT " + m.Groups[1].Value, scope, 0, false));
				}
				else if ((m = Regex.Match(s, @"^EXEC(UTE)?\s*\((.*)\)$", Options)).Success)
				{
					Execute(Convert.ToString(Query("SELECT " + m.Groups[2].Value, scope, "", false)), new Dictionary<string, Variable>(StringComparer.OrdinalIgnoreCase), done);
				}
				else
				{
					Statement(s, scope, done);
				}
			}
			return 0;
		}

		void Statement(string s, Dictionary<string, Variable> scope, byte done)
		{
			using (SqliteCommand command = Command(s, scope, false))
			using (SqliteDataReader reader = command.ExecuteReader())
			{
				if (reader.FieldCount > 0)
				{
					List<object[]> rows = new List<object[]>();
					while (reader.Read())
					{
						object[] row = new object[reader.FieldCount];
						reader.GetValues(row);
						rows.Add(row);
					}
					string[] names = new string[reader.FieldCount];
					TypeInfo[] types = new TypeInfo[reader.FieldCount];
					for (int i = 0; i < names.Length; i++)
					{
						names[i] = reader.GetName(i);
						types[i] = TypeInfo.For(reader.GetFieldType(i), rows, i);
					}
					Results(names, types, rows);
					DoneToken(done, 0x11, 0xC1, rows.Count);
				}
				else if (Regex.IsMatch(s, @"^(INSERT|UPDATE|DELETE|REPLACE)\b", Options))
				{
					DoneToken(done, 0x11, 0xC3, reader.RecordsAffected);
				}
				else
				{
					DoneToken(done, 0x01, 0, 0);
				}
			}
		}

		/// <summary>The parameters of a stored procedure, as SqlCommandBuilder.DeriveParameters reads them.</summary>
		void ProcedureParameters(string proc)
		{
			List<object[]> rows = new List<object[]>();
			rows.Add(new object[] { "@RETURN_VALUE", 4, (int)SqlDbType.Int, null, 10, 0 });
			string body;
			foreach (string declaration in Procedure(proc, out body))
			{
				Match p = Parameter(declaration);
				Match type = Regex.Match(p.Groups[2].Value, @"^(\w+)\s*(?:\(\s*(\w+)\s*(?:,\s*(\d+))?\s*\))?", Options);
				SqlDbType sqlType = (SqlDbType)Enum.Parse(typeof(SqlDbType), type.Groups[1].Value.ToLower() == "numeric" ? "Decimal" : type.Groups[1].Value, true);
				bool text = Regex.IsMatch(type.Groups[1].Value, "char|binary", Options);
				object size = text ? (object)(type.Groups[2].Success ? (type.Groups[2].Value.ToLower() == "max" ? 0 : int.Parse(type.Groups[2].Value)) : 1) : null;
				rows.Add(new object[] { p.Groups[1].Value, p.Groups[4].Success ? 2 : 1, (int)sqlType, size,
					sqlType == SqlDbType.Decimal ? (object)int.Parse(type.Groups[2].Success ? type.Groups[2].Value : "18") : null,
					sqlType == SqlDbType.Decimal ? (object)int.Parse(type.Groups[3].Success ? type.Groups[3].Value : "0") : null });
			}
			TypeInfo smallint = new TypeInfo { Type = 0x26, Size = 2 };
			Results(new string[] { "PARAMETER_NAME", "PARAMETER_TYPE", "MANAGED_DATA_TYPE", "CHARACTER_MAXIMUM_LENGTH", "NUMERIC_PRECISION", "NUMERIC_SCALE" },
				new TypeInfo[] { new TypeInfo { Type = 0xE7, Size = 0xFFFF }, smallint, smallint, new TypeInfo { Type = 0x26, Size = 4 }, smallint, smallint }, rows);
			DoneToken(DoneInProc, 0x11, 0xC1, rows.Count);
		}

		/// <summary>A stored procedure's parameter declarations, and its body.</summary>
		string[] Procedure(string proc, out string body)
		{
			object definition = Query("SELECT ROUTINE_DEFINITION FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_NAME = @name", null, null, false, "@name", proc);
			if (definition == null)
			{
				throw new Exception("Could not find stored procedure '" + proc + "'.");
			}
			Match m = Regex.Match((string)definition, @"^\s*CREATE\s+PROC(?:EDURE)?\s+[\w\[\]\.]+\s*(?:\((.*?)\)|(.*?))\s*\bAS\s+(.*)$", Options);
			body = m.Groups[3].Value;
			return Split(m.Groups[1].Value + m.Groups[2].Value, ',');
		}

		static Match Parameter(string declaration)
		{
			Match m = Regex.Match(declaration.Trim(), @"^(@\w+)\s+(?:AS\s+)?(\w+(?:\s*\([^)]*\))?)(?:\s*=\s*(.+?))?(\s+OUT(PUT)?)?$", Options);
			if (!m.Success)
			{
				throw new Exception("Incorrect syntax near '" + declaration.Trim() + "'.");
			}
			return m;
		}

		void Assign(Dictionary<string, Variable> scope, string name, string query)
		{
			if (!scope.ContainsKey(name))
			{
				throw new Exception("Must declare the scalar variable \"" + name + "\".");
			}
			scope[name].Value = Query(query, scope, scope[name].Value, scope[name].Text);
		}

		/// <summary>The first value of the query's first row; unchanged when there is no row.</summary>
		object Query(string sql, Dictionary<string, Variable> scope, object unchanged, bool concat, params object[] parameters)
		{
			using (SqliteCommand command = Command(sql, scope, concat, parameters))
			using (SqliteDataReader reader = command.ExecuteReader())
			{
				return reader.Read() ? (reader.IsDBNull(0) ? null : reader.GetValue(0)) : unchanged;
			}
		}

		void Sql(string sql, params object[] parameters)
		{
			using (SqliteCommand command = Command(sql, null, false, parameters))
			{
				command.ExecuteNonQuery();
			}
		}

		SqliteCommand Command(string sql, Dictionary<string, Variable> scope, bool concat, params object[] parameters)
		{
			SqliteCommand command = new SqliteCommand(Translate(sql, concat), db);
			for (int i = 0; i < parameters.Length; i += 2)
			{
				command.Parameters.Add(new SqliteParameter((string)parameters[i], parameters[i + 1]));
			}
			if (scope != null)
			{
				foreach (KeyValuePair<string, Variable> v in scope)
				{
					if (Regex.IsMatch(command.CommandText, Regex.Escape(v.Key) + @"(?!\w)", RegexOptions.IgnoreCase))
					{
						object value = v.Value.Value is bool ? ((bool)v.Value.Value ? 1 : 0) : v.Value.Value;
						command.Parameters.Add(new SqliteParameter(v.Key, value ?? DBNull.Value));
					}
				}
			}
			return command;
		}

		/// <summary>The T-SQL forms SQLite lacks, translated outside string literals.</summary>
		static string Translate(string sql, bool concat)
		{
			StringBuilder b = new StringBuilder();
			int i = 0;
			while (i < sql.Length)
			{
				int quote = sql.IndexOf('\'', i);
				string code = sql.Substring(i, (quote < 0 ? sql.Length : quote) - i);
				code = Regex.Replace(code, @"@@IDENTITY|SCOPE_IDENTITY\(\s*\)", "last_insert_rowid()", Options);
				code = Regex.Replace(code, @"\bINT\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)(\s+NOT\s+NULL)?(\s+PRIMARY\s+KEY)?", "INTEGER PRIMARY KEY AUTOINCREMENT", Options);
				code = Regex.Replace(code, @"\bOFFSET\s+(.+?)\s+ROWS?\s+FETCH\s+(?:NEXT|FIRST)\s+(.+?)\s+ROWS?\s+ONLY\b", "LIMIT $2 OFFSET $1", Options);
				if (concat)
				{
					code = code.Replace("+", "||");
				}
				if (quote >= 0)
				{
					code = Regex.Replace(code, @"(?<![\w@#])N$", "");
				}
				b.Append(code);
				if (quote < 0)
				{
					break;
				}
				int end = quote + 1;
				while ((end = sql.IndexOf('\'', end)) >= 0 && end + 1 < sql.Length && sql[end + 1] == '\'')
				{
					end += 2;
				}
				end = end < 0 ? sql.Length : end + 1;
				b.Append(sql, quote, end - quote);
				i = end;
			}
			return b.ToString();
		}

		/// <summary>Splits at the separator outside string literals and parentheses.</summary>
		static string[] Split(string text, char separator)
		{
			List<string> parts = new List<string>();
			int depth = 0, start = 0;
			bool literal = false;
			for (int i = 0; i < text.Length; i++)
			{
				char c = text[i];
				if (c == '\'')
				{
					literal = !literal;
				}
				else if (!literal && c == '(')
				{
					depth++;
				}
				else if (!literal && c == ')')
				{
					depth--;
				}
				else if (!literal && depth == 0 && c == separator)
				{
					parts.Add(text.Substring(start, i - start));
					start = i + 1;
				}
			}
			parts.Add(text.Substring(start));
			return parts.FindAll(p => p.Trim().Length > 0).ToArray();
		}

		static string Name(string name)
		{
			string[] parts = name.Split('.');
			return parts[parts.Length - 1].Trim().Trim('[', ']');
		}

		void Results(string[] names, TypeInfo[] types, List<object[]> rows)
		{
			w.Write((byte)0x81);
			w.Write((ushort)names.Length);
			for (int i = 0; i < names.Length; i++)
			{
				w.Write(0u);
				w.Write((ushort)1);
				types[i].Write(w);
				w.Write(BVarChar(names[i]));
			}
			foreach (object[] row in rows)
			{
				w.Write((byte)0xD1);
				for (int i = 0; i < names.Length; i++)
				{
					types[i].WriteValue(w, row[i]);
				}
			}
		}

		void DoneToken(byte token, int status, int command, long count)
		{
			w.Write(token);
			w.Write((ushort)status);
			w.Write((ushort)command);
			w.Write(count);
		}

		void ErrorToken(Exception e)
		{
			MemoryStream error = new MemoryStream();
			BinaryWriter b = new BinaryWriter(error, Encoding.Unicode);
			string message = e.Message.Length > 4000 ? e.Message.Substring(0, 4000) : e.Message;
			b.Write(50000);
			b.Write(new byte[] { 1, 16 });
			b.Write((ushort)message.Length);
			b.Write(message.ToCharArray());
			b.Write(BVarChar("127.0.0.1"));
			b.Write(BVarChar(""));
			b.Write(1);
			w.Write((byte)0xAA);
			w.Write((ushort)error.Length);
			w.Write(error.ToArray());
		}

		void EnvChange(byte type, byte[] newValue, byte[] oldValue)
		{
			w.Write((byte)0xE3);
			w.Write((ushort)(1 + newValue.Length + oldValue.Length));
			w.Write(type);
			w.Write(newValue);
			w.Write(oldValue);
		}

		static byte[] BVarChar(string s)
		{
			byte[] b = new byte[1 + s.Length * 2];
			b[0] = (byte)s.Length;
			Encoding.Unicode.GetBytes(s, 0, s.Length, b, 1);
			return b;
		}

		static byte[] BVarByte(byte[] value)
		{
			byte[] b = new byte[1 + value.Length];
			b[0] = (byte)value.Length;
			value.CopyTo(b, 1);
			return b;
		}
	}

	/// <summary>A TDS TYPE_INFO, and the values of that type on the wire.</summary>
	class TypeInfo
	{
		public static readonly byte[] Collation = { 0x04, 0x08, 0xD0, 0x00, 0x00 };
		static readonly Encoding Ansi = Encoding.GetEncoding(936);
		static readonly DateTime Epoch = new DateTime(1900, 1, 1);
		public byte Type;
		public int Size;
		public byte Precision, Scale;

		bool UShortLength { get { return Type == 0xA7 || Type == 0xAF || Type == 0xE7 || Type == 0xEF || Type == 0xA5 || Type == 0xAD; } }
		bool LongLength { get { return Type == 0x23 || Type == 0x63 || Type == 0x22; } }
		bool Collated { get { return Type == 0xA7 || Type == 0xAF || Type == 0xE7 || Type == 0xEF || Type == 0x23 || Type == 0x63; } }
		public bool IsText { get { return Collated; } }

		/// <summary>The type a result column is sent as, from its CLR type or, without one, its values.</summary>
		public static TypeInfo For(Type type, List<object[]> rows, int column)
		{
			foreach (object[] row in rows)
			{
				if (row[column] != null && !(row[column] is DBNull))
				{
					type = row[column].GetType();
					break;
				}
			}
			if (type == typeof(long))
			{
				// Column types come from the values, not from a declaration. An integer column
				// goes out as int while every value's magnitude is at most int.MaxValue, and as
				// bigint otherwise, so the same column can change type between queries. SQL Server
				// always sends the declared type.
				bool small = rows.TrueForAll(r => r[column] is DBNull || r[column] == null || Math.Abs(Convert.ToInt64(r[column])) <= int.MaxValue);
				return new TypeInfo { Type = 0x26, Size = small ? 4 : 8 };
			}
			if (type == typeof(int) || type == typeof(short) || type == typeof(byte))
			{
				return new TypeInfo { Type = 0x26, Size = 4 };
			}
			if (type == typeof(bool))
			{
				return new TypeInfo { Type = 0x68, Size = 1 };
			}
			if (type == typeof(double) || type == typeof(float))
			{
				return new TypeInfo { Type = 0x6D, Size = 8 };
			}
			if (type == typeof(decimal))
			{
				// A decimal value is sent as money, rounded to four decimal places (1.23456 goes
				// out as 1.2346). SQL Server would send decimal or numeric with the column's own
				// precision and scale.
				return new TypeInfo { Type = 0x6E, Size = 8 };
			}
			if (type == typeof(DateTime))
			{
				return new TypeInfo { Type = 0x6F, Size = 8 };
			}
			if (type == typeof(Guid))
			{
				return new TypeInfo { Type = 0x24, Size = 16 };
			}
			// Any other CLR type, string included, goes out as nvarchar(max), and a byte array as
			// varbinary(max). SQL Server keeps char, varchar or a sized nvarchar as the column
			// declares it.
			return new TypeInfo { Type = type == typeof(byte[]) ? (byte)0xA5 : (byte)0xE7, Size = 0xFFFF };
		}

		public static TypeInfo Read(BinaryReader r)
		{
			TypeInfo t = new TypeInfo { Type = r.ReadByte() };
			switch (t.Type)
			{
				case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
					t.Size = r.ReadByte();
					break;
				case 0x6A: case 0x6C:
					t.Size = r.ReadByte();
					t.Precision = r.ReadByte();
					t.Scale = r.ReadByte();
					break;
				default:
					if (t.UShortLength)
					{
						t.Size = r.ReadUInt16();
					}
					else if (t.LongLength)
					{
						t.Size = r.ReadInt32();
					}
					else
					{
						throw new NotSupportedException("TDS type 0x" + t.Type.ToString("X2") + " is not supported.");
					}
					if (t.Collated)
					{
						r.ReadBytes(5);
					}
					break;
			}
			return t;
		}

		public void Write(BinaryWriter w)
		{
			w.Write(Type);
			if (UShortLength)
			{
				w.Write((ushort)Size);
			}
			else if (LongLength)
			{
				w.Write(Size);
			}
			else
			{
				w.Write((byte)Size);
			}
			if (Type == 0x6A || Type == 0x6C)
			{
				w.Write(Precision);
				w.Write(Scale);
			}
			if (Collated)
			{
				w.Write(Collation);
			}
		}

		public object ReadValue(BinaryReader r)
		{
			byte[] bytes;
			if (UShortLength && Size == 0xFFFF)
			{
				ulong total = r.ReadUInt64();
				if (total == ulong.MaxValue)
				{
					return null;
				}
				MemoryStream plp = new MemoryStream();
				for (int chunk; (chunk = r.ReadInt32()) > 0; )
				{
					plp.Write(r.ReadBytes(chunk), 0, chunk);
				}
				bytes = plp.ToArray();
			}
			else
			{
				int length = UShortLength ? r.ReadUInt16() : LongLength ? r.ReadInt32() : r.ReadByte();
				if (length == 0xFFFF && UShortLength || length == -1 || length == 0 && !UShortLength && !LongLength)
				{
					return null;
				}
				bytes = r.ReadBytes(length);
			}
			BinaryReader v = new BinaryReader(new MemoryStream(bytes));
			switch (Type)
			{
				case 0x26:
					return bytes.Length == 1 ? bytes[0] : bytes.Length == 2 ? v.ReadInt16() : bytes.Length == 4 ? v.ReadInt32() : (object)v.ReadInt64();
				case 0x68:
					return bytes[0] != 0;
				case 0x6D:
					return bytes.Length == 4 ? (double)v.ReadSingle() : v.ReadDouble();
				case 0x6E:
					return (bytes.Length == 4 ? v.ReadInt32() : (long)v.ReadInt32() << 32 | v.ReadUInt32()) / 10000m;
				case 0x6F:
					return bytes.Length == 4 ? Epoch.AddDays(v.ReadUInt16()).AddMinutes(v.ReadUInt16()) : Epoch.AddDays(v.ReadInt32()).AddMilliseconds(Math.Round(v.ReadUInt32() / 0.3));
				case 0x24:
					return new Guid(bytes);
				case 0x6A: case 0x6C:
					int[] parts = new int[4];
					Buffer.BlockCopy(bytes, 1, parts, 0, Math.Min(12, bytes.Length - 1));
					return new decimal(parts[0], parts[1], parts[2], bytes[0] == 0, Scale);
				case 0xE7: case 0xEF: case 0x63:
					return Encoding.Unicode.GetString(bytes);
				case 0xA7: case 0xAF: case 0x23:
					return Ansi.GetString(bytes);
				default:
					return bytes;
			}
		}

		public void WriteValue(BinaryWriter w, object value)
		{
			bool isNull = value == null || value is DBNull;
			byte[] bytes = null;
			if (!isNull)
			{
				MemoryStream m = new MemoryStream();
				BinaryWriter v = new BinaryWriter(m);
				switch (Type)
				{
					case 0x26:
						if (Size == 1) v.Write(Convert.ToByte(value));
						else if (Size == 2) v.Write(Convert.ToInt16(value));
						else if (Size == 4) v.Write(Convert.ToInt32(value));
						else v.Write(Convert.ToInt64(value));
						break;
					case 0x68:
						v.Write(Convert.ToBoolean(value));
						break;
					case 0x6D:
						if (Size == 4) v.Write(Convert.ToSingle(value));
						else v.Write(Convert.ToDouble(value));
						break;
					case 0x6E:
						long money = (long)Math.Round(Convert.ToDecimal(value) * 10000m);
						if (Size == 4) v.Write((int)money);
						else { v.Write((int)(money >> 32)); v.Write((uint)money); }
						break;
					case 0x6F:
						DateTime d = Convert.ToDateTime(value);
						if (Size == 4) { v.Write((ushort)(d.Date - Epoch).TotalDays); v.Write((ushort)d.TimeOfDay.TotalMinutes); }
						else { v.Write((int)(d.Date - Epoch).TotalDays); v.Write((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)); }
						break;
					case 0x24:
						v.Write((value is Guid ? (Guid)value : new Guid(value.ToString())).ToByteArray());
						break;
					case 0x6A: case 0x6C:
						decimal number = Convert.ToDecimal(value);
						int[] bits = decimal.GetBits(decimal.Truncate(Math.Abs(number) * (decimal)Math.Pow(10, Scale)));
						v.Write((byte)(number < 0 ? 0 : 1));
						for (int i = 0; i < (Size - 1) / 4; i++) v.Write(i < 3 ? bits[i] : 0);
						break;
					case 0xE7: case 0xEF: case 0x63:
						v.Write(Encoding.Unicode.GetBytes(Convert.ToString(value)));
						break;
					case 0xA7: case 0xAF: case 0x23:
						v.Write(Ansi.GetBytes(Convert.ToString(value)));
						break;
					default:
						v.Write(value is byte[] ? (byte[])value : Encoding.UTF8.GetBytes(Convert.ToString(value)));
						break;
				}
				bytes = m.ToArray();
			}
			if (UShortLength && Size == 0xFFFF)
			{
				w.Write(isNull ? ulong.MaxValue : (ulong)bytes.Length);
				if (!isNull)
				{
					if (bytes.Length > 0)
					{
						w.Write(bytes.Length);
						w.Write(bytes);
					}
					w.Write(0);
				}
			}
			else if (UShortLength)
			{
				w.Write(isNull ? (ushort)0xFFFF : (ushort)bytes.Length);
			}
			else if (LongLength)
			{
				w.Write(isNull ? -1 : bytes.Length);
			}
			else
			{
				w.Write(isNull ? (byte)0 : (byte)bytes.Length);
			}
			if (!isNull && !(UShortLength && Size == 0xFFFF))
			{
				w.Write(bytes);
			}
		}
	}
}
