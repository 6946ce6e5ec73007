/*
 * Pairs one enum member's name with its value, held as an int.
 */
namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public struct EnumItem
    {
        public string mItemName;
        public int mItemValue;

        public EnumItem(string itemName, int itemValue)
        {
            mItemName = itemName;
            mItemValue = itemValue;
        }
    }
}
