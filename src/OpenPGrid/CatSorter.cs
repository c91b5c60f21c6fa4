using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;

namespace OpenPGrid
{
    /// <summary>
    /// This sorter class is used to sort property items into bins, or containers
    /// for each category that they belong to.
    /// </summary>
    class CatSorter : PropertySorter
    {
        /// <summary>
        /// Implements the sorter class' required initialization function.
        /// </summary>
        public override Boolean initialize(OPGridContainer owner, String[] args)
        {
            mParent = owner;
            DisplayName = "Categories";
            // args must hold at least one entry, or this throws IndexOutOfRangeException.
            TargetType = args[0];
            return true;
        }
        /// <summary>
        /// This is the primary function associated with sorters. It takes as input
        /// a list of property descriptors.
        /// </summary>
        /// <returns>A list of grid items that the category sorter has created/established.</returns>
        public override List<GridItem> sort(List<PropertyDescriptor> values)
        {
            // Duplicate categories are collapsed, so each category gets a single panel.
            List<String> catlst = new List<String>();
            for (Int32 i = 0; i < values.Count; i++)
            {
                if (!catlst.Contains(values[i].Category))
                {
                    catlst.Add(values[i].Category);
                }
            }
            catlst = qSort(catlst);
            GridItem item;
            GridPanel newPanel;
            List<GridItem> retval = new List<GridItem>();
            for (Int32 i = 0; i < catlst.Count; i++)
            {
                newPanel = new GridPanel();
                newPanel.initialize(mParent);
                newPanel.DisplayName = catlst[i];
                retval.Add(newPanel);
                // The caller's list is changed: every matched descriptor is removed from it, so j
                // only advances on a miss. When sorting finishes, every property has been moved
                // into a panel and the list is empty.
                for (Int32 j = 0; j < values.Count; )
                {
                    if (values[j].Category == catlst[i])
                    {
                        PropertyDescriptor targ = values[j];
                        values.Remove(targ);
                        item = new SingleItem();
                        item.initialize(ref targ, newPanel);
                        newPanel.addChild(ref item);
                    }
                    else
                    {
                        j++;
                    }
                }  // end for loop properties
                // Children are sorted by label, which the SingleItem takes from the descriptor's
                // DisplayName.
                newPanel.qSort();
            }  // end for loop categories
            return retval;
        }
        /// <summary>
        /// This function sorts a list of strings. Used to sort the different
        /// category names.
        /// </summary>
        public List<String> qSort(List<String> values)
        {
            Int32 mid;
            String pivot, temp;
            Int32 i = 0;
            if (values == null || values.Count <= 1)
            {
                return values; // list is null or has one element
            }
            mid = values.Count / 2;
            pivot = values[mid];
            values.RemoveAt(mid);
            values.Add(pivot);

            List<String> less, more;

            for (Int32 j = 0; j < values.Count - 1; j++)
            {
                if (values[i].CompareTo(pivot) > 0)
                {
                    temp = values[i];
                    values.RemoveAt(i);
                    values.Add(temp);
                }
                else
                {
                    i++;
                }
            } // for j
            mid = values.IndexOf(pivot);
            if (mid != 0)
            {
                less = values.GetRange(0, mid);
                values.RemoveRange(0, mid);

                less = qSort(less);
            }
            else
            {
                less = new List<String>();
            }

            values.RemoveAt(0);
            more = qSort(values);

            List<String> retval = new List<String>();
            retval.AddRange(less);
            retval.Add(pivot);
            retval.AddRange(more);
            return retval;
        }
    }
}
