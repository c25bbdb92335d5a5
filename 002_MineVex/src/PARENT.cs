/*
 * Declares PARENT, an enum with three values: SCENERYCFG, SIMOBJECTSCFG and ADDONXML.
 */
namespace MineVex
{
    public enum PARENT
    {
        SCENERYCFG,
        SIMOBJECTSCFG,
        ADDONXML
    }
}
