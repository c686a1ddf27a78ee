/*
 * Sensitivity enumeration whose values run 0 to 3, starting at Normal.
 */
namespace FenteNia
{
    public enum EBSensitivity
    {
        Normal = 0,
        Personal,
        Private,
        Confidential
    }    
}
