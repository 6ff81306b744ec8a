/*
 * Static string helpers: they format a parsed date six ways, reduce characters to initials through
 * two parallel static lookup arrays, count bytes, draw random digits from a GUID, cut text around
 * a keyword with HTML highlighting, truncate, escape HTML, check formats by regular expression,
 * and write amounts in Chinese capital numerals. Money2RMB splits the amount's text at the point
 * and passes the integer part to RY, which calls HZ for each digit. IsNumber is reused by
 * IsDecimal and, one character at a time, by GetRandomNext.
 */
using System;
using System.Web;
using System.Text.RegularExpressions;

namespace FenlaBex
{
	/// <summary>
	/// 常用的字符并串操作工具
	/// 
	/// @2003-1-9 dll.2.2
	/// </summary>
	public class NukeString
	{
		/// <summary>
		/// 格式化日期
		/// </summary>
		/// <param name="CDate">日期</param>
		/// <param name="Type">
		/// 返回类型
		/// 1:完整的时间
		/// 2:简短的日期
		/// 3:完整的中文时间
		/// 4:简短的中文日期
		/// 5:简短的中文时间
		/// 6:简短的数字时间
		/// </param>
		public static string FormatDate(object CDate,int Type)
		{
			// CDate always goes through its text and is parsed with the current culture, so text
			// that does not parse throws FormatException and a null CDate throws on ToString.
			DateTime d=DateTime.Parse(CDate.ToString());
			switch(Type)
			{
				// Types 3 to 6 pad month, day, hour, minute and second to two digits, so month 3,
				// day 5 at 9:07 under type 6 ends in "-03-05 09:07"; type 1 and any unknown type
				// give the same result.
				case 1:
					return d.ToString();
				case 2:
					return d.ToShortDateString();
				case 3:
					return d.Year+"年"+d.Month.ToString("00")+"月"+d.Day.ToString("00")+"日 "+d.Hour.ToString("00")+"点"+d.Minute.ToString("00")+"分"+d.Second.ToString("00")+"秒";
                case 4:
                    return d.Year + "年" + d.Month.ToString("00") + "月" + d.Day.ToString("00") + "日";
				case 5:
					return d.Year+"年"+d.Month.ToString("00")+"月"+d.Day.ToString("00")+"日 "+d.Hour.ToString("00")+"点"+d.Minute.ToString("00")+"分";
				case 6:
					return d.Year+"-"+d.Month.ToString("00")+"-"+d.Day.ToString("00")+" "+d.Hour.ToString("00")+":"+d.Minute.ToString("00");
				default:
					return d.ToString();
			}
		}

		#region 汉字简拼集
		//以下是作为集合存放数据的
		//这是常用汉字简拼集
		private static string[] pystr = {"a", "b", "c", "d", "e", "f", "g", "h", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "w", "x", "y", "z"};
		//这是汉字字符对应GB码的集合
		private static int[] pyvalue = {-20319, -20283, -19775, -19218, -18710, -18526, -18239, -17922, -17417, -16474, -16212, -15640, -15165, -14922, -14914, -14630, -14149, -14090, -13318, -12838, -12556, -11847, -11055};
		#endregion

		/// <summary>
		///  将汉字转换为简拼
		///  功能：将汉字字符串转换为汉语简拼
		/// </summary>
		/// <param name="str">要编码的汉字字符串</param>
		/// <returns>简拼字符串</returns>
		public static string GB2Spell(string str)
		{
			byte[] cstring; 
			string Chars="";			
			int Value = 0; 			
			int Code1 = 0; 
			int Code2 = 0;
			char[] strArray=str.ToCharArray();
  
			for (int i = 0; i < strArray.Length; i++) 
			{ 
				// Each character is encoded with the system default code page. Two bytes become
				// one negative value, for example 200 and 100 give 200*256+100-65536 = -14236,
				// which the search below matches to index 15, adding "q". A value below the first
				// entry adds nothing, and any non-negative value outside 1 to 159 matches the last
				// entry.
				cstring = System.Text.Encoding.Default.GetBytes(strArray[i].ToString()); 
				Code1 = cstring[0]; 
				Code2 = cstring.Length > 1 ? cstring[1] : 0; 
				// Values 1 to 159 are kept as the character itself; a character of one byte is its own value.
				Value = cstring.Length > 1 ? Code1 * 256 + Code2 - 65536 : Code1; if (Value > 0 && Value < 160) 
				{ 
					Chars = Chars + strArray[i]; 
				} 
				else 
				{ 
					// pyvalue must be ascending and parallel to pystr. The search from the end
					// takes the last entry at or below Value, where that initial begins.
					for (int j = pyvalue.Length - 1; j >= 0; j--) 
					{ 
						if (pyvalue[j] <= Value) 
						{ 
							Chars = Chars + pystr[j]; break; 
						} 
					}
				} 
			}
			return Chars; 
		}

