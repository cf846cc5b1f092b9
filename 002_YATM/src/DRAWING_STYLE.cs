/*
 * Image list drawing flags; ILD_NORMAL is zero, so no bits set.
 */
namespace YATM {
    using System;

    [Flags]
    internal enum DRAWING_STYLE : uint {
        ILD_BLEND25 = 2,
        ILD_BLEND50 = 4,
        ILD_MASK = 16,
        ILD_NORMAL = 0,
        ILD_TRANSPARENT = 1
    }
}
