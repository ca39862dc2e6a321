namespace BRAINSファイル更新
    {
    /// <summary>
    /// Holds one run-history value name (an installer version), set by the constructor or the property.
    /// </summary>
    class RegEditHistory
        {
        private string m_history;

        public RegEditHistory(string history)
            {
            m_history = history;
            }

        public string history
            {
            set { this.m_history = value; }
            get { return this.m_history; }
            }
        }
    }
