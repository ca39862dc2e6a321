/*
 * Holds one error row with the nine values named in the column comment and turns it into a single
 * CSV line through ToString. The constructor copies its arguments unchanged, and ToString writes
 * them back in the same order, joined by commas with no quoting or escaping.
 */
namespace RecednChecker
{
    class RecDnErrCsv
    {
        //No,配列ＳＥＱ,行番号（ＵＬ）,レセプト番号,レセ種類,項目番号,ルール番号,エラー内容,扱い
        int no;
        int pshurui;
        int line;
        int pidnum;
        string RSikibetu;
        int koumoku;
        int ruleno;
        string errmsg;
        string handling;

        public RecDnErrCsv(
          int no
        , int pshurui
        , int line
        , int pidnum
        , string RSikibetu
        , int koumoku
        , int ruleno
        , string errmsg
        , string handling)
        {
            this.no = no;
            this.pshurui = pshurui;
            this.line = line;
            this.pidnum = pidnum;
            this.RSikibetu = RSikibetu;
            this.koumoku = koumoku;
            this.ruleno = ruleno;
            this.errmsg = errmsg;
            this.handling = handling;
        }

        public override string ToString()
        {

            return string.Format("{0},{1},{2},{3},{4},{5},{6},{7},{8}", no, pshurui, line, pidnum, RSikibetu, koumoku, ruleno, errmsg, handling);
        }
    }
}
