/*
 * One remark: a type string and its text paragraphs, each carrying a sequence number.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{
    public struct RemarksTypeRemarkData
    {
        public string RemarkType;
        public List<TextTypeParagraphData> TextTypeParagraphDataList;
    }
}
