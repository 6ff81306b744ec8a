using System;
using System.IO;
using System.Text;
namespace FenlaBex
{

	/// <summary>
	/// Converts between the two encodings byte-pair by byte-pair through lookup tables. The string
	/// forms go through Encoding.Default, so their results depend on the machine's ANSI code page;
	/// the file forms convert the file's bytes as they are.
	/// </summary>
	public class Big5GBConvert
	{
		private static byte[] Big5;
		private static byte[] GB;
		
		public Big5GBConvert()
		{}

		static Big5GBConvert()
		{
			Big5 = MakeTable(Encoding.GetEncoding(950), Encoding.GetEncoding(936));
			GB = MakeTable(Encoding.GetEncoding(936), Encoding.GetEncoding(950));
		}

		/// <summary>
		/// 码表：每个双字节对在 (lead - 0x81) * 510 + (trail - 1) * 2 处存放它在另一编码中的双字节对，
		/// 另一编码没有的字存为 "??"。
		/// </summary>
		private static byte[] MakeTable(Encoding from, Encoding to)
		{
			byte[] table = new byte[127 * 510];
			for(int lead = 0x81; lead <= 0xFF; lead++)
			{
				for(int trail = 1; trail <= 0xFF; trail++)
				{
					byte[] pair = to.GetBytes(from.GetString(new byte[] { (byte)lead, (byte)trail }));
					int index = (lead - 0x81) * 510 + (trail - 1) * 2;
					table[index] = pair.Length == 2 ? pair[0] : (byte)'?';
					table[index + 1] = pair.Length == 2 ? pair[1] : (byte)'?';
				}
			}
			return table;
		}

		/// <summary>
		/// Big5编码转换Gb2312编码文本
		/// </summary>
		/// <param name="text">要转换的文本</param>
		/// <returns>Gb编码文本</returns>
		public static string Big52GB(string text)
		{
			return Convert(text,Big5);
		}

		/// <summary>
		/// Big5文件转换到Gb2312文件
		/// </summary>
		/// <param name="source">原文件数据流</param>
		/// <param name="target">新文件数据流</param>
		public static void Big52GB(FileStream source,FileStream target)
		{
			// The whole file is read into memory in one Read call. Only the bytes actually
			// returned are converted.
			byte[] outbuff = new byte[source.Length];
			int length = source.Read(outbuff,0,outbuff.Length);
			Convert(outbuff,length,Big5);
			target.Write(outbuff,0,length);
		}
		/// <summary>
		/// Big5文件转换到Gb2312文件
		/// </summary>
		/// <param name="source">原文件名</param>
		/// <param name="target">新文件名</param>
		public static void Big52GB(string source,string target)
		{
			Exception exception = null;
			// The target's folder chain must exist before File.Create.
			CheckDirectory(target);
            FileStream fsBig5 = File.OpenRead(source);
			FileStream fsGB = File.Create(target);
			
			try
			{
				Big52GB(fsBig5,fsGB);
			}
			catch(Exception e)
			{
				exception = e;
			}

			// Both streams are closed before any conversion error is rethrown, so the files are
			// released either way.
			fsBig5.Close();
			fsGB.Close();
			
			if(exception != null)
			{
				throw exception;
			}
		}

		/// <summary>
		/// 检查目录，如果不存在则创建
		/// </summary>
		/// <param name="filename">文件名</param>
		public static void CheckDirectory(string filename)
		{
			if(filename.Length==0)
				return;

			// Cuts the path back to its folder part. A path that ends in a backslash is already a
			// folder. An empty path, or one with no backslash, is left alone.
			if(filename[filename.Length-1]!='\\')
			{
				int index = filename.LastIndexOf("\\");
				if(index < 0)
					return;
				filename = filename.Remove(index,filename.Length-index);
			}
			string last=null;
			string[] folders = filename.Split('\\');
			// Creates each prefix in turn. For example, D:\out\sub\x.txt checks D:\, then D:\out\,
			// then D:\out\sub\.
			foreach(string one in folders)
			{
				last += one + "\\";
				if(!Directory.Exists(last))
				{
					Directory.CreateDirectory(last);
				}
			}
		}

		/// <summary>
		/// 实施编码转换
		/// </summary>
		/// <param name="text">要转换的文本</param>
		/// <param name="librarybuffer">所使用的码表</param>
		/// <returns>编码转换后的文本</returns>
		private static string Convert(string text,byte[] librarybuffer)
		{
			byte[] converting = Encoding.Default.GetBytes(text);
			Convert(converting,converting.Length,librarybuffer);
			return Encoding.Default.GetString(converting);
		}

		/// <summary>
		/// 按码表转换字节的前 length 个
		/// </summary>
		private static void Convert(byte[] converting,int length,byte[] librarybuffer)
		{
			try
			{
				for(int i = 0; i < length; i ++)
				{
					byte[] Big5Letter = new byte[2];
					char Letter1 = (char) converting[i];
					// A byte of 0x81 or above is taken as the lead byte of a two-byte character.
					// The next byte is consumed as its trail byte.
					if(Letter1 >= 0x81)
					{
						char Letter2 =(char) converting[++i];
						// The pair 0xA1 0x40 is mapped straight to a full-width space instead of
						// going through the table.
						if(Letter1 == 0xa1 && Letter2 == 0x40)
							Big5Letter = Encoding.Default.GetBytes("　");
						else
						{
							// Each lead byte owns 510 table bytes, with two bytes per trail value.
							// For example, lead 0x82 and trail 0x41 give 1*510 + 0x40*2 = 638.
							int index = (Letter1 - 0x81)*510+(Letter2-1)*2;
							Big5Letter[0] = librarybuffer[index];			
							Big5Letter[1] = librarybuffer[index+1];
						}
						converting[i-1] = Big5Letter[0];
						converting[i] = Big5Letter[1];
					}
				}
			}
			catch
			{
				throw new Exception("发生错误：可能是转换的字符中包含非法字符！");
			}
		}

		/// <summary>
		/// Gb2312编码转换Big5编码文本
		/// </summary>
		/// <param name="text">要转换的文本</param>
		/// <returns>Big5编码文本</returns>
		public static string GB2Big5(string text)
		{
			return Convert(text,GB);
		}
		/// <summary>
		/// Gb2312文件转换到Big5文件
		/// </summary>
		/// <param name="source">原文件数据流</param>
		/// <param name="target">新文件数据流</param>
		public static void GB2Big5(FileStream source,FileStream target)
		{
			byte[] outbuff = new byte[source.Length];
			int length = source.Read(outbuff,0,outbuff.Length);
			Convert(outbuff,length,GB);
			target.Write(outbuff,0,length);
		}
		/// <summary>
		/// Gb2312文件转换到Big5文件
		/// </summary>
		/// <param name="source">原文件名</param>
		/// <param name="target">新文件名</param>
		public static void GB2Big5(string source,string target)
		{
			Exception exception = null;
            CheckDirectory(target);
			FileStream fsGB2312 = File.OpenRead(source);
			FileStream fsBIG5 = File.Create(target);
			
			try
			{
				GB2Big5(fsGB2312,fsBIG5);
			}
			catch(Exception e)
			{
				exception = e;
			}

			fsGB2312.Close();
			fsBIG5.Close();
			
			if(exception != null)
			{
				throw exception;
			}
		}


	}
}
