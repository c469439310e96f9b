/*
 * Typed list of cls_song. The indexer casts InnerList items and add appends without checks, so
 * nulls and duplicates are kept, and a bad index throws.
 */
using Microsoft.VisualBasic;

namespace DomotixDeezer2
{
    public class col_song : System.Collections.CollectionBase
    {
        public col_song()
        {
        }

        [System.Runtime.CompilerServices.IndexerName("item")]
        public cls_song this[int e_index]
        {
            get
            {
                return ((cls_song)InnerList[e_index]);
            }
            set
            {
                InnerList[e_index] = value;
            }
        }

        public void add(cls_song e_value)
        {
            InnerList.Add(e_value);
        }

    }

}
