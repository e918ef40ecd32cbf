/*
 * Declares an empty internal class with only a parameterless constructor.
 */
namespace Telerik.RadControlUtils
{
    class ResharperHack
    {
        public ResharperHack()
        {
        }
    }
}
