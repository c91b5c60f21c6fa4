using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace OpenPGrid
{
    /// <summary>
    /// This abstract class is used by the GridHeader class to determine how
    /// properties should be sorted.
    /// </summary>
    abstract class PropertySorter
    {
        /// <summary>
        /// This is the name that gets displayed at the top of the grid
        /// this sorter is assigned to.
        /// </summary>
        protected String mDispName;
        /// <summary>
        /// This string holds the type of object the the sorter is assigned to.
        /// </summary>
        protected String mDispType;
        /// <summary>
        /// This holds the grid to which the sorter belongs.
        /// </summary>
        protected OPGridContainer mParent;
        /// <summary>
        /// This is an abstract function that must be implemented by all classes
        /// that inherit from this base class.
        /// </summary>
        /// <param name="owner">OPGridContainer from which this class is being initialized.</param>
        /// <param name="args">
        /// List of strings to contain extra values required to
        /// initialize information within this class.
        /// </param>
        public abstract Boolean initialize(OPGridContainer owner, String[] args);
        /// <summary>
        /// This is the sorting function for this class.
        /// </summary>
        public abstract List<GridItem> sort(List<PropertyDescriptor> values);
        /// <summary>
        /// This is the visible label of the grid header seen
        /// at the top of the grid.
        /// </summary>
        public String DisplayName
        {
            // A sorter's title is kept separate from the DisplayName of GridItem.
            get
            {
                return mDispName;
            }
            set
            {
                mDispName = value;
            }
        }
        /// <summary>
        /// TargetType points to the name of the type on which this sorter works.
        /// </summary>
        public String TargetType
        {
            get
            {
                // The type name comes from args[0] at initialize time, and the sorter does not
                // check it.
                return mDispType;
            }
            set
            {
                mDispType = value;
            }
        }
    }
}
