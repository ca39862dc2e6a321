/*
 * Represents one name=value pair of the tag string format: it is parsed from text or built from
 * parts, and written back with quote escaping for string values.
 */
using System;

namespace OnLineSK
{
    class TagElement
    {
        private string tagName;
        private bool isString;
        public string TagName
        {
            get { return this.tagName; }
        }
        public string TagValue
        {
            get
            {
                return this.tagValue;
            }
            set
            {
                this.tagValue = value;
            }
        }
        private string tagValue = "";

        public TagElement(string tagStr)
        {
            // Splits at the first '='; text without one makes IndexOf return -1 and Substring
            // throw.
            int ePoint = tagStr.IndexOf("=");
            this.tagName = tagStr.Substring(0, ePoint).Trim();
            this.tagValue = tagStr.Substring(ePoint + 1).Trim();
            // "で囲まれていたら"をとる
            if (this.tagValue.Length > 0
             && this.tagValue[0] == '"')
            {
                this.isString = true;
                this.tagValue = this.tagValue.Trim(new char[] { '"' });
            }
            this.tagValue = this.tagValue.Replace("\"\"", "\"");
        }

        public TagElement(string tagName, string tagValue, bool isString)
        {
            this.isString = isString;
            this.tagName = tagName;
            this.tagValue = tagValue;
        }

        public string OutString()
        {
            // String values are re-quoted with inner quotes doubled, and a null value becomes
            // empty quotes; other values are written raw, so null gives just "name=".
            if (this.isString)
            {
                string tmp = "";
                if (this.tagValue != null)
                {
                    tmp = this.tagValue.Replace("\"", "\"\"");
                }
                return this.tagName + "=\"" + tmp + "\"";
            }
            else
            {
                return this.tagName + "=" + this.tagValue;
            }
        }
    }
}