		/// <summary>
		/// 计算字符串字节长度
		/// </summary>
		public static int GetGBLength(string str)
		{
			int counter=0;
			// ASCII encoding turns every non-ASCII character into '?' (63), which is counted
			// twice; a literal '?' in the input is counted twice as well.
			byte[] byteStr=System.Text.Encoding.ASCII.GetBytes(str);
			foreach(byte b in byteStr)
			{
				if (b==63)//是中文的时候
				{
					counter++;
				}
				counter++;
			}
			return counter;
		}

		public static int GetRandomNext(int Length)
		{
			// Length above 9 throws. The digit characters of a new GUID's text are collected and
			// the first Length of them parsed, so Substring throws if the GUID holds fewer digits,
			// and Length 0 makes int.Parse fail on empty text.
			if(Length>9)
			{
				throw(new ArgumentNullException("Length","Length的长度不能大于10"));
			}
			System.Guid guid=System.Guid.NewGuid();
			string result="";
			for(int i=0;i<guid.ToString().Length;i++)
			{
				if(IsNumber(guid.ToString()[i]))
				{
					result+=guid.ToString()[i];
				}
			}
			int number=int.Parse(result.Replace("-","").Substring(0,Length));
			// A leading zero shortens the parsed number, e.g. "0123" for Length 4 gives 123, so a
			// fresh GUID is tried recursively until the first digit is non-zero.
			if(number.ToString().Length!=Length)
			{
				number=GetRandomNext(Length);
			}
			return number;
		}

        /// <summary>
        /// 返回指定长度的字符串
        /// </summary>
        /// <param name="input">原字符串</param>
        /// <param name="keyWord">返回字符串应该包含的指定字符</param>
        /// <param name="length">返回字符串的长度</param>
		public static string GetSubStringKeyWordLength(string input,string keyWord,int length)
		{
			int inputLength=input.Length;
			int keyWordIndex=input.IndexOf(keyWord);
			string retStr=string.Empty;
			if(inputLength>length)
			{
                // length / 2 is integer division before Ceiling, so length 7 gives 3. Example:
                // input length 20, keyword at 10, length 8 gives start 6, and the result is
                // "......", characters 6 to 13, "......". A missing keyword gives IndexOf -1, a
                // negative start and the plain prefix branch.
                int startIndex=keyWordIndex-(int)Math.Ceiling((double)(length / 2));
				if(startIndex+length>inputLength)
				{
					startIndex=inputLength-length;
				}
				if(startIndex>0)
				{
					retStr="......"+input.Substring(startIndex,length)+"......";
				}
				else
				{
					retStr=input.Substring(0,length)+"......";
				}
			}
			else
			{
				retStr=input;
			}
			// Text between keyword occurrences is HTML-encoded piece by piece and rejoined with
			// the highlight markup, so only the markup stays unescaped; a keyword cut by the
			// window edge is not highlighted.
			string highlighted="<Font Color=Red>"+HttpUtility.HtmlEncode(keyWord)+"</Font>";
			string[] parts=retStr.Split(new string[]{keyWord},StringSplitOptions.None);
			for(int i=0;i<parts.Length;i++)
			{
				parts[i]=HttpUtility.HtmlEncode(parts[i]);
			}
			return string.Join(highlighted,parts);
		}
		
        /// <summary>
        /// 返回指定长度的字符串
        /// </summary>
        /// <param name="input">原字符串</param>
        /// <param name="length">返回字符串的长度</param>
		public static string GetSubStringLength(string input,int length)
		{
			// Only a truncated result gets the "...", making it length+3 characters.
			if(input.Length>length)
			{
				return input.Substring(0,length)+"...";
			}
			else
			{
				return input;
			}
		}

