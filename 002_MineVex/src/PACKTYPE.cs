/*
 * Declares PACKTYPE, an enum with two values: AUTODISCOVER and INSTALLED.
 */
namespace MineVex
{
    public enum PACKTYPE
    {
        AUTODISCOVER,
        INSTALLED
    }
}
