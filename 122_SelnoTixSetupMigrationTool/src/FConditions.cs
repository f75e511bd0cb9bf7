/*
 * Builds a list of conditions from XML elements and evaluates them as an OR of AND groups.
 * Elements named Condition become compare conditions. Any other element name is turned by
 * reflection into a condition class, so a new kind only needs a class with a matching name. IsTrue
 * splits the list into sections at each condition flagged Or. It returns true as soon as one
 * section has all its conditions true. A null or empty list counts as true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FConditions
    {
        List<FCondition> m_conditions;
        public FConditions(XmlNodeList conditions)
        {
            m_conditions = new List<FCondition>();
            if (conditions == null)
                return;
            foreach (XmlNode condition in conditions)
            {
                if (condition.Name == "Condition")
                {
                    m_conditions.Add(new FCompareCondition(condition));
                }
                else
                {
                    // Other element names map to a type by name, e.g. FolderDifference becomes
                    // SelnoTix.Setup.MigrationTool.FFolderDifferenceCondition, which needs a
                    // constructor taking the XmlNode.
                    string conditionType = typeof(FCondition).ToString();
                    // The namespace contains no "Condition", so only the class-name part of the
                    // full type name is rewritten.
                    conditionType = conditionType.Replace("Condition", condition.Name);
                    try
                    {
                        // Any exception here, including one thrown inside the created condition's
                        // constructor, is reported with the "not found" message.
                        FCondition conditionAdd = (FCondition)Activator.CreateInstance(Type.GetType(conditionType, true), new object[] { condition });
                        m_conditions.Add(conditionAdd);
                    }
                    catch (Exception)
                    {
                        throw new Exception(string.Format("Conditiontype '{0}' not found.", condition.Name));
                    }
                }
            }
        }

        public bool IsTrue(FParameters allValues)
        {
            if (m_conditions.Count == 0)
                return true;
            List<int> sectionStarts = new List<int>();
            sectionStarts.Add(0);
            // The loop starts at index 1 because the first condition always opens the first
            // section, whatever its own AndOr value.
            for (int conditionIndex = 1; conditionIndex < m_conditions.Count; conditionIndex++)
            {
                if (m_conditions[conditionIndex].IsOr)
                    sectionStarts.Add(conditionIndex);
            }
            // Example: conditions A, B(Or), C, D(Or) give section starts 0, 1 and 3. The sections
            // are [A], [B, C] and [D], so the result is A || (B && C) || D.
            if (sectionStarts.Count == 1)
                return IsAllTrue(0, m_conditions.Count - 1, allValues);
            else if (sectionStarts.Count > 1)
            {
                for (int sectionIndex = 0; sectionIndex < sectionStarts.Count; sectionIndex++)
                {
                    int endSection;
                    if (sectionIndex < sectionStarts.Count - 1)
                        endSection = sectionStarts[sectionIndex + 1] - 1;
                    else
                        endSection = m_conditions.Count - 1;
                    // Each section runs from its start up to the index just before the next start,
                    // or to the last condition for the final section.
                    if (IsAllTrue(sectionStarts[sectionIndex], endSection, allValues))
                        return true;
                }
                return false;
            }
            else
                return true;
        }

        /// <summary>
        /// Both bounds are inclusive. The loop stops at the first false, so later conditions in the
        /// range are not evaluated.
        /// </summary>
        private bool IsAllTrue(int from, int to, FParameters allValues)
        {
            for (int conditionIndex = from; conditionIndex <= to; conditionIndex++)
            {
                if (!m_conditions[conditionIndex].IsTrue(allValues))
                    return false;
            }
            return true;
        }
    }
}
