/*
 * Validation and conversion helpers for form input strings: weighted lengths, digit and integer
 * checks, fixed-pattern number and time regexes, decimals split at the point, dates and hex text.
 * The methods keep no state, and several build on return_length, check_char_is_int and
 * check_string_is_int. Most throw on a null string.
 */
using System;
using System.Security.Cryptography;
using System.Web.UI.WebControls;
using System.Web;
using System.Data.OleDb;
namespace DataCheck.config_system
{
    public class app
    {
        public app()
        {
           
        }
        /// <summary>

        /// 返回字符串的长度。每一个大于0Xff的char按两个长度计算
        /// </summary>
        public  int return_length(string str)
        {
            int length = 0;

            char[] ch = str.ToCharArray();
            int cp;
            for (int i = 0; i <= ch.Length - 1; i++)
            {
                cp = ch[i];
                // Example: "ab" plus one character above 0xFF counts 1 + 1 + 2 = 4.
                if ((cp > 0XFF) || (cp < 0))
                    length += 2;
                else
                    length += 1;

            }
            return length;
        }
        /// <summary>

        /// 检查字符串的长度是否小于指定的数字
        /// </summary>
        /// <param name="str">需要检查的字符串</param>
        /// <param name="num">字符串的最长长度</param>
        /// <returns></returns>
        public  bool check_string_length_less_equal_num(string str, int  num)
        {

            // Compares the weighted length, so a limit of 4 admits four Latin letters but only two
            // characters above 0xFF.
            if (return_length(str) <= num)
                return true;
            return false;
        }
        //检查空串
        public  bool check_string_length_equal_zero(string str)
        {
            // Uses the raw Length, so a whitespace-only string does not count as empty here.
            if (str.Length == 0)
                return true;
            return false;
        }

        /// <summary>

        /// 检查字符是否是一个数字
        /// </summary>
        /// <param name="cha">需要检查的字符</param>
        /// <returns></returns>
        public  bool check_char_is_int(char cha)
        {
            int acsii_num = (int)cha;
            // 48 to 57 are the ASCII codes of '0' to '9'; other digit characters, such as
            // full-width ones, give false.
            if (acsii_num >= 48 && acsii_num <= 57)
                return true;
            return false;

        }
        /// <summary>

        /// 检查 字符串 长度是否等于 某数

        /// </summary>
        /// <param name="str">需要检查的字符串</param>
        /// <param name="num">希望的长度</param>
        /// <returns></returns>
        public  bool check_string_length_equal_num(string str, int num)
        {
            if (return_length(str) == num)
                return true;
            return false;
        }

        /// <summary>

        /// 检查 字符串 是否为有效的数字

        /// </summary>
        /// <param name="str">需要检查的字符串</param>

        /// <returns>检查结果</returns>
        public  bool check_string_is_int(string str)
        {
            bool flag = false;
            try
            {
                // Convert.ToInt32 accepts surrounding whitespace and a sign, and it returns 0 for
                // a null string, so " -5 " and null pass while values beyond Int32 range fail.
                Convert.ToInt32(str);
                flag = true;
            }
             
            catch
            {
                flag = false;
            }
            return flag;
        }

        /// <summary>

        /// 检查 字符串 中的所有字符是不是数字
        /// </summary>
        /// <param name="str">需要检查的字符串</param>
        /// <returns>检查结果</returns>
        public  bool check_char_in_string_is_num(string str)
        {

            bool flag = true;
            // An empty or blank string is rejected; otherwise every character must be an ASCII
            // digit, with no length or range limit, so twenty zeros pass.
            if (str.Trim() == "")
                flag = false;

            char[] ch = str.ToCharArray();
            foreach (char cha in ch)
                if (!check_char_is_int(cha))
                    flag = false;


            return flag;

        }
        public bool CheckMobilenum(string str)
        {
          System. Text.RegularExpressions.Regex myr = new  System.Text.RegularExpressions.Regex("^13[0-9]{9}$");
          // Matches exactly 11 digits that begin with 13.
          return  myr.IsMatch(str);
        }
        public bool CheckNotternum(string str)
        {
            System.Text.RegularExpressions.Regex myr = new System.Text.RegularExpressions.Regex("^1[0-9]{7}$");
            // Matches exactly 8 digits that begin with 1.
            return myr.IsMatch(str);
        }
        /// <summary>

