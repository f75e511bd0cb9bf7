/*
 * Layout storage set up through Init with a folder path; listing returns a feedback list, while
 * each single-layout operation returns one feedback string.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    public interface IDataProvider
    {
        void Init(string layoutFileFolder);

        IList<ILayout> GetLayouts(out List<string> feedback);

        ILayout SaveLayoutContent(string layoutName, string xmlContent, DateTime activationTime, bool isReadOnly, out string feedback);

        ILayout UpdateLayoutActivationTime(string layoutName, DateTime activationTime, out string feedback);

        bool DeleteLayout(string layoutName, out string feedback);
    }
}
