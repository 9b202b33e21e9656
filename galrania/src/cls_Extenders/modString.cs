using System;
using System.Security;
using System.Security.Cryptography;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;


namespace galrania.cls_Extenders
{
    [global::Microsoft.VisualBasic.CompilerServices.StandardModule()]
    public sealed class modString
    {
        /// <summary>
        /// Quite obvious, transforms \"bob\" into \"Bob"\.
        /// </summary>
        /// <param name="text">The string you want to Proper</param>
        /// <returns></returns>
        internal static string ToProper(string text)
        {
            return Strings.StrConv(text, (Microsoft.VisualBasic.VbStrConv.ProperCase), 0);
        }

        /// <summary>
        /// Extender
        /// </summary>
        /// <param name="Text"></param>
        /// <param name="Length"></param>
        /// <returns></returns>
        internal static string Left(string Text, int Length)
        {
            return Text.Substring(0, Length);
        }

        /// <summary>
        /// Extender
        /// </summary>
        /// <param name="Text"></param>
        /// <param name="Length"></param>
        /// <returns></returns>
        internal static string Right(string Text, int Length)
        {
            return Text.Substring(Text.Length - Length);
        }
        /// <summary>
        /// Return the Left Part of a String depending on the Search-Text
        /// </summary>
        /// <param name="Text">The Text to Search in</param>
        /// <param name="Search">What string to search for</param>
        /// <param name="CaseSensitive">Optional: bool, Default = Case Sensitive</param>
        /// <returns></returns>
        internal static string LeftOf(string Text, string Search, bool CaseSensitive = true)
        {
            try
            {
                int Pos = 0;
                if (CaseSensitive == true)
                {
                    Pos = Text.IndexOf(Search);
                }
                else
                {
                    Pos = Text.ToLower().IndexOf(Search.ToLower());
                }
                return Text.Substring(0, Pos);
            }
            catch (Exception ex)
            {
                return Text;
            }
        }
        /// <summary>
        /// Return the Right Part of a String depending on the Search-Text
        /// </summary>
        /// <param name="Text">The Text to Search in</param>
        /// <param name="Search">What string to search for</param>
        /// <param name="CaseSensitive">Optional: bool, Default = Case Sensitive</param>
        /// <returns></returns>
        internal static string RightOf(string Text, string Search, bool CaseSensitive = true)
        {
            try
            {
                int Pos = 0;
                if (CaseSensitive == true)
                {
                    Pos = Text.IndexOf(Search);
                }
                else
                {
                    Pos = Text.ToLower().IndexOf(Search.ToLower());
                }
                if (Pos >= 0)
                {
                    return Text.Substring(Pos + Search.Length, Text.Length - Pos - Search.Length);
                }
                else
                {
                    return Text;
                }
            }
            catch (Exception ex)
            {
                return Text;
            }
        }
        /// <summary>
        /// Return the Left Last Part of a String depending on the Search-Text
        /// </summary>
        /// <param name="Text">The Text to Search in</param>
        /// <param name="Search">What string to search for</param>
        /// <param name="CaseSensitive">Optional: bool, Default = Case Sensitive</param>
        /// <returns></returns>
        internal static string LeftOfRev(string Text, string Search, bool CaseSensitive = true)
        {
            try
            {
                int Pos = 0;
                if (CaseSensitive == true)
                {
                    Pos = Text.LastIndexOf(Search);
                }
                else
                {
                    Pos = Text.ToLower().LastIndexOf(Search.ToLower());
                }
                return Text.Substring(0, Pos);
            }
            catch (Exception ex)
            {
                return Text;
            }
        }
        /// <summary>
        /// Return the Right Last Part of a String depending on the Search-Text
        /// </summary>
        /// <param name="Text">The Text to Search in</param>
        /// <param name="Search">What string to search for</param>
        /// <param name="CaseSensitive">Optional: bool, Default = Case Sensitive</param>
        /// <returns></returns>
        internal static string RightOfRev(string Text, string Search, bool CaseSensitive = true)
        {
            try
            {
                int Pos = 0;
                if (CaseSensitive == true)
                {
                    Pos = Text.LastIndexOf(Search);
                }
                else
                {
                    Pos = Text.ToLower().LastIndexOf(Search.ToLower());
                }
                if (Pos >= 0)
                {
                    return Text.Substring(Pos + Search.Length, Text.Length - Pos - Search.Length);
                }
                else
                {
                    return Text;
                }
            }
            catch (Exception ex)
            {
                return Text;
            }
        }
        /// <summary>
        /// Return a Delimited String in the middle depending on the Search-Texts
        /// </summary>
        /// <param name="Text">The Text to Search in</param>
        /// <param name="SearchLeft">What string to search for the left delim</param>
        /// <param name="SearchRight">What string to search for the right delim</param>
        /// <param name="CaseSensitive">Optional: bool, Default = Case Sensitive</param>
        /// <returns></returns>
        
