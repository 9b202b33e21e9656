/*
 * Builds and verifies licence serials made of a user part, a middle part and a third part joined
 * by hyphens. createlic takes the user part and a six-character prefix of the middle part from
 * ReturnKey. It then hides the date and the options by multiplying them by the current second, and
 * stores that multiplier inside the middle part. fkt_CheckLicence reverses this: it reads the
 * multiplier back, divides it out, and recomputes the ReturnKey parts to compare. checklic accepts
 * a serial either plain or TripleDES-encrypted with gl_cryKey, and Delic decrypts an encrypted
 * serial.
 */
using System;
using galrania.cls_Extenders;
using System.Security.Cryptography;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace galrania
{
    /// <summary>
    /// Licensemanager Class.
    /// </summary>
    public partial class cls_mainLic
    {
        //'Licensemanagement 
        // Variablen 
        private string dy_sPlaceholder;
        /// <summary>
        /// Key passed to every TripleDES encrypt and decrypt call in this class; the constructor
        /// sets it once.
        /// </summary>
        private string gl_cryKey;
        private string dl_cryText;

        /// <summary>
        /// Constructor setting the placeholder and the key
        /// </summary>
        public cls_mainLic()
        {
            dy_sPlaceholder = "-@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@";
            gl_cryKey = "YOUR_LICENCE_KEY";
        }


        /// <summary>
        /// Only creates an actual licence that is returned
        /// </summary>
        /// <param name="sSerialnoCRY"></param>
        /// <returns></returns>
        public string Delic(ref string sSerialnoCRY)
        {
            string functionReturnValue;
            try
            {
                // Serials of ten characters or fewer are rejected before decryption; the status
                // flag from DecryptTripleDES is not examined, so its decrypted text is returned as
                // it is.
                if (sSerialnoCRY.Length > 10)
                {
                    bool bStatus = false;
                    functionReturnValue = modString.DecryptTripleDES(sSerialnoCRY, gl_cryKey, ref bStatus);
                }
                else
                {
                    functionReturnValue = "Error in Licence";
                }
            }
            catch (Exception ex)
            {
                functionReturnValue = "Error in Routine";
            }
            return functionReturnValue;
        }

        /// <summary>
        /// Only check if a licence is valid
        /// </summary>
        /// <param name="sUserName"></param>
        /// <param name="sProgID"></param>
        /// <param name="sSerialno"></param>
        /// <param name="sSerialnoCRY"></param>
        /// <param name="iOptionen"></param>
        /// <param name="sDate"></param>
        /// <returns></returns>
        public int checklic(ref string sUserName, ref string sProgID, ref string sSerialno, ref string sSerialnoCRY, ref int iOptionen, ref string sDate)
        {
            int checklicRet = default(int);
            int iRet = 0;
            bool bStatus = false;
            // The encrypted form is computed outside the try block; it becomes the returned
            // sSerialnoCRY when the plain serial validates at the first attempt.
            string sSerialnoENC = modString.EncryptTripleDES(sSerialno, gl_cryKey, ref bStatus);
            string sSerialnoTMP = sSerialno;
            try
            {
                // Short serials return 1 without assigning sSerialnoCRY.
                if (sSerialno.Length <= 10)
                {
                    checklicRet = 1;
                    return checklicRet;
                }
                else
                {
                    // The input is first checked as a plain serial; a non-zero result means it may
                    // be encrypted, so it is decrypted and checked again, and the input itself is
                    // then reported as the encrypted form.
                    iRet = fkt_CheckLicence(ref sUserName, ref sProgID, ref sSerialnoTMP, ref iOptionen, ref sDate);
                    if (iRet != 0)
                    {
                        bStatus = false;
                        sSerialnoTMP = modString.DecryptTripleDES(sSerialno, gl_cryKey, ref bStatus);
                        iRet = fkt_CheckLicence(ref sUserName, ref sProgID, ref sSerialnoTMP, ref iOptionen, ref sDate);
                        sSerialnoENC = sSerialno;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception in either check attempt yields 150.
                iRet = 150;
            }
            sSerialnoCRY = sSerialnoENC;
            checklicRet = iRet;
            return checklicRet;
        }

        /// <summary>
        /// If no date is given the ToDay's date will be used
        /// </summary>
        /// <param name="sUserName"></param>
        /// <param name="sProgID"></param>
        /// <param name="sSerialno"></param>
        /// <param name="iOptionen"></param>
        /// <param name="sDate"></param>
        /// <returns></returns>

        private int fkt_CheckLicence(ref string sUserName, ref string sProgID, ref string sSerialno, ref int iOptionen, ref string sDate)
        {
            int fkt_CheckLicenceRet = default(int);
            int tsUserName;
            int tsOptionen;
            int retval = 0;
            string[] lzSeriel;
            string lzUsern;
            string lzDaten;
            string lzVali;
            string lzOpts;
            decimal xBerecht;
            try
            {
                if ((sDate ?? "") == "")
                {
                    sDate = Strings.Format(DateAndTime.Now.Date, "yyMMdd");
                }

                if (sDate.Length != 6)
                {
                    sDate = Strings.Format(DateAndTime.Now.Date, "yyMMdd");
                }
                // A serial with fewer than three hyphen-separated parts throws on indexing and
                // ends as 150 in the catch.
                lzSeriel = Strings.Split(sSerialno, "-");
                lzUsern = lzSeriel[0];
                lzDaten = lzSeriel[1];
                lzOpts = lzSeriel[2];
                // The non-short-circuit & means 1 is returned only when all three length
                // conditions hold together.
                if (lzUsern.Length < 10 & lzDaten.Length <= 10 & lzOpts.Length <= 10)
                {
                    fkt_CheckLicenceRet = 1;
                    return fkt_CheckLicenceRet;
                }
                // Result codes are 110 for a user part mismatch, 130 for an options mismatch, 120
                // for a date mismatch and 0 for a valid serial.
                lzVali = ReturnKey(sProgID.Substring(0, 1) + sUserName.ToUpper()).Substring(0, 10);
                if (lzUsern != lzVali)
                {
                    fkt_CheckLicenceRet = 110;
                    return fkt_CheckLicenceRet;
                }
                // The last four characters of the middle part hold the two-digit multiplier and
                // then the two-digit options, so a middle part ending in 3005 gives multiplier 30
                // and options 5.
                tsUserName = (int)Math.Round(Conversion.Val(lzDaten.Substring(lzDaten.Length - 4, 2)));
                tsOptionen = (int)Math.Round(Conversion.Val(lzDaten.Substring(lzDaten.Length - 2, 2)));
                string uzLaufz = lzOpts.Substring(0, lzOpts.Length - 4);
                // The third part without its last four digits is the date times the multiplier;
                // dividing recovers the date, so 3703680 / 30 gives 123456, which is written back
                // through sDate.
                sDate = Conversions.ToString(Conversion.Val(uzLaufz) / tsUserName);
                iOptionen = -1;
                string s2 = lzOpts.Substring(lzOpts.Length - 4, 4);
                // The last four digits are the options times the multiplier, so 0150 / 30 gives 5,
                // which must equal the options read from the middle part; iOptionen receives the
                // decoded options whether or not they match.
                xBerecht = new decimal((double)Conversions.ToInteger(s2) / (double)tsUserName);
                iOptionen = tsOptionen; 
                if (tsOptionen != xBerecht)
                {
                    fkt_CheckLicenceRet = 130;
                    return fkt_CheckLicenceRet;
                }
                string s3 = lzDaten.Substring(0, lzDaten.Length - 4);
                // The remaining prefix of the middle part must equal the first six characters of
                // ReturnKey over the program id's first character plus the recovered date.
                if (s3 != ReturnKey(sProgID.Substring(0, 1) + sDate).Substring(0, 6))
                {
                    fkt_CheckLicenceRet = 120;
                    return fkt_CheckLicenceRet;
                }
            }
            catch (Exception ex)
            {
                retval = 150;
            }
            fkt_CheckLicenceRet = retval;
            return fkt_CheckLicenceRet;
        }
        /// <summary>
        /// Creates the Licence
        /// </summary>
        /// <param name="sUserName"></param>
        /// <param name="sProgID"></param>
        /// <param name="sSerialno"></param>
        /// <param name="iOptionen"></param>
        /// <param name="sDate"></param>
        /// <returns></returns>
        public int createlic(ref string sUserName, ref string sProgID, ref string sSerialno, ref int iOptionen, ref string sDate)
        {
            // Criert die Lizenz 
            if (sDate.Length != 6)
            {
                // A date that is not exactly six characters long is replaced by today's date in
                // yyMMdd form.
                sDate = Strings.Format(DateTime.Now, "yyMMdd");
            }
            int iSec;
            string sLizenz1;
            string sLizenz2;
            string sLizenz3;
            string sLizenzA;
            string sLizenzB;
            string xSec;
            string sLizenz4;
            int berechnung;

            DateTime dt = DateAndTime.Now;
            iSec = dt.Second;
            // Seconds 0 to 9 are replaced by 27, so the multiplier always has two digits and is
            // never zero; this keeps the fixed-width fields that fkt_CheckLicence parses aligned
            // and its divisions defined.
            if (iSec < 10)
            {
                iSec = 27;
            }
            xSec = iSec.ToString();
            sLizenzA = ReturnKey(sProgID.Substring(0, 1) + sUserName.ToUpper()).Substring(0, 10);
            sLizenzB = ReturnKey(sProgID.Substring(0, 1) + sDate).Substring(0, 6);
            // iOptionen must stay within 0 to 99 so that it fills exactly two digits of the middle
            // part.
            sLizenz1 = sLizenzB + xSec + Strings.Format(iOptionen, "00");
            sLizenz2 = Conversions.ToString(Conversions.ToDouble(sDate) * iSec);
            berechnung = iOptionen * iSec;
            // With a multiplier of at most 59 and options of at most 99, the product is at most
            // 5841, so it always fits the four-digit field.
            sLizenz4 = Strings.Format(berechnung, "0000");

            // For date 123456, second 30 and options 5, the third part is 3703680 followed by
            // 0150, and the middle part is the six-character key followed by 3005.
            sLizenz3 = sLizenz2 + sLizenz4;
            sSerialno = sLizenzA + "-" + sLizenz1 + "-" + sLizenz3;
            return 0;
        }

    }
}