        /// <summary>
        /// 转化为HTML格式
        /// </summary>
        /// <param name="text">原字符</param>
		public static string HTMLEncode(object text)
		{
			if (text==null)
				return string.Empty;

			string StrText=text.ToString();
			// "&" is replaced first, so the ampersands in the entities added after it are not
			// escaped again.
			StrText=StrText.Replace("&","&amp;");
			StrText=StrText.Replace("\"","&quot;");
			StrText=StrText.Replace("<","&lt;");
			StrText=StrText.Replace(">","&gt;");
			StrText=StrText.Replace("'","&#146;");
			return StrText.Replace("\\ ","&nbsp;");
		}

        /// <summary>
        /// 得到中文数字
        /// </summary>
        /// <param name="num">数字</param>
        private static string HZ(char num)
        {
            // '0' and every non-digit give empty text, which RY relies on so that zero digits
            // write nothing.
            switch (num)
            {
                case '1':
                    return "壹";
                case '2':
                    return "贰";
                case '3':
                    return "叁";
                case '4':
                    return "肆";
                case '5':
                    return "伍";
                case '6':
                    return "陆";
                case '7':
                    return "柒";
                case '8':
                    return "捌";
                case '9':
                    return "玖";
                default:
                    return "";
            }

        }

        /// <summary>
        /// 判断对象是否为日期字符串
        /// </summary>
		public static bool IsDateTimeShort(object obj)
		{			
			// The backreference \2 makes both separators the same, so "12/3/4" matches and
			// "12-3/4" does not; the numbers are not range-checked.
			return Regex.Match(obj.ToString(),@"^(\d{1,4})(-|\/)(\d{1,2})\2(\d{1,2})$",RegexOptions.IgnoreCase).Success;
		}

        /// <summary>
        /// 判断对象是否为浮点数
        /// </summary>
		public static bool IsDecimal(object obj)
		{
			// Integers may carry a sign through IsNumber, but the fractional pattern has none, so
			// "-1" passes and "-1.5" does not.
			if (IsNumber(obj))
				return true;
			else
				return Regex.Match(obj.ToString(),@"^\d+\.\d+$",RegexOptions.IgnoreCase).Success;
		}

        /// <summary>
        /// 判断对象是否为E-Mail地址
        /// </summary>
		public static bool IsEmail(object obj)
		{
			// Word runs may be joined by '-', '+' or '.' before the '@', and the domain part needs
			// at least one dot.
			Regex reg =new Regex(@"^\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*$");
			Match m=reg.Match(obj.ToString());
            return m.Success;
		}

        /// <summary>
        /// 判断对象是否为GUID
        /// </summary>
		public static bool IsGUID(object obj)
		{			
			// Groups of 8, 4, 4, 4 and 12 hex digits must be joined by hyphens, which \2 repeats;
			// braced or unhyphenated forms fail.
			Regex reg =new Regex(@"^([a-fA-F0-9]{8})(-)([a-fA-F0-9]{4})\2([a-fA-F0-9]{4}\2([a-fA-F0-9]{4})\2([a-fA-F0-9]{12}))$");
			Match m=reg.Match(obj.ToString());
			return m.Success;
		}

        /// <summary>
        /// 判断对象是否为数字
        /// </summary>
        /// <param name="obj">需要判断的对象</param>
		public static bool IsNumber(object obj)
		{
			return Regex.Match(obj.ToString(),@"^[-+]?\d+$",RegexOptions.IgnoreCase).Success;
		}

        /// <summary>
        /// 货币转中文
        /// </summary>
        /// <param name="m">货币类型</param>
        public static string Money2RMB(double m)
        {
            // The split looks for '.', so decimals are split only where the current culture writes
            // a point. Example: 12.5 gives RY("12") = 壹拾贰元, then 伍角零分. A single decimal digit of 0
            // adds nothing, and three or more decimal digits add nothing.
            string Temp = m.ToString();
            int DZ = Temp.IndexOf(".", 0);
            if (DZ == -1)
            {
                return RY(Temp);
            }
            else
            {
                string XX = "";
                string DS = Temp.Substring(0, DZ); //得到小数点前面部分
                string ZS = RY(DS);
                string XS = Temp.Substring(DZ, Temp.Length - DZ); //得到小数点　包括点。
                XS = XS.Substring(1);

                if (XS.Length == 1 && XS[0] != '0') //角为０，则分也为０
                {
                    XX = HZ(XS[0]) + "角零分"; //此处角为０的情况已经排除
                }
                if (XS.Length == 2)						//角分为两位
                {
                    if (XS[1] != '0' && XS[0] != '0')	//角不为０
                    {
                        XX = HZ(XS[0]) + "角" + HZ(XS[1]) + "分";
                    }
                    else if (XS[0] == '0')				//角为０　则只输出分		
                    {
                        XX = HZ(XS[1]) + "分";
                    }
                }
                return ZS + XX;
            }
        }

