/*
 * List of tags returned by inventory calls. Tags exposes the live list so parsers fill it
 * directly, and enumeration walks that same list.
 */
using System.Collections;
using System.Collections.Generic;

namespace Quabera
{
    public class Inventory : IEnumerable
    {
        private List<Tag> _tags;
        public Inventory()
        {
            _tags = new List<Tag>();
        }
        public List<Tag> Tags
        {
            get
            {
                return _tags;
            }
        }
        public IEnumerator GetEnumerator()
        {
            return _tags.GetEnumerator();
        }
    }
}
