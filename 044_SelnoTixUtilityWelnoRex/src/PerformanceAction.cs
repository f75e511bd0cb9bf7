/*
 * Times one recorded step. The constructor stamps the UTC start time and creates an idle
 * stopwatch, and Start and Stop drive that stopwatch. ToString renders the step as report text: a
 * Comment-type step prints only its time and text, and any other type prints its type, start time,
 * elapsed time and comment.
 */
using System;
using System.Text;
using System.Diagnostics;

namespace SelnoTix.Utility.WelnoRex
{
    public class PerformanceAction
    {
        public PerformanceAction(Guid actiongufi, PerformanceActionType actiontype, string comment)
        {
            StartTime = DateTime.UtcNow;
            ActionGufi = actiongufi;
            ActionType = actiontype;
            Comment = comment;

            StopWatch = new Stopwatch();
        }

        public void Start()
        {
            StopWatch.Start();
        }

        public void Stop()
        {
            StopWatch.Stop();
        }

        public override string ToString()
        {
            // Rendering stops a still-running stopwatch, so once a report is built that action's
            // elapsed time is frozen and a later Stop call changes nothing.
            if (StopWatch.IsRunning) { StopWatch.Stop(); }

            StringBuilder sb = new StringBuilder();
            if (ActionType.Equals(PerformanceActionType.Comment))
            {
                sb.AppendFormat("Comment: {0} -- '{1}' ", StartTime.ToString("u"), Comment);
            }
            else
            {
                sb.AppendFormat("ActionType: {0}{1}", ActionType.ToString(), Environment.NewLine);
                sb.AppendFormat("StartTime: {0}{1}", StartTime.ToString("u"), Environment.NewLine);
                // Seconds are milliseconds divided by 1000.0, so 1500 ms prints as 1.5 seconds
                // instead of being cut to 1 by integer division.
                sb.AppendFormat("Elapsed time: {0} milliseconds ({1} seconds){2}", StopWatch.ElapsedMilliseconds, StopWatch.ElapsedMilliseconds / 1000.0, Environment.NewLine);
                sb.AppendFormat("Comment: {0}", Comment);
            }
            return sb.ToString();
        }

        public DateTime StartTime { get; }
        private Stopwatch StopWatch { get; }
        public string Comment { get; set; }
        public Guid ActionGufi { get; }
        public PerformanceActionType ActionType { get; }
    }
}