        internal static string InBetween(string Text, string SearchLeft, string SearchRight, bool CaseSensitive = true)
        {
            string Temp = Text;
            Temp = LeftOfRev(Temp, SearchRight, CaseSensitive);
            Temp = RightOf(Temp, SearchLeft, CaseSensitive);
            return Temp;
        }

        /// <summary>
        /// Extender Method for doing a TryParse
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        internal static int ToInteger(string s)
        {
            int retval;
            int.TryParse(s, out retval);
            return retval;
        }

        /// <summary>
        /// Does a String parse to Integer or not.
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        internal static bool IsInteger(string s)
        {
            Regex rgx = new Regex("^-[0-9]+$|^[0-9]+$");
            return rgx.Match(s).Success;
        }

        /// <summary>
        /// Encrypt a TripleDES String
        /// </summary>
        /// <param name="sIn"></param>
        /// <param name="sKey"></param>
        /// <param name="bStatus">Set true if it succeded otherweise false (optional)</param>
        /// <returns></returns>
        internal static string EncryptTripleDES(string sIn, string sKey, [Optional, DefaultParameterValue(false)] ref bool bStatus)
        {
            TripleDESCryptoServiceProvider oTripleDES = new TripleDESCryptoServiceProvider();
            string functionReturnValue;
            MD5CryptoServiceProvider oMD5 = new MD5CryptoServiceProvider();
            try
            {
                bStatus = false;
                sKey = ScrambleKey(sKey);
                oTripleDES.Key = oMD5.ComputeHash(System.Text.Encoding.UTF7.GetBytes(sKey));
                oTripleDES.Mode = CipherMode.ECB;
                byte[] baPlaintextData;
                ICryptoTransform oCrypt = oTripleDES.CreateEncryptor();
                baPlaintextData = System.Text.Encoding.UTF7.GetBytes(sIn);
                functionReturnValue = Convert.ToBase64String(oCrypt.TransformFinalBlock(baPlaintextData, 0, baPlaintextData.Length));
                bStatus = true;
            }
            catch (Exception ex)
            {
                functionReturnValue = "";
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Decrypt a TripleDES String
        /// </summary>
        /// <param name="sOut"></param>
        /// <param name="sKey"></param>
        /// <param name="bStatus">Set true if it succeded otherweise false (optional)</param>
        /// <returns></returns>
        internal static string DecryptTripleDES(string sOut, string sKey, [Optional, DefaultParameterValue(false)] ref bool bStatus)
        {
            TripleDESCryptoServiceProvider oTripleDES = new TripleDESCryptoServiceProvider();
            string functionReturnValue;
            MD5CryptoServiceProvider oMD5 = new MD5CryptoServiceProvider();
            try
            {
                bStatus = false;
                sKey = ScrambleKey(sKey);
                oTripleDES.Key = oMD5.ComputeHash(System.Text.Encoding.UTF7.GetBytes(sKey));
                oTripleDES.Mode = CipherMode.ECB;
                byte[] baPlaintextData;
                ICryptoTransform oCrypt = oTripleDES.CreateDecryptor();
                baPlaintextData = Convert.FromBase64String(sOut);
                functionReturnValue = System.Text.Encoding.UTF7.GetString(oCrypt.TransformFinalBlock(baPlaintextData, 0, baPlaintextData.Length));
                bStatus = true;
            }
            catch (Exception ex)
            {
                functionReturnValue = "";
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Just some inner Function not visable to user.
        /// </summary>
        /// <param name="v_strKey"></param>
        /// <returns></returns>
        private static string ScrambleKey(string v_strKey)
        {

            int intWert;
            System.Text.StringBuilder strBuild = new System.Text.StringBuilder();
            int strlngth;
            string functionReturnValue;

            for (intWert = 1; (intWert <= v_strKey.Length); intWert += 1)
            {
                strlngth = v_strKey.Length - intWert + 1;
                strBuild.Append(Strings.Mid(v_strKey, strlngth, 1));
            }

            functionReturnValue = strBuild.ToString();

            return strBuild.ToString();
        }
    }

}
