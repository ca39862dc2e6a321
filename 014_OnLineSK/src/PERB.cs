/*
 * Holds a patient record and converts a subset of its fields to and from a comma-separated
 * TAG=value string through TagStream. ImportSeStr reads the named tags that ExportSeStr writes, so
 * a round trip keeps those fields and drops the rest. Clone deep-copies the arrays and lists, and
 * Clear resets exactly the serialized fields. The ts field keeps the TagStream from the latest
 * import or export.
 */
using System;
using System.Collections.Generic;

namespace OnLineSK
{
    public class PERB
    {
        public string puserno;		// 0..(10) 患者番号
        public string pkana;		// 1..()    カナ名
        public DateTime pbirth = new DateTime();	// 2..(6)  pbirthは、新規以外は生年月日以上の情報となっている。年月日時分秒
        public uint pmishuu;		// 3..()   未収金
        public ushort pvisit;		// 4..()   通院歴
        public string pname;		// 5..()    漢字名
        public string pacode;		// 8..()   区分番号
        public string pini;		// 11..()  イニシャル
        public byte psex;		// 12..()  性別
        public byte pmode;         // 13..()  保護区分 = 0:健康保険,1:老人保険,2:公費負担医療,3:生活保護,4:基準外・アルコール
        public byte[] pkind = new Byte[2];		// 14..()  入外区分ビット表示
        public byte[] psec = new Byte[10];		// 15..()
        public byte prelation;		// 17..()  続柄区分
        public byte amode;           //追加有効保険先区分
        public string anum;          //郵便番号
        public string atel;          //レセプト上連絡先電話番号
        public uint pidnum;
        //ここから↓レセプトにない要素で、患者登録画面限定
        public List<FAMILY> afamily = new List<FAMILY>();

        public DateTime shokai = new DateTime();

        public uint plong;		// frg location in local block (0:none)    （使ってない）
        public uint ptoa;		// ToA location in session block (0:none)  （使ってない）
        public uint precno;		// located recordno (-1:no record)
        public uint arecno;     // addinfo
        public string jusho_moji;  //レセプトにある住所１列分
        public List<RENRAKUBUF> rrenraku = new List<RENRAKUBUF>();
        public string renrakusaki; //レセプトにある
        public byte bunrui;             //レセプトにある b分類区分の値　0:とくに指定なし  1:継続レセプト提出用患者
        public uint rkirokunum;      //レセプトにある　利用者の記録条件仕様書により、６かける当該記録の記録条項番号枝番

        public PERB()
        {
        }

        /// <summary>
        /// Parses sebuf at once; a null or empty string leaves every field at its default.
        /// </summary>
        public PERB(string sebuf)
        {
            ImportSeStr(sebuf);
        }

        /// <summary>
        /// Replaces the caller's reference with a new object. MemberwiseClone copies scalars and
        /// strings, then pkind and psec get fresh arrays of 2 and 10 bytes, and afamily and
        /// rrenraku get new lists of element clones, so edits to the copy do not reach this
        /// instance. This instance's pkind and psec must hold at least 2 and 10 bytes or Array.Copy
        /// throws.
        /// </summary>
        public void Clone(ref PERB to)
        {
            to = (PERB)this.MemberwiseClone();
            to.pkind = new byte[2];
            Array.Copy(this.pkind, to.pkind, 2);
            to.psec = new byte[10];
            Array.Copy(this.psec, to.psec, 10);
            to.afamily = new List<FAMILY>();
            foreach (FAMILY f in this.afamily)
            {
                to.afamily.Add(f.Clone());    
            }
            to.rrenraku = new List<RENRAKUBUF>();
            foreach (RENRAKUBUF r in this.rrenraku)
            {
                to.rrenraku.Add(r.Clone());
            }

        }

