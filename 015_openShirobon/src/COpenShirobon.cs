/*
 * Builds a search address from properties set by a COM client and opens it in the default browser.
 * The caller sets nKuid, nIkaYakkyoku, strKubun and strName, then calls openShirobon. nKuid picks
 * the target site, nIkaYakkyoku picks the shirobon.net path, and the code and name become the
 * search keyword. For the KEGG search, HanKanaToZenKana widens half-width katakana in the name.
 */
using System;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Text.RegularExpressions;


namespace openShirobon
{
	[ComVisible(true), ClassInterface(ClassInterfaceType.None), ComDefaultInterface(typeof(IOpenShirobon))]
	[Guid("39EEE821-D27C-4c7d-8394-59FB4921923F")]
    public class COpenShirobon : IOpenShirobon
	{
		private int m_nKuid;
		private string m_strName;
		private string m_strKubun;
		private string m_strYJCode;
		private string m_strPelsaliaCode;
		private int m_nIkaYakkyoku;

		//Generation
		private string m_strGenelation = "r06";

		public COpenShirobon()
		{
			
			m_nKuid = 0;
			m_strName = "";
			m_strKubun = "";
			m_strYJCode = "";
			m_strPelsaliaCode = "";
			m_nIkaYakkyoku = 0;
		}

		~COpenShirobon()
		{
			
			m_nKuid = 0;
			m_strName = "";
			m_strKubun = "";
			m_strYJCode = "";
			m_strPelsaliaCode = "";
			m_nIkaYakkyoku = 0;
		}

		public int nKuid
        {
            get { return m_nKuid; }
            set { m_nKuid = value; }
        }

		public string strName
        {			
            get { return m_strName; }
            set { m_strName = value; }
        }

		public string strKubun
        {			
            get { return m_strKubun; }
            set { m_strKubun = value; }
        }

		public string strYJCode
        {			
            get { return m_strYJCode; }
            set { m_strYJCode = value; }
        }

		public string strPelsaliaCode
        {			
            get { return m_strPelsaliaCode; }
            set { m_strPelsaliaCode = value; }
        }


		public int nIkaYakkyoku
		{
			get { return m_nIkaYakkyoku; }
			set { m_nIkaYakkyoku = value; }
		}


		/// <summary>
		/// Resets only the four string conditions; nKuid and nIkaYakkyoku keep their values between
		/// searches.
		/// </summary>
		public void clearCondition()
		{
			m_strName = "";
			m_strKubun ="";
			m_strYJCode = "";
			m_strPelsaliaCode = "";
			
			
		}

        //--------------------------------------------------------------------------------
        //
        // 文字列を解析して、ホームページを開く
        //
        // m_nIkaYakkyoku == 1 : 医科 (ika)
        // m_nIkaYakkyoku == 3 : 調剤 (chozai)
        //
        //--------------------------------------------------------------------------------
		public void openShirobon()
		{
			string openurl="";

			// Values in these nKuid sets search shirobon.net; any nKuid outside both sets leaves
			// openurl empty, so nothing opens.
			if ((1 <= m_nKuid && m_nKuid <= 115) || m_nKuid == 171 || m_nKuid == 173 || m_nKuid == 255)
			{
				if (m_nIkaYakkyoku == 1)
				{
					openurl = "https://shirobon.net/medicalfee/latest/ika/";
					openurl += m_strGenelation;
					openurl += "_ika/?search_keyword=";
					
				}
				else if(m_nIkaYakkyoku == 3)
                {
					openurl = "https://shirobon.net/medicalfee/latest/chozai/";
					openurl += m_strGenelation;
					openurl += "_chozai/?search_keyword=";
					
				}
				
				
				// With a code, the keyword is the code plus "+name"; without one it is just the
				// name.
				if(m_strKubun != "")
				{
					if(m_nIkaYakkyoku == 1)
					{
						// For codes with a hyphen at index 4, the first six characters are kept
						// and at most one more segment follows; for example "A000-12-3" gives
						// "A000-1", then the rest "2-3" has a hyphen at index 1, so "2-3" is
						// appended, rebuilding "A000-12-3".
						if(m_strKubun.Length >= 6 && m_strKubun[4] == '-')
						{
							openurl += m_strKubun.Substring(0, 6);
							string kubun4after = m_strKubun.Substring(6);
							if(kubun4after.Length >= 2)
							{
								if(kubun4after[0] == '-')
                                {
                                    openurl += kubun4after.Substring(0,2);
								}
								//when "-26" is included
								else if(kubun4after[1] == '-' && kubun4after.Length >= 3)
								{
									openurl += kubun4after.Substring(0,3);
								}

								
							}
							
							
							
						}
						else if(m_strKubun.Length >= 4)
						{
							openurl += m_strKubun.Substring(0, 4);
						}
					
						
					}
					else if(m_nIkaYakkyoku == 3 )
					{
						openurl += m_strKubun;
					}

					

					if (m_strName != "")
					{
						openurl += "+";
						openurl += m_strName;
					}
				}
				else if (m_strName != "")
				{
					openurl += m_strName;
				}
			}
			else if ( (150 <= m_nKuid && m_nKuid <= 153) || m_nKuid == 160 || m_nKuid == 160)
			{
                openurl = "https://www.kegg.jp/medicus-bin/search_drug?search_keyword=";

				// The name is sent only when a code is also set; otherwise the address ends with
				// an empty keyword.
				if(m_strKubun != "" && m_strName != "")
				{
					openurl += HanKanaToZenKana(m_strName);
				}
			}


			// If nIkaYakkyoku is neither 1 nor 3, the shirobon branch can leave openurl holding
			// only the keyword with no scheme, and this check stops it from being launched.
			if (openurl != "" && openurl.StartsWith("https://", StringComparison.OrdinalIgnoreCase))
			{
                // On .NET Framework this goes through the shell, so the default browser opens the
                // address; Mono 6 no longer hands a URL on to xdg-open itself, so it is named there.
                System.Diagnostics.Process.Start(Environment.OSVersion.Platform == PlatformID.Unix ? new ProcessStartInfo("xdg-open", "\"" + openurl + "\"") : new ProcessStartInfo(openurl));
            }
		}


        public static bool isHanKana(string val)
        {
            if (val == null)
            {
                return false;
            }

            // Matches an empty string or one made only of spaces and characters in the half-width
            // katakana block U+FF61 to U+FF9F.
            return Regex.IsMatch(val, @"^[ ｡-ﾟ]*$");
        }
        /// <summary>
        /// Collects runs of half-width characters in seq and converts each run to full width only
        /// when a non-matching character ends it or the input ends; for example "ｱｲA" keeps "ｱｲ"
        /// until "A" fails the test, then appends "アイ" and "A". val must not be null.
        /// </summary>
        public static string HanKanaToZenKana(string val)
        {
            var result = "";

            var seq = "";
            for (var i = 0; i < val.Length; i++)
            {
                seq += val.Substring(i, 1);
                if (!isHanKana(seq))
                {
                    if (seq.Length > 1)
                    {
                        var hanKana = seq.Substring(0, seq.Length - 1);
                        result += Microsoft.VisualBasic.Strings.StrConv(hanKana, Microsoft.VisualBasic.VbStrConv.Wide);
                    }
                    result += seq.Substring(seq.Length - 1, 1);
                    seq = "";
                }
            }
            if (seq.Length > 0)
            {
                result += Microsoft.VisualBasic.Strings.StrConv(seq, Microsoft.VisualBasic.VbStrConv.Wide);
            }
            return result;
        }

    }
}
