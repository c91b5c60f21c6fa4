/*
 * Declares what grid items and sorters need from their host: reading and writing property values,
 * parent controls for each item part, redraw, refresh and selection, service lookup, and editor
 * drop-downs and dialogs.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace OpenPGrid {
    public interface OPGridContainer : IServiceProvider, IWindowsFormsEditorService {
        bool setPropertyValue(PropertyDescriptor prop, object value);
        object getPropertyValue(PropertyDescriptor prop);
        Control getCategoryParent(GridItem item);
        Control getLabelParent(GridItem item);
        Control getValueParent(GridItem item);
        void Refresh();
        void RequestRedraw();
        void SelectGridItem(GridItem value);
        /// <summary>
        /// These redeclare members already inherited from the two base interfaces.
        /// </summary>
        new object GetService(Type serviceType);
        new void DropDownControl(Control control);
        new void CloseDropDown();
        new DialogResult ShowDialog(Form dialog);
    }
}
