/*
 * Parses a comma-separated list of tag elements into an ordered list and writes it back. It offers
 * lookup, replace-or-append and delete by tag name, each acting on the first element whose name
 * matches.
 */
using System;
using System.Collections.Generic;

namespace OnLineSK
{
    class TagStream
    {
        private string rawStr;
        private List<TagElement> elements = new List<TagElement>();
        /// <summary>
        /// デフォルトコンストラクタ
        /// </summary>
        public TagStream()
        {
        }
        /// <summary>
        /// パース付きコンストラクタ
        /// </summary>
        /// <param name="seStr"></param>
        public TagStream(string seStr)
        {
            // Splits on every comma without regard to quotes, so A=1,B="x" gives elements A and B,
            // but a quoted value holding a comma is cut in two. Each piece must contain '=', so an
            // empty input or a trailing comma makes TagElement throw.
            int point = 0;
            int commaPoint = seStr.IndexOf(",");

            while (commaPoint != -1)
            {
                string tagStr = seStr.Substring(point, commaPoint - point);
                elements.Add(new TagElement(tagStr));
                point = commaPoint + 1;
                commaPoint = seStr.IndexOf(",", point);
            }

            // 最後の要素を追加する
            elements.Add(new TagElement(seStr.Substring(point)));
        }

        /// <summary>
        /// タグストリング化
        /// </summary>
        /// <returns></returns>
        public string OutString()
        {
            // Joins the element outputs with commas in list order, with no trailing separator.
            string ret = "";
            for (int i = 0; i < elements.Count; i++)
            {
                if (i > 0)
                {
                    ret += ",";
                }
                ret += elements[i].OutString();
            }
            return ret;
        }

        /// <summary>
        /// this.elementsリストにelementを追加する
        /// </summary>
        /// <param name="element"></param>
        public void Add(TagElement element)
        {
            this.elements.Add(element);
        }

        public void DeleteTag(string tagName)
        {
            // Removes only the first element with that name; nothing happens when none matches.
            for (int i = 0; i < elements.Count; i++)
            {
                if (elements[i].TagName == tagName)
                {
                    elements.RemoveAt(i);
                    return;
                }
            }
        }

        /// <summary>
        /// this.elementsリストからtagNameで一致する値を返す
        /// </summary>
        /// <param name="tagName"></param>
        /// <returns></returns>
        public string GetValue(string tagName)
        {
            // Returns the first match's value, or null when no element has that name; PERB relies
            // on null to skip missing dates.
            foreach (TagElement t in elements)
            {
                if (t.TagName == tagName)
                {
                    return t.TagValue;
                }
            }
            return null;
        }


        /// <summary>
        /// エスケープ処理付きの値書き込みメソッド
        /// </summary>
        /// <param name="tagName"></param>
        /// <param name="tagValue"></param>
        public void SetValue(string tagName, string tagValue)
        {
            // Elements appended through this overload are written unquoted.
            SetValue(tagName, tagValue, false);
        }
        /// <summary>
        /// エスケープ処理付きの値書き込みメソッド
        /// </summary>
        /// <param name="tagName"></param>
        /// <param name="tagValue"></param>
        /// <param name="isString"></param>
        public void SetValue(string tagName, string tagValue, bool isString)
        {
            // An existing element keeps its original quoting flag and only its value changes, so
            // isString matters only when a new element is appended.
            foreach (TagElement t in elements)
            {
                if (t.TagName == tagName)
                {
                    t.TagValue = tagValue;
                    return;
                }
            }

            elements.Add(new TagElement(tagName, tagValue, isString));
        }
    }
}
