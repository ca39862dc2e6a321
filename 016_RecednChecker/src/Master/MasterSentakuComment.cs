using System.Collections.Generic;
using System.IO;
using System.Text;

namespace RecednChecker.Master
{
    /// <summary>
    /// 選択式コメントマスタ: the comments that go with a procedure. A Shift_JIS CSV with one
    /// comment per line: 変更区分, マスター種別, 診療行為コード, 診療行為省略名称, コメントコード,
    /// コメント文字, 条件区分 (1: one of the comments marked 1 must be recorded with the procedure).
    /// </summary>
    public class MasterSentakuComment : IMaster
    {
        Dictionary<int, List<RecordSentakuComment>> org = new Dictionary<int, List<RecordSentakuComment>>();

        public void Init(string path)
        {
            using (StreamReader sr = new StreamReader(path, Encoding.GetEncoding("shift_jis")))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    string[] columns = line.Split(',');
                    for (int i = 0; i < columns.Length; i++)
                        columns[i] = columns[i].Trim('"');
                    int dencd = int.Parse(columns[2]);
                    if (!org.ContainsKey(dencd))
                        org.Add(dencd, new List<RecordSentakuComment>());
                    org[dencd].Add(new RecordSentakuComment(int.Parse(columns[4]), int.Parse(columns[6])));
                }
            }
        }

        /// <summary>
        /// 診療行為コードの選択式コメントを返す。ない場合はnullを返す。
        /// </summary>
        public List<RecordSentakuComment> this[int dencd]
        {
            get
            {
                List<RecordSentakuComment> r;
                return org.TryGetValue(dencd, out r) ? r : null;
            }
        }
    }

    public class RecordSentakuComment
    {
        public readonly int CommentDencd;
        public readonly int JoukenKubun;

        public RecordSentakuComment(int CommentDencd, int JoukenKubun)
        {
            this.CommentDencd = CommentDencd;
            this.JoukenKubun = JoukenKubun;
        }
    }
}
