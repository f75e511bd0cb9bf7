using System;

namespace SelnoTix.Foundation.PelroVo
{
    /// <summary>
    /// Wraps a pair of delegates as an IMStringConverter; neither delegate is null-checked here.
    /// </summary>
    public class MGenericConverter<T> : IMStringConverter
    {
        protected Func<string, T> m_convert;
        protected Func<T, string> m_convertBack;

        public MGenericConverter(Func<string, T> Convert, Func<T, string> ConvertBack)
        {
            m_convert = Convert;
            m_convertBack = ConvertBack;
        }
        public virtual string ConvertBack(object obj)
        {
            // A null obj, as Convert gives for a blank cell, is written back as a blank cell. A boxed
            // value of another type is rejected before the delegate runs.
            if (obj == null)
                return String.Empty;
            if (!(obj is T))
                throw new ArgumentException();
            return m_convertBack.Invoke((T)obj);
        }

        public virtual object Convert(string str)
        {
            return m_convert(str);
        }
    }
}
