namespace SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern
{
    /// <summary>
    /// A named event, e.g. new ASEvent("Owner::Name"). Two events with the same name are equal,
    /// as subjects register and subscribe them by name.
    /// </summary>
    public class ASEvent : IEvent
    {
        private readonly string m_Name;

        public ASEvent(string name)
        {
            m_Name = name;
        }

        public string Name
        {
            get { return m_Name; }
        }

        public override bool Equals(object obj)
        {
            IEvent other = obj as IEvent;
            return other != null && other.Name == m_Name;
        }

        public override int GetHashCode()
        {
            return m_Name == null ? 0 : m_Name.GetHashCode();
        }

        public override string ToString()
        {
            return m_Name;
        }
    }
}
