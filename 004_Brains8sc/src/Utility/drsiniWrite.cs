/*
 * Loads a list of edit entries from an XML file: Read deserializes the document into
 * DrsiniWriteSetting, whose Settings array holds one Setting per entry, each with an Action number
 * and a section, key and value. DTD processing is prohibited and no resolver is set. Any read or
 * parse error reaches the caller.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlClient;

namespace Utility
{
    public class drsiniWrite
    {
        /// <summary>
        /// drsiniWrite設定データを取得します。
        /// </summary>
        /// <param name="xml">xmlファイル名</param>
        /// <returns>DrsiniWriteSetting</returns>
        public static DrsiniWriteSetting Read(String xml)
        {
            DrsiniWriteSetting vRecord = null;

            try
            {
                XmlSerializer deserializer = new XmlSerializer(typeof(DrsiniWriteSetting));

                // The text is read as UTF-8; the StreamReader still detects a byte-order mark if
                // one is present.
                using (StreamReader wSR = new StreamReader(xml, new System.Text.UTF8Encoding(false)))
                {
                    XmlReaderSettings wSettings = new XmlReaderSettings();
                    wSettings.DtdProcessing = DtdProcessing.Prohibit;
                    wSettings.XmlResolver = null;
                    using (XmlReader wXR = XmlReader.Create(wSR, wSettings))
                    {
                        vRecord = (DrsiniWriteSetting)deserializer.Deserialize(wXR);
                    }

                    wSR.Close();
                }
            }
            catch (Exception)
            {
                throw;
            }

            return vRecord;
        }

        public class DrsiniWriteSetting
        {
            /// <summary>
            /// XmlSerializer maps this array to a Settings element that holds one Setting child per
            /// entry.
            /// </summary>
            public Setting[] Settings;
        }
        public class Setting
        {
            public int Action;
            public String Section;
            public String Key;
            public String Value;
        }
    }

}
