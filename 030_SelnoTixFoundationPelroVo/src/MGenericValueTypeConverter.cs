/*
 * Value-type converter that returns null, instead of calling the delegate, for a null, empty or
 * whitespace cell. Any other text is parsed by the Convert delegate.
 */
using System;
namespace SelnoTix.Foundation.PelroVo
{
    public class MGenericValueTypeConverter<T> : MGenericConverter<T> where T : struct
    {
        public MGenericValueTypeConverter(Func<string, T> Convert, Func<T, string> ConvertBack) : base(Convert, ConvertBack)
        {
        }
        public override object Convert(string str)
        {
            if (string.IsNullOrWhiteSpace(str))
                return null;
            var result = base.Convert(str);
            return (T)result;
        }
    }
}
