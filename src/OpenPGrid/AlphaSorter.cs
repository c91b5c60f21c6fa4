/*
 * Wraps each property descriptor in a new grid item for the owner stored by initialize, then
 * orders the items by display name with a recursive quicksort; initialize must run first so items
 * get a parent.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using System.ComponentModel.Design;
using System.Windows.Forms;
using System.Drawing.Design;

namespace OpenPGrid
{
	internal class AlphaSorter : PropertySorter
	{
		/// <summary>
		/// Reads args[0] as the target type, so args needs at least one element.
		/// </summary>
		public override bool initialize(OPGridContainer owner, string[] args)
		{
			mParent = owner;
			DisplayName = "Alphabetic";
			TargetType = args[0];
			return true;
		}

		public override List<GridItem> sort(List<PropertyDescriptor> values)
		{
			GridItem g;
			List<GridItem> ret = new List<GridItem>();
			if (values == null)
				return ret;
			foreach (PropertyDescriptor p in values)
			{
				PropertyDescriptor descriptor = p;
				g = new SingleItem();
				g.initialize(ref descriptor, mParent);
				ret.Add(g);
				g.Hidden = false;
			}

			return sort(ret);
		}

		/// <summary>
		/// Returns the input list unchanged when it has fewer than two items; otherwise it returns
		/// a new list.
		/// </summary>
		private List<GridItem> sort(List<GridItem> items)
		{
			int n, pos;
			GridItem pivot, temp;
			pos = 0;

			if (items.Count < 2)//0 or 1
				return items;

			//create a pivot
			n = items.Count / 2;
			pivot = items[n];
			items.RemoveAt(n);
			items.Add(pivot);

			//sort
			for (int i = 0; i < items.Count - 1; i++)
			{
				// Each item after the pivot is moved to the end, while smaller or equal names stay
				// and pos advances.
				if (items[pos].DisplayName.CompareTo(pivot.DisplayName) > 0)
				{
					temp = items[pos];
					items.RemoveAt(pos);
					items.Add(temp);
				}
				else
					pos++;
			}

			//recursive
			List<GridItem> lowvalues, highvalues, fullvalues;

			//sort before the pivot
			n = items.IndexOf(pivot);
			if (n != 0)
			{
				lowvalues = items.GetRange(0, n);
				items.RemoveRange(0, n);
				lowvalues = sort(lowvalues);
			}
			else
				lowvalues = new List<GridItem>();

			//and after
			items.RemoveAt(0);
			highvalues = sort(items);

			//return
			fullvalues = new List<GridItem>();
			fullvalues.AddRange(lowvalues);
			fullvalues.Add(pivot);
			fullvalues.AddRange(highvalues);
			return fullvalues;
		}
	}
}
