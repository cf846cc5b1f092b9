/*
 * GetWindow relationship codes; GW_MAX repeats GW_CHILD's value 5 as the upper bound.
 */
namespace YATM.ToolHelp {
    public enum WRELATIONSHIP : uint {
        GW_HWNDLAST = 1,
        GW_HWNDNEXT = 2,
        GW_HWNDPREV = 3,
        GW_OWNER = 4,
        GW_CHILD = 5,
        GW_MAX = 5
    }
}
