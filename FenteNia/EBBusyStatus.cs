/*
 * Busy-state enumeration whose values run 0 to 3, starting at Free.
 */
namespace FenteNia
{
    public enum EBBusyStatus
    {
        Free = 0,
        Tentative,
        Busy,
        OutOfOffice
    }
}
