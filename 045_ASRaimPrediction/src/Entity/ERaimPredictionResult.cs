/*
 * Carries one prediction outcome, a success flag and the returned report bytes, both fixed at
 * construction.
 */
namespace ASRaimPrediction.Entity
{
    public class ERaimPredictionResult
    {
        private readonly bool m_Succeeded;
        private readonly byte[] m_Pdf;

        public ERaimPredictionResult(bool succeeded, byte[] pdf)
        {
            m_Succeeded = succeeded;
            m_Pdf = pdf;
        }

        public bool Succeeded => m_Succeeded;
        public byte[] Pdf => m_Pdf;
    }
}
