/*
 * Holds ten master tables for one validity period and fills them either from an XML node that
 * names a source per table, or through InitDate followed by repeated AddCollectionItem calls. The
 * constructor creates every table up front, so both loading paths can write into them at once.
 * IsValid passes each date through ConvSeireki before comparing it with the stored bounds.
 */
using System.Xml;

namespace RecednChecker.Master
{
  public class MasterCollection
	{
		/// <summary>
		/// Inclusive period bounds that IsValid checks; InitDate stores them already passed through
		/// ConvSeireki.
		/// </summary>
		private int start;
		private int end;
		
		public readonly MasterShinryoKoui ShinryouKoui;
		public readonly MasterChouzaiKoui ChouzaiKoui;
		public readonly MasterShoubyoumei Shoubyoumei;
		public readonly MasterIyakuhin    Iyakuhin;
		public readonly MasterTokuteiKizai TokuteiKizai;
		public readonly MasterShushokugo Shushokugo;
	  public readonly MasterComment  Comment;
		public readonly MasterHaishiShinryouKoui HaishiShinryouKoui;
		public readonly MasterHaishiIyakuhin HaishiIyakuhin;
		public readonly MasterSentakuComment SentakuComment;
		
		public MasterCollection() {
			ShinryouKoui = new MasterShinryoKoui();
			ChouzaiKoui = new MasterChouzaiKoui();
			Shoubyoumei = new MasterShoubyoumei();
			Iyakuhin    = new MasterIyakuhin();
			TokuteiKizai = new MasterTokuteiKizai();
			Shushokugo  = new MasterShushokugo();
			Comment	    = new MasterComment();
			HaishiShinryouKoui =new MasterHaishiShinryouKoui();
			HaishiIyakuhin = new MasterHaishiIyakuhin();
			SentakuComment = new MasterSentakuComment();
		}

    /// <summary>
    /// The child elements sta, end, s, m, b, y, t, z, c, h and i must exist, because
    /// SelectSingleNode returns null for a missing one and reading InnerText then throws; int.Parse
    /// also throws on a non-numeric sta or end.
    /// </summary>
    public void Init(XmlNode node) {
        start = int.Parse(node.SelectSingleNode("./sta").InnerText);
        end   = int.Parse(node.SelectSingleNode("./end").InnerText);
        XmlNode tmp = node.SelectSingleNode("./r");
        // r is optional; when it is absent, null goes to ShinryouKoui.Init along with the parsed
        // start.
        string kisanDate = (tmp == null) ? null : tmp.InnerText;
        
        ShinryouKoui.Init(node.SelectSingleNode("./s").InnerText, kisanDate, this.start);

        ChouzaiKoui.Init(node.SelectSingleNode("./m").InnerText);
        Shoubyoumei.Init(node.SelectSingleNode("./b").InnerText);
        Iyakuhin.Init(node.SelectSingleNode("./y").InnerText);
        // tmp and kisanDate are reused here so that TokuteiKizai receives the optional rt value
        // rather than r.
        tmp = node.SelectSingleNode("./rt");
        kisanDate = (tmp == null) ? null : tmp.InnerText;
        TokuteiKizai.Init(node.SelectSingleNode("./t").InnerText, kisanDate);
        Shushokugo.Init(node.SelectSingleNode("./z").InnerText);
        Comment.Init(node.SelectSingleNode("./c").InnerText);
        HaishiShinryouKoui.Init(node.SelectSingleNode("./h").InnerText);
        HaishiIyakuhin.Init(node.SelectSingleNode("./i").InnerText);

        // sc is optional; without it, SentakuComment stays as the constructor left it.
        XmlNode sentakuCommentNode = node.SelectSingleNode("./sc");
        if (sentakuCommentNode != null) {
            SentakuComment.Init(sentakuCommentNode.InnerText);
        }
    }

    /// <summary>
    /// 日付のみでマスタを初期化する（DB接続版用）
    /// </summary>
    /// <param name="startDate">開始日（西暦6桁または和暦5桁）</param>
    /// <param name="endDate">終了日（西暦6桁または和暦5桁）</param>
    public void InitDate(int startDate, int endDate) {
        // 日付を和暦5桁に統一（IsValidメソッドでConvSeirekiを使用するため）
        this.start = ConvSeireki( startDate );
        this.end = ConvSeireki( endDate);
    }

    /// <summary>
    /// DBから取得した単一のマスタ項目を、既存のマスタ管理オブジェクトに追加する（DB対応版）
    /// </summary>
    /// <param name="masterType">マスタ種別 ("S", "Y", "T", "B", "Z", "M", "C")</param>
    /// <param name="combinedFields">結合された項目文字列</param>
    public void AddCollectionItem(string masterType, string combinedFields)
    {
      // Only these seven codes are routed. Any other code, including null, matches no case and the
      // row is dropped silently, so this path cannot fill HaishiShinryouKoui, HaishiIyakuhin or
      // SentakuComment.
      switch (masterType)
      {
        case "S":
          this.ShinryouKoui.AddFromCsvString( combinedFields );
          break;
        case "Y":
          this.Iyakuhin.AddFromCsvString(combinedFields);
          break;
        case "T":
          this.TokuteiKizai.AddFromCsvString(combinedFields);
          break;
        case "B":
          this.Shoubyoumei.AddFromCsvString(combinedFields);
          break;
        case "Z":
          this.Shushokugo.AddFromCsvString(combinedFields);
          break;
        case "M":
          this.ChouzaiKoui.AddFromCsvString(combinedFields);
          break;
        case "C":
          this.Comment.AddFromCsvString(combinedFields);
          break;
      }
    }

    public bool IsValid(int date) {
    
      date = ConvSeireki(date);
      // Both bounds are inclusive: with start 50101 and end 50112, the date 201905 becomes 50105
      // and the method returns true.
      if (date >= start && date <= end) {
        
				return true;
			}
			return false;
		}
		
		public static int ConvSeireki(int date) {
      
			// A value of 100000 or more is read as year × 100 + month and rebuilt as 50000 + (year
			// − 2018) × 100 + month, so 201905 gives 50000 + 100 + 5 = 50105; smaller values pass
			// through unchanged.
			if (date >= 100000) {
				int seireki = date / 100;
				int gengo = seireki - 2018;
				date = 50000 + gengo * 100 + (date % 100);
			
        }
			return date;
		}
	}
}
