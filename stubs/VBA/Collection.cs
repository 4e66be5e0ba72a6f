// Stand-in for the VB6 run-time's VBA.Collection, which no package serves here. It holds only
// what this project calls: the engine adds items to it.
using System.Collections;

namespace VBA
{
    public class Collection
    {
        private readonly ArrayList m_aItems = new ArrayList();

        public void Add(object Item)
        {
            m_aItems.Add(Item);
        }
    }
}
