/*
 * Keeps a process-wide list of master sets, each tied to an inclusive start–end range, and loads
 * them on demand from RecednChecker.xml in the executing assembly's directory. InitMasterCache
 * loads every master element whose range covers the requested value through RecDnInfo.ReadMaster
 * and stores each result with Add. Get then returns the first stored set covering a value.
 */
using System;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Collections.Generic;


namespace RecednChecker
{
	public static class MasterCache
	{
		/// <summary>
		/// Sets stay in insertion order and are never removed, so when ranges overlap, Get returns
		/// the earliest one added.
		/// </summary>
		private static List<MasterSet> list = new List<MasterSet>();

		private static bool initFinished = false;

		public static void InitMasterCache(int NYYMM)
		{
			// Returns without reading the file when a cached set already covers NYYMM, so repeated
			// calls for one period load once.
			if (Get(NYYMM) != null) return;

    string masterFileName = Path.GetDirectoryName (Assembly.GetExecutingAssembly ().Location) + "\\RecednChecker.xml";
    XmlDocument doc = new XmlDocument ();
    doc.Load (masterFileName);

    int start, end;

		XmlNodeList nodes = doc.SelectNodes ("//master");
		foreach (XmlNode node in nodes) {
			start = int.Parse (node.SelectSingleNode("./sta").InnerText);
			end   = int.Parse (node.SelectSingleNode("./end").InnerText);

      // Both ends are inclusive, and NYYMM is compared as given, without ConvSeireki.
      if (start <= NYYMM && end >= NYYMM) 
      { 
        // 該当レセプトの年月日で使えるマスタを追加して往く

        string filad_place_s = node.SelectSingleNode("./s").InnerText;
        string filad_place_m = node.SelectSingleNode("./m").InnerText;
        string filad_place_b = node.SelectSingleNode("./b").InnerText;
        string filad_place_y = node.SelectSingleNode("./y").InnerText;
        string filad_place_t = node.SelectSingleNode("./t").InnerText;
        string filad_place_z = node.SelectSingleNode("./z").InnerText;
        string filad_place_c = node.SelectSingleNode("./c").InnerText;
        string filad_place_h = node.SelectSingleNode("./h").InnerText;
        string filad_place_i = node.SelectSingleNode("./i").InnerText;

        RecDnInfo recinfo = new RecednChecker.RecDnInfo();

        // ReadMaster reports failure through a non-empty string; it becomes an exception, which
        // stops the loop and adds no set for this or later elements.
        string strRes = recinfo.ReadMaster(filad_place_s, filad_place_m, filad_place_b, filad_place_y, filad_place_t, filad_place_z, filad_place_c, filad_place_h, filad_place_i);
        if (strRes != "") {
            throw new Exception(strRes + "\nチェックを中断します。");
        }
      
        Add(start, end, 
          recinfo.recmaster_s,
          recinfo.recmaster_m,
          recinfo.recmaster_b,
          recinfo.recmaster_y,
          recinfo.recmaster_t,
          recinfo.recmaster_z,
          recinfo.recmaster_c,
          recinfo.recmaster_h,
          recinfo.recmaster_i
        
			   );
      }
		}
}
    /// <summary>
    /// Appends without checking for an overlapping range or a null table.
    /// </summary>
    public static void Add(int start, int end, 
      RecDnInfo.RecdnMaster recmaster_s,
      RecDnInfo.RecdnMaster recmaster_m,
      RecDnInfo.RecdnMaster recmaster_b,
      RecDnInfo.RecdnMaster recmaster_y,
      RecDnInfo.RecdnMaster recmaster_t,
      RecDnInfo.RecdnMaster recmaster_z,
      RecDnInfo.RecdnMaster recmaster_c,
      RecDnInfo.RecdnMaster recmaster_h,
      RecDnInfo.RecdnMaster recmaster_i
      
      )
		{
			MasterSet ms = new MasterSet ();
			ms.start = start;
			ms.end	 = end;
      ms.recmaster_s = recmaster_s;
      ms.recmaster_m = recmaster_m;
      ms.recmaster_b = recmaster_b;
      ms.recmaster_y = recmaster_y;
      ms.recmaster_t = recmaster_t;
      ms.recmaster_z = recmaster_z;
      ms.recmaster_c = recmaster_c;
      ms.recmaster_h = recmaster_h;
      ms.recmaster_i = recmaster_i;
      
      
			list.Add (ms);
		}
		
    /// <summary>
    /// Linear scan that returns the first set whose range covers the date, or null when none does.
    /// </summary>
    public static MasterSet Get(int date)
		{
			for (int i = 0; i < list.Count; i++) {
				if (list[i].start <= date &&
				    list[i].end   >= date) {
					return list[i];
				}
			}
			return null;
		}
	
	}
	/// <summary>
	/// Plain holder for one period's inclusive bounds and its nine loaded tables, filled only by
	/// Add.
	/// </summary>
	public class MasterSet {
		public int start;
		public int end;
    public RecDnInfo.RecdnMaster recmaster_s;
    public RecDnInfo.RecdnMaster recmaster_m;
    public RecDnInfo.RecdnMaster recmaster_b;
    public RecDnInfo.RecdnMaster recmaster_y;
    public RecDnInfo.RecdnMaster recmaster_t;
    public RecDnInfo.RecdnMaster recmaster_z;
    public RecDnInfo.RecdnMaster recmaster_c;
    public RecDnInfo.RecdnMaster recmaster_h;
    public RecDnInfo.RecdnMaster recmaster_i;
	}
}
