using System.Collections.Generic;

namespace InventoryDllTest
{
    /// <summary>Holds the inventories of all PCs that searches run over.</summary>
    public class InventoryManager
    {
        private static readonly InventoryManager _instance = new InventoryManager();
        private readonly List<Inventory> _listInventories = new List<Inventory>();

        public static InventoryManager Instance { get { return _instance; } }
        public List<Inventory> InvList { get { return _listInventories; } }
    }
}
