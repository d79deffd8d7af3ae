/*
 * Nests AnalysisType, the two-way choice that decides how the thermal .tem file is located.
 */
namespace TorToTemFix
{
    public class Enums
    {
        public enum AnalysisType
        {
            SingSection,
            MultipleSection
        }
    }
}