        /// <summary>
        /// Resets only the fields that ExportSeStr writes; pmode, pkind, psec, afamily, rrenraku
        /// and the record numbers keep their values.
        /// </summary>
        public void Clear()
        {
            this.pkana = "";
            this.pname = "";
            this.pini = "";
            this.pbirth = new DateTime();
            this.prelation = 0;
            this.psex = 0;
            this.puserno = "";
            this.renrakusaki = "";
            this.shokai = new DateTime();
            this.bunrui = 0;
            this.pidnum = 0;
            this.jusho_moji = "";
            this.anum = "";
            this.atel = "";
        }

        // 登録済み患者のシリアライズ情報
        TagStream ts;

        public void ImportSeStr(string sebuf)
        {
            if (string.IsNullOrEmpty(sebuf))
            {
                return;
            }

            // A missing string tag sets its field to null because GetValue returns null.
            ts = new TagStream(sebuf);
            this.pkana = ts.GetValue("TG_P_PKANA");
            this.pname = ts.GetValue("TG_P_PNAME");
            this.pini = ts.GetValue("TG_P_PINI");
            string pbirth_tmp = ts.GetValue("TG_P_PBIRTH");
            // Dates are assigned only when their tag exists, so a missing date tag keeps the
            // previous value.
            if (pbirth_tmp != null)
            {
                this.pbirth = Util.ToDateTime(pbirth_tmp);
            }
            this.prelation = Util.ToByte(ts.GetValue("TG_P_PRELATION"));
            this.psex = Util.ToByte(ts.GetValue("TG_P_PSEX"));
            this.puserno = ts.GetValue("TG_P_PUSERNO");
            this.renrakusaki = ts.GetValue("TG_P_PRENRAKUSAKI");
            string shokai_tmp = ts.GetValue("TG_P_PSHOKAI");
            if (shokai_tmp != null)
            {
                this.shokai = Util.ToDateTime(shokai_tmp);
            }
            this.bunrui = Util.ToByte(ts.GetValue("TG_P_PBUNRUI"));

            string pidnum_tmp = ts.GetValue("TG_P_PIDNUM");
            // TryParse leaves pidnum at 0 when the tag is missing or is not a valid unsigned
            // number.
            uint.TryParse(pidnum_tmp, out this.pidnum);

            this.jusho_moji = ts.GetValue("TG_A_AJUSHO_MOJI");
            this.anum = ts.GetValue("TG_A_ANUM");
            this.atel = ts.GetValue("TG_A_ATEL");
        }

        /// <summary>
        /// Names, kana, initials and address fields are written as quoted strings so inner quotes
        /// get doubled; dates use "yyyy M d" with unpadded month and day, so a default DateTime
        /// exports as "0001 1 1".
        /// </summary>
        public string ExportSeStr()
        {
            ts = new TagStream();
            ts.SetValue("TG_P_PKANA", this.pkana, true);
            ts.SetValue("TG_P_PNAME", this.pname, true);
            ts.SetValue("TG_P_PINI", this.pini, true);
            ts.SetValue("TG_P_PBIRTH", this.pbirth.ToString("yyyy M d"));
            ts.SetValue("TG_P_PRELATION", this.prelation.ToString());
            ts.SetValue("TG_P_PSEX", this.psex.ToString());
            ts.SetValue("TG_P_PUSERNO", this.puserno);
            ts.SetValue("TG_P_PRENRAKUSAKI", this.renrakusaki);
            ts.SetValue("TG_P_PSHOKAI", this.shokai.ToString("yyyy M d"));
            ts.SetValue("TG_P_PBUNRUI", this.bunrui.ToString());
            ts.SetValue("TG_P_PIDNUM", this.pidnum.ToString());
            ts.SetValue("TG_A_AJUSHO_MOJI", this.jusho_moji, true);
            ts.SetValue("TG_A_ANUM", this.anum, true);
            ts.SetValue("TG_A_ATEL", this.atel, true);
            return ts.OutString();
        }
    }
}
