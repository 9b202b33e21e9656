using galrania.cls_Extenders;

namespace galrania
{
    public partial class cls_mainLic
    {
        /// <summary>
        /// The key of a text: the licence key encrypted with the text as TripleDES key, in base64.
        /// It depends on the whole text, is the same in every process and culture, has 32
        /// characters, and base64 holds no '-', the serial's separator.
        /// </summary>
        /// <param name="sText"></param>
        /// <returns></returns>
        private string ReturnKey(string sText)
        {
            bool bStatus = false;
            return modString.EncryptTripleDES(gl_cryKey, sText, ref bStatus);
        }
    }
}
