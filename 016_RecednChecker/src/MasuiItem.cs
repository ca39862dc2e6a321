/*
 * Mutable holder of public numeric fields with no methods or checks; every value starts at 0 and
 * the code that fills it gives the values their meaning.
 */
namespace RecednChecker
{
    public class MasuiItem
    {
        public int loc;				   //No.0から数える
        public uint logic;            //配置の論理
        public int santei_ten;        //最大実数
        public int kasan_ten;         //優先度のいかんによる（レセプト同士で算定回数が違ってしまってはいけない）
        public int kihon_ten;         //入院なら入院月での最大値を使用。
        public int org_jikan;         //時間＋投与による時間
        public int jikan;
        public int kasan_jikan;
        public int koumaku_jikan_org;
        public int koumaku_jikan;
        public int koumaku_kasan_jikan;
    }

}
