/*
 * Holds shared constants and values computed once at type load: line-break, tab and encoding
 * names, paths from the running assembly's location, a logger slot left null, and Jet OLE DB
 * connection strings for two database files.
 */
using System;
using Utility;

namespace Utility
{
	class Const
	{
		public const string CrLf = "\r\n";
		public const string Tab = "\t";
		public const string Shift_JIS = "Shift_JIS";

		public static string AppPath = System.IO.Path.GetDirectoryName( System.Reflection.Assembly.GetExecutingAssembly().Location );	//アプリケーションパス
		public static string AppName = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;                                //アプリケーション名
		/// <summary>
		/// Lowercases the whole path first, so "\Win3" in any letter case is removed.
		/// </summary>
		public static string DrsDir = AppPath.ToLower().Replace("\\win3","");

		public static Log Logger = null;

		public static DateTime Min_Datetime = DateTime.Parse("1900/01/01 00:00:00");

		//Master
		public static string mdbMaster = AppPath + @"\sollaVan.mdb";
		public static string connMaster = @"provider=microsoft.jet.oledb.4.0;data source=""" + mdbMaster + @""";";

		//Client
		public static string mdbClient = AppPath + @"\dalvoVia.mdb";
		public static string connClient = @"provider=microsoft.jet.oledb.4.0;data source=""" + mdbClient + @""";";

	}
}
