/*
 * Product identifiers; None is 0 and the rest run consecutively from 0x3E9.
 */
namespace TestEngine
{
    public enum ProductName
    {
        None,
        DMCP = 0x3E9,
        DAP = 0x3EA,
        TELVOZO = 0x3EB,
        DMC = 0x3EC,
        MSR = 0x3ED
    }
}
