/*
 * Exposes a COM-visible value type holding two ints and one double.
 */
using System.Runtime.InteropServices; //benötigt für [ComVisible(true), InterfaceType(...)]
using System.Runtime;

namespace MileTra
{
    [ComVisibleAttribute(true)]
    public struct TestStruct
    {
        public int Kanal;
        public int Index;
        public double m_double;
    }
}
