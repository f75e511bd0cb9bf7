/*
 * Two-way conversion between cell text and a property value.
 */
namespace SelnoTix.Foundation.PelroVo
{
    public interface IMStringConverter
    {
        string ConvertBack(object obj);
        object Convert(string str);
    }
}
