/*
 * Holds one subkey string that the constructor sets and the subkey property reads or replaces.
 */
namespace BRAINSファイル更新CDコピー
    {
    class RegEditSubkey
        {
        private string m_subkey;

        public RegEditSubkey(string subkey)
            {
            m_subkey = subkey;
            }

        public string subkey
            {
            set { this.m_subkey = value; }
            get { return this.m_subkey; }
            }
        }
    }
