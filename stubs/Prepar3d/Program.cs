// Stand-in for the Prepar3D simulator, a whole host program that is not rebuilt here: MineVex
// only reads the product version (4.5) of a Prepar3d.exe in its working folder. It does nothing.
namespace Prepar3d
{
    class Program
    {
        static void Main()
        {
        }
    }
}