        /// <summary>
        /// 将阿拉伯数字标准化为中文数字
        /// </summary>
        /// <param name="index">阿拉伯数字</param>
        private static string Number2ChineseUpper(int index)
        {
            // The map is rebuilt on each call. Digits are mapped one by one with no place units,
            // so 105 gives 一○五; a minus sign finds no key and adds nothing.
            System.Collections.Hashtable ht=new System.Collections.Hashtable();
            ht.Add("0","○");
            ht.Add("1","一");
            ht.Add("2","二");
            ht.Add("3","三");
            ht.Add("4","四");
            ht.Add("5","五");
            ht.Add("6","六");
            ht.Add("7","七");
            ht.Add("8","八");
            ht.Add("9","九");
            string str = index.ToString();
            string ret = "";
			foreach(char c in str)
			{
				ret += ht[c.ToString()];
			}
            return ret;
        }

        private static string RY(string DX)
        {
            string ret = "";
            int i;
            // "0" gives empty text. i records that 零 has already been written for the current run
            // of zeros and is reset by any non-zero digit; digits past place 12 get no unit word.
            if (DX != "0")
            {
                i = 0;
                int y;
                char c;
                for (int x = 0; x < DX.Length; x++)
                {
                    // y is the digit's place counted from the right, 1 being units. Places 1 to 12
                    // get unit words; 亿 and 元 are written even after a zero, and 万 unless its
                    // four places are all zero.
                    y = DX.Length - x;
                    c = DX[x];
                    ret = ret + HZ(c);
                    if (DX[x] != '0')
                        i = 0;
                    // A zero digit writes nothing, since HZ returns empty for '0'. One "零" is
                    // added for each run of zeros: at its last zero, when that is not in position
                    // 9, 5 or 1 and the next digit is not zero. Example: "10105" gives 壹万零壹佰零伍元.
                    if (i == 0 && DX[x] == '0' && y != 9 && y != 5 && y != 1 && x < DX.Length - 1)
                    {
                        int j;
                        bool Bz = true;
                        j = x + 1;
                        if (DX[j] == '0')
                            Bz = false;
                        if (Bz)
                        {
                            ret = ret + "零";
                            i = 1;
                        }
                    }
                    // Places 12 to 10 and 4 to 2 write 仟, 佰 or 拾 only after a non-zero digit,
                    // mirroring places 8 to 6.
                    if (y == 12 && DX[x] != '0')
                        ret = ret + "仟";
                    if (y == 11 && DX[x] != '0')
                        ret = ret + "佰";
                    if (y == 10 && DX[x] != '0')
                        ret = ret + "拾";
                    if (y == 9)
                        ret = ret + "亿";
                    if (y == 8 && DX[x] != '0')
                        ret = ret + "仟";
                    if (y == 7 && DX[x] != '0')
                        ret = ret + "佰";
                    if (y == 6 && DX[x] != '0')
                        ret = ret + "拾";
                    // Once the text has nine digits or more, Substring picks the four digits for
                    // places 8 to 5. Example: "100000000" writes 壹亿, skips 万 because those four
                    // are "0000", and ends 壹亿元.
                    if (y == 5 && (DX.Length < 9 || DX.Substring(DX.Length - 8, 4) != "0000"))
                        ret = ret + "万";
                    if (y == 4 && DX[x] != '0')
                        ret = ret + "仟";
                    if (y == 3 && DX[x] != '0')
                        ret = ret + "佰";
                    if (y == 2 && DX[x] != '0')
                        ret = ret + "拾";
                    if (y == 1)
                        ret = ret + "元";
                }
            }
            return ret;
        }

	}

}
