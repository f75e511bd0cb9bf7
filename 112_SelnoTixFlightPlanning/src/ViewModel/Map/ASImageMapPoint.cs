/*
 * Map point that carries a bitmap image; the setter freezes any non-null image, so it becomes
 * read-only and can be shared across threads.
 */
using System.Windows.Media.Imaging;

namespace SelnoTix.FlightPlanning.ViewModel.Map
{
    public class ASImageMapPoint : ASMapPoint
    {
        private BitmapImage m_PointImage;
        public BitmapImage PointImage 
        { 
            get 
            { 
                return m_PointImage; 
            } 
            set 
            { 
                m_PointImage = value; 
                m_PointImage?.Freeze();
            } 
        }

        public ASImageMapPoint()
        {
        }
    }
}