        /// 检查 字符串 中的所有字符是不是数字 并且字符串的长度小于指定的长度
        /// </summary>
        /// <param name="str">需要检查的字符串</param>
        /// <param name="num">字符串的最大长度</param>
        /// <returns>检查结果</returns>
        public  bool check_char_in_string_is_num_and_length_less_equal_num(string str, int num)
        {
            // Uses the raw Length, which for a digits-only string equals the weighted length.
            return (check_char_in_string_is_num(str) && (str.Length <= num));
        }
        /// <summary>
        /// 将字符串转换为整数
        /// </summary>
        /// <param name="str">需要转换的字符串</param>
        /// <returns>转换后的整数</returns>
        public int convert_string_to_int(string str)
        {
            // int.Parse throws on null, non-numeric or out-of-range text instead of returning a
            // flag.
            return int.Parse(str);
        }
        /// <summary>
        /// 检查字符串是不是一个小数，并且整数部分和小数部分的位数小于某数
        /// </summary>
        /// <param name="str">需要检查的字符串</param>
        /// <param name="int_num">整数部分的最大长度</param>
        /// <param name="dec_num">小数部分的最大长度</param>
        /// <returns></returns>
        public  bool check_string_is_decimal(string str, int int_num, int dec_num)
        {
            string[] str_arr;
            // One part means an integer and two mean a decimal: "12.5" passes with int_num 2 and
            // dec_num 1, while "1.2.3", ".5" and "5." fail, the last two because Convert.ToInt32
            // rejects the empty part.
            str_arr = str.Split('.');
            switch (str_arr.Length)
            {
                case 1:
                    if (check_string_is_int(str_arr[0]) && str_arr[0].Length <= int_num)
                        return true;
                    break;
                case 2:
                    if (check_string_is_int(str_arr[0]) && str_arr[0].Length <= int_num && check_string_is_int(str_arr[1]) && str_arr[1].Length <= dec_num)
                        return true;
                    break;
            }
            return false;
        }
        /// <summary>
        /// 判断一个字符串是不是整数并且长度小于定值
        /// </summary>
        /// <param name="str">要判断的字符串</param>
        /// <param name="int_num">整数的长度</param>
        /// <returns></returns>
        public  bool check_is_int_and_length_less_equal_num(string str, int int_num)
        {
            // The length counts any sign, so "-12" needs an int_num of at least 3.
            return check_string_is_int(str) && str.Length <= int_num;
        }
        /// <summary>
        /// 判断一个字符串是不是日期
        /// </summary>
        /// <param name="str">要判断的字符串</param>
        /// <returns></returns>
        public  bool check_is_date(string str)
        {
            bool flag = false;
            try
            {
                // DateTime.Parse follows the current culture, and any exception it throws,
                // including the one for null, becomes false.
                DateTime dt = DateTime.Parse(str);
                flag = true;
            }
            catch
            {
                flag= false;
            }
            return flag;
        }
         /// <summary>
        /// 求字符串数组中所有元素相加
        /// </summary>
        /// <param name="arrstr">字符串的数组</param>

        /// <returns></returns>
        public int get_sum(string[] arrstr)
        {
            int sum=0;
            // An empty array sums to 0; any non-integer element throws from int.Parse.
            foreach (string str in arrstr )
                sum+= convert_string_to_int(str);
              
            return sum;
        }
        /// <summary>
        /// 比较字符串和数字大小，若字符串大于等于数字，则为真
        /// </summary>
        /// <param name="str"></param>
        /// <param name="num"></param>
        /// <returns></returns>
        public bool string_larger_int(string str, int num)
        {
            // Throws rather than returning false when str is not an integer.
            if (int.Parse(str) >= num)
                return true;
            else
                return false;
        }
         /// <summary>
        /// 判断数字是否在定义的两个数字次序内
        /// </summary>
        /// <param name="str"></param>
        /// <param name="min"></param>
        /// <param name="max"></param>
        /// <returns></returns>
        public  bool string_in_range(string str, int min, int max)
        {
            // Both bounds are inclusive: min 1 and max 12 accept "1" and "12".
            if (int.Parse(str) <= max && int.Parse(str) >= min)
                return true;
            else
                return false;
        }
        /// <summary>
        /// 判断输入时间是否合要求位4位HHmm
        /// </summary>
        /// <param name="str">输入的时间的字符串</param>
        /// <returns></returns>
        public  bool CheckOpenTime(string str)
        {
            // Hours 00 to 23, then minutes 00 to 59.
            System. Text.RegularExpressions.Regex myr = new  System.Text.RegularExpressions.Regex("^([01]\\d|2[0-3])[0-5]\\d$");
            // Example: "0930" and "2359" match, while "2400" and "930" do not.
            return myr.IsMatch(str);
        }
        /// <summary>
        /// 判断字符串是否位16进制字符串，即每两个字符为一个16进制数
        /// </summary>
        /// <param name="str">要判断的字符串</param>
        /// <returns></returns>
        public bool check_is_Hex(string str)
        {
            // Padding makes "ABC" read as the pairs "0A" and "BC"; an empty string passes because
            // the loop never runs.
            if (str.Length % 2 != 0)//如果字符串为奇数，则补0
                str = "0" + str;
            for (int i= 0; i < str.Length; i = i + 2)
            {
                // Uri.IsHexEncoding checks for a percent sign followed by two hex digits at index
                // 0, so prefixing % lets it test each pair.
                if (!Uri.IsHexEncoding("%" + str.Substring(i, 2), 0))

                    return false;
            }
            return true;
        }
        public double hex_to_dec(string strhex)
        {
            double  dec = 0;
            char[] ch = strhex.ToCharArray();
            // An empty string gives 0.
            for( int i=0; i<ch.Length;i++)
            {
             
                // Uri.FromHex throws on a non-hex character, which returns -1. A string longer
                // than 16 characters also returns -1, since 16 to the 16th no longer fits in Int64
                // and Convert.ToInt64 throws.
                try
                {
                    // The last character is weighted 16^0, so digits are read most significant
                    // first: "1A" gives 1*16 + 10 = 26.
                    dec += Uri.FromHex(ch[i]) * Convert.ToInt64(Math.Pow(16, ch.Length - 1 - i));
                }
                catch
                {   return -1; 
                }
            }
            return dec;
        }
    }
}
