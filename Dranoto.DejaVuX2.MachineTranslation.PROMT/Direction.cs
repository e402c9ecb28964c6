/*
 * Pairs a numeric language direction id with its display name, in a form COM callers can receive.
 */
using System;
using System.Runtime.InteropServices;

namespace Dranoto.DejaVuX2.MachineTranslation
{
    [Guid("531569A1-54B2-40CC-9AEF-678A5E8FF77F")]
    [ComVisible(true)]
    public struct Direction
    {
        public int id;
        /// <summary>
        /// The name is marshalled as a BSTR for COM callers.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)]
        public string name;

        public Direction(int id, string name)
        {
            this.id = id;
            this.name = name;
        }
    }
}
