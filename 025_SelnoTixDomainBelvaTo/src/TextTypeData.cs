/*
 * A text block is a list of paragraphs, and each paragraph pairs its text with an integer sequence
 * number.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{

    public struct TextTypeData
    {
        public List<TextTypeParagraphData> TextTypeParagraphDataList;
    }

    public struct TextTypeParagraphData
    {
        public string Text;
        /// <summary>
        /// Defaults to 0 when not set.
        /// </summary>
        public int Sequence;
    }
}
