using System.Collections.Generic;

namespace SBLBase
{
    /// <summary>
    /// 20180401 適用: settings of the 2018 revision and the debug record of the psychotropic reduction.
    /// </summary>
    public abstract class SBLBaseHP_HKS201804 : SBLBaseHP
    {
        /// <summary>Settings added in the 2018 revision.</summary>
        public class Settings201804
        {
            /// <summary>Report a care service code missing from kaigosc.dbf (Hoken7 mode).</summary>
            public int SBL_ErrOutKaigoSc;
            /// <summary>Compute the psychotropic reduction by the Tokyo rule.</summary>
            public int SBL_KOUSEISHIN_CALCTOKYO;
            /// <summary>Ask before the pediatric antibiotic bonus.</summary>
            public int SBL_POPUP_SHOUNIKOUKIN;
        }

        public static Settings201804 GS201804 = new Settings201804();

        /// <summary>The psychotropic reduction of each row of a claim, written out with the hoken.txt trace.</summary>
        public class KouseishinDbgInfo2018
        {
            private readonly Dictionary<int, HokenDefined.KouseishinTenItem> items = new Dictionary<int, HokenDefined.KouseishinTenItem>();

            public HokenDefined.KouseishinTenItem GetItem(int loc)
            {
                HokenDefined.KouseishinTenItem item;
                if (!items.TryGetValue(loc, out item)) items[loc] = item = new HokenDefined.KouseishinTenItem();
                return item;
            }
        }

        private static readonly Dictionary<long, KouseishinDbgInfo2018> dbgInfos = new Dictionary<long, KouseishinDbgInfo2018>();

        /// <summary>The debug record of the claim for the logic (one a claim and logic).</summary>
        public KouseishinDbgInfo2018 GetKouseishinDbgInfo(int loc, uint lc)
        {
            long key = ((long)PHALGO_STRUCT() << 32) | lc;
            KouseishinDbgInfo2018 info;
            if (!dbgInfos.TryGetValue(key, out info)) dbgInfos[key] = info = new KouseishinDbgInfo2018();
            return info;
        }

        public override long STARTDATE() { return 20180401; }
    }

    /// <summary>20200401 適用.</summary>
    public abstract class SBLBaseHP_HKS202004 : SBLBaseHP_HKS201804
    {
        public override long STARTDATE() { return 20200401; }
    }

    /// <summary>20220401 適用: settings of the 2022 revision.</summary>
    public abstract class SBLBaseHP_HKS202204 : SBLBaseHP_HKS202004
    {
        public class Settings202204
        {
            /// <summary>Medical information bonus automatically: 1 ask, 2 without asking.</summary>
            public int SBL_JIDOU_IRYOJYOHO;
        }

        public static Settings202204 GS202204 = new Settings202204();

        public override long STARTDATE() { return 20220401; }
    }

    /// <summary>20230401 適用.</summary>
    public abstract class SBLBaseHP_HKS202304 : SBLBaseHP_HKS202204
    {
        public override long STARTDATE() { return 20230401; }
    }
}
